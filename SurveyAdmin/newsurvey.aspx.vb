''' <summary>
''' Creates a survey, as newuser.aspx creates a user. Session "Code" carries a validation or
''' duplicate error back to this page, with the typed title kept under "Survey".
''' </summary>
Public Class NewSurveyPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' This must equal the posted name of txtSurvey, because saving reads the raw form value.
    ''' </summary>
    Private Const FORM_CONTROL_TEXT_SURVEY As String = "txtSurvey"

    Protected WithEvents lblSurveyTitle As System.Web.UI.WebControls.Label
    Protected WithEvents txtSurvey As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblShortSurvey As System.Web.UI.WebControls.Label
    Protected WithEvents lblLongSurvey As System.Web.UI.WebControls.Label
    Protected WithEvents lblDuplicate As System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "NewSurveyPage"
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

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveSurvey()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect(Constants.PAGE_SURVEYS)
    End Sub

    Private Sub SaveSurvey()
        Dim iCode As Integer
        Dim sSurveyId As String
        Dim sTitle As String = Request.Form(FORM_CONTROL_TEXT_SURVEY)

        Session.Add(Constants.SESSION_SURVEY, sTitle)
        ValidateMinimumLength(sTitle)
        ValidateMaximumLength(sTitle)

        Dim oBusinessLogic As New SurveyAdminLogic.BusinessLogic
        sSurveyId = oBusinessLogic.InsertSurvey(CStr(Session(Constants.SESSION_KEY)), sTitle, iCode)
        oBusinessLogic = Nothing

        Select Case iCode
            Case Constants.RETURN_SUCCESS
                Session.Add(Constants.SESSION_SURVEY_ID, sSurveyId)
                Response.Redirect(Constants.PAGE_QUESTIONS)
            Case Constants.RETURN_DUPLICATE_SURVEY
                Session.Add(Constants.SESSION_CODE, Constants.ERROR_DUPLICATE_SURVEY)
                Response.Redirect(Constants.PAGE_NEW_SURVEY)
            Case Else
                Response.Redirect(Constants.PAGE_SURVEYS)
        End Select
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

    ''' <summary>
    ''' A positive code means a failed save redirected here: show its label and the typed title
    ''' once, then reset the code.
    ''' </summary>
    Private Sub InitializeDisplay()
        Dim iCode As Integer = CType(Session(Constants.SESSION_CODE), Integer)

        lblShortSurvey.Visible = (iCode = Constants.ERROR_MISSING_TEXT_SURVEY)
        lblLongSurvey.Visible = (iCode = Constants.ERROR_INVALID_LENGTH_SURVEY)
        lblDuplicate.Visible = (iCode = Constants.ERROR_DUPLICATE_SURVEY)
        txtSurvey.Text = Constants.DEFAULT_SURVEY
        If iCode > 0 Then
            txtSurvey.Text = CType(Session(Constants.SESSION_SURVEY), String)
            Session.Add(Constants.SESSION_CODE, Constants.ERROR_NO_ERROR)
        End If
    End Sub

    Private Sub ValidateMinimumLength(ByVal sTitle As String)
        If sTitle.Length < Constants.VALIDATE_MINIMUM_LENGTH_SURVEY Then
            Session.Add(Constants.SESSION_CODE, Constants.ERROR_MISSING_TEXT_SURVEY)
            Response.Redirect(Constants.PAGE_NEW_SURVEY)
        End If
    End Sub

    Private Sub ValidateMaximumLength(ByVal sTitle As String)
        If sTitle.Length > Constants.VALIDATE_MAXIMUM_LENGTH_SURVEY Then
            Session.Add(Constants.SESSION_CODE, Constants.ERROR_INVALID_LENGTH_SURVEY)
            Response.Redirect(Constants.PAGE_NEW_SURVEY)
        End If
    End Sub

End Class
