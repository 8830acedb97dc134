''' <summary>
''' Shows the results of the single survey named by the "id" query string. Only error code 0 renders
''' the page; every other outcome sends the user back to surveys.aspx.
''' </summary>
Public Class ResultsPage
    Inherits System.Web.UI.Page

    ' ----------------------------------------------------------------------
    ' Entry points
    ' ----------------------------------------------------------------------
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must run before RefuseUnauthorizedRoles, because User.IsInRole only sees the roles
        ' stored in Session("Roles") once they are restored onto the current principal.
        InitializeRoleBasedSecurity()
        RefuseUnauthorizedRoles()
        InitializeDisplay()
    End Sub
    Private Sub btnSurvey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSurvey.Click
        ' click the Survey button
        Response.Redirect("surveys.aspx")
    End Sub

    ' ----------------------------------------------------------------------
    ' private methods
    ' ----------------------------------------------------------------------
    Private Sub InitializeRoleBasedSecurity()
        Dim objRoleBasedSecurity As RoleBasedSecurity
        objRoleBasedSecurity = New RoleBasedSecurity()
        objRoleBasedSecurity.RestoreRoles(CType(Session("Roles"), String()))

        objRoleBasedSecurity = Nothing
    End Sub
    Private Sub RefuseUnauthorizedRoles()
        ' Refused users go to surveys.aspx, which runs the same role test and then sends them on
        ' to sorry.aspx.
        If (Not (User.IsInRole("SurveyAdministrator") Or _
            User.IsInRole("SurveyOwner") Or _
             User.IsInRole("SurveyAnalyst"))) Then
            ' no valid role. go to the surveys page
            Response.Redirect("surveys.aspx")
        End If
    End Sub
    Private Sub InitializeDisplay()
        Dim sSurveyId As String
        Dim sName As String
        Dim sKey As String
        Dim iError As Int32
        Dim sResults As String

        ' initialize local variables
        sSurveyId = Me.Request.QueryString("id")
        sKey = CStr(Session("Key"))

        ' retrieve the survey results
        Dim objBusinessLogic As SurveyAdminLogic.BusinessLogic
        objBusinessLogic = New SurveyAdminLogic.BusinessLogic()
        Try
            sResults = objBusinessLogic.GetResults(sKey, sSurveyId, sName, iError)
        Catch x As Exception
            ' proceed and test iError
            iError = ERROR_CONNECTION_TROUBLE
        End Try
        objBusinessLogic = Nothing

        ' test iError
        Select Case iError
            Case RETURN_SUCCESS
                ' initialize the display
                Me.lblSurvey.Text = Server.HtmlEncode(sName)
                Me.txtResults.Text = sResults

            ' The 1004, 2001 and Case Else branches all end the same way, on surveys.aspx.
            Case RETURN_ACCESS_DENIED
                ' the survey does not exist or a different user owns it
                Response.Redirect("surveys.aspx")
            Case ERROR_CONNECTION_TROUBLE
                Response.Redirect("surveys.aspx")
            Case Else
                Response.Redirect("surveys.aspx")
        End Select
    End Sub

#Region " Web Form Designer Generated Code "

    Protected WithEvents txtResults As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSurvey As System.Web.UI.WebControls.Button
    Protected WithEvents lblSurvey As System.Web.UI.WebControls.Label

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "ResultsPage"

    End Sub

#End Region

End Class
