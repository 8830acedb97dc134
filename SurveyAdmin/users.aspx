<%@ Page Inherits="SurveyAdmin.UsersPage" AutoEventWireup="false" %>
<html>
<head><title>Users</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="btnAddUser" runat="server" Text="New User" />
<asp:Button id="btnCancel" runat="server" Text="Surveys" /><br />
Administrators<br />
<asp:Label id="lblAdministratorCount" runat="server">There are no administrators.</asp:Label>
<asp:Table id="AdministratorTable" runat="server" /><br />
Owners<br />
<asp:Label id="lblOwnerCount" runat="server">There are no owners.</asp:Label>
<asp:Table id="OwnersTable" runat="server" /><br />
Analysts<br />
<asp:Label id="lblAnalystCount" runat="server">There are no analysts.</asp:Label>
<asp:Table id="AnalystsTable" runat="server" />
</form>
</body>
</html>
