Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>A page as the browser got it.</summary>
Public Class Page
    Public Property Html As String
    Public Property Location As String
End Class

''' <summary>
''' The example site, started as the README's start command starts it, on a port of its own, and a
''' browser that gets the host page and posts its form back.
''' </summary>
Public Class Site
    Implements IDisposable

    Private Const Port As Integer = 8180
    Private Const Prefix As String = "GoogleAnalytics$"
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public Shared ReadOnly Folder As String = Path.Combine(Root, ".site", Port.ToString())
    Private ReadOnly Url As String = "http://127.0.0.1:" & Port & "/Default.aspx"
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})

    Public Sub New()
        Run("PORT=" & Port & " NO_BUILD=1 ./start.sh")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("kill $(cat " & Folder & "/*.pid)")
    End Sub

    Private Shared Sub Run(command As String)
        Process.Start(New ProcessStartInfo("bash", "-c """ & command & """") With {.WorkingDirectory = Root, .UseShellExecute = False}).WaitForExit()
    End Sub

    Private Shared Function Read(response As HttpResponseMessage) As Page
        Return New Page With {.Html = response.Content.ReadAsStringAsync().Result, .Location = response.Headers.Location?.ToString()}
    End Function

    Public Function Open() As Page
        Return Read(client.GetAsync(Url).Result)
    End Function

    ''' <summary>
    ''' Posts the page's form as the browser would, with changes given as "name=value" (a control's
    ''' name without the module's prefix; "name" alone leaves the field out, as an unchecked box).
    ''' </summary>
    Public Function Post(page As Page, ParamArray changes() As String) As Page
        Dim fields = FormFields(page)
        fields("__EVENTTARGET") = ""
        For Each edit In changes
            Dim pair = edit.Split({"="c}, 2)
            Dim name = If(pair(0).StartsWith("__") OrElse pair(0).StartsWith(Prefix), pair(0), Prefix & pair(0))
            fields.Remove(name)
            If pair.Length = 2 Then fields(name) = pair(1)
        Next
        Return Read(client.PostAsync(Url, New FormUrlEncodedContent(fields)).Result)
    End Function

    ''' <summary>Posts the page back as the control of that name does when it changes.</summary>
    Public Function Change(page As Page, name As String, value As String) As Page
        Return Post(page, name & "=" & value, "__EVENTTARGET=" & Prefix & name)
    End Function

    ''' <summary>The fields that a browser submits with the page's form.</summary>
    Public Shared Function FormFields(page As Page) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(page.Html, "<input ([^>]*)>")
            Dim a = Attributes(input.Groups(1).Value)
            Dim type = If(a.ContainsKey("type"), a("type"), "text")
            If a.ContainsKey("name") AndAlso Not a.ContainsKey("disabled") AndAlso type <> "submit" AndAlso type <> "image" AndAlso
               (a.ContainsKey("checked") OrElse (type <> "checkbox" AndAlso type <> "radio")) Then
                fields(a("name")) = If(a.ContainsKey("value"), a("value"), If(type = "checkbox", "on", ""))
            End If
        Next
        For Each area As Match In Regex.Matches(page.Html, "<textarea [^>]*name=""([^""]+)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            fields(area.Groups(1).Value) = HttpUtility.HtmlDecode(area.Groups(2).Value.Trim())
        Next
        For Each list As Match In Regex.Matches(page.Html, "<select name=""([^""]+)"".*?</select>", RegexOptions.Singleline)
            Dim selected = Regex.Match(list.Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not selected.Success Then selected = Regex.Match(list.Value, "<option value=""([^""]*)""")
            If selected.Success Then fields(list.Groups(1).Value) = HttpUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        Return fields
    End Function

    Private Shared Function Attributes(text As String) As Dictionary(Of String, String)
        Return Regex.Matches(text, "([\w-]+)=""([^""]*)""").Cast(Of Match)().ToDictionary(Function(m) m.Groups(1).Value, Function(m) HttpUtility.HtmlDecode(m.Groups(2).Value))
    End Function

    ''' <summary>A field's value as the browser would submit it, or Nothing.</summary>
    Public Shared Function Field(page As Page, name As String) As String
        Dim value As String = Nothing
        FormFields(page).TryGetValue(Prefix & name, value)
        Return value
    End Function

    ''' <summary>The module messages, as "Kind: text".</summary>
    Public Shared Function Messages(page As Page) As String()
        Return Regex.Matches(page.Html, "<span class=""(GreenSuccess|YellowWarning|RedError)"">(.*?)</span>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value & ": " & m.Groups(2).Value).ToArray()
    End Function

    ''' <summary>The segment grid's rows below its header, each as the inner HTML of its cells.</summary>
    Public Shared Function Rows(page As Page) As String()()
        Dim grid = Regex.Match(page.Html, "id=""GoogleAnalytics_grd"".*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(grid, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Skip(1).
            Select(Function(row) Regex.Matches(row.Groups(1).Value, "<td>(.*?)</td>").Cast(Of Match)().Select(Function(c) c.Groups(1).Value).ToArray()).ToArray()
    End Function

    ''' <summary>Clicks the button in a grid cell; an image button sends the point clicked.</summary>
    Public Function Click(page As Page, cell As String) As Page
        Dim name = Regex.Match(cell, "name=""([^""]+)""").Groups(1).Value
        If cell.Contains("type=""image""") Then Return Post(page, name & ".x=1", name & ".y=1")
        Return Post(page, name & "=x")
    End Function
End Class
