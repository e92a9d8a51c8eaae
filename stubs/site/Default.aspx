<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.DefaultPage" %>
<%-- Stands in for DotNetNuke's (DNN) page: a message pane and the pane that holds the module control. --%>
<!DOCTYPE html>
<html>
<head><title>Google Analytics Settings</title></head>
<body>
    <form runat="server">
        <asp:PlaceHolder ID="MessagePane" runat="server" EnableViewState="false" />
        <asp:PlaceHolder ID="ContentPane" runat="server" />
    </form>
</body>
</html>
