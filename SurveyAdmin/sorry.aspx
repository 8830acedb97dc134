<%@ Page Inherits="SurveyAdmin.SorryPage" AutoEventWireup="false" %>
<html>
<head><title>Sorry</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server">Sorry, you cannot use Survey Administration.</asp:Label><br />
<asp:Label id="Label2" runat="server">Your account is not known or not allowed to sign in, or the database cannot be reached.</asp:Label><br />
<asp:Button id="btnTryAgain" runat="server" Text="Try Again" />
</form>
</body>
</html>
