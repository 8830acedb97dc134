<%@ Page Inherits="SurveyAdmin.DefaultPage" AutoEventWireup="false" %>
<html>
<head><title>Survey Administration</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="WelcomeLabel" runat="server">Welcome to Survey Administration,</asp:Label>
<asp:Label id="AliasLabel" runat="server" />
<input id="Button1" type="submit" value="Sign In" runat="server" />
</form>
</body>
</html>
