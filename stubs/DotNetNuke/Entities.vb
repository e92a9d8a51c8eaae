' Stands in for the DotNetNuke (DNN) host program: the portal, its pages and roles, and the module base class.
' The portal's data comes from App_Data/Portal.xml of the site.
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Security.Roles

Namespace DotNetNuke.Entities.Portals
    Public Class PortalSettings
        Public ReadOnly Property PortalId As Integer
        Public ReadOnly Property HomeTabId As Integer

        Public Sub New(portalId As Integer)
            Me.PortalId = portalId
            HomeTabId = CInt(PortalData.Load().@homeTabId)
        End Sub

        Public Shared ReadOnly Property Current As PortalSettings
            Get
                Return CType(HttpContext.Current.Items("PortalSettings"), PortalSettings)
            End Get
        End Property
    End Class

    Friend Module PortalData
        Function Load() As XElement
            Return XDocument.Load(Path.Combine(Common.Globals.ApplicationMapPath, "App_Data", "Portal.xml")).Root
        End Function

        Function Tabs() As List(Of TabInfo)
            Return (From t In Load().<tab> Select New TabInfo With {.TabId = CInt(t.@id), .TabName = t.@name, .Level = CInt(t.@level)}).ToList()
        End Function

        Function Roles() As List(Of RoleInfo)
            Return (From r In Load().<role> Select New RoleInfo With {.RoleID = CInt(r.@id), .RoleName = r.@name}).ToList()
        End Function
    End Module
End Namespace

Namespace DotNetNuke.Entities.Tabs
    Public Class TabInfo
        Public Property TabId As Integer
        Public Property TabName As String
        Public Property Level As Integer

        Public ReadOnly Property IndentedTabName As String
            Get
                Return New String("."c, Level * 3) & TabName
            End Get
        End Property
    End Class

    Public Class TabController
        Public Shared Function GetPortalTabs(portalId As Integer, excludeTabId As Integer, includeNoneSpecified As Boolean, includeHidden As Boolean) As List(Of TabInfo)
            ' The example portal has no hidden pages and the caller asks for no "None Specified" entry.
            Return PortalData.Tabs().FindAll(Function(t) t.TabId <> excludeTabId)
        End Function

        Public Function GetTab(tabId As Integer, portalId As Integer, ignoreCache As Boolean) As TabInfo
            ' The portal id and ignoreCache are ignored, and Portal.xml is read again on every
            ' call. DNN's controller looks the page up within the given portal through its tab
            ' cache.
            Return PortalData.Tabs().Find(Function(t) t.TabId = tabId)
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Security.Roles
    Public Class RoleInfo
        Public Property RoleID As Integer
        Public Property RoleName As String
    End Class

    Public Class RoleController
        Public Function GetPortalRoles(portalId As Integer) As List(Of RoleInfo)
            ' The portal id is ignored, so every role in Portal.xml comes back whichever portal is
            ' asked for. DNN returns only that portal's roles.
            Return PortalData.Roles()
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Modules
    Public Class PortalModuleBase
        Inherits UserControl

        Public ReadOnly Property PortalSettings As PortalSettings
            Get
                Return Portals.PortalSettings.Current
            End Get
        End Property

        Public ReadOnly Property PortalId As Integer
            Get
                Return PortalSettings.PortalId
            End Get
        End Property

        Public ReadOnly Property ControlPath As String
            Get
                Return TemplateSourceDirectory & "/"
            End Get
        End Property

        Public ReadOnly Property LocalResourceFile As String
            Get
                Return ControlPath & "App_LocalResources/" & Path.GetFileName(AppRelativeVirtualPath)
            End Get
        End Property
    End Class
End Namespace
