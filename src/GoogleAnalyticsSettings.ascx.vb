' Provides the module's Google Analytics settings screen, with the stored "GoogleAnalytics"
' configuration as its source. On the first load it works out which tracking script the installed
' analytics engine uses and fills the form from the stored settings. It shows an error when the
' stored tracking mode does not match that engine. Segment rules are edited as a draft held in the
' DataCache under a per-portal key. The grid commands, the segment editor and Reorder all change
' that cached collection and rebind the grid through UpdateCachedRules. Update writes the form
' settings plus the cached rules, and copies a mode-specific template over SiteAnalytics.config;
' Cancel drops the draft.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Analytics.Config
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.HttpModules.Config
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.UI.Skins

Partial Public Class GoogleAnalyticsSettings
    Inherits Entities.Modules.PortalModuleBase

#Region "Private Enums"
    ''' <summary>
    ''' Names the tracking script found in the engine's script template; Page_Load compares it
    ''' against the stored tracking mode, and missing means no engine of the add-on was found.
    ''' </summary>
    Private Enum CurrentTrackingConfig
        universal
        doubleclick
        [async]
        standard
        missing
    End Enum
#End Region
#Region "Page Members"
    ''' <summary>
    ''' Used as the segment name when no SegmentName setting is stored, and when no stored
    ''' configuration exists at all.
    ''' </summary>
    Private defaultSegmentName As String = "role"

