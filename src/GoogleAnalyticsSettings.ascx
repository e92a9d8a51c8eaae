<%@ Control Language="C#" AutoEventWireup="false" Inherits="IxmeRa.Modules.Analytics.GoogleAnalyticsSettings" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="~/controls/LabelControl.ascx" %>
<%@ Register TagPrefix="dnn" TagName="SectionHead" Src="~/controls/SectionHeadControl.ascx" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.WebControls" Assembly="DotNetNuke" %>
<asp:Panel ID="pnlSettings" runat="server">
    <dnn:SectionHead ID="dshBasic" runat="server" Text="<%$ Resources:dshBasic %>" />
    <div id="pnlBasicSettings" runat="server">
        <p><dnn:Label ID="lblTrackingId" runat="server" Text="<%$ Resources:lblTrackingId %>" />
            <asp:TextBox ID="txtTrackingId" runat="server" /></p>
        <p><dnn:Label ID="lblUrlMode" runat="server" Text="<%$ Resources:lblUrlMode %>" />
            <asp:RadioButtonList ID="rblUrlMode" runat="server" AutoPostBack="true">
                <asp:ListItem Value="1" Text="<%$ Resources:UrlModeBasic %>" />
                <asp:ListItem Value="2" Text="<%$ Resources:UrlModeAdvanced %>" />
            </asp:RadioButtonList></p>
        <asp:Panel ID="pnlAdvUrl" runat="server">
            <p><dnn:Label ID="lblUrlParameter" runat="server" Text="<%$ Resources:lblUrlParameter %>" />
                <asp:TextBox ID="txtUrlParameter" runat="server" /></p>
        </asp:Panel>
        <p><dnn:Label ID="lblTrackingMode" runat="server" Text="<%$ Resources:lblTrackingMode %>" />
            <asp:RadioButtonList ID="rblTrackingMode" runat="server" AutoPostBack="true">
                <asp:ListItem Value="default" Text="Standard (ga.js)" />
                <asp:ListItem Value="async" Text="Asynchronous (ga.js)" />
                <asp:ListItem Value="doubleclick" Text="DoubleClick (dc.js)" />
                <asp:ListItem Value="universal" Text="Universal (analytics.js)" />
            </asp:RadioButtonList></p>
        <p><dnn:Label ID="lblDisableTracking" runat="server" Text="<%$ Resources:lblDisableTracking %>" />
            <asp:CheckBox ID="cbxTrackAdminUsers" runat="server" Text="<%$ Resources:cbxTrackAdminUsers %>" />
            <asp:CheckBox ID="cbxTrackSuperUsers" runat="server" Text="<%$ Resources:cbxTrackSuperUsers %>" /></p>
        <p><dnn:Label ID="lblDisableIPs" runat="server" Text="<%$ Resources:lblDisableIPs %>" />
            <asp:TextBox ID="txtDisableIPs" runat="server" TextMode="MultiLine" /></p>
    </div>
    <dnn:SectionHead ID="dshMoreSettings" runat="server" Text="<%$ Resources:dshMoreSettings %>" />
    <div id="pnlMoreSettings" runat="server">
        <p><dnn:Label ID="lblSampleRate" runat="server" Text="<%$ Resources:lblSampleRate %>" />
            <asp:TextBox ID="txtSampleRate" runat="server" /></p>
        <p><dnn:Label ID="lblDomainName" runat="server" Text="<%$ Resources:lblDomainName %>" />
            <asp:TextBox ID="txtDomainName" runat="server" /></p>
        <p><dnn:Label ID="lblAnonymize" runat="server" Text="<%$ Resources:lblAnonymize %>" />
            <asp:CheckBox ID="chkAnonymize" runat="server" /></p>
        <p><dnn:Label ID="lblForceSsl" runat="server" Text="<%$ Resources:lblForceSsl %>" />
            <asp:CheckBox ID="cbxForceSsl" runat="server" /></p>
    </div>
    <dnn:SectionHead ID="dshSegments" runat="server" Text="<%$ Resources:dshSegments %>" />
    <div id="pnlAdvancedSettings" runat="server">
        <p><dnn:Label ID="lblSegmentName" runat="server" Text="<%$ Resources:lblSegmentName %>" />
            <asp:TextBox ID="tbxSegmentName" runat="server" /></p>
        <asp:DataGrid ID="grd" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:ButtonColumn CommandName="Edit" ButtonType="PushButton" Text="Edit" />
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton runat="server" CommandName="MoveUp" ImageUrl="~/images/up.gif" AlternateText="Up" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton runat="server" CommandName="MoveDown" ImageUrl="~/images/dn.gif" AlternateText="Down" /></ItemTemplate></asp:TemplateColumn>
                <asp:ButtonColumn CommandName="Delete" ButtonType="PushButton" Text="Delete" />
                <asp:TemplateColumn HeaderText="Role" />
                <asp:BoundColumn DataField="Label" HeaderText="Label" />
                <asp:TemplateColumn HeaderText="Page" />
            </Columns>
        </asp:DataGrid>
        <dnn:CommandButton ID="cmdSegmentAdd" runat="server" Text="<%$ Resources:cmdSegmentAdd %>" />
    </div>
    <p><dnn:CommandButton ID="cmdUpdate" runat="server" Text="<%$ Resources:cmdUpdate %>" />
        <dnn:CommandButton ID="cmdCancel" runat="server" Text="<%$ Resources:cmdCancel %>" /></p>
</asp:Panel>
<asp:Panel ID="pnlSegmentCreation" runat="server" Visible="false">
    <p>Role <asp:DropDownList ID="ddlRoles" runat="server" /></p>
    <p>Page <asp:DropDownList ID="ddlTabs" runat="server" /></p>
    <p>Label <asp:TextBox ID="tbxLabel" runat="server" /></p>
    <p><dnn:CommandButton ID="cmdUpdateSegment" runat="server" Text="<%$ Resources:cmdUpdateSegment %>" />
        <dnn:CommandButton ID="cmdCancelSegment" runat="server" Text="<%$ Resources:cmdCancelSegment %>" /></p>
</asp:Panel>
