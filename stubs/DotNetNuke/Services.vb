' Stands in for the DotNetNuke (DNN) host program: error display, localization and the analytics configuration.
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Xml.Serialization
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.UI.Skins
Imports DotNetNuke.UI.Skins.Controls

Namespace DotNetNuke.Services.Exceptions
    Public Module Exceptions
        Public Sub ProcessModuleLoadException(ctrl As Control, exc As Exception)
            ' The exception only becomes a red module message here. DNN's handler also writes the
            ' exception to its event log.
            Skin.AddModuleMessage(ctrl, "Error: " & HttpUtility.HtmlEncode(exc.Message), ModuleMessage.ModuleMessageType.RedError)
        End Sub
    End Module
End Namespace

Namespace DotNetNuke.Services.Localization
    Public Class Localization
        ''' <summary>The value of the key in the resource file (a virtual path without ".resx").</summary>
        Public Shared Function GetString(key As String, resourceFile As String) As String
            ' The exact key is looked up with no culture fallback, and a missing key gives
            ' Nothing. DNN appends ".Text" to a key that has no dot before looking it up.
            Dim data = XDocument.Load(HttpContext.Current.Server.MapPath(resourceFile & ".resx")).Root.<data>
            Return (From d In data Where d.@name = key Select d.<value>.Value).FirstOrDefault()
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Services.Analytics.Config
    Public Class AnalyticsEngine
        Public Property EngineType As String
        Public Property ScriptTemplate As String
    End Class

    ''' <summary>SiteAnalytics.config at the application root.</summary>
    Public Class AnalyticsEngineConfiguration
        Public Property AnalyticsEngines As New List(Of AnalyticsEngine)

        Public Shared Function GetConfig() As AnalyticsEngineConfiguration
            Return XmlFile.Load(Of AnalyticsEngineConfiguration)(Path.Combine(Globals.ApplicationMapPath, "SiteAnalytics.config"))
        End Function
    End Class

    Public Class AnalyticsSetting
        Public Property SettingName As String
        Public Property SettingValue As String
    End Class

    Public Class AnalyticsSettingCollection
        Inherits List(Of AnalyticsSetting)
    End Class

    Public Class AnalyticsRule
        Public Property RoleId As Integer
        Public Property TabId As Integer
        Public Property Label As String
    End Class

    Public Class AnalyticsRuleCollection
        Inherits List(Of AnalyticsRule)
    End Class

    ''' <summary>One configuration per name and portal, kept in App_Data/NAME.PORTALID.config.</summary>
    Public Class AnalyticsConfiguration
        Public Property Settings As AnalyticsSettingCollection
        Public Property Rules As AnalyticsRuleCollection

        Private Shared Function FileOf(name As String) As String
            Return Path.Combine(Globals.ApplicationMapPath, "App_Data", name & "." & PortalSettings.Current.PortalId & ".config")
        End Function

        Public Shared Function GetConfig(name As String) As AnalyticsConfiguration
            Return XmlFile.Load(Of AnalyticsConfiguration)(FileOf(name))
        End Function

        Public Shared Sub SaveConfig(name As String, config As AnalyticsConfiguration)
            Dim serializer As New XmlSerializer(GetType(AnalyticsConfiguration))
            Using stream = File.Create(FileOf(name))
                serializer.Serialize(stream, config)
            End Using
        End Sub
    End Class

    Friend Module XmlFile
        ''' <summary>The object that the file holds, or Nothing when there is no file.</summary>
        Function Load(Of T)(file As String) As T
            If Not IO.File.Exists(file) Then Return Nothing
            Using stream = IO.File.OpenRead(file)
                Return DirectCast(New XmlSerializer(GetType(T)).Deserialize(stream), T)
            End Using
        End Function
    End Module
End Namespace
