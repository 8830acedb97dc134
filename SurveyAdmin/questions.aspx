<%@ Page Inherits="SurveyAdmin.QuestionsPage" AutoEventWireup="false" %>
<html>
<head><title>Questions</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblSurvey" runat="server" /><br />
<asp:Button id="btnQuestion" runat="server" Text="New Question" />
<asp:Button id="btnAnalysts" runat="server" Text="Analysts" />
<asp:Button id="btnGetSurveyCode" runat="server" Text="Get Survey Code" />
<asp:Button id="btnSurvey" runat="server" Text="Surveys" /><br />
<asp:Label id="lblQuestionCount" runat="server">This survey has no questions.</asp:Label>
<asp:Table id="QuestionTable" runat="server" />
</form>
</body>
</html>
