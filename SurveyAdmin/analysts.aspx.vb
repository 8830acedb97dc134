Option Strict On
Option Explicit On 

Imports System.Web.UI.WebControls

''' <summary>
''' Lists the analysts of the survey held in session in two tables, one for denied and one for
''' granted, and lets an administrator or owner switch each analyst's permission. Page_Load first
''' restores the session's roles and turns away other users. It then carries out any grant or revoke
''' request in the query string, and only after that builds the tables. GetAnalystsDataSet fetches
''' the list as XML through BusinessLogic and loads it into the typed Analysts dataset, whose rows
''' InitializeDisplay counts and passes to AppendAnalystsTableRow. Each grant or revoke link points
''' back to this page, and every action ends in a redirect to the page without a query string.
''' </summary>
Public Class AnalystsPage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "AnalystsPage"
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The order matters: roles are restored before the role check reads them, and a matching
    ''' action request redirects away before the tables are drawn, so the tables are never built
    ''' from data that predates the change.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Security.
        Me.InitializeRoleBasedSecurity()
        ' Response.Redirect ends the response, so a refused user does not reach the action or
        ' display steps below.
        Me.RefuseUnauthorizedRoles()

        ' Display logic.
        Me.RespondToUserAction()
        Me.InitializeDisplay()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Grant and revoke take effect as soon as their links are followed, so Cancel only
        ' navigates back to the question list.
        Response.Redirect("questions.aspx")
    End Sub

    Private Sub InitializeRoleBasedSecurity()
        Dim rbs As RoleBasedSecurity
        Dim asRoles() As String

        rbs = New RoleBasedSecurity()
        ' The roles come from session as a string array and are handed to RoleBasedSecurity before
        ' RefuseUnauthorizedRoles checks them.
        asRoles = CType(Session("Roles"), String())
        rbs.RestoreRoles(asRoles)
        rbs = Nothing
    End Sub

    Private Sub RefuseUnauthorizedRoles()
        ' Either role is enough; a user with neither is sent to the question list.
        If (User.IsInRole("SurveyAdministrator") Or User.IsInRole("SurveyOwner")) = False Then
            Response.Redirect("questions.aspx")
        End If
    End Sub

    Private Sub InitializeDisplay()
        Dim iDenied As Integer
        Dim iGranted As Integer
        Dim objAnalysts As Analysts
        Dim objAnalystRow As Analysts.AnalystRow

        lblSurvey.Text = CStr(Session("Survey"))

        objAnalysts = New Analysts()
        iDenied = 0
        iGranted = 0
        objAnalysts = Me.GetAnalystsDataSet(CStr(Session("SurveyId")))
        ' Both header rows are added first, so each table starts with its own header whatever the
        ' data holds.
        Me.AppendAnalystsTableRow(True, Constants.PermissionType.Denied, String.Empty, 0)
        Me.AppendAnalystsTableRow(True, Constants.PermissionType.Granted, String.Empty, 0)
        ' GetAnalystsDataSet returns Nothing unless the fetch succeeded; both counts then stay 0,
        ' both tables are hidden and both count labels shown.
        If Not (objAnalysts Is Nothing) Then
            For Each objAnalystRow In objAnalysts.Analyst.Rows
                ' A permission that is neither Denied nor Granted is not counted, and
                ' AppendAnalystsTableRow adds its row to no table.
                Select Case CInt(objAnalystRow.Permission)
                    Case Constants.PermissionType.Denied
                        iDenied += 1
                    Case Constants.PermissionType.Granted
                        iGranted += 1
                End Select
                Me.AppendAnalystsTableRow(False, CInt(objAnalystRow.Permission), objAnalystRow._Alias, CInt(objAnalystRow.Id))
            Next
        End If

        ' Example: rows with permissions Granted, Denied, Granted give iDenied = 1 and iGranted =
        ' 2, so both tables show and both count labels stay hidden; with no denied rows,
        ' lblDeniedCount shows and DeniedTable is hidden along with its header.
        If (iDenied > 0) Then
            Me.lblDeniedCount.Visible = False
        Else
            Me.lblDeniedCount.Visible = True
            Me.DeniedTable.Visible = False
        End If

        If (iGranted > 0) Then
            Me.lblGrantedCount.Visible = False
        Else
            Me.lblGrantedCount.Visible = True
            Me.AnalystsTable.Visible = False
        End If
    End Sub

    Private Sub RespondToUserAction()
        Dim sKey As String
        Dim sSurveyId As String
        Dim sAction As String
        Dim iUserId As Integer
        Dim sUserId As String
        Dim iReturn As Integer

        sKey = CStr(Session("Key"))
        sAction = Request.QueryString.Item("action")
        sUserId = Request.QueryString.Item("uid")
        iUserId = CInt(sUserId)
        sSurveyId = CStr(Session("SurveyId"))

        ' The query string is read above, but nothing changes unless it carries a token equal to
        ' ActionToken(); a request without one falls through to the display step.
        If Request.QueryString.Count > 0 AndAlso Request.QueryString(QUERY_TOKEN) = ActionToken() Then
            Select Case sAction
                Case "revoke"
                    Dim oBusinessLogic As SurveyAdminLogic.BusinessLogic

                    oBusinessLogic = New SurveyAdminLogic.BusinessLogic()
                    Try
                        ' iReturn is filled in by RevokeAnalyst; if the call throws it keeps 0,
                        ' and the Select below still redirects.
                        oBusinessLogic.RevokeAnalyst(sKey, sSurveyId, iUserId, iReturn)
                    Catch ex As Exception
                    End Try
                    oBusinessLogic = Nothing

                    ' Every outcome, success or error, redirects to the bare page, so a refresh
                    ' does not repeat the action and the tables are rebuilt from current data.
                    Select Case iReturn
                        Case Constants.RETURN_SUCCESS
                            Response.Redirect("analysts.aspx")
                        Case Constants.RETURN_INVALID_SURVEY_NUMBER
                            Response.Redirect("analysts.aspx")
                        Case Constants.RETURN_INVALID_USER_ID
                            Response.Redirect("analysts.aspx")
                        Case Constants.RETURN_ACCESS_DENIED
                            Response.Redirect("analysts.aspx")
                        Case Constants.ERROR_CONNECTION_TROUBLE
                            Response.Redirect("analysts.aspx")
                        Case Else
                            Response.Redirect("analysts.aspx")
                    End Select
                Case "grant"
                    Dim oBusinessLogic As SurveyAdminLogic.BusinessLogic

                    oBusinessLogic = New SurveyAdminLogic.BusinessLogic()
                    Try
                        ' Same flow as revoke: the Grant link on a denied analyst's row lands here
                        ' with that user's id.
                        oBusinessLogic.GrantAnalyst(sKey, sSurveyId, iUserId, iReturn)
                    Catch ex As Exception
                    End Try
                    oBusinessLogic = Nothing

                    Select Case iReturn
                        Case Constants.RETURN_SUCCESS
                            Response.Redirect("analysts.aspx")
                        Case Constants.RETURN_INVALID_SURVEY_NUMBER
                            Response.Redirect("analysts.aspx")
                        Case Constants.RETURN_INVALID_USER_ID
                            Response.Redirect("analysts.aspx")
                        Case Constants.RETURN_ACCESS_DENIED
                            Response.Redirect("analysts.aspx")
                        Case Constants.ERROR_CONNECTION_TROUBLE
                            Response.Redirect("analysts.aspx")
                        Case Else
                            Response.Redirect("analysts.aspx")
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds one two-cell row, alias and action, and files it by permission: Denied rows go to
    ''' DeniedTable and Granted rows to AnalystsTable. For header rows the permission only chooses
    ''' the table, which is how the two header calls give each table its own header.
    ''' </summary>
    Private Sub AppendAnalystsTableRow(ByVal bHeader As Boolean, ByVal iPermission As Integer, ByVal sAlias As String, ByVal iUserId As Integer)
        Dim tr As TableRow
        Dim tc1 As TableCell
        Dim tc2 As TableCell
        Dim hl As HyperLink
        Dim color As System.Drawing.Color

        tr = New TableRow()
        tc1 = New TableCell()
        tc2 = New TableCell()
        hl = New HyperLink()

        If bHeader Then
            color = Constants.GRID_COLOR_HEADER
        Else
            color = Constants.GRID_COLOR_DATA
        End If

        tc1.Font.Bold = bHeader
        tc1.BackColor = color
        tc1.Width = Unit.Percentage(Constants.GRID_ANALYSTS_ALIAS_WIDTH)

        tc2.Font.Bold = bHeader
        tc2.BackColor = color
        tc2.Width = Unit.Percentage(Constants.GRID_ANALYSTS_ACTION_WIDTH)

        If bHeader Then

            tc1.Text = "Alias"
            tc2.Text = "Action"
            
        Else

            ' The alias is HTML-encoded, so markup in an alias shows as plain text.
            tc1.Text = Server.HtmlEncode(sAlias)

            hl = New HyperLink()
            ' The link offers the opposite of the current state: a denied user gets Grant and a
            ' granted user gets Revoke. Each link points back to this page with the user id and
            ' the action.
            Select Case iPermission
                Case Constants.PermissionType.Denied
                    hl.Text = "Grant"
                    hl.NavigateUrl = Constants.BuildQueryString("analysts.aspx", "uid", CStr(iUserId), "grant")
                Case Constants.PermissionType.Granted
                    hl.Text = "Revoke"
                    hl.NavigateUrl = Constants.BuildQueryString("analysts.aspx", "uid", CStr(iUserId), "revoke")
            End Select
            tc2.Controls.Add(hl)

        End If

        tr.Width = Unit.Pixel(Constants.GRID_WIDTH_PIXELS)
        tr.Cells.Add(tc1)
        tr.Cells.Add(tc2)

        Select Case iPermission
            Case Constants.PermissionType.Denied
                Me.DeniedTable.Rows.Add(tr)
            Case Constants.PermissionType.Granted
                Me.AnalystsTable.Rows.Add(tr)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the filled dataset only when the XML is non-empty and the return code is
    ''' RETURN_SUCCESS; every other path reaches End Function and so returns Nothing, which
    ''' InitializeDisplay checks for.
    ''' </summary>
    Private Function GetAnalystsDataSet(ByVal sId As String) As Analysts
        Dim objAnalysts As Analysts
        Dim objBusinessLogic As SurveyAdminLogic.BusinessLogic
        Dim xmlDocument As System.Xml.XmlDocument
        Dim xmlAttribute As System.Xml.XmlAttribute
        Dim stringReader As System.IO.StringReader
        Dim sKey As String
        Dim sXml As String
        Dim iReturn As Integer

        objAnalysts = New Analysts()
        sKey = CStr(Session("Key"))
        objBusinessLogic = New SurveyAdminLogic.BusinessLogic()
        xmlDocument = New System.Xml.XmlDocument()
        ' With no resolver, loading the text fetches no external resources such as a DTD.
        xmlDocument.XmlResolver = Nothing
        Try
            sXml = objBusinessLogic.GetAnalysts(sKey, sId, iReturn)
        Catch ex As Exception
        End Try
        objBusinessLogic = Nothing

        If Not sXml = String.Empty Then
            Select Case iReturn
                Case Constants.RETURN_INVALID_SURVEY_NUMBER
                Case Constants.RETURN_ACCESS_DENIED
                Case Constants.RETURN_SUCCESS
                    Try
                        xmlDocument.LoadXml(sXml)
                        stringReader = New System.IO.StringReader(sXml)
                        xmlDocument.Load(stringReader)
                        ' A default namespace declaration is added to the root element, and
                        ' ReadXml then reads InnerXml, the text with that attribute, rather than
                        ' the original string, using the schema read mode.
                        xmlAttribute = xmlDocument.CreateAttribute("xmlns")
                        xmlDocument.FirstChild.Attributes.Append(xmlAttribute)
                        xmlDocument.FirstChild.Attributes("xmlns").Value = "http://tempuri.org/GetAnalysts.xsd"
                        objAnalysts.ReadXml(New System.IO.StringReader(xmlDocument.InnerXml), System.Data.XmlReadMode.ReadSchema)
                    Catch ex As Exception
                    End Try
                    ' If parsing fails, the dataset is still returned, possibly with no rows, and
                    ' the display treats it as an empty list.
                    Return objAnalysts
                Case Constants.ERROR_CONNECTION_TROUBLE
            End Select
        End If
    End Function

    ''' <summary>
    ''' AnalystsTable holds the granted analysts and DeniedTable the denied ones; each count label
    ''' shows only when its table has no data rows.
    ''' </summary>
    Protected WithEvents AnalystsTable As System.Web.UI.WebControls.Table
    Protected WithEvents lblSurvey As System.Web.UI.WebControls.Label
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents DeniedTable As System.Web.UI.WebControls.Table
    Protected WithEvents lblDeniedCount As System.Web.UI.WebControls.Label
    Protected WithEvents lblGrantedCount As System.Web.UI.WebControls.Label
End Class
