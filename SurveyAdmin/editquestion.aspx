<%@ Page Inherits="SurveyAdmin.EditQuestionPage" AutoEventWireup="false" %>
<html>
<head><title>Question</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblSurvey" runat="server" /><br />
<asp:Label id="lblInstructions" runat="server" /><br />
<asp:Label id="lblQuestion" runat="server">Question</asp:Label>
<asp:TextBox id="txtQuestion" runat="server" /><br />
<asp:Label id="lblShortQuestion" runat="server">Please type the question.</asp:Label>
<asp:Label id="lblLongQuestion" runat="server">The question is too long: at most 100 characters.</asp:Label>
<asp:Label id="lblDuplicate" runat="server">The survey has this question already.</asp:Label><br />
<asp:Label id="lblQuestionType" runat="server">Type</asp:Label>
<asp:RadioButtonList id="optionQuestionType" runat="server">
<asp:ListItem Value="Edit">Text box</asp:ListItem>
<asp:ListItem Value="RadioButton">Radio buttons</asp:ListItem>
<asp:ListItem Value="DropDown">Drop-down list</asp:ListItem>
<asp:ListItem Value="SSListBox">Single-select list</asp:ListItem>
<asp:ListItem Value="MSListBox">Multiple-select list</asp:ListItem>
<asp:ListItem Value="CheckBox">Check boxes</asp:ListItem>
</asp:RadioButtonList>
<asp:Label id="lblMissingType" runat="server">Please choose the type of the question.</asp:Label><br />
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
</form>
</body>
</html>
