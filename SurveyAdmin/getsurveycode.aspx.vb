''' <summary>
''' Shows the survey's code, its id, which identifies the survey to those who take it, in a
''' read-only box that can be copied.
''' </summary>
Public Class GetSurveyCodePage
    Inherits System.Web.UI.Page

    Protected WithEvents lblSurvey As System.Web.UI.WebControls.Label
    Protected WithEvents lblSurveyCode As System.Web.UI.WebControls.Label
    Protected WithEvents txtSurveyCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnQuestions As System.Web.UI.WebControls.Button

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "GetSurveyCodePage"
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeRoleBasedSecurity()
        RefuseUnauthorizedRoles()
        InitializeDisplay()
    End Sub

    Private Sub btnQuestions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuestions.Click
        Response.Redirect(Constants.PAGE_QUESTIONS)
    End Sub

    Private Sub InitializeRoleBasedSecurity()
        Dim oRoleBasedSecurity As New RoleBasedSecurity
        oRoleBasedSecurity.RestoreRoles(CType(Session(Constants.SESSION_ROLES), String()))
        oRoleBasedSecurity = Nothing
    End Sub

    Private Sub RefuseUnauthorizedRoles()
        If Not (User.IsInRole(Constants.ROLE_ADMINISTRATOR) Or User.IsInRole(Constants.ROLE_OWNER)) Then
            Response.Redirect(Constants.PAGE_SURVEYS)
        End If
    End Sub

    Private Sub InitializeDisplay()
        lblSurvey.Text = Server.HtmlEncode(CType(Session(Constants.SESSION_SURVEY), String))
        txtSurveyCode.Text = CType(Session(Constants.SESSION_SURVEY_ID), String)
    End Sub

End Class
