' The tests share one site and one database, and one of them stops the back end: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A browser's side of the talk with the site that run/test started: HTTP Basic credentials on
''' every request, a cookie for the session, redirects followed by hand (HttpClient would drop the
''' credentials), and post-backs that send the page's fields with the clicked button.
''' </summary>
Public Class Browser
    Public Shared ReadOnly Site As New Uri("http://127.0.0.1:8080/")
    Private ReadOnly moClient As HttpClient
    Public Url As Uri = Site
    Public Html As String = ""
    ''' <summary>The pages the last request passed through, its redirects included.</summary>
    Public ReadOnly Visited As New List(Of String)

    Public Sub New(ByVal sAlias As String)
        moClient = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})
        moClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(sAlias & ":any")))
    End Sub

    ''' <summary>Signs in as a user does: default.aspx, then its Sign In button.</summary>
    Public Shared Function SignIn(ByVal sAlias As String) As Browser
        Return New Browser(sAlias).Open("default.aspx").Post("Button1")
    End Function

    Public ReadOnly Property Page As String
        Get
            Return Url.Segments.Last().ToLowerInvariant()
        End Get
    End Property

    ''' <summary>The page's text as shown, tags left out.</summary>
    Public ReadOnly Property Text As String
        Get
            Return Plain(Html)
        End Get
    End Property

    ''' <summary>The text of the table with this id, empty when the page shows no such table.</summary>
    Public Function Table(ByVal sId As String) As String
        Return Plain(Regex.Match(Html, "<table id=""" & sId & """.*?</table>", RegexOptions.Singleline).Value)
    End Function

    ''' <summary>The text of the first table row that shows sText, empty when there is none.</summary>
    Public Function Row(ByVal sText As String) As String
        Return Plain(RowHtml(sText))
    End Function

    ''' <summary>The address of the link named sLink in the row that shows sRow.</summary>
    Public Function Link(ByVal sLink As String, ByVal sRow As String) As String
        Dim oMatch = Regex.Match(RowHtml(sRow), "<a href=""([^""]*)"">" & Regex.Escape(sLink) & "</a>")
        Assert.True(oMatch.Success, "no link " & sLink & " in a row with " & sRow & " on " & Page)
        Return WebUtility.HtmlDecode(oMatch.Groups(1).Value)
    End Function

    Public Function Click(ByVal sLink As String, ByVal sRow As String) As Browser
        Return Open(Link(sLink, sRow))
    End Function

    ''' <summary>A text box's value, or the value of the radio button checked in a list.</summary>
    Public Function Field(ByVal sName As String) As String
        For Each oInput As Match In Regex.Matches(Html, "<input[^>]*name=""" & sName & """[^>]*>")
            If Attribute(oInput.Value, "type") <> "radio" OrElse oInput.Value.Contains("checked") Then Return Attribute(oInput.Value, "value")
        Next
        Return Nothing
    End Function

    Public Function HasButton(ByVal sName As String) As Boolean
        Return Html.Contains("name=""" & sName & """")
    End Function

    Public Function Open(ByVal sAddress As String) As Browser
        Return Send(HttpMethod.Get, New Uri(Url, sAddress), Nothing)
    End Function

    ''' <summary>
    ''' Clicks a submit button: posts the form's hidden fields, text boxes, text areas and checked
    ''' radio buttons with asFields (name, value pairs; a value of Nothing leaves the field out).
    ''' </summary>
    Public Function Post(ByVal sButton As String, ByVal ParamArray asFields() As String) As Browser
        Dim oForm As New Dictionary(Of String, String)
        For Each oInput As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim sName = Attribute(oInput.Value, "name"), sType = Attribute(oInput.Value, "type")
            If sName Is Nothing OrElse sType = "submit" OrElse (sType = "radio" AndAlso Not oInput.Value.Contains("checked")) Then Continue For
            oForm(sName) = If(Attribute(oInput.Value, "value"), "")
        Next
        For Each oArea As Match In Regex.Matches(Html, "(<textarea[^>]*>)(.*?)</textarea>", RegexOptions.Singleline)
            oForm(Attribute(oArea.Groups(1).Value, "name")) = WebUtility.HtmlDecode(oArea.Groups(2).Value)
        Next
        Dim sTag = Regex.Match(Html, "<input[^>]*name=""" & sButton & """[^>]*>").Value
        Assert.True(sTag <> "", "no button " & sButton & " on " & Page)
        oForm(sButton) = Attribute(sTag, "value")
        For i = 0 To asFields.Length - 1 Step 2
            If asFields(i + 1) Is Nothing Then oForm.Remove(asFields(i)) Else oForm(asFields(i)) = asFields(i + 1)
        Next
        Dim sAction = Attribute(Regex.Match(Html, "<form[^>]*>").Value, "action")
        Return Send(HttpMethod.Post, New Uri(Url, sAction), New FormUrlEncodedContent(oForm))
    End Function

    Private Function Send(ByVal oMethod As HttpMethod, ByVal oUri As Uri, ByVal oContent As HttpContent) As Browser
        Visited.Clear()
        For i = 1 To 10
            Visited.Add(oUri.Segments.Last().ToLowerInvariant())
            Using oRequest As New HttpRequestMessage(oMethod, oUri) With {.Content = oContent}, oResponse = moClient.Send(oRequest)
                If CInt(oResponse.StatusCode) \ 100 <> 3 Then
                    Url = oUri
                    Html = oResponse.Content.ReadAsStringAsync().Result
                    Return Me
                End If
                oUri = New Uri(oUri, oResponse.Headers.Location)
                oMethod = HttpMethod.Get
                oContent = Nothing
            End Using
        Next
        Throw New InvalidOperationException("more than 10 redirects from " & Visited(0))
    End Function

    Private Function RowHtml(ByVal sText As String) As String
        For Each oRow As Match In Regex.Matches(Html, "<tr.*?</tr>", RegexOptions.Singleline)
            If Plain(oRow.Value).Contains(sText) Then Return oRow.Value
        Next
        Return ""
    End Function

    Private Shared Function Attribute(ByVal sTag As String, ByVal sName As String) As String
        Dim oMatch = Regex.Match(sTag, "\s" & sName & "=""([^""]*)""")
        Return If(oMatch.Success, WebUtility.HtmlDecode(oMatch.Groups(1).Value), Nothing)
    End Function

    Private Shared Function Plain(ByVal sHtml As String) As String
        Dim s = Regex.Replace(sHtml, "<script.*?</script>", " ", RegexOptions.Singleline)
        s = WebUtility.HtmlDecode(Regex.Replace(s, "<[^>]*>", " "))
        Return Regex.Replace(s, "\s+", " ").Trim()
    End Function
