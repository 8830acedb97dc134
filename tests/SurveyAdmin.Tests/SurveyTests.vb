''' <summary>The surveys list, new survey, delete, analysts, survey code and results.</summary>
Public Class SurveyTests
    ''' <summary>
    ''' The owner, the analyst and the administrator each see a different part of the surveys list,
    ''' and only the administrator gets btnManageUsers.
    ''' </summary>
    <Fact>
    Public Sub EachRoleSeesItsOwnSurveys()
        Dim sOwner = Unique("owner"), sAnalyst = Unique("analyst"), sOwned = Unique("Owned"), sOther = Unique("Other")
        AddUser(sOwner, "SurveyOwner")
        AddUser(sAnalyst, "SurveyAnalyst")
        Dim o = AddSurvey(Browser.SignIn(sOwner), sOwned)
        ' Only sOwned is granted to the analyst, so sOther must stay hidden from both the owner
        ' and the analyst.
        o.Post("btnAnalysts").Click("Grant", sAnalyst)
        ' AddSurvey leaves the browser on another page, so surveys.aspx is opened again before its
        ' rows are read.
        Dim b = AddSurvey(Browser.SignIn("administrator"), sOther).Open("surveys.aspx")
        Assert.Contains(sOwner, b.Row(sOwned))
        Assert.Contains("administrator", b.Row(sOther))
        Assert.True(b.HasButton("btnManageUsers"))
        o.Open("surveys.aspx")
        Assert.Contains(sOwner, o.Row(sOwned))
        Assert.DoesNotContain(sOther, o.Text)
        Assert.False(o.HasButton("btnManageUsers"))
        Dim a = Browser.SignIn(sAnalyst)
        ' The analyst's row holds exactly the title followed by "Confidential View Results", so no
        ' owner alias shows in it.
        Assert.Equal(sOwned & " Confidential View Results", a.Row(sOwned))
        Assert.DoesNotContain(sOther, a.Text)
        Assert.False(a.HasButton("btnManageUsers"))
    End Sub

    ''' <summary>
    ''' Saving a title rejects an empty title, a title of 101 characters and a title that already
    ''' exists, while a good title moves on to questions.aspx.
    ''' </summary>
    <Fact>
    Public Sub NewSurveyNeedsAShortUniqueTitle()
        Dim sTitle = Unique("Survey")
        Dim b = Browser.SignIn("administrator").Post("btnNewSurvey")
        Assert.Equal("newsurvey.aspx", b.Page)
        Assert.Contains("Please type the title of the survey.", b.Post("btnSave", "txtSurvey", "").Text)
        Assert.Contains("The title is too long", b.Post("btnSave", "txtSurvey", New String("t"c, 101)).Text)
        Assert.Equal("questions.aspx", b.Post("btnSave", "txtSurvey", sTitle).Page)
        Assert.Contains(sTitle, b.Text)
        ' The duplicate save keeps the typed title in txtSurvey, and the first survey with that
        ' title is still listed.
        b.Open("surveys.aspx").Post("btnNewSurvey").Post("btnSave", "txtSurvey", sTitle)
        Assert.Contains("A survey with this title exists already.", b.Text)
        Assert.Equal(sTitle, b.Field("txtSurvey"))
        Assert.Contains(sTitle, b.Open("surveys.aspx").Text)
    End Sub

    <Fact>
    Public Sub DeleteTakesThatSurveyAway()
        Dim sGone = Unique("Gone"), sKept = Unique("Kept")
        ' Two surveys are added so the test shows that Delete removes only the named one and stays
        ' on surveys.aspx.
        Dim b = AddSurvey(AddSurvey(Browser.SignIn("administrator"), sGone), sKept)
        Assert.Equal("surveys.aspx", b.Open("surveys.aspx").Click("Delete", sGone).Page)
        Assert.DoesNotContain(sGone, b.Text)
        Assert.Contains(sKept, b.Text)
    End Sub

    <Fact>
    Public Sub GrantedAnalystSeesTheSurveyUntilRevoked()
        ' The alias contains an ampersand, so the markup check below can tell whether it was
        ' HTML-encoded.
        Dim sAnalyst = Unique("R&D"), sTitle = Unique("Granted")
        AddUser(sAnalyst, "SurveyAnalyst")
        Dim b = AddSurvey(Browser.SignIn("administrator"), sTitle).Post("btnAnalysts")
        Assert.Contains(sAnalyst, b.Table("DeniedTable"))
        ' Html is the raw markup, unlike Text, and the encoded alias between '>' and '<' shows
        ' that it was written as encoded element content.
        Assert.Contains(">" & WebUtility.HtmlEncode(sAnalyst) & "<", b.Html)
        Assert.Contains(sAnalyst, b.Click("Grant", sAnalyst).Table("AnalystsTable"))
        ' Each check signs in afresh as the analyst, so the grant and the revoke are seen from
        ' that user's own list.
        Assert.Contains(sTitle, Browser.SignIn(sAnalyst).Text)
        Assert.Contains(sAnalyst, b.Click("Revoke", sAnalyst).Table("DeniedTable"))
        Assert.DoesNotContain(sAnalyst, b.Table("AnalystsTable"))
        Assert.DoesNotContain(sTitle, Browser.SignIn(sAnalyst).Text)
    End Sub

    <Fact>
    Public Sub GetSurveyCodeShowsTheSurveysId()
        Dim sTitle = Unique("Code")
        Dim b = AddSurvey(Browser.SignIn("administrator"), sTitle).Open("surveys.aspx")
        ' Split('=') takes the text after the first '=' in the Edit link, so a link such as
        ' "x?id=42" yields "42".
        Dim sId = b.Link("Edit", sTitle).Split("="c)(1)
        b.Click("Edit", sTitle).Post("btnGetSurveyCode")
        Assert.Equal("getsurveycode.aspx", b.Page)
        Assert.Equal(sId, b.Field("txtSurveyCode"))
        Assert.Contains(sTitle, b.Text)
    End Sub

    <Fact>
    Public Sub ResultsCountEachAnswerForThoseAllowed()
        Dim sTitle = Unique("Results"), sRed = Unique("Red"), sBlue = Unique("Blue"), sAnalyst = Unique("analyst")
        Dim b = AddSurvey(Browser.SignIn("administrator"), sTitle)
        AddAnswer(AddAnswer(AddQuestion(b, Unique("Colour"), "RadioButton"), sRed), sBlue)
        ' The responses go straight into the database as one batch, with two rows for the Red
        ' answer and one for the Blue answer, each matched by answer text.
        Sql(String.Concat(From s In {sRed, sRed, sBlue} Select "INSERT INTO Responses (QuestionId, AnswerId) SELECT QuestionId, Id FROM Answers WHERE Text = '" & s & "';"))
        Dim sResults = b.Open("surveys.aspx").Link("View Results", sTitle)
        Assert.Equal("results.aspx", b.Open(sResults).Page)
        Assert.Contains(sTitle, b.Text)
        ' The results page writes each answer with Answer and Count attributes, so Red must count
        ' 2 and Blue 1.
        Assert.Contains("Answer=""" & sRed & """ Count=""2""", b.Text)
        Assert.Contains("Answer=""" & sBlue & """ Count=""1""", b.Text)
        Assert.Equal("surveys.aspx", b.Post("btnSurvey").Page)
        AddUser(sAnalyst, "SurveyAnalyst")
        ' An analyst who was never granted this survey and opens the results address directly ends
        ' on surveys.aspx.
        Assert.Equal("surveys.aspx", Browser.SignIn(sAnalyst).Open(sResults).Page)
    End Sub
End Class
