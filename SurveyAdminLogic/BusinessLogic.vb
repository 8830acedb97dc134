''' <summary>
''' The logic tier between the pages and DataAccess: one method for each call that the pages make,
''' each running the DataAccess command of the same purpose on a connection opened for the call.
''' The result code comes back in the last ByRef argument: the procedure's @RETURN_VALUE, or
''' ERROR_CONNECTION_TROUBLE when the database can't be reached or the call fails in SqlClient.
''' A list comes back as XML text with no declaration: a root element named as the page's typed
''' DataSet, one child element per row named as its table, each column an attribute.
''' </summary>
Public Class BusinessLogic

    Private moData As New DataAccess

#Region " Users and Roles "
    Public Function GetRoles(ByVal sAlias As String, ByRef iCode As Integer) As String()
        Dim asRoles As New List(Of String)
        iCode = Run(moData.cmdGetRoles, Sub(oRow) asRoles.Add(CStr(oRow(0))), PARAMETER_ALIAS, sAlias)
        Return asRoles.ToArray()
    End Function

    Public Function GetKey(ByVal sAlias As String, ByRef iCode As Integer) As String
        iCode = Run(moData.cmdGetKey, Nothing, PARAMETER_ALIAS, sAlias)
        Return Output(moData.cmdGetKey, PARAMETER_KEY)
    End Function

    Public Function GetUsers(ByVal sKey As String, ByRef iCode As Integer) As String
        Return RunList(moData.cmdGetUsers, "Users", "User", iCode, PARAMETER_KEY, sKey)
    End Function

    Public Sub InsertUser(ByVal sKey As String, ByVal sAlias As String, ByVal iType As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdInsertUser, Nothing, PARAMETER_KEY, sKey, PARAMETER_ALIAS, sAlias, PARAMETER_TYPE, iType)
    End Sub

    Public Sub DeleteUser(ByVal sKey As String, ByVal iUserId As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdDeleteUser, Nothing, PARAMETER_KEY, sKey, PARAMETER_USER_ID, iUserId)
    End Sub
#End Region

#Region " Surveys "
    Public Function GetSurveys(ByVal sKey As String, ByRef iCode As Integer) As String
        Return RunList(moData.cmdGetSurveys, "Surveys", "Survey", iCode, PARAMETER_KEY, sKey)
    End Function

    ''' <summary>
    ''' Returns the new survey's id.
    ''' </summary>
    Public Function InsertSurvey(ByVal sKey As String, ByVal sName As String, ByRef iCode As Integer) As String
        iCode = Run(moData.cmdInsertSurvey, Nothing, PARAMETER_KEY, sKey, PARAMETER_NAME, sName)
        Return Output(moData.cmdInsertSurvey, PARAMETER_ID)
    End Function

    Public Sub DeleteSurvey(ByVal sKey As String, ByVal sSurveyId As String, ByRef iCode As Integer)
        iCode = Run(moData.cmdDeleteSurvey, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, sSurveyId)
    End Sub

    Public Function GetAnalysts(ByVal sKey As String, ByVal sSurveyId As String, ByRef iCode As Integer) As String
        Return RunList(moData.cmdGetAnalysts, "Analysts", "Analyst", iCode, PARAMETER_KEY, sKey, PARAMETER_ID, sSurveyId)
    End Function

    Public Sub GrantAnalyst(ByVal sKey As String, ByVal sSurveyId As String, ByVal iUserId As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdGrantAnalyst, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, sSurveyId, PARAMETER_USER_ID, iUserId)
    End Sub

    Public Sub RevokeAnalyst(ByVal sKey As String, ByVal sSurveyId As String, ByVal iUserId As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdRevokeAnalyst, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, sSurveyId, PARAMETER_USER_ID, iUserId)
    End Sub

    ''' <summary>
    ''' All responses: @Beginning and @Ending stay NULL.
    ''' </summary>
    Public Function GetResults(ByVal sKey As String, ByVal sSurveyId As String, ByRef sTitle As String, ByRef iCode As Integer) As String
        GetResults = RunList(moData.cmdGetResults, "Results", "Result", iCode, PARAMETER_KEY, sKey, PARAMETER_ID, sSurveyId)
        sTitle = Output(moData.cmdGetResults, PARAMETER_TITLE)
    End Function
