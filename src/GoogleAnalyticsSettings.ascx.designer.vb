Option Strict On
Option Explicit On


Partial Public Class GoogleAnalyticsSettings

    '''<summary>
    '''pnlSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSettings As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlBasicSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlBasicSettings As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblTrackingId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTrackingId As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtTrackingId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTrackingId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblUrlMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUrlMode As Global.System.Web.UI.UserControl

    '''<summary>
    '''rblUrlMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblUrlMode As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''pnlAdvUrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAdvUrl As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblUrlParameter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUrlParameter As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtUrlParameter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtUrlParameter As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTrackingMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTrackingMode As Global.System.Web.UI.UserControl

    '''<summary>
    '''rblTrackingMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblTrackingMode As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''lblDisableTracking control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisableTracking As Global.System.Web.UI.UserControl

    '''<summary>
    '''cbxTrackAdminUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbxTrackAdminUsers As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbxTrackSuperUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbxTrackSuperUsers As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblDisableIPs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisableIPs As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtDisableIPs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDisableIPs As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''dshMoreSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dshMoreSettings As Global.System.Web.UI.UserControl

    '''<summary>
    '''pnlMoreSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlMoreSettings As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblSampleRate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSampleRate As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtSampleRate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSampleRate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblDomainName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDomainName As Global.System.Web.UI.UserControl

    '''<summary>
    '''txtDomainName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDomainName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblAnonymize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAnonymize As Global.System.Web.UI.UserControl

    '''<summary>
    '''chkAnonymize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAnonymize As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblForceSsl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblForceSsl As Global.System.Web.UI.UserControl

    '''<summary>
    '''cbxForceSsl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbxForceSsl As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''pnlAdvancedSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAdvancedSettings As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblSegmentName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSegmentName As Global.System.Web.UI.UserControl

    '''<summary>
    '''tbxSegmentName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbxSegmentName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''grd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grd As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''cmdSegmentAdd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSegmentAdd As Global.DotNetNuke.UI.WebControls.CommandButton

    '''<summary>
    '''cmdUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdUpdate As Global.DotNetNuke.UI.WebControls.CommandButton

    '''<summary>
    '''cmdCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCancel As Global.DotNetNuke.UI.WebControls.CommandButton

    '''<summary>
    '''pnlSegmentCreation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSegmentCreation As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ddlRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlRoles As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlTabs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlTabs As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''tbxLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbxLabel As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdUpdateSegment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdUpdateSegment As Global.DotNetNuke.UI.WebControls.CommandButton

    '''<summary>
    '''cmdCancelSegment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCancelSegment As Global.DotNetNuke.UI.WebControls.CommandButton

    '''<summary>
    '''dshSegments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dshSegments As Global.DotNetNuke.UI.UserControls.SectionHeadControl

    '''<summary>
    '''dshBasic control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dshBasic As Global.DotNetNuke.UI.UserControls.SectionHeadControl
End Class
