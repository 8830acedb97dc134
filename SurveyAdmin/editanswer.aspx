<%@ Page Inherits="SurveyAdmin.EditAnswerPage" AutoEventWireup="false" %>
<html>
<head><title>Answer</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblQuestion" runat="server" /><br />
<asp:Label id="lblAnswer" runat="server">Answer</asp:Label>
<asp:TextBox id="txtAnswer" runat="server" /><br />
<asp:Label id="lblShortAnswer" runat="server">Please type the answer.</asp:Label>
<asp:Label id="lblLongAnswer" runat="server">The answer is too long: at most 100 characters.</asp:Label>
<asp:Label id="lblDuplicate" runat="server">The question has this answer already.</asp:Label><br />
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
</form>
</body>
</html>
