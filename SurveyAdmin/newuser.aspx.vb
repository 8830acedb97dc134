Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Web.Security
Imports SurveyAdminLogic

Public Class NewUserPage
    Inherits Page
#Region "Field Declarations"
    ''' <summary>
    ''' Posted values are read from Request.Form by these names rather than from the controls,
    ''' because on a postback Page_Load runs InitializeDisplay before btnSave_Click and resets
    ''' txtAlias.Text and the role selection. The names must stay equal to the control IDs.
    ''' </summary>
    Private Const FORM_CONTROL_TEXT_ALIAS             As String = "txtAlias"
    Private Const FORM_CONTROL_TYPE_ROLE              As String = "optionRole"
#End Region

#Region "Event Declarations"

    Protected WithEvents lblLongName              As Label
    Protected WithEvents lblShortName             As Label
    Protected WithEvents btnSave                  As Button
    Protected WithEvents optionRole               As RadioButtonList
    Protected WithEvents btnCancel                As Button
    Protected WithEvents lblLoginName             As Label
    Protected WithEvents lblUserType              As Label
    Protected WithEvents lblMissingUserType       As Label
    Protected WithEvents lblDuplicate             As Label
    Protected WithEvents txtAlias                 As TextBox
#End Region

#Region "Web Form Designer Generated Code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "NewUserPage"
    End Sub

    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region
#Region "Page Event Handlers"

    ''' <summary>
    ''' Roles saved in the session under "Roles" are handed to RoleBasedSecurity before the
    ''' User.IsInRole checks in the calls that follow.
    ''' </summary>
    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        '
        ' Put user code to initialize the page here
        '
        InitializeRoleBasedSecurity()
        ' Non-administrators are redirected, and Response.Redirect ends the request, so
        ' InitializeDisplay and the save handler run only for users in the SurveyAdministrator
        ' role.
        RefuseUnauthorizedRoles()
        InitializeDisplay()

    End Sub
#End Region

#Region "Event Handler Cascade"
    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        SaveUser()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect("users.aspx")
    End Sub
#End Region

#Region "Web Method Invocation Wrapper"
    ''' <summary>
    ''' Reads the posted alias and role, keeps them in the session, validates them, then calls
    ''' BusinessLogic.InsertUser and picks a redirect from the status. Every path ends in a
    ''' redirect: validation failures and a duplicate go back to newuser.aspx with an error code,
    ''' and all other outcomes go to users.aspx.
    ''' </summary>
    Private Sub SaveUser()
        Dim iStatusId       As Integer
        Dim oService        As BusinessLogic
        Dim sKey            As String
        Dim sLoginName      As String
        Dim sRoleType       As String
        Dim iType           As Integer

        oService = New BusinessLogic
        sKey = CStr(Session("Key"))
        sLoginName = Request.Form(FORM_CONTROL_TEXT_ALIAS)
        sRoleType = Request.Form(FORM_CONTROL_TYPE_ROLE)
        iType = GetRoleType(sRoleType)

        ' Stored before validation so that, when a check below redirects back here,
        ' InitializeDisplay can refill the alias box and role list from "User" and "UserRole".
        Session.Add("User", sLoginName)
        Session.Add("UserRole", iType)

        ' Each check sets "Code" and redirects on failure, which ends the request. The first
        ' failing check wins, and InsertUser is reached only with an alias of allowed length and a
        ' chosen role.
        ValidateMinimumLength(sLoginName)
        ValidateMaximumLength(sLoginName)
        ValidateRoleTypeIsSelected(iType)

        Try
            oService.InsertUser(sKey, sLoginName, iType, iStatusId)
        Catch exc As Exception

        End Try
        oService = Nothing

        Select Case iStatusId
            Case RETURN_SUCCESS
                Response.Redirect("users.aspx")
            ' The session still holds the alias and role, so the form reopens with them filled in
            ' and lblDuplicate shown.
            Case RETURN_DUPLICATE_USER
                ' operation failed
                ' clear name and reenter
                Session.Add("Code", ERROR_DUPLICATE_USER)
                Response.Redirect("newuser.aspx")
            ' Access denied and unlisted statuses go to users.aspx exactly as success does, with
            ' no error code set.
            Case RETURN_ACCESS_DENIED
                ' unauthorized access
                ' redirect to follow on
                Response.Redirect("users.aspx")
            Case Else
                ' serious error
                ' go to main menu
                Response.Redirect("users.aspx")
        End Select
    End Sub
#End Region

#Region "Security Utilities"
    '
    ' If the user is not a survey administrator, proceed to the users page
    '
    Private Sub RefuseUnauthorizedRoles()
        Dim bIsAdministrator As Boolean

        bIsAdministrator = User.IsInRole("SurveyAdministrator")
        If bIsAdministrator = False Then
            Response.Redirect("users.aspx")
        End If
    End Sub

    Private Sub InitializeRoleBasedSecurity()
        Dim oSecurity       As RoleBasedSecurity
        Dim sAllowedRoles() As String

        oSecurity = New RoleBasedSecurity
        sAllowedRoles = CType(Session("Roles"), String())
        oSecurity.RestoreRoles(sAllowedRoles)
        oSecurity = Nothing
    End Sub
#End Region

#Region "Display Utilities"

#Region "Page Initialization"
    ''' <summary>
    ''' Enables input only for administrators and shows at most one error label, chosen by the
    ''' "Code" left by a failed save. When a code is present it restores the alias and role from the
    ''' session and then resets the code; otherwise the form starts empty with DEFAULT_ROLE_TYPE.
    ''' </summary>
    Private Sub InitializeDisplay()
        Dim bIsAdministrator        As Boolean
        Dim sLoginName              As String
        Dim iCode                   As Integer
        Dim iRoleType               As Integer

        bIsAdministrator = User.IsInRole("SurveyAdministrator")
        ' A missing "Code" entry converts to 0, so a first visit takes the no-error path.
        iCode = CType(Session("Code"), Integer)
        sLoginName = ""
        iRoleType = DEFAULT_ROLE_TYPE

        btnCancel.Enabled = bIsAdministrator
        btnSave.Enabled = bIsAdministrator

        optionRole.Enabled = bIsAdministrator
        txtAlias.Enabled = bIsAdministrator

        lblDuplicate.Visible = False
        lblLongName.Visible = False
        lblShortName.Visible = False
        lblMissingUserType.Visible = False
        If iCode > 0 Then
            Select Case iCode
                Case ERROR_DUPLICATE_USER
                    lblDuplicate.Visible = True
                Case ERROR_INVALID_LENGTH_USER
                    lblLongName.Visible = True
                Case ERROR_MISSING_TEXT_USER
                    lblShortName.Visible = True
                Case ERROR_MISSING_TYPE_USER
                    lblMissingUserType.Visible = True
            End Select
            ' Session.Add replaces the entry, so the message appears once and a later refresh
            ' shows an empty form.
            Session.Add("Code", ERROR_NO_ERROR)
            sLoginName = CType(Session("User"), String)
            iRoleType = CType(Session("UserRole"), Integer)
        End If
        txtAlias.Text = sLoginName
        PresetRoleType(iRoleType)

    End Sub
