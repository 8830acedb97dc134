<%@ Page Inherits="SurveyAdmin.ResultsPage" AutoEventWireup="false" ValidateRequest="false" %>
<html>
<head><title>Results</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblSurvey" runat="server" /><br />
<asp:TextBox id="txtResults" runat="server" TextMode="MultiLine" ReadOnly="true" Rows="20" Columns="80" /><br />
<asp:Button id="btnSurvey" runat="server" Text="Surveys" />
</form>
</body>
</html>
