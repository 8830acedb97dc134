<%@ Page Inherits="SurveyAdmin.GetSurveyCodePage" AutoEventWireup="false" %>
<html>
<head><title>Survey Code</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblSurvey" runat="server" /><br />
<asp:Label id="lblSurveyCode" runat="server">Survey code</asp:Label>
<asp:TextBox id="txtSurveyCode" runat="server" ReadOnly="true" Columns="40" /><br />
<asp:Button id="btnQuestions" runat="server" Text="Questions" />
</form>
</body>
</html>
