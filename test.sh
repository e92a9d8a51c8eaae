#!/usr/bin/env bash
# Installs what a new machine lacks (Debian's mono-devel, mono-fastcgi-server4 and nginx),
# builds the control, the DNN stand-in and the tests, and runs the tests.
set -e
cd "$(dirname "$0")"
if ! dpkg -s mono-devel mono-fastcgi-server4 nginx > /dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel mono-fastcgi-server4 nginx > /dev/null
fi
dotnet build src -v q -nologo
dotnet build tests -v q -nologo
set +e
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/bin/Debug/net48/IxmeRaModulesAnalytics.Tests.dll | tee .test.log
status=${PIPESTATUS[0]}
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' .test.log | awk -F'[^0-9]+' '{print $2 - $3 - $4 " passed, " $3 + $4 " failed"}'
exit "$status"
