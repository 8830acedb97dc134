Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Configuration

''' <summary>
''' Holds one stored procedure command per database operation, all bound to one connection.
''' </summary>
Public Class DataAccess
    Inherits System.ComponentModel.Component

    ''' <summary>
    ''' Starts empty, so the getter returns an empty string rather than the configured one until
    ''' the property is set.
    ''' </summary>
    Dim msConnectionString As String = String.Empty

    Friend WithEvents cmdInsertAnswer As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdInsertQuestion As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Every command's Connection is this object, and nothing here opens or closes it, so the
    ''' caller must manage that around each execution.
    ''' </summary>
    Friend WithEvents dbConnection As System.Data.SqlClient.SqlConnection
    Friend WithEvents cmdDeleteAnswer As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdInsertSurvey As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGrantAnalyst As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdInsertUser As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdUpdateAnswer As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdUpdateQuestion As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetUsers As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdDeleteQuestion As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdRevokeAnalyst As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdDeleteSurvey As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdDeleteUser As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetSurveys As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetAnalysts As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetRoles As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetAnswers As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetAnswerText As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetResults As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetKey As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmdGetSurveyQuestions As System.Data.SqlClient.SqlCommand

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so the commands exist before the component
        ' joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' InitializeComponent reads the "dbConnection.ConnectionString" app setting, and
    ''' AppSettingsReader throws if that key is missing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The argument is stored before InitializeComponent, which then sets dbConnection from it
    ''' instead of the app setting.
    ''' </summary>
    Public Sub New(ByVal connect As String)
        MyBase.New()

        'This call is required by the Component Designer.
        msConnectionString = connect
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, as on the finalizer path, only the base class cleans up.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Property ConnectionString() As String
        Get
            Return msConnectionString
        End Get
        Set(ByVal Value As String)
            msConnectionString = Value
            ' Every command shares dbConnection, so this retargets all of them. SqlConnection
            ' rejects a new connection string while it is open.
            dbConnection.ConnectionString = msConnectionString
        End Set
    End Property

    'Required by the Component Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer.
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim appReader As AppSettingsReader = New AppSettingsReader
        Me.dbConnection = New System.Data.SqlClient.SqlConnection
        Me.cmdDeleteAnswer = New System.Data.SqlClient.SqlCommand
        Me.cmdDeleteQuestion = New System.Data.SqlClient.SqlCommand
        Me.cmdDeleteSurvey = New System.Data.SqlClient.SqlCommand
        Me.cmdDeleteUser = New System.Data.SqlClient.SqlCommand
        Me.cmdGetAnalysts = New System.Data.SqlClient.SqlCommand
        Me.cmdGetKey = New System.Data.SqlClient.SqlCommand
        Me.cmdGetResults = New System.Data.SqlClient.SqlCommand
        Me.cmdGetSurveys = New System.Data.SqlClient.SqlCommand
        Me.cmdGetUsers = New System.Data.SqlClient.SqlCommand
        Me.cmdGrantAnalyst = New System.Data.SqlClient.SqlCommand
        Me.cmdInsertAnswer = New System.Data.SqlClient.SqlCommand
        Me.cmdInsertQuestion = New System.Data.SqlClient.SqlCommand
        Me.cmdInsertSurvey = New System.Data.SqlClient.SqlCommand
        Me.cmdInsertUser = New System.Data.SqlClient.SqlCommand
        Me.cmdRevokeAnalyst = New System.Data.SqlClient.SqlCommand
        Me.cmdUpdateAnswer = New System.Data.SqlClient.SqlCommand
        Me.cmdUpdateQuestion = New System.Data.SqlClient.SqlCommand
        Me.cmdGetRoles = New System.Data.SqlClient.SqlCommand
        Me.cmdGetSurveyQuestions = New System.Data.SqlClient.SqlCommand
        Me.cmdGetAnswers = New System.Data.SqlClient.SqlCommand
        Me.cmdGetAnswerText = New System.Data.SqlClient.SqlCommand
        '
        'dbConnection
        '
        If msConnectionString = String.Empty Then
            Me.dbConnection.ConnectionString = CType(appReader.GetValue("dbConnection.ConnectionString", GetType(System.String)), String)
        Else
            Me.dbConnection.ConnectionString = msConnectionString
        End If
        '
        'cmdDeleteAnswer
        '
        Me.cmdDeleteAnswer.CommandText = "dbo.[DeleteAnswer]"
        Me.cmdDeleteAnswer.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdDeleteAnswer.Connection = Me.dbConnection
        Me.cmdDeleteAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdDeleteAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdDeleteAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdDeleteQuestion
        '
        Me.cmdDeleteQuestion.CommandText = "dbo.[DeleteQuestion]"
        Me.cmdDeleteQuestion.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdDeleteQuestion.Connection = Me.dbConnection
        Me.cmdDeleteQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdDeleteQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdDeleteQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdDeleteSurvey
        '
        Me.cmdDeleteSurvey.CommandText = "dbo.[DeleteSurvey]"
        Me.cmdDeleteSurvey.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdDeleteSurvey.Connection = Me.dbConnection
        Me.cmdDeleteSurvey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdDeleteSurvey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdDeleteSurvey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16))
        '
        'cmdDeleteUser
        '
        Me.cmdDeleteUser.CommandText = "dbo.[DeleteUser]"
        Me.cmdDeleteUser.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdDeleteUser.Connection = Me.dbConnection
        Me.cmdDeleteUser.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdDeleteUser.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdDeleteUser.Parameters.Add(New System.Data.SqlClient.SqlParameter("@UserId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdGetAnalysts
        '
        Me.cmdGetAnalysts.CommandText = "dbo.[GetAnalysts]"
        Me.cmdGetAnalysts.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetAnalysts.Connection = Me.dbConnection
        Me.cmdGetAnalysts.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetAnalysts.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdGetAnalysts.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16))
        '
        'cmdGetKey
        '
        Me.cmdGetKey.CommandText = "dbo.[GetKey]"
        Me.cmdGetKey.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetKey.Connection = Me.dbConnection
        Me.cmdGetKey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetKey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Alias", System.Data.SqlDbType.NVarChar, 100))
        Me.cmdGetKey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16, System.Data.ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdGetResults
        '
        Me.cmdGetResults.CommandText = "dbo.[GetResults]"
        Me.cmdGetResults.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetResults.Connection = Me.dbConnection
        Me.cmdGetResults.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetResults.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdGetResults.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdGetResults.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Title", System.Data.SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetResults.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Beginning", System.Data.SqlDbType.DateTime, 8))
        Me.cmdGetResults.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ending", System.Data.SqlDbType.DateTime, 8))
        '
        'cmdGetSurveys
        '
        Me.cmdGetSurveys.CommandText = "dbo.[GetSurveys]"
        Me.cmdGetSurveys.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetSurveys.Connection = Me.dbConnection
        Me.cmdGetSurveys.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetSurveys.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        '
        'cmdGetUsers
        '
        Me.cmdGetUsers.CommandText = "dbo.[GetUsers]"
        Me.cmdGetUsers.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetUsers.Connection = Me.dbConnection
        Me.cmdGetUsers.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetUsers.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        '
        'cmdGrantAnalyst
        '
        Me.cmdGrantAnalyst.CommandText = "dbo.[GrantAnalyst]"
        Me.cmdGrantAnalyst.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGrantAnalyst.Connection = Me.dbConnection
        Me.cmdGrantAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGrantAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdGrantAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdGrantAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@UserId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdInsertAnswer
        '
        Me.cmdInsertAnswer.CommandText = "dbo.[InsertAnswer]"
        Me.cmdInsertAnswer.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdInsertAnswer.Connection = Me.dbConnection
        Me.cmdInsertAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsertAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdInsertAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@QuestionId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsertAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Answer", System.Data.SqlDbType.NVarChar, 100))
        Me.cmdInsertAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sequence", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdInsertQuestion
        '
        Me.cmdInsertQuestion.CommandText = "dbo.[InsertQuestion]"
        Me.cmdInsertQuestion.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdInsertQuestion.Connection = Me.dbConnection
        Me.cmdInsertQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsertQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdInsertQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdInsertQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Question", System.Data.SqlDbType.NVarChar, 1000))
        Me.cmdInsertQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Type", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsertQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sequence", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsertQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@QuestionId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Output, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdInsertSurvey
        '
        Me.cmdInsertSurvey.CommandText = "dbo.[InsertSurvey]"
        Me.cmdInsertSurvey.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdInsertSurvey.Connection = Me.dbConnection
        Me.cmdInsertSurvey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsertSurvey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdInsertSurvey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 100))
        Me.cmdInsertSurvey.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16, System.Data.ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdInsertUser
        '
        Me.cmdInsertUser.CommandText = "dbo.[InsertUser]"
        Me.cmdInsertUser.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdInsertUser.Connection = Me.dbConnection
        Me.cmdInsertUser.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsertUser.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdInsertUser.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Alias", System.Data.SqlDbType.NVarChar, 100))
        Me.cmdInsertUser.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Type", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdRevokeAnalyst
        '
        Me.cmdRevokeAnalyst.CommandText = "dbo.[RevokeAnalyst]"
        Me.cmdRevokeAnalyst.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdRevokeAnalyst.Connection = Me.dbConnection
        Me.cmdRevokeAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdRevokeAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdRevokeAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdRevokeAnalyst.Parameters.Add(New System.Data.SqlClient.SqlParameter("@UserId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdUpdateAnswer
        '
        Me.cmdUpdateAnswer.CommandText = "dbo.[UpdateAnswer]"
        Me.cmdUpdateAnswer.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdUpdateAnswer.Connection = Me.dbConnection
        Me.cmdUpdateAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdUpdateAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdUpdateAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdUpdateAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Answer", System.Data.SqlDbType.NVarChar, 100))
        Me.cmdUpdateAnswer.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sequence", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdUpdateQuestion
        '
        Me.cmdUpdateQuestion.CommandText = "dbo.[UpdateQuestion]"
        Me.cmdUpdateQuestion.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdUpdateQuestion.Connection = Me.dbConnection
        Me.cmdUpdateQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdUpdateQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdUpdateQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdUpdateQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Question", System.Data.SqlDbType.NVarChar, 1000))
        Me.cmdUpdateQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Type", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdUpdateQuestion.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sequence", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdGetRoles
        '
        Me.cmdGetRoles.CommandText = "dbo.[GetRoles]"
        Me.cmdGetRoles.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetRoles.Connection = Me.dbConnection
        Me.cmdGetRoles.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetRoles.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Alias", System.Data.SqlDbType.NVarChar, 100))
        '
        'cmdGetSurveyQuestions
        '
        Me.cmdGetSurveyQuestions.CommandText = "dbo.[GetSurveyQuestions]"
        Me.cmdGetSurveyQuestions.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetSurveyQuestions.Connection = Me.dbConnection
        Me.cmdGetSurveyQuestions.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetSurveyQuestions.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdGetSurveyQuestions.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetSurveyQuestions.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Count", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Output, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdGetAnswers
        '
        Me.cmdGetAnswers.CommandText = "dbo.[GetAnswers]"
        Me.cmdGetAnswers.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetAnswers.Connection = Me.dbConnection
        Me.cmdGetAnswers.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetAnswers.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetAnswers.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetAnswers.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Type", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Output, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetAnswers.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Count", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Output, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdGetAnswerText
        '
        Me.cmdGetAnswerText.CommandText = "dbo.[GetAnswerText]"
        Me.cmdGetAnswerText.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetAnswerText.Connection = Me.dbConnection
        Me.cmdGetAnswerText.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetAnswerText.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Key", System.Data.SqlDbType.UniqueIdentifier, 16))
        Me.cmdGetAnswerText.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Id", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetAnswerText.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Answer", System.Data.SqlDbType.NVarChar, 100, System.Data.ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))

    End Sub

#Region "  Events  "
    ''' <summary>
    ''' Receives the connection's informational messages, such as PRINT output from the procedures;
    ''' the empty body discards them.
    ''' </summary>
    Private Sub dbConnection_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs) Handles dbConnection.InfoMessage

    End Sub
#End Region

End Class
