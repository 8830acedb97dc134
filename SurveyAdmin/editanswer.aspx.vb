''' <summary>
''' Adds a new answer choice, or edits the one named by aid in the query string, for the question
''' held in session.
''' </summary>
Public Class EditAnswerPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' This must equal the posted name of txtAnswer. Saving reads the raw form value because
    ''' Page_Load runs before the click handler, and InitializeDisplay has already reset
    ''' txtAnswer.Text.
    ''' </summary>
    Const FORM_CONTROL_TEXT_ANSWER As String = "txtAnswer"


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "EditAnswerPage"

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Roles must be restored before IsInRole is checked. Response.Redirect ends the request, so
    ''' refused users never reach InitializeDisplay.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeRoleBasedSecurity()
        RefuseUnauthorizedRoles()
        InitializeDisplay()
    End Sub

    ''' <summary>
    ''' Dropping the stored text and id keeps a later visit from reusing this answer.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clear transferred session variables.
        Session.Remove(Constants.SESSION_ANSWER)
        Session.Remove(Constants.SESSION_ANSWER_ID)

        Response.Redirect(Constants.PAGE_ANSWERS)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveAnswer()
    End Sub

    Private Sub SaveAnswer()
        Dim iAnswerId As Integer
        Dim iQuestionId As Integer
        Dim sAnswer As String
        Dim sKey As String
        Dim iSequence As Integer

        sKey = CType(Session(Constants.SESSION_KEY), String)
        sAnswer = Request.Form(FORM_CONTROL_TEXT_ANSWER)
        iQuestionId = CType(Session(Constants.SESSION_QUESTION_ID), Integer)
        iAnswerId = CType(Session(Constants.SESSION_ANSWER_ID), Integer)
        iSequence = Constants.DEFAULT_ANSWER_SEQUENCE
        ' The text is kept before validating so a redirect back after a failed check can refill
        ' the box.
        Session.Add(Constants.SESSION_ANSWER, sAnswer)

        ' Each check redirects on failure and ends the request, so saving only runs for 1 to 100
        ' characters. The minimum is tested first.
        ValidateMinimumLength(sAnswer, iAnswerId)
        ValidateMaximumLength(sAnswer, iAnswerId)
        ' Id 0, stored when the page opened without a query string, means insert. Any other id
        ' updates the answer loaded for it.
        If (CType(Session(Constants.SESSION_ANSWER_ID), Integer) = Constants.DEFAULT_ANSWER_ID) Then
            InsertAnswer(sKey, iQuestionId, sAnswer, iSequence)
        Else
            UpdateAnswer(sKey, iAnswerId, sAnswer)
        End If
    End Sub

    Private Sub InsertAnswer(ByVal sKey As String, ByVal iQuestionId As Integer, ByVal sAnswer As String, ByVal iSequence As Integer)
        Dim iRetval As Integer
        Dim objEncapsulatedInterface As New SurveyAdminLogic.BusinessLogic()
        Dim thisException As Exception

        Try
            objEncapsulatedInterface.InsertAnswer(CType(Session(Constants.SESSION_KEY), String), CType(Session(Constants.SESSION_QUESTION_ID), Integer), sAnswer, Constants.DEFAULT_ANSWER_SEQUENCE, iRetval)
            objEncapsulatedInterface = Nothing
        Catch thisException
        Finally
            objEncapsulatedInterface = Nothing
        End Try
        ' Only a duplicate stays on this page; every other result returns to the answers list.
        Select Case iRetval
            Case Constants.RETURN_SUCCESS
                Response.Redirect(Constants.PAGE_ANSWERS)
            ' The redirect carries no aid, so the stored id stays 0 and the next save inserts
            ' again.
            Case Constants.RETURN_DUPLICATE_ANSWER
                Session.Add(Constants.SESSION_CODE, Constants.ERROR_DUPLICATE_ANSWER)
                Response.Redirect(Constants.PAGE_EDIT_ANSWER)
            Case Constants.RETURN_ACCESS_DENIED
                Response.Redirect(Constants.PAGE_ANSWERS)
            Case Constants.ERROR_CONNECTION_TROUBLE
                ' If a connection trouble is not successfully recovered
                ' then navigation is performed to the answers page
                ' because this is the original page after a successfully
                ' returned request.
                Response.Redirect(Constants.PAGE_ANSWERS)
            Case Else
                Response.Redirect(Constants.PAGE_ANSWERS)
        End Select
    End Sub


    Private Sub UpdateAnswer(ByVal sKey As String, ByVal iAnswerId As Integer, ByVal sAnswer As String)
        Dim iRetval As Integer
        Dim objEncapsulatedInterface As New SurveyAdminLogic.BusinessLogic()
        Dim thisException As Exception

        Try
            objEncapsulatedInterface.UpdateAnswer(CType(Session(Constants.SESSION_KEY), String), iAnswerId, sAnswer, iRetval)
        Catch thisException
        Finally
            objEncapsulatedInterface = Nothing
        End Try
        Select Case iRetval
            Case Constants.RETURN_SUCCESS
                Response.Redirect(Constants.PAGE_ANSWERS)
            Case Constants.RETURN_DUPLICATE_ANSWER
                Session.Add(Constants.SESSION_CODE, Constants.ERROR_DUPLICATE_ANSWER)
                ' Keeping aid in the address means later postbacks carry it, so the page reloads
                ' in edit mode for this id.
                Response.Redirect(Constants.BuildQueryString(Constants.PAGE_EDIT_ANSWER, Constants.QUERY_ANSWER_ID, iAnswerId))
            Case Constants.RETURN_ACCESS_DENIED
                Response.Redirect(Constants.PAGE_ANSWERS)
            Case Constants.ERROR_CONNECTION_TROUBLE
                ' If a connection trouble is not successfully recovered
                ' then navigation is performed to the answers page
                ' because this is the original page after a successfully
                ' returned request.
                Response.Redirect(Constants.PAGE_ANSWERS)
            Case Else
                Response.Redirect(Constants.PAGE_ANSWERS)
        End Select
    End Sub

    Private Sub InitializeRoleBasedSecurity()
        ' Retrieve Role-Based Security
        ' Stored in the Session and apply it.
        Dim thisRoleBasedSecurity As RoleBasedSecurity = New RoleBasedSecurity()
        Dim roleSet As String()
        roleSet = CType(Session(Constants.SESSION_ROLES), String())
        thisRoleBasedSecurity.RestoreRoles(roleSet)
        thisRoleBasedSecurity = Nothing
    End Sub

    Private Sub RefuseUnauthorizedRoles()
        ' Verify the authorization of an user to enter in the administration part.
        If Not (User.IsInRole(Constants.ROLE_ADMINISTRATOR) Or User.IsInRole(Constants.ROLE_OWNER) Or User.IsInRole(Constants.ROLE_ANALYST)) Then
            Response.Redirect(Constants.PAGE_ANSWERS)
        End If
    End Sub

    Private Sub InitializeDisplay()
        Dim iCode As Integer
        Dim iAnswerId As Integer
        Dim iRetval As Integer
        Dim sAnswerText As String

        ' A missing session value converts to 0.
        iCode = CType(Session(Constants.SESSION_CODE), Integer)
        lblQuestion.Text = CType(Session(Constants.SESSION_QUESTION), String)
        lblShortAnswer.Visible = False
        lblLongAnswer.Visible = False
        lblDuplicate.Visible = False
        txtAnswer.Text = Constants.DEFAULT_ANSWER
        ' A positive code means a failed save redirected here. Show its label, refill the posted
        ' text, then reset the code so only this one load shows the error.
        If iCode > 0 Then
            Select Case iCode
                Case Constants.ERROR_MISSING_TEXT_ANSWER
                    lblShortAnswer.Visible = True
                Case Constants.ERROR_INVALID_LENGTH_ANSWER
                    lblLongAnswer.Visible = True
                Case Constants.ERROR_DUPLICATE_ANSWER
                    lblDuplicate.Visible = True
            End Select
            txtAnswer.Text = CType(Session(Constants.SESSION_ANSWER), String)
            ' Reset error code.
            Session.Add(Constants.SESSION_CODE, Constants.ERROR_NO_ERROR)
        Else
            ' Any query string means edit mode, and aid must then hold an integer because CInt
            ' throws on other text.
            If Request.QueryString.Count > 0 Then
                iAnswerId = CInt(Request.QueryString(Constants.QUERY_ANSWER_ID))
                ' Record the answer identifier for use in the update logic
                ' when saving the answer after its modification.
                Session.Add(Constants.SESSION_ANSWER_ID, iAnswerId)
                ' Retrieve the answer.
                Dim objEncapsulatedInterface As New SurveyAdminLogic.BusinessLogic()
                objEncapsulatedInterface.GetAnswerText(CType(Session(Constants.SESSION_KEY), String), iAnswerId, sAnswerText, iRetval)
                ' The id is stored before the lookup. If the lookup fails, the box stays blank but
                ' a save still updates that id.
                Select Case iRetval
                    Case Constants.RETURN_SUCCESS
                        txtAnswer.Text = sAnswerText
                        ' Record the answer for use in the update
                        ' logic when saving the answer after its modification.
                        Session.Add(Constants.SESSION_ANSWER, sAnswerText)
                    Case Constants.RETURN_INVALID_ANSWER_ID
                        ' If the retrieval fails show a blank answer
                        ' because the answer does not exist.
                    Case Constants.ERROR_CONNECTION_TROUBLE
                        ' If a connection trouble is not successfully recovered
                        ' then no answer is displayed because the form does
                        ' not permit us to return to the list of answers page.
                End Select
                objEncapsulatedInterface = Nothing
            Else
                ' No query string, so id 0 makes the next save an insert.
                Session.Add(Constants.SESSION_ANSWER_ID, Constants.DEFAULT_ANSWER_ID)
                Session.Add(Constants.SESSION_ANSWER, Constants.DEFAULT_ANSWER)
                ' The answer is left blank because no identifier
                ' was received in the query string when the form was called.
            End If
        End If
    End Sub

    ''' <summary>
    ''' Length is taken on the raw text without trimming, so three spaces pass. On failure, aid is
    ''' kept when editing so the page stays on the same answer.
    ''' </summary>
    Private Sub ValidateMinimumLength(ByVal sAnswer As String, ByVal iAnswerId As Integer)
        If sAnswer.Length() < Constants.VALIDATE_MINIMUM_LENGTH_ANSWER Then
            Session.Add(Constants.SESSION_CODE, Constants.ERROR_MISSING_TEXT_ANSWER)
            If iAnswerId = Constants.DEFAULT_ANSWER_ID Then
                Response.Redirect(Constants.PAGE_EDIT_ANSWER)
            Else
                Response.Redirect(Constants.BuildQueryString(Constants.PAGE_EDIT_ANSWER, Constants.QUERY_ANSWER_ID, iAnswerId))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example: 100 characters pass, while 101 redirect with the too-long code.
    ''' </summary>
    Private Sub ValidateMaximumLength(ByVal sAnswer As String, ByVal iAnswerId As Integer)
        If sAnswer.Length() > Constants.VALIDATE_MAXIMUM_LENGTH_ANSWER Then
            Session.Add(Constants.SESSION_CODE, Constants.ERROR_INVALID_LENGTH_ANSWER)

            If iAnswerId = Constants.DEFAULT_ANSWER_ID Then
                Response.Redirect(Constants.PAGE_EDIT_ANSWER)
            Else
                Response.Redirect(Constants.BuildQueryString(Constants.PAGE_EDIT_ANSWER, Constants.QUERY_ANSWER_ID, iAnswerId))
            End If
        End If
    End Sub

End Class
