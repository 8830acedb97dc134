Imports SurveyAdminLogic.BusinessLogic
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Lists the surveys the signed-in user may see. It also handles the delete links it renders
''' itself, and shows toolbar buttons according to role.
''' </summary>
Public Class SurveysPage
    Inherits System.Web.UI.Page


    ' ----------------------------------------------------------------------
    ' Entry points
    ' ----------------------------------------------------------------------

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order matters. Roles are restored before the role check, and RespondToUserAction
    ''' redirects after a delete before InitializeDisplay builds any rows. Response.Redirect ends
    ''' the request, so later steps do not run.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        InitializeRoleBasedSecurity()
        RefuseUnauthorizedRoles()
        RespondToUserAction()
        InitializeDisplay()

    End Sub

    Private Sub DataGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub btnNewSurvey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewSurvey.Click
        ' click the new survey button

        ' forward to the create a new survey page
        Response.Redirect("newsurvey.aspx")
    End Sub
    Private Sub btnLogOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogOut.Click
        ' click the sign out button
        Response.Redirect("exit.aspx")
    End Sub
    Private Sub btnManageUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManageUsers.Click
        ' click the manage user button
        Response.Redirect("users.aspx")
    End Sub

    ' ----------------------------------------------------------------------
    ' private methods
    ' ----------------------------------------------------------------------

    Private Sub RespondToUserAction()
        Dim iError As Int32
        Dim sKey As String
        Dim sAction As String
        Dim sSurveyId As String

        ' initialize local variables
        sKey = CStr(Session("Key"))
        sAction = Request.QueryString("action")
        sSurveyId = Request.QueryString("id")

        ' Only action "delete" does anything. Any other query string falls through to the normal
        ' listing.
        If Request.QueryString().Count > 0 AndAlso Request.QueryString(QUERY_TOKEN) = ActionToken() Then
            ' respond to the user's action
            Select Case sAction
                Case "delete"
                    ' user selected a survey to delete

                    ' create an instance of the business logic component
                    Dim objBusinessLogic As SurveyAdminLogic.BusinessLogic
                    objBusinessLogic = New SurveyAdminLogic.BusinessLogic()
                    Try
                        ' delete the survey
                        objBusinessLogic.DeleteSurvey(sKey, sSurveyId, iError)

                    Catch x As Exception
                        ' proceed and test iError
                    Finally
                        objBusinessLogic = Nothing
                    End Try
                    ' test iError
                    Select Case iError
                        Case Constants.RETURN_SUCCESS
                            ' the survey was deleted
                            ' refresh this page
                            Response.Redirect("surveys.aspx")
                        Case Constants.RETURN_ACCESS_DENIED
                            ' the survey does not exist or a different user owns it
                            ' refresh this page
                            Response.Redirect("surveys.aspx")
                        Case Constants.ERROR_CONNECTION_TROUBLE
                            Response.Redirect("surveys.aspx")
                        Case Else
                            Response.Redirect("surveys.aspx")
                    End Select
            End Select
        End If
    End Sub
    Private Sub InitializeRoleBasedSecurity()
        Dim objRoleBasedSecurity As RoleBasedSecurity
        objRoleBasedSecurity = New RoleBasedSecurity()
        objRoleBasedSecurity.RestoreRoles(CType(Session("Roles"), String()))

        objRoleBasedSecurity = Nothing
    End Sub
    Private Sub RefuseUnauthorizedRoles()
        ' Users with none of the three roles end on sorry.aspx. The results page refers them here
        ' for the same outcome.
        If (Not (User.IsInRole("SurveyAdministrator") Or _
            User.IsInRole("SurveyOwner") Or _
             User.IsInRole("SurveyAnalyst"))) Then
            ' no valid role. go to the sorry page
            Response.Redirect("sorry.aspx")
        End If
    End Sub
    Private Sub InitializeDisplay()
        Dim sKey As String

        ' initialize local variables
        sKey = CStr(Session("Key"))

        ' initialize local variables
        Dim bAdministrator, bOwner, bAnalyst As Boolean
        bAdministrator = User.IsInRole("SurveyAdministrator")
        bOwner = User.IsInRole("SurveyOwner")
        bAnalyst = User.IsInRole("SurveyAnalyst")

        ' toolbar
        btnLogOut.Enabled = (bAnalyst Or bOwner Or bAdministrator)
        ' The button is both hidden and disabled for anyone who is not an administrator.
        btnManageUsers.Visible = bAdministrator
        btnManageUsers.Enabled = bAdministrator
        ' Analysts cannot create surveys.
        btnNewSurvey.Enabled = (bOwner Or bAdministrator)

        ' initialize the display with the user's surveys
        Dim ds As Surveys
        ' An exception here leaves ds as Nothing, and the page then shows only the survey-count
        ' label.
        Try
            ds = GetSurveyDataSet(sKey)
        Catch x As Exception
            ' displays nothing
        End Try
        ' The label is shown by default and hidden only when at least one survey row exists. This
        ' covers a null dataset, a missing table and an empty table alike.
        lblSurveyCount.Visible = True
        If (Not ds Is Nothing) Then
            If (Not ds.Survey Is Nothing) Then
                If (ds.Survey.Count > 0) Then
                    lblSurveyCount.Visible = False

                    ' append a header row to the surveys table
                    AppendSurveyTableRow(bAdministrator, bOwner, bAnalyst, True, String.Empty, String.Empty, String.Empty)

                    ' get references to each of the survey
                    Dim Row As Surveys.SurveyRow
                    For Each Row In ds.Survey.Rows
                        AppendSurveyTableRow(bAdministrator, bOwner, bAnalyst, False, Row.Id, Row.Title, Row.Owner)
                    Next
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Adds one row of three cells. Widths are 40, 25 and 35 percent, which total 100. Data text is
    ''' HTML-encoded because TableCell.Text is written out as markup.
    ''' </summary>
    Private Sub AppendSurveyTableRow(ByVal bAdministrator As Boolean, ByVal bOwner As Boolean, ByVal bAnalyst As Boolean, ByVal bHeader As Boolean, ByVal sSurveyId As String, ByVal sTitle As String, ByVal sOwner As String)
        Dim tr As TableRow
        tr = New TableRow()

        ' create cells
        Dim cell As TableCell
        Dim cellOwner As TableCell
        Dim cellAction As TableCell
        Dim cellSpacer As Label
        Dim cellSpacer2 As Label
        Dim hyperlinkEdit As HyperLink
        Dim hyperlinkDelete As HyperLink
        cell = New TableCell()
        cellOwner = New TableCell()
        cellAction = New TableCell()
        cellSpacer = New Label()
        cellSpacer2 = New Label()
        hyperlinkEdit = New HyperLink()
        hyperlinkDelete = New HyperLink()
        Dim hyperlinkResults As HyperLink
        hyperlinkResults = New HyperLink()

        ' set color
        Dim clr As System.Drawing.Color
        If (bHeader) Then
            clr = Constants.GRID_COLOR_HEADER
        Else
            clr = Constants.GRID_COLOR_DATA
        End If

        ' format cells
        cell.Font.Bold = bHeader
        cell.BackColor = clr
        cell.Width = Unit.Percentage(Constants.GRID_SURVEYS_SURVEY_WIDTH)
        cellOwner.Font.Bold = bHeader
        cellOwner.BackColor = clr
        cellOwner.Width = Unit.Percentage(Constants.GRID_SURVEYS_OWNER_WIDTH)
        cellAction.Font.Bold = bHeader
        cellAction.BackColor = clr
        cellAction.Width = Unit.Percentage(Constants.GRID_SURVEYS_ACTION_WIDTH)

        ' check the header flag
        If (bHeader) Then
            ' set table headers
            cell.Text = "Survey"
            cellOwner.Text = "Owner"
            cellAction.Text = "Action"
        Else
            ' synthesize the data row
            cell.Text = Server.HtmlEncode(sTitle)
            If (bOwner Or bAdministrator) Then
                cellOwner.Text = Server.HtmlEncode(sOwner)
            Else
                ' Analysts see "Confidential" instead of the owner's name.
                cellOwner.Text = "Confidential"
            End If
            ' Edit and Delete links appear only for owners and administrators. View Results is
            ' added for every role.
            If (bOwner Or bAdministrator) Then
                ' populate table rows
                hyperlinkEdit = New HyperLink()
                hyperlinkEdit.Text = "Edit"
                hyperlinkEdit.NavigateUrl = Constants.BuildQueryString("questions.aspx", "id", sSurveyId)
                cellAction.Controls.Add(hyperlinkEdit)
                cellSpacer.Text = " | "
                cellAction.Controls.Add(cellSpacer)
                hyperlinkDelete = New HyperLink()
                hyperlinkDelete.Text = "Delete"
                ' Links back to this page with the survey id and "delete", the one action
                ' RespondToUserAction handles.
                hyperlinkDelete.NavigateUrl = Constants.BuildQueryString("surveys.aspx", "id", sSurveyId, "delete")
                cellAction.Controls.Add(hyperlinkDelete)
                cellSpacer2.Text = " | "
                cellAction.Controls.Add(cellSpacer2)
            End If
            hyperlinkResults = New HyperLink()
            hyperlinkResults.Text = "View Results"
            hyperlinkResults.NavigateUrl = Constants.BuildQueryString("results.aspx", "id", sSurveyId)
            cellAction.Controls.Add(hyperlinkResults)
        End If

        ' add cells to the table
        tr.Width = Unit.Pixel(Constants.GRID_WIDTH_PIXELS)
        tr.Cells.Add(cell)
        tr.Cells.Add(cellOwner)
        tr.Cells.Add(cellAction)

        ' add row to the table
        Me.SurveyTable.Rows.Add(tr)

    End Sub
    ''' <summary>
    ''' Returns a filled dataset only when iError is 0 and a non-empty string came back. Codes 1004
    ''' and 2001, any other code, or an empty result fall through and return Nothing.
    ''' </summary>
    Private Function GetSurveyDataSet(ByVal sKey As String) As Surveys
        ' retrieve the user's surveys
        Dim iError As Int32
        Dim sSurveys As String

        ' create a dataset of user's surveys
        Dim ds As New Surveys()
        Dim objBusinessLogic As New SurveyAdminLogic.BusinessLogic()
        Dim xmlDoc As New System.Xml.XmlDocument()
        ' Stops the parser from fetching external DTDs or entities referenced by the returned XML.
        xmlDoc.XmlResolver = Nothing
        Try
            ' marshal the call to database tier
            sSurveys = objBusinessLogic.GetSurveys(sKey, iError)
        Catch x As Exception
        End Try
        objBusinessLogic = Nothing
        ' VB string comparison treats Nothing as equal to String.Empty, so a null result also
        ' skips parsing.
        If sSurveys <> String.Empty Then
            ' validate the error state
            Select Case iError
                Case Constants.RETURN_ACCESS_DENIED
                Case Constants.RETURN_SUCCESS
                    xmlDoc.LoadXml(sSurveys)
                    'load the Xml into the XMLDocument 
                    Dim strReader As New System.IO.StringReader(sSurveys)
                    'Create an XML reader for this file 
                    xmlDoc.Load(strReader)
                    'load it into the xml document 
                    Dim objNameSpaceNode As System.Xml.XmlAttribute
                    objNameSpaceNode = xmlDoc.CreateAttribute("xmlns") 'change the default namespace 
                    xmlDoc.FirstChild.Attributes.Append(objNameSpaceNode)
                    ' Adding an xmlns attribute through the DOM does not move existing elements
                    ' into that namespace. Reparsing the serialized InnerXml does, so the dataset
                    ' reads that text rather than the document itself.
                    xmlDoc.FirstChild.Attributes("xmlns").Value = "http://tempuri.org/GetSurveys.xsd" 'set the namespace element 
                    ds.ReadXml(New System.IO.StringReader(xmlDoc.InnerXml), System.Data.XmlReadMode.ReadSchema)
                    'write to the dataset 
                    Return ds
                Case Constants.ERROR_CONNECTION_TROUBLE
                Case Else
            End Select
        End If

    End Function


#Region " Web Form Designer Generated Code "

    Protected WithEvents SurveyTable As System.Web.UI.WebControls.Table
    Protected WithEvents lblSurveyCount As System.Web.UI.WebControls.Label
    Protected WithEvents btnNewSurvey As System.Web.UI.WebControls.Button
    Protected WithEvents btnLogOut As System.Web.UI.WebControls.Button
    Protected WithEvents btnManageUsers As System.Web.UI.WebControls.Button

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "SurveysPage"

    End Sub

#End Region


End Class
