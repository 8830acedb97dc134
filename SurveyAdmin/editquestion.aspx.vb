' Lets a user create or edit one survey question: the page shows the question text and a type
' picked from a radio list, checks the posted values and saves them through
' SurveyAdminLogic.BusinessLogic. State passes between requests in the session keys QuestionId,
' Question, QuestionType and Code. A failed check stores an error code and redirects back to this
' page, where InitializeDisplay shows the matching label, refills the form from session and clears
' the code. Page_Load restores roles, turns away users without a survey role, then builds the
' display, all before the Save or Cancel handler runs on a postback.
Imports SurveyAdminLogic
Imports System.web.UI.WebControls
Imports System.Xml
Imports System.IO

Public Class EditQuestionPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Names of posted form fields that SaveQuestion reads straight from Request.Form rather than
    ''' from the control properties.
    ''' </summary>
    Private Const FORM_CONTROL_OPTION_TYPE As String = "optionQuestionType"
    Private Const FORM_CONTROL_TEXT_QUESTION As String = "txtQuestion"

    Protected WithEvents lblDuplicate As System.Web.UI.WebControls.Label
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblLongQuestion As System.Web.UI.WebControls.Label
    Protected WithEvents lblSurvey As System.Web.UI.WebControls.Label
    Protected WithEvents txtQuestion As System.Web.UI.WebControls.TextBox
    Protected WithEvents optionQuestionType As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lblInstructions As System.Web.UI.WebControls.Label
    Protected WithEvents lblShortQuestion As System.Web.UI.WebControls.Label
    Protected WithEvents lblMissingType As System.Web.UI.WebControls.Label
    Protected WithEvents lblQuestionType As System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents lblQuestion As System.Web.UI.WebControls.Label


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "EditQuestionPage"
    End Sub
    'NOTE: The following procedure is required by the Web Form Designer
    'DO NOT MODIFY IT USING THE CODE EDITOR.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' Order matters: roles are restored before the role check, and the check redirects away before
    ''' any display or session work. On a postback this runs before btnSave_Click, so
    ''' InitializeDisplay has already reset txtQuestion.Text by the time SaveQuestion runs, which is
    ''' why SaveQuestion reads Request.Form.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeRoleBasedSecurity()
        RefuseUnauthorizedRoles()
        InitializeDisplay()
    End Sub

    ''' <summary>
    ''' Clears the per-question session values so the next visit starts fresh; the Code key is not
    ''' removed here.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Session.Remove("QuestionId")
        Session.Remove("Question")
        Session.Remove("QuestionType")
        Response.Redirect("questions.aspx")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Call SaveQuestion()
    End Sub

    Private Sub SaveQuestion()
        ' A missing QuestionId converts to 0.
        Dim iQuestionId As Integer = Session.Item("QuestionId")
        Dim iType As Integer = Constants.DEFAULT_QUESTION_TYPE
        Dim sQuestion As String
        Dim sOptionQuestionType As String = Request.Form(FORM_CONTROL_OPTION_TYPE)

        sQuestion = Request.Form(FORM_CONTROL_TEXT_QUESTION)
        iType = GetQuestionType(sOptionQuestionType)
        ' Stored before validation so that, if a check redirects back, InitializeDisplay can
        ' refill the text box and type from session; Session.Add replaces any value already under
        ' the same key.
        Session.Add("QuestionType", iType)
        Session.Add("Question", sQuestion)

        ' Each check redirects on failure, and Response.Redirect ends the request by default, so
        ' later checks and the save run only when every earlier check has passed; only the first
        ' failing check's code reaches the page.
        Call ValidateMinimumLength(sQuestion, iQuestionId)
        Call ValidateMaximumLength(sQuestion, iQuestionId)
        Call ValidateQuestionTypeIsSelected(iType, iQuestionId)

        ' The default id marks a question not yet saved, so it is inserted and the new id kept in
        ' session; otherwise the existing question is updated.
        If iQuestionId = Constants.DEFAULT_QUESTION_ID Then
            iQuestionId = InsertQuestion(sQuestion, iType)
            Session.Add("QuestionId", iQuestionId)
        Else
            Call UpdateQuestion(iQuestionId, sQuestion, iType)
        End If

        ' Edit and any unrecognised type return to the question list; the five choice types go on
        ' to answers.aspx.
        Select Case iType
            Case Constants.QuestionType.Edit
                Response.Redirect("questions.aspx")
            Case Constants.QuestionType.RadioButton, Constants.QuestionType.DropDown, Constants.QuestionType.SSListBox, Constants.QuestionType.MSListBox, Constants.QuestionType.CheckBox
                Response.Redirect("answers.aspx")
            Case Else
                Response.Redirect("questions.aspx")
        End Select
    End Sub

    ''' <summary>
    ''' The result code comes back through the last argument. Only a duplicate is acted on, by
    ''' storing the error code and sending the user back to this question's edit URL with its qid,
    ''' where InitializeDisplay shows lblDuplicate.
    ''' </summary>
    Private Sub UpdateQuestion(ByVal iQuestionId As Integer, ByVal sQuestion As String, ByVal iQuestionType As Integer)
        Dim iSqlDbCode As Integer
        Dim oBusinessLogic As New SurveyAdminLogic.BusinessLogic

        oBusinessLogic.UpdateQuestion(Session.Item("Key"), iQuestionId, sQuestion, iQuestionType, iSqlDbCode)
        oBusinessLogic = Nothing

        Select Case iSqlDbCode
            Case Constants.RETURN_SUCCESS

            Case Constants.RETURN_INVALID_QUESTION_ID

            Case Constants.RETURN_ACCESS_DENIED

            Case Constants.RETURN_DUPLICATE_QUESTION
                Session.Add("Code", Constants.ERROR_DUPLICATE_QUESTION)
                Response.Redirect(Constants.BuildQueryString("editquestion.aspx", "qid", iQuestionId))

            Case Constants.ERROR_CONNECTION_TROUBLE

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Adds the question to the survey held in session SurveyId with the default sequence and
    ''' returns the id given by BusinessLogic. A duplicate redirects to editquestion.aspx with no
    ''' qid; session QuestionId still holds the default, so the page shows it as a new question with
    ''' lblDuplicate.
    ''' </summary>
    Private Function InsertQuestion(ByVal sQuestion As String, ByVal iQuestionType As Integer) As Integer
        Dim iSqlDbCode As Integer
        Dim iQuestionId As Integer
        Dim oBusinessLogic As New SurveyAdminLogic.BusinessLogic

        iQuestionId = oBusinessLogic.InsertQuestion(Session.Item("Key"), Session.Item("SurveyId"), sQuestion, iQuestionType, Constants.DEFAULT_QUESTION_SEQUENCE, iSqlDbCode)
        oBusinessLogic = Nothing

        Select Case iSqlDbCode
            Case Constants.RETURN_SUCCESS

            Case Constants.RETURN_INVALID_SURVEY_NUMBER

            Case Constants.RETURN_ACCESS_DENIED

            Case Constants.RETURN_DUPLICATE_QUESTION
                Session.Add("Code", Constants.ERROR_DUPLICATE_QUESTION)
                Response.Redirect("editquestion.aspx")

            Case Constants.ERROR_CONNECTION_TROUBLE

            Case Else

        End Select

        Return iQuestionId
    End Function

    ''' <summary>
    ''' Hands the role array kept in session to RoleBasedSecurity.RestoreRoles; Page_Load runs this
    ''' before RefuseUnauthorizedRoles.
    ''' </summary>
    Private Sub InitializeRoleBasedSecurity()
        Dim oRoleBasedSecurity As New RoleBasedSecurity
        Dim aRoles As String() = Session.Item("Roles")
        oRoleBasedSecurity.RestoreRoles(aRoles)
        oRoleBasedSecurity = Nothing
    End Sub

    ''' <summary>
    ''' Redirects unless the user holds at least one of the three roles; membership in any one of
    ''' them is enough to stay.
    ''' </summary>
    Private Sub RefuseUnauthorizedRoles()
        'REFUSE IF NOT AN ADMIN, OR AN OWNER OR AN ANALYST.
        If User.IsInRole("SurveyAdministrator") = False And _
           User.IsInRole("SurveyOwner") = False And _
           User.IsInRole("SurveyAnalyst") = False Then
            Response.Redirect("surveys.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Builds the form from one of three sources, checked in order: a pending error code, a first
    ''' visit with no query string, or the question named by qid.
    ''' </summary>
    Private Sub InitializeDisplay()
        Dim iQuestionId As Integer = Session.Item("QuestionId")
        Dim sQuestion As String = Session.Item("Question")
        Dim iCode As Integer = Session.Item("Code")
        Dim iQuestionType As Integer = Session.Item("QuestionType")
        Dim oAnswersDataSet As Answers

        If iQuestionId = Constants.DEFAULT_QUESTION_ID Then
            lblInstructions.Text = "Create a new question for the survey"
        Else
            lblInstructions.Text = "This is a question in the survey"
        End If

        lblShortQuestion.Visible = False
        lblLongQuestion.Visible = False
        lblDuplicate.Visible = False
        lblMissingType.Visible = False

        lblSurvey.Text = Session.Item("Survey")

        ' A missing Code converts to 0 and skips this block. A code above zero means an earlier
        ' request failed a check or the save; the form is refilled from session, the code is reset
        ' so a reload shows no error, and the method returns before the query string is read.
        If iCode > 0 Then
            Select Case iCode
                Case Constants.ERROR_MISSING_TEXT_QUESTION
                    lblShortQuestion.Visible = True
                Case Constants.ERROR_INVALID_LENGTH_QUESTION
                    lblLongQuestion.Visible = True
                Case Constants.ERROR_MISSING_TYPE_QUESTION
                    lblMissingType.Visible = True
                Case Constants.ERROR_DUPLICATE_QUESTION
                    lblDuplicate.Visible = True
            End Select
            txtQuestion.Text = sQuestion
            Call PresetQuestionType(iQuestionType)
            Session.Add("Code", Constants.ERROR_NO_ERROR)
            Exit Sub
        End If

        'IF FIRST TIME VISITING THIS PAGE FOR A NEW QUESTION
        If Request.QueryString.Count = 0 Then
            ' No query string means a new question: session is reset to empty text and the default
            ' id, so SaveQuestion will insert.
            sQuestion = ""
            iQuestionType = Constants.DEFAULT_QUESTION_TYPE
            Session.Add("Question", sQuestion)
            Session.Add("QuestionId", Constants.DEFAULT_QUESTION_ID)
            Call PresetQuestionType(iQuestionType)
            txtQuestion.Text = sQuestion
            Exit Sub
        End If

        ' qid is converted to Integer here; a value that is not a number makes the conversion
        ' throw.
        iQuestionId = Request.QueryString("qid")
        lblInstructions.Text = "This is a question in the survey"
        ' GetAnswersDataSet fills sQuestion and iQuestionType through its ByRef parameters, and
        ' those are what this path puts on the form.
        oAnswersDataSet = GetAnswersDataSet(iQuestionId, sQuestion, iQuestionType)
        Session.Add("Question", sQuestion)
        Session.Add("QuestionId", iQuestionId)
        Call PresetQuestionType(iQuestionType)
        txtQuestion.Text = sQuestion
    End Sub

    ''' <summary>
    ''' Asks BusinessLogic for the question's answers as XML, which also yields text, type, count
    ''' and a result code through the other arguments. Returns Nothing when the XML is empty or the
    ''' code is not success.
    ''' </summary>
    Private Function GetAnswersDataSet(ByVal iQuestionId As Integer, ByRef sQuestion As String, ByRef iType As Integer) As Answers
        Dim oAnswers As New Answers
        Dim sXml As String
        Dim iSqlDbCode As Integer
        Dim iCount As Integer
        Dim oBusinessLogic As New SurveyAdminLogic.BusinessLogic
        Dim oDoc As New System.Xml.XmlDocument
        Dim oReader As StringReader
        Dim oAttribute As System.Xml.XmlAttribute

        ' Stops the document from resolving external resources such as DTDs while loading.
        oDoc.XmlResolver = Nothing
        sQuestion = String.Empty
        sXml = oBusinessLogic.GetAnswers(iQuestionId, sQuestion, iType, iCount, iSqlDbCode)
        oBusinessLogic = Nothing

        If sXml <> String.Empty Then
            Select Case iSqlDbCode
                Case Constants.RETURN_SUCCESS
                    Try
                        oDoc.LoadXml(sXml)
                        oReader = New StringReader(sXml)
                        ' This second load from a StringReader replaces what LoadXml built; both
                        ' parse the same string.
                        oDoc.Load(oReader)

                        'CREATE AND APPEND THE NEW ATTRIBUTE "XML:NAMESPACE" 
                        oAttribute = oDoc.CreateAttribute("xmlns")
                        ' Adds an xmlns attribute to the document's first child so the text handed
                        ' to ReadXml, which also reads the schema, carries that default namespace.
                        oDoc.FirstChild.Attributes.Append(oAttribute)
                        oDoc.FirstChild.Attributes("xmlns").Value = "http://tempuri.org/GetAnswer.xsd"
                        oAnswers.ReadXml(New System.IO.StringReader(oDoc.InnerXml), XmlReadMode.ReadSchema)
                    Catch ex As Exception

                    End Try
                    ' Returned on success even when parsing threw, in which case it holds whatever
                    ' was read before the exception.
                    Return oAnswers

                Case Else
            End Select

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the posted radio value to a type; a missing or unknown value gives
    ''' DEFAULT_QUESTION_TYPE, which ValidateQuestionTypeIsSelected treats as no selection.
    ''' </summary>
    Private Function GetQuestionType(ByVal sQuestionType As String) As Integer
        Select Case sQuestionType
            Case "Edit"
                Return Constants.QuestionType.Edit
            Case "RadioButton"
                Return Constants.QuestionType.RadioButton
            Case "DropDown"
                Return Constants.QuestionType.DropDown
            Case "SSListBox"
                Return Constants.QuestionType.SSListBox
            Case "MSListBox"
                Return Constants.QuestionType.MSListBox
            Case "CheckBox"
                Return Constants.QuestionType.CheckBox
            Case Else
                Return Constants.DEFAULT_QUESTION_TYPE
        End Select
    End Function

    ''' <summary>
    ''' sQuestion must not be Nothing, since Length is read directly. The redirect target carries
    ''' qid only for a question that already has an id.
    ''' </summary>
    Private Sub ValidateMinimumLength(ByVal sQuestion As String, ByVal iQuestionId As Integer)
        If sQuestion.Length < Constants.VALIDATE_MINIMUM_LENGTH_QUESTION Then
            Session.Add("Code", Constants.ERROR_MISSING_TEXT_QUESTION)

            If iQuestionId = Constants.DEFAULT_QUESTION_ID Then
                Response.Redirect("editquestion.aspx")
            Else
                Response.Redirect(Constants.BuildQueryString("editquestion.aspx", "qid", iQuestionId))
            End If
        End If
    End Sub

    Private Sub ValidateMaximumLength(ByVal sQuestion As String, ByVal iQuestionId As Integer)
        ' Same redirect rule as the minimum check, with its own error code so InitializeDisplay
        ' shows lblLongQuestion instead.
        If sQuestion.Length > Constants.VALIDATE_MAXIMUM_LENGTH_QUESTION Then
            Session.Add("Code", Constants.ERROR_INVALID_LENGTH_QUESTION)
            If iQuestionId = Constants.DEFAULT_QUESTION_ID Then
                Response.Redirect("editquestion.aspx")
            Else
                Response.Redirect(Constants.BuildQueryString("editquestion.aspx", "qid", iQuestionId))
            End If
        End If
    End Sub

    Private Sub ValidateQuestionTypeIsSelected(ByVal iQuestionType As Integer, ByVal iQuestionId As Integer)
        ' The default type is what GetQuestionType returns for no or unknown selection, so this
        ' check catches both.
        If iQuestionType = Constants.DEFAULT_QUESTION_TYPE Then
            Session.Add("Code", Constants.ERROR_MISSING_TYPE_QUESTION)
            If iQuestionId = Constants.DEFAULT_QUESTION_ID Then
                Response.Redirect("editquestion.aspx")
            Else
                Response.Redirect(Constants.BuildQueryString("editquestion.aspx", "qid", iQuestionId))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the radio item at index iType - 1, so the list items must follow the order of the
    ''' QuestionType values starting at 1; for example a type of 3 selects index 2, the third item.
    ''' Other values leave the selection as it was.
    ''' </summary>
    Private Sub PresetQuestionType(ByVal iType As Integer)
        Select Case iType
            Case Constants.QuestionType.Edit, Constants.QuestionType.RadioButton, Constants.QuestionType.DropDown, Constants.QuestionType.SSListBox, Constants.QuestionType.MSListBox, Constants.QuestionType.CheckBox
                optionQuestionType.Items(iType - 1).Selected = True
            Case Else

        End Select
    End Sub
End Class
