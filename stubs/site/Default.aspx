<%@ Page Language="vb" AutoEventWireup="false" Inherits="DotNetNuke.DefaultPage" %>
<html>
<head><title>Feedback</title></head>
<body>
<form runat="server">
<div><asp:PlaceHolder id="ActionsPane" runat="server" /></div>
<asp:PlaceHolder id="ModulePane" runat="server" />
</form>
</body>
</html>
