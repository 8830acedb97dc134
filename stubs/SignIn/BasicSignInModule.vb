''' <summary>
''' Stand-in for IIS's Windows sign-in, which can't be had here. It takes the user name from the
''' request's HTTP Basic credentials (no password is checked), sets Context.User to an
''' authenticated identity of that name, and answers 401 with a Basic challenge where none came.
''' </summary>
Public Class BasicSignInModule
    Implements System.Web.IHttpModule

    Public Sub Init(ByVal oApplication As System.Web.HttpApplication) Implements System.Web.IHttpModule.Init
        AddHandler oApplication.AuthenticateRequest, AddressOf OnAuthenticateRequest
    End Sub

    Public Sub Dispose() Implements System.Web.IHttpModule.Dispose
    End Sub

    Private Sub OnAuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        Dim oApplication As System.Web.HttpApplication = CType(sender, System.Web.HttpApplication)
        Dim sHeader As String = oApplication.Request.Headers("Authorization")
        Dim sName As String = String.Empty

        If Not sHeader Is Nothing AndAlso sHeader.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then
            sName = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(sHeader.Substring(6).Trim())).Split(":"c)(0)
        End If
        If sName <> String.Empty Then
            oApplication.Context.User = New System.Security.Principal.GenericPrincipal( _
                New System.Security.Principal.GenericIdentity(sName, "Basic"), New String() {})
        Else
            oApplication.Response.StatusCode = 401
            oApplication.Response.AddHeader("WWW-Authenticate", "Basic realm=""SurveyAdmin""")
            oApplication.CompleteRequest()
        End If
    End Sub

End Class
