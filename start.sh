#!/usr/bin/env bash
# Builds the control and the DNN stand-in, lays out the example site in .site/PORT and serves it
# with fastcgi-mono-server4 behind nginx, both on 127.0.0.1. PORT (default 8080) sets the port;
# the FastCGI server takes PORT+1. NO_BUILD=1 skips the build.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
SITE=$PWD/.site/$PORT
[ -n "$NO_BUILD" ] || dotnet build src -v q -nologo
for pid in $(cat "$SITE"/*.pid 2>/dev/null); do
    kill "$pid" 2>/dev/null && while kill -0 "$pid" 2>/dev/null; do sleep 0.1; done
done
rm -rf "$SITE"
mkdir -p "$SITE/bin" "$SITE/tmp" "$SITE/DesktopModules/IxmeRa.Analytics"
cp -r stubs/site/. "$SITE/"
cp src/bin/Debug/net48/*.dll "$SITE/bin/"
cp -r src/GoogleAnalyticsSettings.ascx src/App_LocalResources src/SiteAnalytics.*.config "$SITE/DesktopModules/IxmeRa.Analytics/"
cat > "$SITE/nginx.conf" <<CONF
user root;
pid $SITE/nginx.pid;
error_log $SITE/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $SITE/tmp;
    fastcgi_temp_path $SITE/tmp;
    proxy_temp_path $SITE/tmp;
    uwsgi_temp_path $SITE/tmp;
    scgi_temp_path $SITE/tmp;
    server {
        listen 127.0.0.1:$PORT;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$((PORT + 1));
        }
    }
}
CONF
nohup fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$((PORT + 1)) > "$SITE/mono.log" 2>&1 &
echo $! > "$SITE/mono.pid"
nginx -c "$SITE/nginx.conf" -p "$SITE"
for _ in $(seq 120); do
    curl -sf -o /dev/null "http://127.0.0.1:$PORT/Default.aspx" && break
    sleep 1
done
echo "http://127.0.0.1:$PORT/Default.aspx"
