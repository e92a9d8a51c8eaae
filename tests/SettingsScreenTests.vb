Imports System.IO
Imports Xunit

''' <summary>Each job of the settings screen, and the rules they rest on, driven over HTTP in the started host.</summary>
Public Class SettingsScreenTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' This follows AnalyticsConfiguration's App_Data/NAME.PORTALID.config pattern for the name
    ''' GoogleAnalytics and portal 0, the portal that the host page sets up.
    ''' </summary>
    Private Shared ReadOnly SavedFile As String = Path.Combine(Site.Folder, "App_Data", "GoogleAnalytics.0.config")
    ''' <summary>
    ''' AnalyticsEngineConfiguration.GetConfig reads this file at the site root to learn which
    ''' engines are installed.
    ''' </summary>
    Private Shared ReadOnly EngineFile As String = Path.Combine(Site.Folder, "SiteAnalytics.config")
    ''' <summary>
    ''' The text is in the "Kind: text" form that Site.Messages returns.
    ''' </summary>
    Private Const Draft As String = "YellowWarning: These changes are a draft until you click Update."
    Private ReadOnly host As Site

    ''' <summary>
    ''' xUnit builds a new instance for each test while the Site fixture keeps one host running.
    ''' Deleting both files here makes every test start with nothing saved and no engine file.
    ''' File.Delete does not throw when the file is absent.
    ''' </summary>
    Public Sub New(host As Site)
        Me.host = host
        File.Delete(SavedFile)
        File.Delete(EngineFile)
    End Sub

    ''' <summary>Saves a configuration of "Name=Value;..." settings and "roleId,tabId,label" rules, and installs the mode's template.</summary>
    Private Shared Sub Save(mode As String, settings As String, ParamArray rules() As String)
        ' TrackingMode is put first, and RemoveEmptyEntries lets an empty settings string yield
        ' only that setting. For example, Save("universal", "SampleRate=25") writes
        ' TrackingMode=universal, then SampleRate=25.
        Dim config = <AnalyticsConfiguration>
                         <Settings><%= From pair In ("TrackingMode=" & mode & ";" & settings).Split({";"c}, StringSplitOptions.RemoveEmptyEntries) Let s = pair.Split("="c)
                                       Select <AnalyticsSetting><SettingName><%= s(0) %></SettingName><SettingValue><%= s(1) %></SettingValue></AnalyticsSetting> %></Settings>
                         <Rules><%= From rule In rules Let r = rule.Split(","c)
                                    Select <AnalyticsRule><RoleId><%= r(0) %></RoleId><TabId><%= r(1) %></TabId><Label><%= r(2) %></Label></AnalyticsRule> %></Rules>
                     </AnalyticsConfiguration>
        config.Save(SavedFile)
        ' Installing the mode's own template makes the engine file match the saved mode. Tests
        ' that need a mismatch overwrite the file afterwards.
        File.Copy(Template(mode), EngineFile, True)
    End Sub

    Private Shared Function Template(mode As String) As String
        ' For example, mode "async" gives
        ' DesktopModules/IxmeRa.Analytics/SiteAnalytics.async.config.
        Return Path.Combine(Site.Folder, "DesktopModules", "IxmeRa.Analytics", "SiteAnalytics." & mode & ".config")
    End Function

    Private Shared Function Setting(name As String) As String
        ' A setting that is absent gives Nothing, which the sample-rate test relies on.
        Return (From s In XElement.Load(SavedFile).<Settings>.<AnalyticsSetting> Where s.<SettingName>.Value = name Select s.<SettingValue>.Value).FirstOrDefault()
    End Function

    Private Shared Function SavedLabels() As String()
        Return XElement.Load(SavedFile).<Rules>.<AnalyticsRule>.<Label>.Select(Function(l) l.Value).ToArray()
    End Function

    Private Shared Function Labels(page As Page) As String()
        ' Cell 0 holds the edit button, 1 Up, 2 Down and 3 Delete. Cells 4 to 6 show the role, the
        ' label and the page, so index 5 is the label.
        Return Site.Rows(page).Select(Function(row) row(5)).ToArray()
    End Function

    <Fact>
    Public Sub OpensWithNothingSaved()
        Dim page = host.Open()
        ' With no saved file, the URL mode starts at 1. No parameter box is rendered, the admin
        ' box is checked, and the segment name is "role".
        Assert.Equal("1", Site.Field(page, "rblUrlMode"))
        Assert.Null(Site.Field(page, "txtUrlParameter"))
        Assert.Equal("on", Site.Field(page, "cbxTrackAdminUsers"))
        Assert.Equal("role", Site.Field(page, "tbxSegmentName"))
        ' Role 2 and page 3 come out as "Subscribers" and "Gadgets", the names in the site's
        ' Portal.xml.
        page = host.Post(host.Post(page, "cmdSegmentAdd=x"), "ddlRoles=2", "ddlTabs=3", "tbxLabel=x", "cmdUpdateSegment=x")
        Assert.Equal({"Subscribers", "x", "Gadgets"}, Site.Rows(page)(0).Skip(4))
    End Sub

    <Fact>
    Public Sub OpensWithTheSavedConfiguration()
        ' Rule "2,99,gone" names a page that the portal does not have.
        Save("universal", "TrackingId=UA-7-1;UrlParameter=utm;EnableHost=True;EnableAdmin=False;SegmentName=member;DisabledNetworks=127.0.0.0/8;SampleRate=25;ForceSSL=True;DomainName=example.org;Anonymize=True", "-1,-1,all", "1,3,gadgets", "2,99,gone")
        Dim page = host.Open()
        ' Substring(16) strips the 16-character "GoogleAnalytics$" prefix. Fields starting with
        ' "__" are ASP.NET's hidden state and are left out.
        Dim fields = Site.FormFields(page).Where(Function(f) Not f.Key.StartsWith("__")).ToDictionary(Function(f) f.Key.Substring(16), Function(f) f.Value)
        ' EnableHost=True shows as a checked cbxTrackSuperUsers. EnableAdmin=False leaves
        ' cbxTrackAdminUsers out entirely, because a browser does not submit an unchecked box.
        Assert.Equal(New Dictionary(Of String, String) From {
            {"txtTrackingId", "UA-7-1"}, {"rblUrlMode", "2"}, {"txtUrlParameter", "utm"}, {"rblTrackingMode", "universal"},
            {"cbxTrackSuperUsers", "on"}, {"txtDisableIPs", "127.0.0.0/8"}, {"txtSampleRate", "25"}, {"txtDomainName", "example.org"},
            {"chkAnonymize", "on"}, {"cbxForceSsl", "on"}, {"tbxSegmentName", "member"}}, fields)
        Dim rows = Site.Rows(page)
        ' Role -1 and page -1 display as the HTML-encoded "<All Roles>" and "<All Pages>".
        Assert.Equal({"&lt;All Roles&gt;", "all", "&lt;All Pages&gt;"}, rows(0).Skip(4))
        Assert.Equal({"Registered Users", "gadgets", "Gadgets"}, rows(1).Skip(4))
        ' The unknown page 99 gives an empty cell rather than an error, as the next assertion
        ' confirms.
        Assert.Equal({"Subscribers", "gone", "&nbsp;"}, rows(2).Skip(4))
        Assert.Empty(Site.Messages(page))
        Dim editor = host.Post(page, "cmdSegmentAdd=x").Html
        ' The three dots come from IndentedTabName, which writes Level times 3 dots, so "Gadgets"
        ' sits at level 1.
        Assert.Contains(">...Gadgets</option>", editor)
        Assert.Contains(">Subscribers</option>", editor)
    End Sub

    <Fact>
    Public Sub ASavedModeThatTheInstalledConfigDoesNotMatchShowsMissing()
        Save("async", "TrackingId=UA-7-1")
        ' The saved mode is async, but the universal template is installed over it.
        File.Copy(Template("universal"), EngineFile, True)
        Dim page = host.Open()
        Assert.StartsWith("RedError: The installed SiteAnalytics.config does not match", Assert.Single(Site.Messages(page)))
        ' Both settings panels are left out, yet Update stays on the page.
        Assert.DoesNotContain("GoogleAnalytics_pnlBasicSettings", page.Html)
        Assert.DoesNotContain("GoogleAnalytics_pnlAdvancedSettings", page.Html)
        Assert.Contains("GoogleAnalytics$cmdUpdate", page.Html)
    End Sub

    ''' <summary>The last engine decides; one not of the add-on gives "missing"; the first marker matched counts.</summary>
    <Theory>
    <InlineData("async", "IxmeRa.Analytics.Engine:analytics.js|IxmeRa.Analytics.Engine:_gaq", False)>
    <InlineData("universal", "IxmeRa.Analytics.Engine:analytics.js|Other.Engine:analytics.js", True)>
    <InlineData("doubleclick", "IxmeRa.Analytics.Engine:_gaq dc.js", False)>
    <InlineData("default", "IxmeRa.Analytics.Engine:ga.js", False)>
    Public Sub TheInstalledEnginesDecideWhetherTheSavedModeIsMissing(mode As String, engines As String, missing As Boolean)
        Save(mode, "TrackingId=UA-7-1")
        ' Each "type:template" pair becomes one engine, in the given order, replacing the template
        ' that Save installed. For example, the universal case ends with Other.Engine and so is
        ' expected to report the mode as missing.
        Dim config = <AnalyticsEngineConfiguration><AnalyticsEngines><%= From engine In engines.Split("|"c) Let e = engine.Split(":"c)
                                                                         Select <AnalyticsEngine><EngineType><%= e(0) %></EngineType><ScriptTemplate><%= e(1) %></ScriptTemplate></AnalyticsEngine> %></AnalyticsEngines></AnalyticsEngineConfiguration>
        config.Save(EngineFile)
        Assert.Equal(missing, Site.Messages(host.Open()).Any(Function(m) m.StartsWith("RedError")))
    End Sub

    <Fact>
    Public Sub ABooleanSettingOtherThanTrueOrFalseShowsTheErrorMessage()
        Save("universal", "EnableAdmin=yes")
        Dim page = host.Open()
        ' The "Error:" prefix comes from ProcessModuleLoadException, so "yes" surfaces as a load
        ' exception rather than as a false value.
        Assert.StartsWith("RedError: Error:", Assert.Single(Site.Messages(page)))
        Assert.Contains("GoogleAnalytics$cmdUpdate", page.Html)
    End Sub

    <Fact>
    Public Sub UpdateSavesTheSettingsAndDraftSegmentsAndInstallsTheTemplate()
        Save("universal", "TrackingId=UA-7-1", "-1,-1,all")
        ' Role 2 and page 4 go in as a draft segment, before the mode change and the update.
        Dim page = host.Post(host.Post(host.Open(), "cmdSegmentAdd=x"), "ddlRoles=2", "ddlTabs=4", "tbxLabel=contact", "cmdUpdateSegment=x")
        page = host.Change(page, "rblTrackingMode", "async")
        ' The tracking id is sent with spaces around it. Naming cbxTrackAdminUsers without a value
        ' unchecks it.
        page = host.Post(page, "txtTrackingId= UA-9-9 ", "txtSampleRate=50", "cbxTrackAdminUsers", "tbxSegmentName=my segment", "txtDomainName=example.org", "chkAnonymize=on", "cmdUpdate=x")
        Assert.Contains("GreenSuccess: The settings have been saved.", Site.Messages(page))
        ' Traced: " UA-9-9 " is stored trimmed, the unchecked box gives "False", and "my segment"
        ' loses its space to become "mysegment".
        Assert.Equal({"UA-9-9", "async", "50", "False", "mysegment", "example.org", "True"},
                     {"TrackingId", "TrackingMode", "SampleRate", "EnableAdmin", "SegmentName", "DomainName", "Anonymize"}.Select(AddressOf Setting))
        Assert.Equal({"all", "contact"}, SavedLabels())
        ' Update copies the async template over SiteAnalytics.config, byte for byte.
        Assert.Equal(File.ReadAllText(Template("async")), File.ReadAllText(EngineFile))
    End Sub

    <Theory>
    <InlineData("abc")>
    <InlineData("")>
    Public Sub ASampleRateIsStoredOnlyWhenNumeric(rate As String)
        Save("universal", "SampleRate=25")
        host.Post(host.Open(), "txtSampleRate=" & rate, "cmdUpdate=x")
        ' The mode is still saved, which shows that Update ran even though the rate was dropped.
        Assert.Equal("universal", Setting("TrackingMode"))
        Assert.Null(Setting("SampleRate"))
    End Sub

    <Fact>
    Public Sub TheUrlModeShowsAndHidesTheUrlParameterBox()
        Save("universal", "UrlParameter=utm")
        Dim page = host.Change(host.Open(), "rblUrlMode", "1")
        Assert.Null(Site.Field(page, "txtUrlParameter"))
        ' The parameter "utm" comes back when mode 2 is chosen again, so hiding the box does not
        ' lose its value.
        Assert.Equal("utm", Site.Field(host.Change(page, "rblUrlMode", "2"), "txtUrlParameter"))
        ' This posts the mode-1 page, so the reopened screen must show mode 1.
        host.Post(page, "cmdUpdate=x")
        Assert.Equal("1", Site.Field(host.Open(), "rblUrlMode"))
    End Sub

    <Fact>
    Public Sub ChangingTheTrackingModeWarnsAndLocksTheListUntilUpdate()
        Save("universal", "TrackingId=UA-7-1")
        Dim page = host.Change(host.Open(), "rblTrackingMode", "doubleclick")
        Assert.Equal({Draft}, Site.Messages(page))
        ' The list is rendered disabled or not at all while the change is a draft, so FormFields
        ' yields nothing for it.
        Assert.Null(Site.Field(page, "rblTrackingMode"))
        page = host.Post(page, "cmdUpdate=x")
        Assert.Equal("doubleclick", Site.Field(page, "rblTrackingMode"))
        Assert.Equal("doubleclick", Setting("TrackingMode"))
    End Sub

    <Fact>
    Public Sub AddSegmentOpensTheEditorAndSavingAddsADraftRow()
        Save("universal", "TrackingId=UA-7-1", "-1,-1,all")
        Dim page = host.Post(host.Open(), "cmdSegmentAdd=x")
        ' While the editor is open, the main settings are not part of the form.
        Assert.Null(Site.Field(page, "txtTrackingId"))
        Assert.Equal("", Site.Field(page, "tbxLabel"))
        ' Cancel throws away the typed label and adds no row or message.
        page = host.Post(page, "tbxLabel=ignored", "cmdCancelSegment=x")
        Assert.Equal({"all"}, Labels(page))
        Assert.Empty(Site.Messages(page))
        page = host.Post(host.Post(page, "cmdSegmentAdd=x"), "ddlRoles=0", "ddlTabs=2", "tbxLabel=my products", "cmdUpdateSegment=x")
        ' Role 0 is "Administrators", and the label "my products" loses its space to become
        ' "myproducts".
        Assert.Equal({"Administrators", "myproducts", "Products"}, Site.Rows(page)(1).Skip(4))
        Assert.Equal({Draft}, Site.Messages(page))
        ' The new row is only a draft, so the saved file still holds just "all".
        Assert.Equal({"all"}, SavedLabels())
    End Sub

    <Fact>
    Public Sub EditFillsTheEditorAndReplacesItsRowThenTheNextAddAppends()
        Save("universal", "", "1,3,gadgets", "-1,-1,all")
        Dim page = host.Open()
        page = host.Click(page, Site.Rows(page)(0)(0))
        Assert.Equal({"gadgets", "1", "3"}, {"tbxLabel", "ddlRoles", "ddlTabs"}.Select(Function(name) Site.Field(page, name)))
        ' Saving from an edit replaces row 0 in place.
        page = host.Post(page, "tbxLabel=widgets", "cmdUpdateSegment=x")
        Assert.Equal({"widgets", "all"}, Labels(page))
        ' After an edit, Add appends at the end rather than after the edited row.
        page = host.Post(host.Post(page, "cmdSegmentAdd=x"), "tbxLabel=more", "cmdUpdateSegment=x")
        Assert.Equal({"widgets", "all", "more"}, Labels(page))
        page = host.Click(page, Site.Rows(page)(1)(0))
        ' The "all" rule shows its role as -1 in the role list.
        Assert.Equal("-1", Site.Field(page, "ddlRoles"))
        page = host.Post(host.Post(host.Post(page, "cmdCancelSegment=x"), "cmdSegmentAdd=x"), "tbxLabel=last", "cmdUpdateSegment=x")
        Assert.Equal({"widgets", "all", "more", "last"}, Labels(page))
    End Sub

    <Fact>
    Public Sub MoveUpAndDownReorderTheRows()
        Save("universal", "", "-1,-1,a", "-1,-1,b", "-1,-1,c")
        Dim page = host.Open()
        Dim rows = Site.Rows(page)
        ' The first row has no Up button and the last has no Down button.
        Assert.Equal({"", "Down", "Up", "Down", "Up", ""}, {rows(0)(1), rows(0)(2), rows(1)(1), rows(1)(2), rows(2)(1), rows(2)(2)}.Select(Function(cell) If(cell = "", "", If(cell.Contains("alt=""Up"""), "Up", "Down"))))
        ' Down on "a" swaps it with "b".
        page = host.Click(page, rows(0)(2))
        Assert.Equal({"b", "a", "c"}, Labels(page))
        page = host.Click(page, Site.Rows(page)(1)(2))
        Assert.Equal({"b", "c", "a"}, Labels(page))
        page = host.Click(page, Site.Rows(page)(2)(1))
        Assert.Equal({"b", "a", "c"}, Labels(page))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRow()
        Save("universal", "", "-1,-1,a", "-1,-1,b")
        Dim page = host.Open()
        ' Cell 3 of row 0 is the Delete button for "a".
        Assert.Equal({"b"}, Labels(host.Click(page, Site.Rows(page)(0)(3))))
    End Sub

    <Fact>
    Public Sub CancelDropsTheDraftAndGoesToTheHomePage()
        Save("universal", "", "-1,-1,a")
        Dim draft = host.Post(host.Post(host.Open(), "cmdSegmentAdd=x"), "tbxLabel=b", "cmdUpdateSegment=x")
        ' The client does not follow redirects, so the redirect to home page 1 shows up in
        ' Location.
        Assert.Equal("/Default.aspx?tabid=1", host.Post(draft, "cmdCancel=x").Location)
        ' Update is posted again from the page that still shows draft "b", yet only "a" is saved
        ' afterwards. The cancel has dropped the draft.
        host.Post(draft, "cmdUpdate=x")
        Assert.Equal({"a"}, SavedLabels())
    End Sub
End Class
