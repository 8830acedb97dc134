<%@ Page Inherits="SurveyAdmin.AnswersPage" AutoEventWireup="false" %>
<html>
<head><title>Answers</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblQuestion" runat="server" /><br />
<asp:Button id="btnNewAnswer" runat="server" Text="New Answer" />
<asp:Button id="btnSave" runat="server" Text="Done" /><br />
<asp:Label id="lblAnswerCount" runat="server">This question has no answers.</asp:Label>
<asp:Table id="AnswersTable" runat="server" />
</form>
</body>
</html>
