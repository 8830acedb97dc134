<%@ Page Inherits="SurveyAdmin.SurveysPage" AutoEventWireup="false" %>
<html>
<head><title>Surveys</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="btnNewSurvey" runat="server" Text="New Survey" />
<asp:Button id="btnManageUsers" runat="server" Text="Manage Users" />
<asp:Button id="btnLogOut" runat="server" Text="Sign Out" /><br />
<asp:Label id="lblSurveyCount" runat="server">There are no surveys to show.</asp:Label>
<asp:Table id="SurveyTable" runat="server" />
</form>
</body>
</html>