#End Region

#Region " Questions "
    Public Function GetQuestions(ByVal sSurveyId As String, ByRef sTitle As String, ByRef iCount As Integer, ByRef iCode As Integer) As String
        GetQuestions = RunList(moData.cmdGetSurveyQuestions, "GetQuestion", "Question", iCode, PARAMETER_ID, sSurveyId)
        sTitle = Output(moData.cmdGetSurveyQuestions, PARAMETER_NAME)
        iCount = Val(Output(moData.cmdGetSurveyQuestions, PARAMETER_COUNT))
    End Function

    ''' <summary>
    ''' Returns the new question's id.
    ''' </summary>
    Public Function InsertQuestion(ByVal sKey As String, ByVal sSurveyId As String, ByVal sQuestion As String, ByVal iType As Integer, ByVal iSequence As Integer, ByRef iCode As Integer) As Integer
        iCode = Run(moData.cmdInsertQuestion, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, sSurveyId, PARAMETER_QUESTION, sQuestion, PARAMETER_TYPE, iType, PARAMETER_SEQUENCE, iSequence)
        Return Val(Output(moData.cmdInsertQuestion, PARAMETER_QUESTION_ID))
    End Function

    ''' <summary>
    ''' An edit: the new text and type with @Sequence 0, which keeps the position.
    ''' </summary>
    Public Sub UpdateQuestion(ByVal sKey As String, ByVal iQuestionId As Integer, ByVal sQuestion As String, ByVal iType As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdUpdateQuestion, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, iQuestionId, PARAMETER_QUESTION, sQuestion, PARAMETER_TYPE, iType, PARAMETER_SEQUENCE, 0)
    End Sub

    ''' <summary>
    ''' A move: the new position with NULL text and type.
    ''' </summary>
    Public Sub MoveQuestion(ByVal sKey As String, ByVal iQuestionId As Integer, ByVal iIndex As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdUpdateQuestion, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, iQuestionId, PARAMETER_SEQUENCE, iIndex)
    End Sub

    Public Sub DeleteQuestion(ByVal sKey As String, ByVal iQuestionId As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdDeleteQuestion, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, iQuestionId)
    End Sub
#End Region

#Region " Answers "
    Public Function GetAnswers(ByVal iQuestionId As Integer, ByRef sQuestion As String, ByRef iType As Integer, ByRef iCount As Integer, ByRef iCode As Integer) As String
        GetAnswers = RunList(moData.cmdGetAnswers, "Answers", "Answer", iCode, PARAMETER_ID, iQuestionId)
        sQuestion = Output(moData.cmdGetAnswers, PARAMETER_NAME)
        iType = Val(Output(moData.cmdGetAnswers, PARAMETER_TYPE))
        iCount = Val(Output(moData.cmdGetAnswers, PARAMETER_COUNT))
    End Function

    Public Sub GetAnswerText(ByVal sKey As String, ByVal iAnswerId As Integer, ByRef sAnswer As String, ByRef iCode As Integer)
        iCode = Run(moData.cmdGetAnswerText, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, iAnswerId)
        sAnswer = Output(moData.cmdGetAnswerText, PARAMETER_ANSWER)
    End Sub

    Public Sub InsertAnswer(ByVal sKey As String, ByVal iQuestionId As Integer, ByVal sAnswer As String, ByVal iSequence As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdInsertAnswer, Nothing, PARAMETER_KEY, sKey, PARAMETER_QUESTION_ID, iQuestionId, PARAMETER_ANSWER, sAnswer, PARAMETER_SEQUENCE, iSequence)
    End Sub

    Public Sub UpdateAnswer(ByVal sKey As String, ByVal iAnswerId As Integer, ByVal sAnswer As String, ByRef iCode As Integer)
        iCode = Run(moData.cmdUpdateAnswer, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, iAnswerId, PARAMETER_ANSWER, sAnswer, PARAMETER_SEQUENCE, 0)
    End Sub

    Public Sub MoveAnswer(ByVal sKey As String, ByVal iAnswerId As Integer, ByVal iIndex As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdUpdateAnswer, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, iAnswerId, PARAMETER_SEQUENCE, iIndex)
    End Sub

    Public Sub DeleteAnswer(ByVal sKey As String, ByVal iAnswerId As Integer, ByRef iCode As Integer)
        iCode = Run(moData.cmdDeleteAnswer, Nothing, PARAMETER_KEY, sKey, PARAMETER_ID, iAnswerId)
    End Sub
#End Region

#Region " Command Execution "
    ''' <summary>
    ''' Sets the inputs from name and value pairs (every input not named is NULL, and so is an
    ''' empty text), runs the command on a connection opened for the call, hands each row to
    ''' onRow, and returns @RETURN_VALUE, or ERROR_CONNECTION_TROUBLE when anything fails.
    ''' </summary>
    Private Function Run(ByVal cmd As SqlCommand, ByVal onRow As Action(Of IDataRecord), ByVal ParamArray aoInputs() As Object) As Integer
        Try
            For Each oParameter As SqlParameter In cmd.Parameters
                If oParameter.Direction = ParameterDirection.Input Then oParameter.Value = DBNull.Value
            Next
            For i As Integer = 0 To aoInputs.Length - 1 Step 2
                Dim oValue As Object = aoInputs(i + 1)
                If oValue Is Nothing OrElse oValue.Equals(String.Empty) Then
                    oValue = DBNull.Value
                ElseIf cmd.Parameters(aoInputs(i)).SqlDbType = SqlDbType.UniqueIdentifier Then
                    oValue = New Guid(CStr(oValue))
                End If
                cmd.Parameters(aoInputs(i)).Value = oValue
            Next
            cmd.Connection.Open()
            Try
                Using oReader As SqlDataReader = cmd.ExecuteReader()
                    While oReader.Read()
                        If onRow IsNot Nothing Then onRow(oReader)
                    End While
                End Using
            Finally
                cmd.Connection.Close()
            End Try
            Return CInt(cmd.Parameters(PARAMETER_RETURN_VALUE).Value)
        Catch ex As Exception
            Return ERROR_CONNECTION_TROUBLE
        End Try
    End Function

    Private Function RunList(ByVal cmd As SqlCommand, ByVal sDataSet As String, ByVal sTable As String, ByRef iCode As Integer, ByVal ParamArray aoInputs() As Object) As String
        Dim oText As New System.IO.StringWriter(Globalization.CultureInfo.InvariantCulture)
        Dim oSettings As New Xml.XmlWriterSettings
        oSettings.OmitXmlDeclaration = True
        Using oWriter As Xml.XmlWriter = Xml.XmlWriter.Create(oText, oSettings)
            oWriter.WriteStartElement(sDataSet)
            iCode = Run(cmd, Sub(oRow)
                                 oWriter.WriteStartElement(sTable)
                                 For i As Integer = 0 To oRow.FieldCount - 1
                                     If Not oRow.IsDBNull(i) Then oWriter.WriteAttributeString(oRow.GetName(i), Convert.ToString(oRow(i), Globalization.CultureInfo.InvariantCulture))
                                 Next
                                 oWriter.WriteEndElement()
                             End Sub, aoInputs)
            oWriter.WriteEndElement()
        End Using
        Return oText.ToString()
    End Function

    ''' <summary>
    ''' An output parameter's value as text, empty when it is NULL.
    ''' </summary>
    Private Function Output(ByVal cmd As SqlCommand, ByVal sName As String) As String
        Return Convert.ToString(cmd.Parameters(sName).Value, Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

End Class
