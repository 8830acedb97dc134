Option Strict On
Option Explicit On 

Imports System.Web.UI.WebControls

''' <summary>
''' Shows the answers of one question and lets an administrator or owner delete or reorder them,
''' with links to the page that edits or adds answers. Page_Load restores the session's roles and
''' refuses other users, then carries out any delete or move request from the query string, then
''' builds the table. The question id arrives as qid and is stored in session, and the page then
''' redirects to itself without it. Later loads and action redirects therefore find the id in
''' session. GetAnswersDataSet fetches the question text, type, answer count and answers as XML into
''' the typed Answers dataset. AppendAnswersTableRow turns each answer into a row with Edit, Delete
''' and move links.
''' </summary>
Public Class AnswersPage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "AnswersPage"
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Action handling comes before display, so a delete or move redirects back here before the
    ''' table is drawn from the old data.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Security.
        Me.InitializeRoleBasedSecurity()
        Me.RefuseUnauthorizedRoles()

        ' Display logic.
        Me.RespondToUserAction()
        Me.InitializeDisplay()
    End Sub

    Private Sub InitializeRoleBasedSecurity()
        Dim rbs As RoleBasedSecurity
        Dim asRoles() As String

        rbs = New RoleBasedSecurity()
        asRoles = CType(Session("Roles"), String())
        rbs.RestoreRoles(asRoles)
        rbs = Nothing
    End Sub

    Private Sub RefuseUnauthorizedRoles()
        If (User.IsInRole("SurveyAdministrator") Or User.IsInRole("SurveyOwner")) = False Then
            ' Response.Redirect ends the response, so the remaining steps of Page_Load do not run
            ' for a refused user.
            Response.Redirect("questions.aspx")
        End If
    End Sub

    Private Sub btnNewAnswer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewAnswer.Click
        ' Opens the edit page with no aid in the query string, unlike the Edit links, which pass
        ' one.
        Response.Redirect("editanswer.aspx")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Deletes and moves are applied as each link is followed, so Save only returns to the
        ' question list.
        Response.Redirect("questions.aspx")
    End Sub

    Private Sub InitializeDisplay()
        Dim iQuestionId As Integer
        Dim iType As Integer
        Dim iCount As Integer
        Dim iTotal As Integer
        Dim sQuestion As String = String.Empty
        Dim objAnswers As Answers
        Dim objRow As Answers.AnswerRow

        iTotal = 0
        iType = 0
        iCount = 0

        ' Any query string that reaches this point is taken as a new qid: the id goes to session
        ' and the page reloads without the query string, ending this request.
        If Request.QueryString.Count > 0 Then
            iQuestionId = CInt(Request.QueryString.Item("qid"))
            Session.Add("QuestionId", iQuestionId)
            Response.Redirect("answers.aspx")
        Else
            ' On the bare page the question id comes from session.
            iQuestionId = CInt(Session("QuestionId"))
        End If

        Try
            ' sQuestion, iType and iCount are filled through ByRef parameters; if the fetch fails
            ' they keep their starting values, so the label is empty and no answer rows are added.
            objAnswers = Me.GetAnswersDataSet(iQuestionId, sQuestion, iType, iCount)
        Catch ex As Exception
        End Try
        Me.lblQuestion.Text = sQuestion
        ' The question text is kept in session for later requests.
        Session.Add("Question", sQuestion)
        ' iCount is passed to every row because it decides whether move links appear and where
        ' Move Last sends the top row.
        Me.AppendAnswersTableRow(True, String.Empty, 0, String.Empty, iCount)
        If Not (objAnswers Is Nothing) Then
            For Each objRow In objAnswers.Answer.Rows
                ' iTotal counts the rows actually shown and decides between the table and
                ' lblAnswerCount, while iCount from GetAnswers is used only for the move links.
                iTotal = iTotal + 1
                Me.AppendAnswersTableRow(False, CStr(objRow.Id), CInt(objRow.Index), objRow._Text, iCount)
            Next
        End If

        If (iTotal > 0) Then
            Me.lblAnswerCount.Visible = False
        Else
            Me.lblAnswerCount.Visible = True
            Me.AnswersTable.Visible = False
        End If
    End Sub

    Private Sub RespondToUserAction()
        Dim sKey As String
        Dim sAnswerId As String
        Dim sIndex As String
        Dim sAction As String
        Dim iReturn As Integer

        sKey = CStr(Session("Key"))
        sAction = Request.QueryString.Item("action")
        sAnswerId = Request.QueryString.Item("aid")
        sIndex = Request.QueryString.Item("index")

        ' aid and index are converted only inside the branch that needs them; nothing changes
        ' unless the query string carries a token equal to ActionToken().
        If Request.QueryString.Count > 0 AndAlso Request.QueryString(QUERY_TOKEN) = ActionToken() Then
            Select Case sAction
                Case "delete"
                    Dim oBusinessLogic As SurveyAdminLogic.BusinessLogic

                    oBusinessLogic = New SurveyAdminLogic.BusinessLogic()
                    Try
                        ' iReturn stays 0 if DeleteAnswer throws; the Select below redirects
                        ' whatever the value.
                        oBusinessLogic.DeleteAnswer(sKey, CInt(sAnswerId), iReturn)
                    Catch ex As Exception
                    End Try
                    oBusinessLogic = Nothing

                    ' Each outcome redirects to the bare page, dropping the action from the
                    ' address so a refresh does not repeat it.
                    Select Case iReturn
                        Case Constants.RETURN_SUCCESS
                            Response.Redirect("answers.aspx")
                        Case Constants.RETURN_ACCESS_DENIED
                            Response.Redirect("answers.aspx")
                        Case Constants.ERROR_CONNECTION_TROUBLE
                            Response.Redirect("answers.aspx")
                        Case Else
                            Response.Redirect("answers.aspx")
                    End Select
                Case "move"
                    Dim oBusinessLogic As SurveyAdminLogic.BusinessLogic

                    oBusinessLogic = New SurveyAdminLogic.BusinessLogic()
                    Try
                        ' index is the target position from the move link: iIndex - 1 for Move Up,
                        ' or the answer count for Move Last.
                        oBusinessLogic.MoveAnswer(sKey, CInt(sAnswerId), CInt(sIndex), iReturn)
                    Catch ex As Exception
                    End Try
                    oBusinessLogic = Nothing

                    Select Case iReturn
                        Case Constants.RETURN_SUCCESS
                            Response.Redirect("answers.aspx")
                        Case Constants.RETURN_ACCESS_DENIED
                            Response.Redirect("answers.aspx")
                        Case Constants.ERROR_CONNECTION_TROUBLE
                            Response.Redirect("answers.aspx")
                        Case Else
                            Response.Redirect("answers.aspx")
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds a three-cell row of position, answer text and actions, and adds it to AnswersTable.
    ''' Header rows get bold cells in the header color with fixed captions, and ignore the other
    ''' arguments.
    ''' </summary>
    Private Sub AppendAnswersTableRow(ByVal bHeader As Boolean, ByVal sId As String, ByVal iIndex As Integer, ByVal sAnswer As String, ByVal iCount As Integer)
        Dim tr As TableRow
        Dim tc1 As TableCell
        Dim tc2 As TableCell
        Dim tc3 As TableCell
        Dim lb1 As Label
        Dim lb2 As Label
        Dim hl1 As HyperLink
        Dim hl2 As HyperLink
        Dim hl3 As HyperLink
        Dim color As System.Drawing.Color

        tr = New TableRow()
        tc1 = New TableCell()
        tc2 = New TableCell()
        tc3 = New TableCell()
        lb1 = New Label()
        lb2 = New Label()
        hl1 = New HyperLink()
        hl2 = New HyperLink()
        hl3 = New HyperLink()

        If bHeader Then
            color = Constants.GRID_COLOR_HEADER
        Else
            color = Constants.GRID_COLOR_DATA
        End If

        tc1.Font.Bold = bHeader
        tc1.BackColor = color
        tc1.Width = Unit.Percentage(Constants.GRID_ANSWERS_INDEX_WIDTH)

        tc2.Font.Bold = bHeader
        tc2.BackColor = color
        tc2.Width = Unit.Percentage(Constants.GRID_ANSWERS_ANSWER_WIDTH)

        tc3.Font.Bold = bHeader
        tc3.BackColor = color
        tc3.Width = Unit.Percentage(Constants.GRID_ANSWERS_ACTION_WIDTH)

        If bHeader Then

            tc1.Text = ""
            tc2.Text = "Answer"
            tc3.Text = "Action"

        Else

            ' Example: index 2 shows as "2." aligned right at the top of the cell.
            tc1.Text = CStr(iIndex) + "."
            tc1.HorizontalAlign = HorizontalAlign.Right
            tc1.VerticalAlign = VerticalAlign.Top

            tc2.Text = sAnswer
            tc2.VerticalAlign = VerticalAlign.Top

            hl1 = New HyperLink()
            hl1.Text = "Edit"
            hl1.NavigateUrl = Constants.BuildQueryString("editanswer.aspx", "aid", sId)
            tc3.Controls.Add(hl1)

            lb1.Text = " | "
            tc3.Controls.Add(lb1)

            hl2 = New HyperLink()
            hl2.Text = "Delete"
            ' Delete points back to this page, where RespondToUserAction carries it out.
            hl2.NavigateUrl = Constants.BuildQueryString("answers.aspx", "aid", sId, "delete")
            tc3.Controls.Add(hl2)

            hl3 = New HyperLink()
            ' The top row cannot move up, so its link wraps it to the end: with iCount = 4 it asks
            ' for index 4. Any other row asks for the position above, so index 3 asks for 2.
            If (iIndex = Constants.GRID_INDEX_TOP_ROW) Then
                hl3.Text = "Move Last"
                hl3.NavigateUrl = Constants.BuildQueryString("answers.aspx", "aid", sId, "move", CStr(iCount))
            Else
                hl3.Text = "Move Up"
                hl3.NavigateUrl = Constants.BuildQueryString("answers.aspx", "aid", sId, "move", CStr(iIndex - 1))
            End If

            lb2.Text = " | "
            ' With a single answer there is nothing to reorder, so the separator and move link are
            ' left out.
            If (iCount > 1) Then
                tc3.Controls.Add(lb2)
                tc3.Controls.Add(hl3)
            End If
        End If

        tr.Cells.Add(tc1)
        tr.Cells.Add(tc2)
        tr.Cells.Add(tc3)

        Me.AnswersTable.Rows.Add(tr)
    End Sub

    ''' <summary>
    ''' sQuestion, iType and iCount are ByRef and are set by GetAnswers alongside the XML. The
    ''' dataset is returned only for non-empty XML with RETURN_SUCCESS; every other path reaches End
    ''' Function and returns Nothing.
    ''' </summary>
    Private Function GetAnswersDataSet(ByVal iQuestionId As Integer, ByRef sQuestion As String, ByRef iType As Integer, ByRef iCount As Integer) As Answers
        Dim objAnswers As Answers
        Dim objBusinessLogic As SurveyAdminLogic.BusinessLogic
        Dim xmlDocument As System.Xml.XmlDocument
        Dim xmlAttribute As System.Xml.XmlAttribute
        Dim stringReader As System.IO.StringReader
        Dim sXml As String
        Dim iReturn As Integer

        objAnswers = New Answers()
        objBusinessLogic = New SurveyAdminLogic.BusinessLogic()
        xmlDocument = New System.Xml.XmlDocument()
        ' With no resolver, loading the text fetches no external resources such as a DTD.
        xmlDocument.XmlResolver = Nothing

        ' sQuestion starts empty so the caller has a value for the label even if GetAnswers
        ' throws.
        sQuestion = ""
        Try
            sXml = objBusinessLogic.GetAnswers(iQuestionId, sQuestion, iType, iCount, iReturn)
        Catch ex As Exception
        End Try
        objBusinessLogic = Nothing

        If Not sXml = String.Empty Then
            Select Case iReturn
                Case Constants.RETURN_INVALID_QUESTION_ID
                Case Constants.RETURN_SUCCESS
                    Try
                        xmlDocument.LoadXml(sXml)
                        stringReader = New System.IO.StringReader(sXml)
                        xmlDocument.Load(stringReader)
                        ' A default namespace declaration is added to the root element, and
                        ' ReadXml then reads InnerXml, the text with that attribute, using the
                        ' schema read mode.
                        xmlAttribute = xmlDocument.CreateAttribute("xmlns")
                        xmlDocument.FirstChild.Attributes.Append(xmlAttribute)
                        xmlDocument.FirstChild.Attributes("xmlns").Value = "http://tempuri.org/GetAnswer.xsd"
                        objAnswers.ReadXml(New System.IO.StringReader(xmlDocument.InnerXml), System.Data.XmlReadMode.ReadSchema)
                    Catch ex As Exception
                    End Try
                    ' If parsing fails, the dataset is still returned, possibly with no rows, and
                    ' the display then shows lblAnswerCount instead of the table.
                    Return objAnswers
                Case Constants.ERROR_CONNECTION_TROUBLE
            End Select
        End If
    End Function

    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents lblQuestion As System.Web.UI.WebControls.Label
    Protected WithEvents btnNewAnswer As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Holds the header row and one row per answer; it is hidden when no answer rows are shown.
    ''' </summary>
    Protected WithEvents AnswersTable As System.Web.UI.WebControls.Table
    Protected WithEvents lblAnswerCount As System.Web.UI.WebControls.Label
End Class