#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Called when the stored tracking mode disagrees with the detected engine; it sets the same
    ''' switchconfig attribute that rblTrackingMode_SelectedIndexChanged sets to the chosen mode.
    ''' </summary>
    Private Sub ShowMissingConfig()
        Skin.AddModuleMessage(Me, Localization.GetString("Missing", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        cmdUpdate.Attributes.Add("switchconfig", "missing")


        ' hide what we present by default
        dshBasic.Visible = False
        pnlBasicSettings.Visible = False
        dshMoreSettings.Visible = False
        pnlMoreSettings.Visible = False
        dshSegments.Visible = False
        pnlAdvancedSettings.Visible = False
    End Sub

#End Region
#Region "Event Handlers"
    ''' <summary>
    ''' Fills the form only on the first request; on postbacks the controls keep their values
    ''' through view state, so nothing here runs again.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) _
    Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then
                Dim engineConfig As AnalyticsEngineConfiguration = AnalyticsEngineConfiguration.GetConfig
                Dim trackingConfig As CurrentTrackingConfig = CurrentTrackingConfig.missing
                Dim engine As AnalyticsEngine
                If engineConfig IsNot Nothing Then
                    If engineConfig.AnalyticsEngines.Count > 0 Then
                        ' Every engine overwrites trackingConfig, so the last engine in the list
                        ' decides the result. A later engine that does not belong to the add-on
                        ' resets the result to missing.
                        For Each engine In engineConfig.AnalyticsEngines
                            ' The template checks run in a fixed order and are case-sensitive: a
                            ' template containing "analytics.js" is universal even if it also
                            ' contains "_gaq", and a template with none of the three markers
                            ' counts as standard.
                            If engine.EngineType.Contains("IxmeRa.Analytics") Then
                                If engine.ScriptTemplate.Contains("analytics.js") Then
                                    trackingConfig = CurrentTrackingConfig.universal
                                ElseIf engine.ScriptTemplate.Contains("dc.js") Then
                                    trackingConfig = CurrentTrackingConfig.doubleclick
                                ElseIf engine.ScriptTemplate.Contains("_gaq") Then
                                    trackingConfig = CurrentTrackingConfig.async
                                Else
                                    trackingConfig = CurrentTrackingConfig.standard
                                End If
                            Else
                                trackingConfig = CurrentTrackingConfig.missing
                            End If
                        Next
                    End If
                End If

                Dim config As AnalyticsConfiguration

                ' Settings are read under the name "GoogleAnalytics"; cmdUpdate_Click and
                ' GetCachedRules use the same name, so all three refer to the same stored record.
                config = AnalyticsConfiguration.GetConfig("GoogleAnalytics")

                ' Every value starts empty (the segment name starts as the default), so a setting
                ' missing from the store falls through to the defaults chosen further down.
                Dim strTrackingId As String = String.Empty
                Dim strUrlParameter As String = String.Empty
                Dim strEnableHost As String = String.Empty
                Dim strEnableAdmin As String = String.Empty
                Dim strSegmentName As String = defaultSegmentName
                Dim strTrackingMode As String = String.Empty
                Dim strDisabledNetworks As String = String.Empty
                Dim strSampleRate As String = String.Empty
                Dim strForceSsl As String = String.Empty
                Dim strDomainName As String = String.Empty
                Dim strAnonymize As String = String.Empty

                If config IsNot Nothing Then

                    For Each configSetting As AnalyticsSetting In config.Settings
                        ' Names are lowercased before matching, so "TrackingId" as written by
                        ' cmdUpdate_Click matches "trackingid". If a name appears twice, the later
                        ' value wins.
                        Select Case configSetting.SettingName.ToLower()
                            Case "trackingid"
                                strTrackingId = configSetting.SettingValue
                            Case "urlparameter"
                                strUrlParameter = configSetting.SettingValue
                            Case "enablehost"
                                strEnableHost = configSetting.SettingValue
                            Case "enableadmin"
                                strEnableAdmin = configSetting.SettingValue
                            Case "segmentname"
                                strSegmentName = configSetting.SettingValue
                            Case "trackingmode"
                                strTrackingMode = configSetting.SettingValue
                            Case "disablednetworks"
                                strDisabledNetworks = configSetting.SettingValue
                            Case "samplerate"
                                strSampleRate = configSetting.SettingValue
                            Case "forcessl"
                                strForceSsl = configSetting.SettingValue
                            Case "domainname"
                                strDomainName = configSetting.SettingValue
                            Case "anonymize"
                                strAnonymize = configSetting.SettingValue
                        End Select
                    Next

                    txtTrackingId.Text = strTrackingId
                    txtUrlParameter.Text = strUrlParameter

                    ' advanced pattern
                    If strUrlParameter.Length = 0 Then
                        pnlAdvUrl.Visible = False
                        ' Value "1" is basic mode and "2" is advanced mode, the same values
                        ' rblUrlMode_SelectedIndexChanged and cmdUpdate_Click test.
                        rblUrlMode.Items.FindByValue("1").Selected = True
                    Else
                        pnlAdvUrl.Visible = True
                        rblUrlMode.Items.FindByValue("2").Selected = True
                    End If


                    ' Admin tracking defaults to on and host tracking to off when unset.
                    ' Boolean.Parse reads the "True"/"False" text that cmdUpdate_Click stores; any
                    ' other text throws and is handled by the Catch below.
                    If strEnableAdmin.Length = 0 Then
                        cbxTrackAdminUsers.Checked = True
                    Else
                        cbxTrackAdminUsers.Checked = Boolean.Parse(strEnableAdmin)
                    End If


                    If strEnableHost.Length = 0 Then
                        cbxTrackSuperUsers.Checked = False
                    Else
                        cbxTrackSuperUsers.Checked = Boolean.Parse(strEnableHost)
                    End If

                    If strDisabledNetworks.Length = 0 Then
                        txtDisableIPs.Text = String.Empty
                    Else
                        txtDisableIPs.Text = strDisabledNetworks
                    End If

                    If String.IsNullOrEmpty(strSampleRate) = True Then
                        txtSampleRate.Text = String.Empty
                    Else
                        txtSampleRate.Text = strSampleRate
                    End If

                    If String.IsNullOrEmpty(strForceSsl) = True Then
                        cbxForceSsl.Checked = False
                    Else
                        cbxForceSsl.Checked = Boolean.Parse(strForceSsl)
                    End If

                    txtDomainName.Text = strDomainName

                    ' When Anonymize is unset, the checkbox keeps whatever state the markup gives
                    ' it.
                    If String.IsNullOrEmpty(strAnonymize) = False Then
                        chkAnonymize.Checked = Boolean.Parse(strAnonymize)
                    End If


                    ' Drops any draft left from an earlier visit, so the rule list shown is the
                    ' stored one; the next GetCachedRules call reloads it into the cache.
                    ClearCachedRules()

                    ' The grid binds straight to the stored rules here. Row indexes still line up
                    ' with the cache because GetCachedRules fills the cache from the same stored
                    ' rules.
                    grd.DataSource = config.Rules
                    grd.DataBind()

                    If config.Rules.Count = 0 Then
                        grd.Visible = False
                    End If

                    tbxSegmentName.Text = strSegmentName

                    ' With no stored mode, the first list item is taken. Otherwise the stored mode
                    ' must match the detected engine. For example, a stored "async" with a
                    ' template containing "analytics.js" gives universal, not async, so
                    ' ShowMissingConfig runs. A mode value the list lacks makes FindByValue return
                    ' Nothing, and the resulting exception reaches the Catch.
                    rblTrackingMode.ClearSelection()
                    If strTrackingMode.Length = 0 Then
                        rblTrackingMode.Items(0).Selected = True
                    Else
                        rblTrackingMode.Items.FindByValue(strTrackingMode).Selected = True

                        If strTrackingMode = "default" Then
                            If trackingConfig <> CurrentTrackingConfig.standard Then
                                ShowMissingConfig()
                            End If
                        ElseIf strTrackingMode = "async" Then
                            If trackingConfig <> CurrentTrackingConfig.async Then
                                ShowMissingConfig()
                            End If
                        ElseIf strTrackingMode = "doubleclick" Then
                            If trackingConfig <> CurrentTrackingConfig.doubleclick Then
                                ShowMissingConfig()
                            End If
                        ElseIf strTrackingMode = "universal" Then
                            If trackingConfig <> CurrentTrackingConfig.universal Then
                                ShowMissingConfig()
                            End If
                        Else
                            ShowMissingConfig()
                        End If
                    End If

                    ' Starts with the settings panel shown and the segment editor hidden;
                    ' ToggleVisibleMode then swaps these two.
                    pnlSegmentCreation.Visible = False
                    pnlSettings.Visible = True
                Else
                    ' With no stored configuration, defaults are set: basic URL mode, collapsed
                    ' segments section, default segment name and admin tracking on.
                    rblUrlMode.ClearSelection()
                    rblUrlMode.Items(0).Selected = True

                    pnlAdvUrl.Visible = False

                    dshSegments.IsExpanded = False

                    tbxSegmentName.Text = defaultSegmentName
                    pnlSegmentCreation.Visible = False

                    cbxTrackAdminUsers.Checked = True

                    ' Drafts left from an abandoned visit are dropped here as well.
                    ClearCachedRules()
                End If

                Dim arrTabs As List(Of TabInfo)

                ' The "-1" entries inserted into both lists stand for every page and every role,
                ' the same value grd_ItemDataBound displays as "<All Pages>" and "<All Roles>".
                arrTabs = TabController.GetPortalTabs(PortalId, Null.NullInteger, False, True)

                ddlTabs.DataTextField = "IndentedTabName"
                ddlTabs.DataValueField = "TabId"
                ddlTabs.DataSource = arrTabs
                ddlTabs.DataBind()
                ddlTabs.Items.Insert(0, New ListItem("<All Pages>", "-1"))

                ddlRoles.DataValueField = "RoleID"
                ddlRoles.DataTextField = "RoleName"

                ddlRoles.DataSource = (New RoleController).GetPortalRoles(PortalId)
                ddlRoles.DataBind()
                ddlRoles.Items.Insert(0, New ListItem("<All Roles>", "-1"))
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the configuration from scratch on every save, so a setting that is not added here,
    ''' such as an empty domain name or a non-numeric sample rate, is absent from the saved record.
    ''' The next load then shows its default.
    ''' </summary>
    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        Try
            Dim config As New AnalyticsConfiguration()
            Dim setting As New AnalyticsSetting()

            config.Settings = New AnalyticsSettingCollection
            ' A new AnalyticsSetting instance is created for each entry so that each Add receives
            ' its own object.
            setting.SettingName = "TrackingId"
            setting.SettingValue = txtTrackingId.Text.Trim()
            config.Settings.Add(setting)

            setting = New AnalyticsSetting()
            setting.SettingName = "UrlParameter"
            ' Basic URL mode stores no parameter, so the next load opens in basic mode again.
            setting.SettingValue = If(rblUrlMode.SelectedValue = "2", txtUrlParameter.Text, String.Empty)
            config.Settings.Add(setting)

            setting = New AnalyticsSetting()
            setting.SettingName = "EnableHost"
            setting.SettingValue = cbxTrackSuperUsers.Checked.ToString()
            config.Settings.Add(setting)

            setting = New AnalyticsSetting()
            setting.SettingName = "EnableAdmin"
            setting.SettingValue = cbxTrackAdminUsers.Checked.ToString()
            config.Settings.Add(setting)

            setting = New AnalyticsSetting()
            setting.SettingName = "SegmentName"
            ' Spaces are stripped, so "site role" is stored as "siterole".
            setting.SettingValue = tbxSegmentName.Text.Replace(" ", String.Empty)
            config.Settings.Add(setting)

            setting = New AnalyticsSetting()
            setting.SettingName = "TrackingMode"
            setting.SettingValue = rblTrackingMode.SelectedValue
            config.Settings.Add(setting)

            setting = New AnalyticsSetting()
            setting.SettingName = "DisabledNetworks"
            setting.SettingValue = txtDisableIPs.Text
            config.Settings.Add(setting)

            ' The sample rate is written only when IsNumeric accepts it, so "abc" is dropped and
            ' the field loads empty next time.
            If String.IsNullOrEmpty(txtSampleRate.Text) = False Then
                If IsNumeric(txtSampleRate.Text) Then
                    setting = New AnalyticsSetting()
                    setting.SettingName = "SampleRate"
                    setting.SettingValue = txtSampleRate.Text
                    config.Settings.Add(setting)
                End If
            End If

            ' The domain name is written only when entered.
            If String.IsNullOrEmpty(txtDomainName.Text) = False Then
                setting = New AnalyticsSetting()
                setting.SettingName = "DomainName"
                setting.SettingValue = txtDomainName.Text
                config.Settings.Add(setting)
            End If

            setting = New AnalyticsSetting()
            setting.SettingName = "Anonymize"
            ' The Boolean converts implicitly to the text "True" or "False", which is the form
            ' Page_Load passes to Boolean.Parse.
            setting.SettingValue = chkAnonymize.Checked
            config.Settings.Add(setting)

            setting = New AnalyticsSetting()
            setting.SettingName = "ForceSSL"
            setting.SettingValue = cbxForceSsl.Checked
            config.Settings.Add(setting)

            ' Overwrites SiteAnalytics.config in the application root with the template kept
            ' beside this control for the chosen mode. The next load's engine check then finds the
            ' matching script. A mode outside these four copies nothing.
            Select Case rblTrackingMode.SelectedValue.ToLower()
                Case "default"
                    FileSystemUtils.CopyFile(Me.MapPath(ControlPath + "SiteAnalytics.default.config"), System.IO.Path.Combine(Globals.ApplicationMapPath, "SiteAnalytics.config"))
                Case "async"
                    FileSystemUtils.CopyFile(Me.MapPath(ControlPath + "SiteAnalytics.async.config"), System.IO.Path.Combine(Globals.ApplicationMapPath, "SiteAnalytics.config"))
                Case "doubleclick"
                    FileSystemUtils.CopyFile(Me.MapPath(ControlPath + "SiteAnalytics.doubleclick.config"), System.IO.Path.Combine(Globals.ApplicationMapPath, "SiteAnalytics.config"))
                Case "universal"
                    FileSystemUtils.CopyFile(Me.MapPath(ControlPath + "SiteAnalytics.universal.config"), System.IO.Path.Combine(Globals.ApplicationMapPath, "SiteAnalytics.config"))
            End Select

            rblUrlMode.Enabled = True

            ' persist rule definitions
            If config.Rules Is Nothing Then
                config.Rules = New AnalyticsRuleCollection
            End If

            ' Rules come from the cached draft. When nothing was edited, GetCachedRules loads the
            ' stored rules, so they are written back unchanged.
            For Each rule As AnalyticsRule In GetCachedRules()
                config.Rules.Add(rule)
            Next

            AnalyticsConfiguration.SaveConfig("GoogleAnalytics", config)

            Skin.AddModuleMessage(Me, Localization.GetString("Updated", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.GreenSuccess)
            ' Re-enables the mode list, which rblTrackingMode_SelectedIndexChanged disables after
            ' each change.
            rblTrackingMode.Enabled = True
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every command works on the cached draft by row index. This relies on the grid being bound,
    ''' in order, to that same collection.
    ''' </summary>
    Private Sub grd_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles grd.ItemCommand
        Dim rule As AnalyticsRule
        Dim rules As AnalyticsRuleCollection

        Select Case e.CommandName

            Case "Edit"
                ' Loads the rule into the segment editor. The row index is kept in an attribute of
                ' cmdUpdateSegment, so that cmdUpdateSegment_Click replaces this rule instead of
                ' appending a new one.
                rule = GetCachedRules.Item(e.Item.ItemIndex)
                If rule IsNot Nothing Then

                    ' With the selection cleared, a null role (-1) shows the leading "<All Roles>" item.
                    ddlRoles.ClearSelection()
                    If Not Null.IsNull(rule.RoleId) Then
                        If ddlRoles.Items.FindByValue(rule.RoleId) IsNot Nothing Then
                            ddlRoles.Items.FindByValue(rule.RoleId).Selected = True
                        End If
                    End If


                    ' If the rule's page is no longer in the list, the dropdown keeps its previous
                    ' selection.
                    If ddlTabs.Items.FindByValue(rule.TabId) IsNot Nothing Then
                        ddlTabs.ClearSelection()
                        ddlTabs.Items.FindByValue(rule.TabId).Selected = True
                    End If

                    tbxLabel.Text = rule.Label

                    ' The attribute lives in the button's view state, so it survives until the
                    ' editor's save or cancel removes it.
                    cmdUpdateSegment.Attributes.Item("index") = e.Item.ItemIndex

                    ToggleVisibleMode()

                End If

            ' Moves and deletes change only the draft, so the draft warning is shown each time.
            Case "MoveUp"
                Reorder(e.Item.ItemIndex, -1)
                ShowWarningMessage()

            Case "MoveDown"
                Reorder(e.Item.ItemIndex, 1)
                ShowWarningMessage()
            Case "Delete"
                rules = GetCachedRules()
                rules.RemoveAt(e.Item.ItemIndex)
                UpdateCachedRules(rules)
                ShowWarningMessage()
        End Select
    End Sub
    ''' <summary>
    ''' Moves a cached rule up or down in the list by the given offset.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="offset"></param>
    ''' <remarks></remarks>
    Private Sub Reorder(index As Integer, offset As Integer)
        ' Example with rules A,B,C: index 2 and offset -1 give newIndex 1. After removing C, the
        ' list is A,B; the loop adds C when it reaches position 1, so the result is A,C,B. Index 1
        ' and offset 1 give newIndex 2, which the loop never reaches over A,C, so the check below
        ' appends B and the result is A,C,B. grd_ItemDataBound hides the buttons that would move
        ' past either end.
        Dim all As AnalyticsRuleCollection = GetCachedRules()
        Dim movedRule As AnalyticsRule = all.Item(index)
        Dim newIndex As Integer = index + offset
        Dim position As Integer
        Dim temp As New AnalyticsRuleCollection ' stores items temporarily as they're removed

        all.RemoveAt(index)
        position = 0
        For Each rule As AnalyticsRule In all
            If position = newIndex Then
                ' reinsert the record
                temp.Add(movedRule)
            End If

            temp.Add(rule)

            position += 1
        Next

        ' simply add this to the list in the last place
        ' because the for each loop wouldn't detect anything
        ' after the last iteration of the containing loop
        If newIndex = temp.Count Then
            temp.Add(movedRule)
        End If

        UpdateCachedRules(temp)
    End Sub
    ''' <summary>
    ''' Switching only changes the visibility of the parameter panel; cmdUpdate_Click discards the
    ''' parameter text unless value "2" is selected.
    ''' </summary>
    Private Sub rblUrlMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rblUrlMode.SelectedIndexChanged
        Select Case rblUrlMode.SelectedValue

            Case "1" ' basic
                pnlAdvUrl.Visible = False
            Case "2" ' advanced
                pnlAdvUrl.Visible = True
        End Select
    End Sub
    ''' <summary>
    ''' Assumes exactly one of the two panels is visible; each call swaps which one it is.
    ''' </summary>
    Private Sub ToggleVisibleMode()
        pnlSettings.Visible = Not pnlSettings.Visible
        pnlSegmentCreation.Visible = Not pnlSegmentCreation.Visible
    End Sub
    ''' <summary>
    ''' Rule edits live only in the cache until Update saves them, and this yellow message says so.
    ''' </summary>
    Private Sub ShowWarningMessage()
        Skin.AddModuleMessage(Me, Localization.GetString("Draft", LocalResourceFile), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.YellowWarning)
    End Sub
    ''' <summary>
    ''' Clears only the label; the role and page dropdowns keep their last selection. With no index
    ''' attribute set, saving the editor appends a new rule.
    ''' </summary>
    Private Sub cmdSegmentAdd_Click(sender As Object, e As EventArgs) Handles cmdSegmentAdd.Click
        tbxLabel.Text = String.Empty
        ToggleVisibleMode()
    End Sub
    ''' <summary>
    ''' Discards the draft, then redirects to the portal home page; passing True ends the current
    ''' response.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ClearCachedRules()

        Response.Redirect(Globals.NavigateURL(PortalSettings.HomeTabId), True)
    End Sub
    ''' <summary>
    ''' Removing the index attribute makes a later add append rather than overwrite the rule that
    ''' was being edited.
    ''' </summary>
    Private Sub cmdCancelSegment_Click(sender As Object, e As EventArgs) Handles cmdCancelSegment.Click
        cmdUpdateSegment.Attributes.Remove("index")
        ToggleVisibleMode()
    End Sub
    Private Sub cmdUpdateSegment_Click(sender As Object, e As EventArgs) Handles cmdUpdateSegment.Click
        ' Label spaces are stripped as for the segment name. The role and page ids come from the
        ' dropdown values, so -1 means all roles or all pages.
        Dim new_rule As New AnalyticsRule
        new_rule.Label = tbxLabel.Text.Replace(" ", String.Empty)
        new_rule.RoleId = Integer.Parse(ddlRoles.SelectedValue)
        new_rule.TabId = Integer.Parse(ddlTabs.SelectedValue)

        Dim rules As AnalyticsRuleCollection = GetCachedRules()

        ' Without an index the rule is appended; with one, it replaces the rule at that position.
        ' The attribute is then removed so the next add appends.
        If cmdUpdateSegment.Attributes.Item("index") Is Nothing Then
            rules.Add(new_rule)
        Else
            rules.Item(CInt(cmdUpdateSegment.Attributes.Item("index"))) = new_rule
            cmdUpdateSegment.Attributes.Remove("index")
        End If

        UpdateCachedRules(rules)

        ToggleVisibleMode()

        ShowWarningMessage()
    End Sub
    ''' <summary>
    ''' The key depends only on the portal, so every editor of the same portal shares one draft. The
    ''' grid is rebound and hidden when the draft becomes empty.
    ''' </summary>
    Private Sub UpdateCachedRules(arrRules As AnalyticsRuleCollection)
        Dim key As String = "ohStatsRules:" & PortalId


        DataCache.RemoveCache(key)
        DataCache.SetCache(key, arrRules)

        grd.DataSource = arrRules
        grd.DataBind()

        If arrRules.Count = 0 Then
            grd.Visible = False
        Else
            grd.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Loads the rules lazily: on a cache miss it stores the saved rules, or an empty collection
    ''' when no configuration exists, and then returns the cached collection.
    ''' </summary>
    Private Function GetCachedRules() As AnalyticsRuleCollection
        Dim key As String = "ohStatsRules:" & PortalId

        If DataCache.GetCache(Of AnalyticsRuleCollection)(key) Is Nothing Then
            Dim config As AnalyticsConfiguration

            config = AnalyticsConfiguration.GetConfig("GoogleAnalytics")

            If config Is Nothing Then
                config = New AnalyticsConfiguration
                config.Rules = New AnalyticsRuleCollection
            End If

            DataCache.SetCache(key, config.Rules)
        End If

        Return DataCache.GetCache(Of AnalyticsRuleCollection)(key)
    End Function
    ''' <summary>
    ''' Also unbinds the grid; callers that need rows must bind again afterwards, as Page_Load does.
    ''' </summary>
    Private Sub ClearCachedRules()
        Dim key As String = "ohStatsRules:" & PortalId

        DataCache.RemoveCache(key)

        grd.DataSource = Nothing
        grd.DataBind()
    End Sub
    ''' <summary>
    ''' Replaces role and page ids with names in cells 4 and 6. Columns 1 and 2 are expected to hold
    ''' the move-up and move-down image buttons; if they do not, the button handling is skipped.
    ''' </summary>
    Private Sub grd_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles grd.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim first_control As Control = e.Item.Controls(1).Controls(0)
            Dim second_control As Control = e.Item.Controls(2).Controls(0)

            If e.Item.DataItem IsNot Nothing Then
                Dim rule As AnalyticsRule = CType(e.Item.DataItem, AnalyticsRule)

                If rule.RoleId = -1 Then
                    e.Item.Cells(4).Text = "&lt;All Roles&gt;"
                Else
                    e.Item.Cells(4).Text = Globals.GetRoleName(rule.RoleId)
                End If

                If rule.TabId = -1 Then
                    e.Item.Cells(6).Text = "&lt;All Pages&gt;"
                Else
                    ' If the page cannot be found, the cell keeps the text it was bound with.
                    Dim objTabs As New DotNetNuke.Entities.Tabs.TabController()
                    Dim objTab As DotNetNuke.Entities.Tabs.TabInfo

                    objTab = objTabs.GetTab(rule.TabId, PortalId, False)

                    If objTab IsNot Nothing Then
                        e.Item.Cells(6).Text = objTab.TabName
                    End If
                End If
            End If

            If TypeOf first_control Is ImageButton And TypeOf second_control Is ImageButton Then
                Dim moveUp, moveDown As ImageButton


                moveUp = CType(first_control, ImageButton)
                moveDown = CType(second_control, ImageButton)

                ' With three rules, row 0 hides move-up, row 2 hides move-down and row 1 keeps
                ' both; a single rule hides both buttons.
                If e.Item.ItemIndex = 0 Then
                    If GetCachedRules.Count = 1 Then
                        moveUp.Visible = False
                        moveDown.Visible = False
                    Else
                        moveUp.Visible = False
                    End If
                ElseIf e.Item.ItemIndex = GetCachedRules.Count - 1 Then
                    moveDown.Visible = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks cmdUpdate with the chosen mode and disables the list, allowing one mode change per
    ''' save; cmdUpdate_Click turns the list back on.
    ''' </summary>
    Private Sub rblTrackingMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rblTrackingMode.SelectedIndexChanged

        ShowWarningMessage()
        Select Case rblTrackingMode.SelectedValue
            Case "default"
                cmdUpdate.Attributes.Add("switchconfig", "default")
            Case "async"
                cmdUpdate.Attributes.Add("switchconfig", "async")
            Case "universal"
                cmdUpdate.Attributes.Add("switchconfig", "universal")
            Case "doubleclick"
                cmdUpdate.Attributes.Add("switchconfig", "doubleclick")
        End Select
        rblTrackingMode.Enabled = False

    End Sub
#End Region
End Class
