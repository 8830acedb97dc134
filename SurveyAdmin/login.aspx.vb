''' <summary>
''' Sign-in page: keeps the signed-in user's roles in the session, then goes on to validate.aspx,
''' which fetches the user's key and opens the surveys list.
''' </summary>
Public Class LoginPage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "LoginPage"
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The session's anonymous role stays where no role comes back.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim asRoles As String() = New RoleBasedSecurity().GetRoles()
        If Not asRoles Is Nothing AndAlso asRoles.Length > 0 Then
            Session.Add(Constants.SESSION_ROLES, asRoles)
        End If
        Response.Redirect(Constants.PAGE_VALIDATE)
    End Sub

End Class
