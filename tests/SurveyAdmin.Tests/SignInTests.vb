''' <summary>Signing in and out, and signing in while the back end is down.</summary>
Public Class SignInTests
    ''' <summary>
    ''' A known alias is greeted on default.aspx, and posting Button1 then passes through login.aspx
    ''' and validate.aspx to land on surveys.aspx.
    ''' </summary>
    <Fact>
    Public Sub SignInShowsTheAliasAndEndsOnSurveys()
        Dim b = New Browser("administrator").Open("default.aspx")
        Assert.Contains("Welcome to Survey Administration, administrator", b.Text)
        Assert.Equal({"default.aspx", "login.aspx", "validate.aspx", "surveys.aspx"}, b.Post("Button1").Visited)
        ' The alias made with Unique is never added with AddUser, so validation sends the sign-in
        ' to sorry.aspx.
        Assert.Equal("sorry.aspx", Browser.SignIn(Unique("stranger")).Page)
    End Sub

    <Fact>
    Public Sub SignOutAndTryAgainLeadThroughLogin()
        Dim b = Browser.SignIn("administrator").Post("btnLogOut")
        Assert.Equal("exit.aspx", b.Page)
        ' Signing in again from exit.aspx repeats the same login and validate chain that the first
        ' sign-in takes.
        Assert.Equal({"exit.aspx", "login.aspx", "validate.aspx", "surveys.aspx"}, b.Post("btnLogin").Visited)
        Dim s = Browser.SignIn(Unique("stranger")).Post("btnTryAgain")
        ' The alias is still unknown, so try again runs the chain once more and lands back on
        ' sorry.aspx.
        Assert.Equal({"sorry.aspx", "login.aspx", "validate.aspx", "sorry.aspx"}, s.Visited)
    End Sub

    <Fact>
    Public Sub WithTheBackEndStoppedSigningInEndsOnSorry()
        ' The back end is started again in Finally, so a failing assertion does not leave it
        ' stopped for the tests that follow.
        Backend("stop")
        Try
            ' validate.aspx itself sends him to sorry.aspx on the connection trouble code.
            Assert.Equal({"default.aspx", "login.aspx", "validate.aspx", "sorry.aspx"}, Browser.SignIn("administrator").Visited)
        Finally
            Backend("start")
        End Try
    End Sub
End Class