#End Region

#Region "Role Type Query"
    ''' <summary>
    ''' Any other text, including a missing value when no radio button was chosen, yields
    ''' AnonymousUser, which ValidateRoleTypeIsSelected treats as no role selected.
    ''' </summary>
    Private Function GetRoleType(sRoleType As String) As Integer

        Select Case sRoleType
            Case "SurveyAdministrator"
                Return RoleType.SurveyAdministrator
            Case "SurveyOwner"
                Return RoleType.SurveyOwner
            Case "SurveyAnalyst"
                Return RoleType.SurveyAnalyst
        End Select

        Return RoleType.AnonymousUser

    End Function

#End Region

#Region "Field Validation Utilities"

    Private Sub ValidateMinimumLength(sAlias As String)

        If sAlias.Length < VALIDATE_MINIMUM_LENGTH_USER Then
            ' alias is too short
            ' display prior error message at new location
            Session.Add("Code", ERROR_MISSING_TEXT_USER)
            Response.Redirect("newuser.aspx")
        End If

    End Sub

    Private Sub ValidateMaximumLength(sAlias As String)

        If sAlias.Length > VALIDATE_MAXIMUM_LENGTH_USER Then
            ' alias is too long
            ' display prior error message at new location
            Session.Add("Code", ERROR_INVALID_LENGTH_USER)
            Response.Redirect("newuser.aspx")
        End If

    End Sub

    Private Sub ValidateRoleTypeIsSelected(iType As Integer)

        Select Case iType
            Case RoleType.SurveyAnalyst, RoleType.SurveyOwner, RoleType.SurveyAdministrator
                ' no further testing required
            Case RoleType.AnonymousUser
                Session.Add("Code", ERROR_MISSING_TYPE_USER)
                Response.Redirect("newuser.aspx")
        End Select

    End Sub

#End Region

#Region "Preload Form Controls"

    ''' <summary>
    ''' The item indexes assume the list order administrator, analyst, owner. AnonymousUser and any
    ''' unlisted value leave every item unselected.
    ''' </summary>
    Private Sub PresetRoleType(iType As Integer)
        Select Case iType
            Case RoleType.AnonymousUser

            Case RoleType.SurveyAdministrator
                optionRole.Items(0).Selected = True
            Case RoleType.SurveyAnalyst
                optionRole.Items(1).Selected = True
            Case RoleType.SurveyOwner
                optionRole.Items(2).Selected = True
        End Select
    End Sub

#End Region

#End Region

End Class
