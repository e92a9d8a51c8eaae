' Stands in for the DotNetNuke (DNN) host program: module messages, the DNN web controls and the page that hosts the module.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Portals

Namespace DotNetNuke.UI.Skins.Controls
    Public Class ModuleMessage
        Public Enum ModuleMessageType
            GreenSuccess
            YellowWarning
            RedError
        End Enum
    End Class
End Namespace

Namespace DotNetNuke.UI.Skins
    Public Class Skin
        ''' <summary>Shows the message in the host page's MessagePane, outside the module control.</summary>
        Public Shared Sub AddModuleMessage(control As Control, message As String, type As Controls.ModuleMessage.ModuleMessageType)
            control.Page.FindControl("MessagePane").Controls.Add(New Label With {.CssClass = type.ToString(), .Text = message})
        End Sub
    End Class
End Namespace

Namespace DotNetNuke.UI.WebControls
    Public Class CommandButton
        Inherits Button
    End Class
End Namespace

Namespace DotNetNuke.UI.UserControls
    Public Class LabelControl
        Inherits UserControl

        Public Property Text As String

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.Write("<label>{0}</label>", Text)
        End Sub
    End Class

    Public Class SectionHeadControl
        Inherits UserControl

        Public Property Text As String
        Public Property IsExpanded As Boolean = True

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.Write("<h3 class=""{0}"">{1}</h3>", If(IsExpanded, "expanded", "collapsed"), Text)
        End Sub
    End Class
End Namespace

Namespace DotNetNuke.Framework
    ''' <summary>The host page: loads the module control into ContentPane for portal 0, as DNN does.</summary>
    Public Class DefaultPage
        Inherits Page

        Protected Overrides Sub OnInit(e As EventArgs)
            Context.Items("PortalSettings") = New PortalSettings(0)
            Dim moduleControl = LoadControl("~/DesktopModules/IxmeRa.Analytics/GoogleAnalyticsSettings.ascx")
            moduleControl.ID = "GoogleAnalytics"
            FindControl("ContentPane").Controls.Add(moduleControl)
            MyBase.OnInit(e)
        End Sub
    End Class
End Namespace
