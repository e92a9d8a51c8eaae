' Five named options; missing comes first, so it is zero, the default.
Imports Microsoft.VisualBasic
Imports System.Web

Public Enum CurrentTrackingConfig
    missing
    standard
    async
    doubleclick
    universal
End Enum
