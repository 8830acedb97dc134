''' <summary>Who may reach and change what: the rules the pages rest on.</summary>
Public Class AccessTests
    ''' <summary>
    ''' A survey owner who opens the user pages by address lands on sorry.aspx; Page is the last
    ''' segment of the final address, after Send has followed the redirects.
    ''' </summary>
    <Fact>
    Public Sub OnlyTheAdministratorReachesTheUsersPages()
        Dim sOwner = Unique("owner")
        AddUser(sOwner, "SurveyOwner")
        Dim b = Browser.SignIn(sOwner)
        Assert.Equal("sorry.aspx", b.Open("users.aspx").Page)
        Assert.Equal("sorry.aspx", b.Open("newuser.aspx").Page)
    End Sub

    <Fact>
    Public Sub AnOwnerCannotChangeAnotherOwnersWork()
        ' Unique adds a random suffix to each text, so these rows can't clash with rows that other
        ' tests left in the shared database.
        Dim sMe = Unique("owner"), sOther = Unique("owner"), sTitle = Unique("Mine"), sQuestion = Unique("Question"), sAnswer = Unique("Answer")
        AddUser(sMe, "SurveyOwner")
        AddUser(sOther, "SurveyOwner")
        Dim b = AddAnswer(AddQuestion(AddSurvey(Browser.SignIn(sMe), sTitle), sQuestion, "RadioButton"), sAnswer)
        Dim sAnswerEdit = b.Link("Edit", sAnswer), sAnswerDelete = b.Link("Delete", sAnswer)
        ' Open moves b to questions.aspx first, so the second Link reads that same page; the
        ' answer links above were taken while AddAnswer had left b on answers.aspx.
        Dim sQuestionEdit = b.Open("questions.aspx").Link("Edit", sQuestion), sQuestionDelete = b.Link("Delete", sQuestion)
        Dim sSurveyDelete = b.Open("surveys.aspx").Link("Delete", sTitle)
        ' The other owner needs a survey of his own to get a Delete link that carries his token.
        Dim sTheirs = Unique("Theirs"), o = AddSurvey(Browser.SignIn(sOther), sTheirs)
        o.Open(sAnswerEdit).Post("btnSave", "txtAnswer", "Changed")
        o.Open(sQuestionEdit).Post("btnSave", "txtQuestion", "Changed", "optionQuestionType", "Edit")
        ' With the token of his own links, so that the access rules refuse him and not the token.
        Dim sToken = Regex.Match(o.Open("surveys.aspx").Link("Delete", sTheirs), "token=\w+").Value
        For Each sDelete In {sAnswerDelete, sQuestionDelete, sSurveyDelete}
            o.Open(Regex.Replace(sDelete, "token=\w+", sToken))
        Next
        Assert.Contains(sTitle, b.Open("surveys.aspx").Text)
        ' Plain collapses the row to position, text and link names, so an edit that got through
        ' would show "Changed" here.
        Assert.Equal("1. " & sQuestion & " Edit | Delete", b.Click("Edit", sTitle).Row(sQuestion))
        Assert.Equal("1. " & sAnswer & " Edit | Delete", b.Open("answers.aspx").Row(sAnswer))
    End Sub

    <Fact>
    Public Sub AnAnalystCannotChangeQuestionsOrAnswers()
        Dim sAnalyst = Unique("analyst"), sQuestion = Unique("Question"), sAnswer = Unique("Answer")
        AddUser(sAnalyst, "SurveyAnalyst")
        Dim b = AddAnswer(AddQuestion(AddSurvey(Browser.SignIn("administrator"), Unique("Shared")), sQuestion, "CheckBox"), sAnswer)
        Dim sAnswerEdit = b.Link("Edit", sAnswer), sAnswerDelete = b.Link("Delete", sAnswer)
        Dim sQuestionEdit = b.Open("questions.aspx").Link("Edit", sQuestion)
        ' The analyst is granted this survey first, so the checks below test what an analyst who
        ' can reach it may still not change.
        b.Post("btnAnalysts").Click("Grant", sAnalyst)
        Dim a = Browser.SignIn(sAnalyst)
        Assert.Equal("surveys.aspx", a.Open(sAnswerDelete).Page)
        a.Open(sQuestionEdit).Post("btnSave", "txtQuestion", "Changed", "optionQuestionType", "Edit")
        a.Open(sAnswerEdit).Post("btnSave", "txtAnswer", "Changed")
        Assert.Equal("1. " & sQuestion & " Edit | Delete", b.Open("questions.aspx").Row(sQuestion))
        ' The refused edit asked for type Edit, so CheckBox here shows that the type was kept as
        ' well as the text.
        Assert.Equal("CheckBox", b.Click("Edit", sQuestion).Field("optionQuestionType"))
        Assert.Equal("1. " & sAnswer & " Edit | Delete", b.Open("answers.aspx").Row(sAnswer))
    End Sub
End Class
