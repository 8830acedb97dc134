Imports System
Imports System.Data
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Drawing
Imports System.Web.Security
Imports SurveyAdminLogic
Imports System.Xml
Imports System.IO

Public Class QuestionsPage
    Inherits Page
#Region "Event Declarations"
    Protected WithEvents lblSurvey              As Label
    Protected WithEvents btnQuestion            As Button
    Protected WithEvents lblQuestionCount       As Label
    Protected WithEvents btnSurvey              As Button

    Protected WithEvents QuestionTable          As Table
    Protected WithEvents btnGetSurveyCode       As Button
    Protected WithEvents btnAnalysts            As Button

#End Region

#Region "Web Form Designer Generated Code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "QuestionsPage"
    End Sub

    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region
#Region "Page Event Handlers"

    ''' <summary>
    ''' Roles are restored from the session before the role checks. Query-string actions run before
    ''' InitializeDisplay, and each ends in a redirect, so a delete or move shows up on the
    ''' following request.
    ''' </summary>
    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        '
        ' Put user code to initialize the page here
        '
        InitializeRoleBasedSecurity()
        RefuseUnauthorizedRoles()
        ' behind the scenes based on query string
        ' vs active display
        RespondToUserAction()
        ' display current entries
        InitializeDisplay()
    End Sub
#End Region

#Region "Event Handler Cascade"

    Private Sub btnQuestion_Click(sender As System.Object, e As System.EventArgs) Handles btnQuestion.Click
        Response.Redirect("editquestion.aspx")
    End Sub

    Private Sub btnAnalysts_Click(sender As System.Object, e As System.EventArgs) Handles btnAnalysts.Click
        Response.Redirect("analysts.aspx")
    End Sub

    Private Sub btnGetSurveyCode_Click(sender As System.Object, e As System.EventArgs) Handles btnGetSurveyCode.Click
        Response.Redirect("getsurveycode.aspx")
    End Sub

    Private Sub btnSurvey_Click(sender As System.Object, e As System.EventArgs) Handles btnSurvey.Click
        Response.Redirect("surveys.aspx")
    End Sub

#End Region

#Region "Security Utilities"
    Private Sub InitializeRoleBasedSecurity()
        Dim oSecurity       As RoleBasedSecurity
        Dim sAllowedRoles() As String

        oSecurity = New RoleBasedSecurity
        sAllowedRoles = CType(Session("Roles"), String())
        oSecurity.RestoreRoles(sAllowedRoles)
        oSecurity = Nothing
    End Sub

    '
    ' If the user is not a survey administrator or a survey owner,
    ' proceed to the survey page
    '
    Private Sub RefuseUnauthorizedRoles()
        Dim bIsAdministrator As Boolean
        Dim bIsOwner As Boolean

        bIsAdministrator = User.IsInRole("SurveyAdministrator")
        bIsOwner = User.IsInRole("SurveyOwner")
        ' And evaluates both checks; the redirect happens only when the user has neither role.
        If bIsAdministrator = False And bIsOwner = False Then
            Response.Redirect("surveys.aspx")
        End If
    End Sub
#End Region

#Region "Web Method Invocation Wrapper"
    ''' <summary>
    ''' Asks BusinessLogic for the survey's questions as XML, passing sTitle and iCount on to that
    ''' call, and loads the XML into a typed GetQuestion dataset. The result stays Nothing unless
    ''' the call returned non-empty XML with RETURN_SUCCESS. An exception from the service is
    ''' swallowed.
    ''' </summary>
    Private Function GetQuestionsDataSet(sSurveyId As String, ByRef sTitle As String, ByRef iCount As Integer) As GetQuestion
        Dim oRecords            As GetQuestion
        Dim iStatusId           As Integer
        Dim oService            As BusinessLogic
        Dim sXMLDataSet         As String
        Dim oDocument           As XmlDocument
        Dim oAttribute          As XmlAttribute
        Dim oStringReader       As StringReader

        oRecords = New GetQuestion
        oService = New BusinessLogic
        oDocument = New XmlDocument
        sTitle = ""

        Try
            sXMLDataSet = oService.GetQuestions(sSurveyId, sTitle, iCount, iStatusId)
        Catch exc As Exception
        Finally
            oService = Nothing
        End Try

        ' by design, zero length is an acceptable count
        If sXMLDataSet <> String.Empty Then
            Select Case iStatusId
                Case RETURN_SUCCESS
                    oDocument.LoadXml(sXMLDataSet)
                    oStringReader = New StringReader(sXMLDataSet)
                    oDocument.Load(oStringReader)
                    ' The xml declaration is required by the xml document object
                    ' and leads to a self-generated, fatal compiler error
                    ' Remove the generated tag and insert one that references
                    ' this namespace to permit validation and acceptance
                    ' in the DataSet object
                    oAttribute = oDocument.CreateAttribute("xmlns")
                    ' The xmlns attribute is added to the first node with the typed dataset's
                    ' namespace. ReadXml then reads the re-serialized InnerXml, so the added
                    ' namespace is part of what the dataset parses.
                    oDocument.FirstChild.Attributes.Append(oAttribute)
                    oDocument.FirstChild.Attributes("xmlns").Value = "http://tempuri.org/GetQuestion.xsd"
                    oRecords.ReadXml(New StringReader(oDocument.InnerXml), XmlReadMode.ReadSchema)
                    GetQuestionsDataSet = oRecords
                ' Nothing is assigned for this or any unlisted status, so the function returns
                ' Nothing and InitializeDisplay draws no rows.
                Case RETURN_INVALID_SURVEY_NUMBER
                    ' bad paramter
                Case ERROR_CONNECTION_TROUBLE
                    ' nonexistent survey
            End Select
        End If

    End Function
#End Region

#Region "Display Utilities"

#Region "Page Initialization"
    ''' <summary>
    ''' Resolves the survey id, fetches its questions, and fills the title label and QuestionTable
    ''' with a header plus one row per question. An "id" in the query string is moved into the
    ''' session and the page is reloaded without it. Refreshes and the redirects from
    ''' RespondToUserAction then work from the session's "SurveyId".
    ''' </summary>
    Private Sub InitializeDisplay()
        Dim oRecords    As GetQuestion
        Dim iCount      As Integer
        Dim sTitle      As String
        Dim sSurveyId   As String

        oRecords = Nothing
        sSurveyId = CType(Session("Key"), String)
        iCount = 0
        sTitle = ""

        sSurveyId = Request.QueryString("id")

        ' A missing "id" is Nothing, which VB compares as equal to "", so it takes the session
        ' branch.
        If sSurveyId > "" Then
            ' enter from survey page
            ' remember survey id context
            ' return if the page is refreshed
            Session.Add("SurveyId", sSurveyId)
            ' The redirect ends this request; the reloaded page takes the Else branch.
            Response.Redirect("questions.aspx")
        Else
            ' must be a refresh
            ' or response.redirect
            sSurveyId = CType(Session("SurveyId"), String)
        End If

        ' An exception leaves oRecords as Nothing, and the page still renders with the count label
        ' visible.
        Try
            oRecords = GetQuestionsDataSet(sSurveyId, sTitle, iCount)
        Catch exc As Exception
        End Try
        ' Encoded because Label.Text is written into the page as HTML.
        lblSurvey.Text = Server.HtmlEncode(sTitle)
        Session.Add("Survey", sTitle)

        lblQuestionCount.Visible = True

        ' lblQuestionCount stays visible with no rows. The header is added and the label hidden
        ' only when at least one question exists.
        If Not oRecords Is Nothing AndAlso Not oRecords.Question Is Nothing Then
            If oRecords.Question.Count > 0 Then
                AppendQuestionTableRow(True, String.Empty, 0, String.Empty, iCount)
                lblQuestionCount.Visible = False
            End If
            For Each oQuestion As GetQuestion.QuestionRow In oRecords.Question.Rows
                ' iCount, the total from the service, goes to every row so each can build its move
                ' link.
                AppendQuestionTableRow(False, CStr(oQuestion.Id), CInt(oQuestion.Index), oQuestion._Text, iCount)
            Next
        End If

    End Sub
#End Region

#Region "User Action on Questions"
    ''' <summary>
    ''' Performs the delete or move named by "action" on question "qid", but only when the query
    ''' string's QUERY_TOKEN value equals ActionToken(). Other actions or a mismatched token do
    ''' nothing. Every performed action redirects to bare questions.aspx whatever the status, which
    ''' drops the query string so a browser refresh does not repeat it.
    ''' </summary>
    Private Sub RespondToUserAction()
        Dim iCode                   As Integer
        Dim sURLAction              As String
        Dim sKey                    As String
        Dim sQId                    As String
        Dim sIndex                  As String
        Dim oService                As BusinessLogic
        Dim oException              As Exception

        sKey = CType(Session("Key"), String)
        sURLAction = Request.QueryString("action")
        sQId = Request.QueryString("qid")
        sIndex = Request.QueryString("index")

        If Request.QueryString.Count > 0 AndAlso Request.QueryString(QUERY_TOKEN) = ActionToken() Then
            Select Case sURLAction
                Case "delete"
                    oService = New BusinessLogic
                    Try
                        ' An exception, including one from CInt on a missing or non-numeric qid,
                        ' is caught, and the redirect below still happens.
                        oService.DeleteQuestion(sKey, CInt(sQId), iCode)
                    Catch oException
                    Finally
                        oService = Nothing
                    End Try
                    Select Case iCode
                        Case RETURN_SUCCESS
                            Response.Redirect("questions.aspx")
                        Case RETURN_ACCESS_DENIED
                            Response.Redirect("questions.aspx")
                        Case ERROR_CONNECTION_TROUBLE
                            Response.Redirect("questions.aspx")
                        Case Else
                            Response.Redirect("questions.aspx")
                    End Select
                Case "move"
                    oService = New BusinessLogic
                    Try
                        ' "index" is the target position, as written into the Move links by
                        ' AppendQuestionTableRow.
                        oService.MoveQuestion(sKey, CInt(sQId), CInt(sIndex), iCode)
                    Catch oException
                    Finally
                        oService = Nothing
                    End Try
                    Select Case iCode
                        Case RETURN_SUCCESS
                            Response.Redirect("questions.aspx")
                        Case RETURN_ACCESS_DENIED
                            Response.Redirect("questions.aspx")
                        Case ERROR_CONNECTION_TROUBLE
                            Response.Redirect("questions.aspx")
                        Case Else
                            Response.Redirect("questions.aspx")
                    End Select
            End Select
        End If
    End Sub
#End Region

#Region "Populate Questions in Display"
    ''' <summary>
    ''' Builds one three-cell row (index, question, actions) and appends it to QuestionTable. The
    ''' header row is bold, holds the column titles and uses GRID_COLOR_HEADER. Data rows use
    ''' GRID_COLOR_DATA and get Edit and Delete links, plus a move link when the survey has more
    ''' than one question.
    ''' </summary>
    Private Sub AppendQuestionTableRow(bHeader As Boolean, _
                                     sId As String, _
                                     iIndex As Integer, _
                                     sQuestion As String, _
                                     iCount As Integer)
        Dim oRow            As New TableRow
        Dim oCell           As TableCell
        Dim cellIndex       As New TableCell
        Dim cellEdit        As TableCell
        Dim oEditHyperlink  As HyperLink
        Dim oDeleteLink     As HyperLink
        Dim oMoveLink       As HyperLink
        Dim oColor          As Color

        ' Not enough evidence in WebControls.Style
        ' that the self-determination approach to configuration will;
        ' work

        ' Configuration allows user settings for table color
        ' backgrounds on a standard base
        If bHeader Then
            oColor = GRID_COLOR_HEADER
        Else
            oColor = GRID_COLOR_DATA
        End If

        ' Insert cell
        cellIndex.Font.Bold = bHeader
        cellIndex.BackColor = oColor
        cellIndex.Width = Unit.Percentage(GRID_QUESTIONS_INDEX_WIDTH)
        cellIndex.VerticalAlign = VerticalAlign.Top

        ' Insert cell
        oCell = New TableCell
        oCell.Font.Bold = bHeader
        oCell.BackColor = oColor
        oCell.Width = Unit.Percentage(GRID_QUESTIONS_QUESTION_WIDTH)
        oCell.VerticalAlign = VerticalAlign.Top

        ' Insert cell
        cellEdit = New TableCell
        cellEdit.Font.Bold = bHeader
        cellEdit.BackColor = oColor
        cellEdit.Width = Unit.Percentage(GRID_QUESTIONS_ACTION_WIDTH)
        cellEdit.VerticalAlign = VerticalAlign.Top

        If bHeader Then
            cellIndex.Text = ""
            oCell.Text = "Question"
            cellEdit.Text = "Action"
        Else
            ' Example: index 3 shows as "3." aligned right.
            cellIndex.Text = CStr(iIndex) & "."
            cellIndex.HorizontalAlign = HorizontalAlign.Right
            ' Encoded so markup inside a question displays as text.
            oCell.Text = Server.HtmlEncode(sQuestion)

            oEditHyperlink = New HyperLink
            oEditHyperlink.Text = "Edit"
            oEditHyperlink.NavigateUrl = BuildQueryString("editquestion.aspx", "qid", sId)
            cellEdit.Controls.Add(oEditHyperlink)
            oDeleteLink = New HyperLink
            oDeleteLink.Text = "Delete"
            ' Delete and move links point back to this page; RespondToUserAction carries them out
            ' on the next load.
            oDeleteLink.NavigateUrl = BuildQueryString("questions.aspx", _
                                                  "qid", sId, _
                                                     "delete")
            Dim sPipe1 As New Label
            sPipe1.Text = " | "
            cellEdit.Controls.Add(sPipe1)
            cellEdit.Controls.Add(oDeleteLink)
            oMoveLink = New HyperLink

            ' The top row wraps to the end. With iCount 5, the top question gets Move Last
            ' targeting 5, while the question at index 3 gets Move Up targeting 2.
            If iIndex = GRID_INDEX_TOP_ROW Then
                oMoveLink.Text = "Move Last"
                oMoveLink.NavigateUrl = BuildQueryString("questions.aspx", _
                                                      "qid", sId, _
                                                      "move", _
                                                      CStr(iCount))
            Else
                oMoveLink.Text = "Move Up"
                oMoveLink.NavigateUrl = BuildQueryString("questions.aspx", _
                                                      "qid", sId, _
                                                      "move", _
                                                      CStr(iIndex - 1))
            End If

            Dim sPipe2 As New Label
            sPipe2.Text = " | "

            ' With a single question there is nowhere to move, so the separator and the move link
            ' built above are left out.
            If iCount > 1 Then
                cellEdit.Controls.Add(sPipe2)
                cellEdit.Controls.Add(oMoveLink)
            End If

        End If
        oRow.Width = Unit.Pixel(GRID_WIDTH_PIXELS)
        ' Cells are added in index, question, action order to line up with the header row's
        ' columns.
        oRow.Cells.Add(cellIndex)
        oRow.Cells.Add(oCell)
        oRow.Cells.Add(cellEdit)
        QuestionTable.Rows.Add(oRow)

    End Sub

#End Region

#End Region

End Class
