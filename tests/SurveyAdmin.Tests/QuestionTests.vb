''' <summary>A survey's questions and a question's answers.</summary>
Public Class QuestionTests
    <Fact>
    Public Sub QuestionsOfEachKindWithTheirErrorsAndAnEdit()
        ' AddSurvey leaves b on the new survey's questions.aspx, and every later step works from
        ' there.
        Dim b = AddSurvey(Browser.SignIn("administrator"), Unique("Questions"))
        Assert.Contains("This survey has no questions.", b.Text)
        Assert.Contains("Create a new question for the survey", b.Post("btnQuestion").Text)
        Assert.Contains("Please type the question.", b.Post("btnSave", "txtQuestion", "", "optionQuestionType", "Edit").Text)
        ' A text of 101 q's draws the length message; no type is passed, so Post sends whichever
        ' type radio the re-shown form has checked.
        Assert.Contains("The question is too long", b.Post("btnSave", "txtQuestion", New String("q"c, 101)).Text)
        ' A value of Nothing removes optionQuestionType from the posted form, as if no radio
        ' button were checked.
        Assert.Contains("Please choose the type of the question.", b.Post("btnSave", "txtQuestion", "Typeless", "optionQuestionType", Nothing).Text)
        Dim sText = Unique("Name")
        Assert.Equal("questions.aspx", b.Post("btnSave", "txtQuestion", sText, "optionQuestionType", "Edit").Page)
        Assert.Contains(sText, b.Text)
        ' Unlike the Edit type, which returned to questions.aspx, each choice type lands on
        ' answers.aspx to take its answers; AddQuestion reopens questions.aspx each time.
        For Each sType In {"RadioButton", "DropDown", "SSListBox", "MSListBox", "CheckBox"}
            Dim sChoice = Unique(sType)
            Assert.Equal("answers.aspx", AddQuestion(b, sChoice, sType).Page)
            Assert.Contains(sChoice, b.Text)
        Next
        ' The duplicate is refused on its text alone, though its type differs.
        Assert.Contains("The survey has this question already.", AddQuestion(b, sText, "DropDown").Text)
        b.Open("questions.aspx").Click("Edit", sText)
        Assert.Contains("This is a question in the survey", b.Text)
        Assert.Equal(sText, b.Field("txtQuestion"))
        Assert.Equal("Edit", b.Field("optionQuestionType"))
        Dim sNew = Unique("Renamed")
        ' Six questions are listed: the Edit one and five choice ones, so "6. " with no seventh
        ' shows the rename added none.
        b.Post("btnSave", "txtQuestion", sNew, "optionQuestionType", "CheckBox").Open("questions.aspx")
        Assert.Contains("6. ", b.Text)
        Assert.Contains(sNew, b.Text)
        Assert.DoesNotContain(sText, b.Text)
        Assert.Equal("CheckBox", b.Click("Edit", sNew).Field("optionQuestionType"))
    End Sub

    <Fact>
    Public Sub MoveUpMoveLastAndDeleteGiveTheOrderShown()
        Dim sA = Unique("Alpha"), sB = Unique("Bravo"), sC = Unique("Charlie")
        Dim b = AddSurvey(Browser.SignIn("administrator"), Unique("Order"))
        For Each s In {sA, sB, sC}
            ' Edit questions return to questions.aspx, so b stays on the list whose links are
            ' clicked below.
            AddQuestion(b, s, "Edit")
        Next
        ' From A, B, C: Move Up on C gives A, C, B; Move Last on A gives C, B, A; Delete on B
        ' leaves C, A.
        AssertListed(b.Click("Move Up", sC), sA, sC, sB)
        AssertListed(b.Click("Move Last", sA), sC, sB, sA)
        AssertListed(b.Click("Delete", sB), sC, sA)
        Assert.DoesNotContain(sB, b.Text)
    End Sub

    <Fact>
    Public Sub AnswersWithTheirErrorsEditDeleteAndMove()
        Dim sOne = Unique("One"), sTwo = Unique("Two"), sThree = Unique("Three"), sNew = Unique("Uno")
        ' A DropDown question lands b on its own answers.aspx, still empty.
        Dim b = AddQuestion(AddSurvey(Browser.SignIn("administrator"), Unique("Answers")), Unique("Pick"), "DropDown")
        Assert.Contains("This question has no answers.", b.Text)
        b.Post("btnNewAnswer")
        Assert.Contains("Please type the answer.", b.Post("btnSave", "txtAnswer", "").Text)
        Assert.Contains("The answer is too long", b.Post("btnSave", "txtAnswer", New String("a"c, 101)).Text)
        Assert.Equal("answers.aspx", b.Post("btnSave", "txtAnswer", sOne).Page)
        Assert.Contains(sOne, b.Text)
        Assert.Contains("The question has this answer already.", AddAnswer(b, sOne).Text)
        AddAnswer(AddAnswer(b, sTwo), sThree)
        Assert.Equal(sOne, b.Click("Edit", sOne).Field("txtAnswer"))
        ' The renamed answer keeps first place: Uno, Two, Three.
        b.Post("btnSave", "txtAnswer", sNew)
        AssertListed(b, sNew, sTwo, sThree)
        AssertListed(b.Click("Delete", sTwo), sNew, sThree)
        ' After the delete, Move Up on Three swaps it with Uno.
        AssertListed(b.Click("Move Up", sThree), sThree, sNew)
        Assert.DoesNotContain(sOne, b.Text)
        Assert.DoesNotContain(sTwo, b.Text)
    End Sub
End Class
