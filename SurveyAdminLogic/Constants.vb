''' <summary>
''' Module-level result codes and "@"-prefixed parameter names, kept in one place so callers can
''' share them; the fields are Public variables rather than Const values.
''' </summary>
Module Constants
    ''' <summary>
    ''' Zero means success, and the input and access failures sit in the 1000 range.
    ''' </summary>
    Public RETURN_SUCCESS As Integer = 0
    Public RETURN_INVALID_SURVEY_NUMBER As Integer = 1001
    Public RETURN_INVALID_QUESTION_ID As Integer = 1002
    Public RETURN_INVALID_USER_ID As Integer = 1003
    Public RETURN_ACCESS_DENIED As Integer = 1004
    Public RETURN_INVALID_ANSWER_ID As Integer = 1005
    ''' <summary>
    ''' The connection failure code uses the 2000 range.
    ''' </summary>
    Public ERROR_CONNECTION_TROUBLE As Integer = 2001

    Public PARAMETER_ALIAS As String = "@Alias"
    Public PARAMETER_ANSWER As String = "@Answer"
    Public PARAMETER_COUNT As String = "@Count"
    Public PARAMETER_ID As String = "@Id"
    Public PARAMETER_KEY As String = "@Key"
    Public PARAMETER_NAME As String = "@Name"
    Public PARAMETER_QUESTION As String = "@Question"
    Public PARAMETER_QUESTION_ID As String = "@QuestionId"
    ''' <summary>
    ''' This name matches the usual label for a stored procedure's return-value parameter.
    ''' </summary>
    Public PARAMETER_RETURN_VALUE As String = "@RETURN_VALUE"
    Public PARAMETER_SEQUENCE As String = "@Sequence"
    Public PARAMETER_TITLE As String = "@Title"
    Public PARAMETER_TYPE As String = "@Type"
    Public PARAMETER_USER_ID As String = "@UserId"
End Module
