Public Class DefaultPage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeDisplay()
    End Sub

    ''' <summary>
    ''' Sends the browser to the sign-in page with no return address in the query.
    ''' </summary>
    Private Sub Button1_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.ServerClick
        Response.Redirect(Constants.PAGE_LOGIN)
    End Sub

    ''' <summary>
    ''' Shows the name carried by the request's principal. With no one signed in, the label is
    ''' typically empty.
    ''' </summary>
    Private Sub InitializeDisplay()
        ' Show the alias of the authenticated user.
        AliasLabel.Text = Context.User.Identity.Name
    End Sub

End Class
