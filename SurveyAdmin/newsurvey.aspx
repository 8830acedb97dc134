<%@ Page Inherits="SurveyAdmin.NewSurveyPage" AutoEventWireup="false" %>
<html>
<head><title>New Survey</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblSurveyTitle" runat="server">Title</asp:Label>
<asp:TextBox id="txtSurvey" runat="server" /><br />
<asp:Label id="lblShortSurvey" runat="server">Please type the title of the survey.</asp:Label>
<asp:Label id="lblLongSurvey" runat="server">The title is too long: at most 100 characters.</asp:Label>
<asp:Label id="lblDuplicate" runat="server">A survey with this title exists already.</asp:Label><br />
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
</form>
</body>
</html>