End Class

''' <summary>The steps that many tests take through the pages, and the machine-side helpers.</summary>
Public Module Steps
    Public Function Unique(ByVal sPrefix As String) As String
        Return sPrefix & "-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>The administrator adds the user through users.aspx and newuser.aspx.</summary>
    Public Sub AddUser(ByVal sAlias As String, ByVal sRole As String)
        Dim b = Browser.SignIn("administrator").Post("btnManageUsers").Post("btnAddUser")
        Assert.Equal("users.aspx", b.Post("btnSave", "txtAlias", sAlias, "optionRole", sRole).Page)
    End Sub

    ''' <summary>New Survey on surveys.aspx; ends on the new survey's questions.aspx.</summary>
    Public Function AddSurvey(ByVal b As Browser, ByVal sTitle As String) As Browser
        Assert.Equal("questions.aspx", b.Open("surveys.aspx").Post("btnNewSurvey").Post("btnSave", "txtSurvey", sTitle).Page)
        Return b
    End Function

    ''' <summary>New Question on the current survey's questions.aspx.</summary>
    Public Function AddQuestion(ByVal b As Browser, ByVal sText As String, ByVal sType As String) As Browser
        Return b.Open("questions.aspx").Post("btnQuestion").Post("btnSave", "txtQuestion", sText, "optionQuestionType", sType)
    End Function

    ''' <summary>New Answer on the current question's answers.aspx.</summary>
    Public Function AddAnswer(ByVal b As Browser, ByVal sText As String) As Browser
        Return b.Open("answers.aspx").Post("btnNewAnswer").Post("btnSave", "txtAnswer", sText)
    End Function

    ''' <summary>Each text is listed with its position: "1. first", "2. second", ...</summary>
    Public Sub AssertListed(ByVal b As Browser, ByVal ParamArray asTexts() As String)
        For i = 0 To asTexts.Length - 1
            Assert.Contains((i + 1) & ". " & asTexts(i) & " ", b.Text)
        Next
    End Sub

    Public Sub Sql(ByVal sStatements As String)
        Shell("mariadb", "SurveyAdmin -e """ & sStatements & """")
    End Sub

    ''' <summary>
    ''' run/backend stop or start. A start waits until signing in works again: pooled connections
    ''' to the stopped stand-in may fail once more.
    ''' </summary>
    Public Sub Backend(ByVal sCommand As String)
        Dim sRoot = AppContext.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(sRoot, "run", "backend"))
            sRoot = IO.Path.GetDirectoryName(sRoot.TrimEnd("/"c))
        Loop
        Shell(IO.Path.Combine(sRoot, "run", "backend"), sCommand)
        For i = 1 To 20
            If sCommand <> "start" OrElse Browser.SignIn("administrator").Page = "surveys.aspx" Then Return
            Threading.Thread.Sleep(500)
        Next
        Assert.Fail("signing in does not work after run/backend start")
    End Sub

    Private Sub Shell(ByVal sFile As String, ByVal sArguments As String)
        Using oProcess = Process.Start(sFile, sArguments)
            oProcess.WaitForExit()
            Assert.True(oProcess.ExitCode = 0, sFile & " " & sArguments & " failed")
        End Using
    End Sub
End Module
