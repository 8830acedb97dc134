<%@ Page Inherits="SurveyAdmin.ExitPage" AutoEventWireup="false" %>
<html>
<head><title>Signed Out</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server">You have signed out of Survey Administration.</asp:Label><br />
<asp:Label id="Label2" runat="server">To sign in again, click Sign In.</asp:Label><br />
<asp:Button id="btnLogin" runat="server" Text="Sign In" />
</form>
</body>
</html>
