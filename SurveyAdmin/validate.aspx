<%@ Page Inherits="SurveyAdmin.ValidatePage" AutoEventWireup="false" %>
<html>
<head><title>Sign In</title></head>
<body>
<form id="Form1" method="post" runat="server">

</form>
</body>
</html>
