''' <summary>
''' On every load, looks up a key for the signed-in identity name through
''' SurveyAdminLogic.BusinessLogic.GetKey. On success the key is stored under Session("Key"), which
''' UsersPage reads, and the user goes to surveys.aspx. Any other result clears the session and
''' redirects to sorry.aspx.
''' </summary>
Public Class ValidatePage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'The Web Form Designer requires this call.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region " Page Life Cycle Handlers "
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        VerifyCredentials()
    End Sub
#End Region

#Region " User Defined Methods "
    Public Sub VerifyCredentials()
        Dim oBusiness As New SurveyAdminLogic.BusinessLogic
        Dim iResultCode As Integer
        Dim sKey As String

        Try
            sKey = oBusiness.GetKey(System.Web.HttpContext.Current.User.Identity.Name, iResultCode)

        Catch ex As Exception
            iResultCode = ERROR_CONNECTION_TROUBLE
        End Try

        ' An exception from GetKey is mapped to ERROR_CONNECTION_TROUBLE above, so it ends on the
        ' same sorry.aspx path as a disabled account or any unknown code.
        Select Case iResultCode
            Case RETURN_SUCCESS
                Session.Add("Key", sKey)
                Response.Redirect("surveys.aspx")

            Case RETURN_INVALID_USER_ID 'User account is disabled
                Session.Clear()
                Response.Redirect("sorry.aspx")

            Case ERROR_CONNECTION_TROUBLE
                Session.Clear()
                Response.Redirect("sorry.aspx")

            Case Else
                Session.Clear()
                Response.Redirect("sorry.aspx")

        End Select

        oBusiness = Nothing

    End Sub
#End Region

End Class
