''' <summary>The administrator manages the users.</summary>
Public Class UserTests
    ''' <summary>
    ''' Adding a user checks for an empty alias, an alias of 101 characters, a missing role and then
    ''' a duplicate alias, and a good entry returns to users.aspx.
    ''' </summary>
    <Fact>
    Public Sub AdministratorAddsListsAndRemovesUsers()
        Dim sOwner = Unique("owner"), sAnalyst = Unique("analyst")
        Dim b = Browser.SignIn("administrator").Post("btnManageUsers")
        Assert.Equal("newuser.aspx", b.Post("btnAddUser").Page)
        Assert.Contains("Please type the alias.", b.Post("btnSave", "txtAlias", "", "optionRole", "SurveyOwner").Text)
        Assert.Contains("The alias is too long", b.Post("btnSave", "txtAlias", New String("u"c, 101)).Text)
        ' Passing Nothing for optionRole leaves no role chosen.
        Assert.Contains("Please choose the role of the user.", b.Post("btnSave", "txtAlias", sOwner, "optionRole", Nothing).Text)
        Assert.Equal("users.aspx", b.Post("btnSave", "txtAlias", sOwner, "optionRole", "SurveyOwner").Page)
        b.Post("btnAddUser").Post("btnSave", "txtAlias", sAnalyst, "optionRole", "SurveyAnalyst")
        ' users.aspx shows one table per role, and the new owner must not appear in the analysts
        ' table.
        Assert.Contains("administrator", b.Table("AdministratorTable"))
        Assert.Contains(sOwner, b.Table("OwnersTable"))
        Assert.Contains(sAnalyst, b.Table("AnalystsTable"))
        Assert.DoesNotContain(sOwner, b.Table("AnalystsTable"))
        ' The duplicate check goes by alias alone, so the same alias with another role is still
        ' refused.
        Assert.Contains("A user with this alias exists already.", b.Post("btnAddUser").Post("btnSave", "txtAlias", sOwner, "optionRole", "SurveyAnalyst").Text)
        b.Open("users.aspx").Click("Remove", sAnalyst)
        Assert.DoesNotContain(sAnalyst, b.Text)
        Assert.Contains(sOwner, b.Text)
        ' After removal, the analyst's sign-in ends on sorry.aspx, just as it does for an unknown
        ' alias.
        Assert.Equal("sorry.aspx", Browser.SignIn(sAnalyst).Page)
    End Sub
End Class
