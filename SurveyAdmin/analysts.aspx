<%@ Page Inherits="SurveyAdmin.AnalystsPage" AutoEventWireup="false" %>
<html>
<head><title>Analysts</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblSurvey" runat="server" /><br />
Granted<br />
<asp:Label id="lblGrantedCount" runat="server">No analyst has been granted this survey.</asp:Label>
<asp:Table id="AnalystsTable" runat="server" /><br />
Not granted<br />
<asp:Label id="lblDeniedCount" runat="server">There are no other analysts.</asp:Label>
<asp:Table id="DeniedTable" runat="server" /><br />
<asp:Button id="btnCancel" runat="server" Text="Done" />
</form>
</body>
</html>
