' Stands in for the DotNetNuke (DNN) host program: the common helpers that the settings control calls.
Imports System.IO
Imports System.Web

Namespace DotNetNuke.Common
    Public Class Globals
        Public Shared ReadOnly Property ApplicationMapPath As String
            Get
                Return HttpRuntime.AppDomainAppPath.TrimEnd("/"c, "\"c)
            End Get
        End Property

        Public Shared Function NavigateURL(tabId As Integer) As String
            ' This stub always gives the plain "/Default.aspx?tabid=N" form, which the cancel test
            ' expects. DNN's own NavigateURL builds the page's URL through its friendly URL
            ' settings.
            Return VirtualPathUtility.ToAbsolute("~/Default.aspx") & "?tabid=" & tabId
        End Function

        Public Shared Function GetRoleName(roleId As Integer) As String
            Dim role = Entities.Portals.PortalData.Roles().Find(Function(r) r.RoleID = roleId)
            Return If(role Is Nothing, String.Empty, role.RoleName)
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Common.Utilities
    Public Class DataCache
        Public Shared Function GetCache(Of T)(key As String) As T
            Return DirectCast(HttpRuntime.Cache(key), T)
        End Function

        Public Shared Sub SetCache(key As String, value As Object)
            HttpRuntime.Cache.Insert(key, value)
        End Sub

        Public Shared Sub RemoveCache(key As String)
            HttpRuntime.Cache.Remove(key)
        End Sub
    End Class

    Public Class FileSystemUtils
        Public Shared Sub CopyFile(sourceFileName As String, destFileName As String)
            File.Copy(sourceFileName, destFileName, True)
        End Sub
    End Class

    Public Class Null
        Public Const NullInteger As Integer = -1

        Public Shared Function IsNull(value As Object) As Boolean
            Return value Is Nothing OrElse (TypeOf value Is Integer AndAlso CInt(value) = NullInteger)
        End Function
    End Class
End Namespace
