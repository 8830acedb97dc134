<%@ Page Inherits="SurveyAdmin.NewUserPage" AutoEventWireup="false" %>
<html>
<head><title>New User</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblLoginName" runat="server">Alias</asp:Label>
<asp:TextBox id="txtAlias" runat="server" /><br />
<asp:Label id="lblShortName" runat="server">Please type the alias.</asp:Label>
<asp:Label id="lblLongName" runat="server">The alias is too long: at most 100 characters.</asp:Label>
<asp:Label id="lblDuplicate" runat="server">A user with this alias exists already.</asp:Label><br />
<asp:Label id="lblUserType" runat="server">Role</asp:Label>
<asp:RadioButtonList id="optionRole" runat="server">
<asp:ListItem Value="SurveyAdministrator">Administrator</asp:ListItem>
<asp:ListItem Value="SurveyAnalyst">Analyst</asp:ListItem>
<asp:ListItem Value="SurveyOwner">Owner</asp:ListItem>
</asp:RadioButtonList>
<asp:Label id="lblMissingUserType" runat="server">Please choose the role of the user.</asp:Label><br />
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
</form>
</body>
</html>
