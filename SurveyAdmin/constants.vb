''' <summary>
''' Holds the shared codes, session keys, page names, grid settings, enumerations and link helpers
''' that the SurveyAdmin pages use to talk to the business layer and to each other. Integer codes
''' fall into two groups. The 1000s and 2001 are results returned by business layer calls, while the
''' 3000s are page error codes that a page stores under the Code session key before redirecting, so
''' the target page can show the matching message. The action overloads of BuildQueryString add the
''' per-session token from ActionToken, so they need a live request with session state.
''' </summary>
Friend Module Constants

    '
    ' Inbound Return Codes ( as received from Components Encapsulation Layer )
    '
    Public Const RETURN_SUCCESS As Integer = 0
    ''' <summary>
    ''' Codes from 1000 up come back in the result argument of the business layer calls; the edit
    ''' answer page, for instance, turns RETURN_DUPLICATE_ANSWER (1007) into ERROR_DUPLICATE_ANSWER
    ''' (3013) before redirecting back to itself.
    ''' </summary>
    Public Const RETURN_DUPLICATE_SURVEY As Integer = 1000
    Public Const RETURN_INVALID_SURVEY_NUMBER As Integer = 1001
    Public Const RETURN_INVALID_QUESTION_ID As Integer = 1002
    Public Const RETURN_INVALID_USER_ID As Integer = 1003
    Public Const RETURN_ACCESS_DENIED As Integer = 1004
    Public Const RETURN_INVALID_ANSWER_ID As Integer = 1005
    Public Const RETURN_DUPLICATE_QUESTION As Integer = 1006
    Public Const RETURN_DUPLICATE_ANSWER As Integer = 1007
    Public Const RETURN_DUPLICATE_USER As Integer = 1008
    ''' <summary>
    ''' ERROR_CONNECTION_TROUBLE is checked against the same result argument as the RETURN_ codes,
    ''' while ERROR_NO_ERROR shares 0 with RETURN_SUCCESS and is what Session_Start stores under the
    ''' Code key to mean no pending message.
    ''' </summary>
    Public Const ERROR_CONNECTION_TROUBLE As Integer = 2001
    Public Const ERROR_NO_ERROR As Integer = 0
    ''' <summary>
    ''' The 3000 codes travel in the session under SESSION_CODE; the edit answer page shows a label
    ''' only when the stored code is greater than zero, then stores ERROR_NO_ERROR again so the
    ''' message appears once.
    ''' </summary>
    Public Const ERROR_INVALID_LENGTH_SURVEY As Integer = 3001
    Public Const ERROR_INVALID_LENGTH_QUESTION As Integer = 3002
    Public Const ERROR_INVALID_LENGTH_ANSWER As Integer = 3003
    Public Const ERROR_INVALID_LENGTH_USER As Integer = 3004
    Public Const ERROR_MISSING_TEXT_SURVEY As Integer = 3005
    Public Const ERROR_MISSING_TEXT_QUESTION As Integer = 3006
    Public Const ERROR_MISSING_TEXT_ANSWER As Integer = 3007
    Public Const ERROR_MISSING_TEXT_USER As Integer = 3008
    Public Const ERROR_MISSING_TYPE_QUESTION As Integer = 3009
    Public Const ERROR_MISSING_TYPE_USER As Integer = 3010
    Public Const ERROR_DUPLICATE_SURVEY As Integer = 3011
    Public Const ERROR_DUPLICATE_QUESTION As Integer = 3012
    Public Const ERROR_DUPLICATE_ANSWER As Integer = 3013
    Public Const ERROR_DUPLICATE_USER As Integer = 3014

    '
    ' Validation
    '
    Public Const VALIDATE_MAXIMUM_LENGTH_SURVEY As Integer = 100
    Public Const VALIDATE_MAXIMUM_LENGTH_QUESTION As Integer = 100
    Public Const VALIDATE_MAXIMUM_LENGTH_ANSWER As Integer = 100
    Public Const VALIDATE_MAXIMUM_LENGTH_USER As Integer = 100
    ''' <summary>
    ''' Both limits are inclusive: with minimum 1 and maximum 100, an empty answer fails the minimum
    ''' check (3007), a 101-character answer fails the maximum check (3003), and lengths 1 to 100
    ''' pass.
    ''' </summary>
    Public Const VALIDATE_MINIMUM_LENGTH_SURVEY As Integer = 1
    Public Const VALIDATE_MINIMUM_LENGTH_QUESTION As Integer = 1
    Public Const VALIDATE_MINIMUM_LENGTH_ANSWER As Integer = 1
    Public Const VALIDATE_MINIMUM_LENGTH_USER As Integer = 1

#Region " Session Identifiers "
    '
    ' Session Variable Keys
    '
    Public Const SESSION_ANSWER As String = "Answer"
    ''' <summary>
    ''' These keys carry state between pages through the session; Session_Start seeds Code with 0
    ''' and Roles with an array holding only the anonymous role name.
    ''' </summary>
    Public Const SESSION_ANSWER_ID As String = "AnswerId"
    Public Const SESSION_CODE As String = "Code"
    Public Const SESSION_KEY As String = "Key"
    Public Const SESSION_QUESTION As String = "Question"
    Public Const SESSION_QUESTION_ID As String = "QuestionId"
    Public Const SESSION_QUESTION_TYPE As String = "QuestionType"
    Public Const SESSION_ROLES As String = "Roles"
    Public Const SESSION_SURVEY As String = "Survey"
    Public Const SESSION_SURVEY_ID As String = "SurveyId"
    Public Const SESSION_TOKEN As String = "Token"
    Public Const SESSION_USER As String = "User"
    Public Const SESSION_USER_ROLE As String = "UserRole"

#End Region

#Region " Built In Defaults "
    '
    ' Session Defaults
    '
    Public Const DEFAULT_ANSWER As String = ""
    ''' <summary>
    ''' An answer id equal to DEFAULT_ANSWER_ID (0) marks a new answer, so the edit answer page
    ''' inserts it; any other stored id sends the save down the update path.
    ''' </summary>
    Public Const DEFAULT_ANSWER_ID As Integer = 0
    ''' <summary>
    ''' New answers are always inserted with this sequence value of 0.
    ''' </summary>
    Public Const DEFAULT_ANSWER_SEQUENCE As Integer = 0
    Public Const DEFAULT_SURVEY As String = ""
    Public Const DEFAULT_SURVEY_ID As String = ""
    Public Const DEFAULT_QUESTION As String = ""
    Public Const DEFAULT_QUESTION_ID As Integer = 0
    Public Const DEFAULT_QUESTION_SEQUENCE As Integer = 0
    Public Const DEFAULT_QUESTION_TYPE As Integer = 0
    ''' <summary>
    ''' The value 1 matches RoleType.AnonymousUser.
    ''' </summary>
    Public Const DEFAULT_ROLE_TYPE As Integer = 1
    Public Const DEFAULT_USER As String = ""
    Public Const DEFAULT_USER_ID As Integer = 0

    '
    ' Address Defaults
    '
    Public Const DEFAULT_ADDRESS_HOST As String = "http://localhost"
#End Region

#Region " Query Identifiers "
    '
    ' Query String Tokens
    '
    Public Const QUERY_ACTION As String = "action"
    Public Const QUERY_ACTION_DELETE As String = "delete"
    Public Const QUERY_ACTION_MOVE As String = "move"
    Public Const QUERY_ACTION_GRANT As String = "grant"
    Public Const QUERY_ACTION_REVOKE As String = "revoke"
    Public Const QUERY_INDEX As String = "index"
    Public Const QUERY_SURVEY_ID As String = "id"
    Public Const QUERY_QUESTION_ID As String = "qid"
    Public Const QUERY_ANSWER_ID As String = "aid"
    Public Const QUERY_USER_ID As String = "uid"
    Public Const QUERY_TOKEN As String = "token"

    '
    ' Overloaded Query Builder
    '
    Public Function BuildQueryString(ByVal sPage As String, ByVal sIdAttribute As String, ByVal sIdValue As String) As String
        ' Parts are joined as given, e.g. ("editanswer.aspx", "aid", "7") gives
        ' "editanswer.aspx?aid=7"; this overload adds no token, so it builds plain links such as
        ' the return to an edit form.
        BuildQueryString = sPage & "?" & sIdAttribute & "=" & sIdValue
    End Function

    Public Function BuildQueryString(ByVal sPage As String, ByVal sIdAttribute As String, ByVal sIdValue As String, ByVal sAction As String) As String
        ' The action always comes first and the session's token last, e.g.
        ' "answers.aspx?action=delete&aid=7&token=...".
        BuildQueryString = sPage & "?" & QUERY_ACTION & "=" & sAction & "&" & sIdAttribute & "=" & sIdValue _
                            & "&" & QUERY_TOKEN & "=" & ActionToken()
    End Function

    ''' <summary>
    ''' The index sits between the id and the token, e.g. ("questions.aspx", "qid", "4", "move",
    ''' "2") gives "questions.aspx?action=move&amp;qid=4&amp;index=2&amp;token=" followed by the
    ''' session token.
    ''' </summary>
    Public Function BuildQueryString(ByVal sPage As String, ByVal sIdAttribute As String, ByVal sIdValue As String, ByVal sAction As String, ByVal sIndexId As String) As String
        BuildQueryString = sPage & "?" & QUERY_ACTION & "=" & sAction & "&" & sIdAttribute & "=" & sIdValue _
                            & "&" & QUERY_INDEX & "=" & sIndexId & "&" & QUERY_TOKEN & "=" & ActionToken()
    End Function

    ''' <summary>
    ''' The session's random token, made on first use. Every action link carries it, and a page
    ''' acts on its query string only when it holds this token, so a link from another site does
    ''' nothing.
    ''' </summary>
    Public Function ActionToken() As String
        ' HttpContext.Current is Nothing outside a request, so this only works while a request
        ' with session state is being handled.
        Dim oSession As System.Web.SessionState.HttpSessionState = System.Web.HttpContext.Current.Session
        ' The first call in a session creates 32 hex digits with no hyphens; later calls in the
        ' same session return that same value until the session ends.
        If oSession(SESSION_TOKEN) Is Nothing Then oSession(SESSION_TOKEN) = Guid.NewGuid().ToString("N")
        ActionToken = CStr(oSession(SESSION_TOKEN))
    End Function


#End Region

#Region " .aspx Target Pages "
    '
    ' Target Pages
    '
    Public Const PAGE_SURVEYS As String = "surveys.aspx"
    Public Const PAGE_QUESTIONS As String = "questions.aspx"
    Public Const PAGE_ANSWERS As String = "answers.aspx"
    Public Const PAGE_USERS As String = "users.aspx"
    Public Const PAGE_LOGIN As String = "login.aspx"
    Public Const PAGE_SORRY As String = "sorry.aspx"
    Public Const PAGE_EXIT As String = "exit.aspx"
    Public Const PAGE_NEW_SURVEY As String = "newsurvey.aspx"
    Public Const PAGE_NEW_USER As String = "newuser.aspx"
    ''' <summary>
    ''' The new and edit answer pages are one form; it treats a request without a query string as a
    ''' new answer and one carrying aid as an edit. The question pages share a form in the same way.
    ''' </summary>
    Public Const PAGE_NEW_ANSWER As String = "editanswer.aspx"
    Public Const PAGE_NEW_QUESTION As String = "editquestion.aspx"
    Public Const PAGE_EDIT_ANSWER As String = "editanswer.aspx"
    Public Const PAGE_EDIT_QUESTION As String = "editquestion.aspx"
    Public Const PAGE_VALIDATE As String = "validate.aspx"
    Public Const PAGE_RESULTS As String = "results.aspx"
    Public Const PAGE_GET_CODE As String = "getsurveycode.aspx"
    Public Const PAGE_ANALYSTS As String = "analysts.aspx"
#End Region

#Region " Datagrid Labels "
    '
    ' Header Text
    '
    Public Const GRID_HEADER_DEFAULT As String = ""
    Public Const GRID_HEADER_ACTION As String = "Action"
    Public Const GRID_HEADER_SURVEY As String = "Survey"
    Public Const GRID_HEADER_QUESTION As String = "Question"
    Public Const GRID_HEADER_ANSWER As String = "Answer"
    Public Const GRID_HEADER_USER As String = "Alias"
    Public Const GRID_HEADER_OWNER As String = "Owner"

    '
    ' Datagrid Action Text
    '
    Public Const GRID_ACTION_DELETE As String = "Delete"
    Public Const GRID_ACTION_MOVE_LAST As String = "Move Last"
    Public Const GRID_ACTION_MOVE_UP As String = "Move Up"
    Public Const GRID_ACTION_GRANT As String = "Grant"
    Public Const GRID_ACTION_REVOKE As String = "Revoke"
    Public Const GRID_ACTION_REMOVE As String = "Remove"
    Public Const GRID_ACTION_EDIT As String = "Edit"
    Public Const GRID_ACTION_RESULTS As String = "View Results"
    Public Const GRID_SEPARATOR As String = " | "

    '
    ' Datagrid Index Text
    '
    Public Const GRID_INDEX_SUFFIX As String = "."
    Public Const GRID_INDEX_TOP_ROW As Integer = 1

    '
    ' Datagrid Owner ( Answer Availability ) Text
    '
    Public Const GRID_OWNER_CONFIDENTIAL As String = "Confidential"

#End Region

#Region " Grid Preferences "

    '
    ' Grid Dimension Preferences
    '
    Public Const GRID_WIDTH_PIXELS As Integer = 600
    Public Const GRID_QUESTIONS_INDEX_WIDTH As Integer = 2
    Public Const GRID_QUESTIONS_QUESTION_WIDTH As Integer = 60
    Public Const GRID_QUESTIONS_ACTION_WIDTH As Integer = 30
    Public Const GRID_ANALYSTS_ALIAS_WIDTH As Integer = 70
    Public Const GRID_ANALYSTS_ACTION_WIDTH As Integer = 30
    Public Const GRID_USERS_ALIAS_WIDTH As Integer = 70
    Public Const GRID_USERS_ACTION_WIDTH As Integer = 30
    Public Const GRID_SURVEYS_SURVEY_WIDTH As Integer = 40
    Public Const GRID_SURVEYS_OWNER_WIDTH As Integer = 25
    Public Const GRID_SURVEYS_ACTION_WIDTH As Integer = 35
    Public Const GRID_ANSWERS_INDEX_WIDTH As Integer = 2
    Public Const GRID_ANSWERS_ANSWER_WIDTH As Integer = 60
    Public Const GRID_ANSWERS_ACTION_WIDTH As Integer = 30

    '
    ' Grid Color Preferences
    '
    Public GRID_COLOR_HEADER As System.Drawing.Color = System.Drawing.Color.Azure
    ''' <summary>
    ''' Both colors are module fields, not Const, because a Const cannot hold a System.Drawing.Color
    ''' structure.
    ''' </summary>
    Public GRID_COLOR_DATA As System.Drawing.Color = System.Drawing.Color.Beige

#End Region

#Region " Role Identifiers "

    '
    ' Role Names
    '
    Public Const ROLE_ADMINISTRATOR As String = "SurveyAdministrator"
    ''' <summary>
    ''' These names are what the pages pass to User.IsInRole; the edit answer page admits the
    ''' administrator, owner and analyst roles and sends anyone else back to the answers page.
    ''' </summary>
    Public Const ROLE_OWNER As String = "SurveyOwner"
    Public Const ROLE_ANALYST As String = "SurveyAnalyst"
    Public Const ROLE_USER As String = "AnonymousUser"

#End Region

#Region " Question and Answer Enumerations "

    '
    ' Question Types
    '
    Public Enum QuestionType As Integer
        ''' <summary>
        ''' The string constants below spell the enum member names exactly, so
        ''' QuestionType.DropDown.ToString() gives the same text as QUESTION_TYPE_DROPDOWN;
        ''' DEFAULT_QUESTION_TYPE (0) matches no member.
        ''' </summary>
        Edit = 1
        RadioButton = 2
        DropDown = 3
        SSListBox = 4
        MSListBox = 5
        CheckBox = 6
    End Enum

    Public Const QUESTION_TYPE_EDIT As String = "Edit"
    Public Const QUESTION_TYPE_RADIO As String = "RadioButton"
    Public Const QUESTION_TYPE_DROPDOWN As String = "DropDown"
    Public Const QUESTION_TYPE_SINGLE_SELECT As String = "SSListBox"
    Public Const QUESTION_TYPE_MULTIPLE_SELECT As String = "MSListBox"
    Public Const QUESTION_TYPE_CHECK As String = "CheckBox"

    '
    ' Role Types
    '
    Public Enum RoleType As Integer
        ''' <summary>
        ''' The numbers run from 4 for the administrator down to 1 for the anonymous user, and each
        ''' member name equals the matching ROLE_ string.
        ''' </summary>
        SurveyAdministrator = 4
        SurveyOwner = 3
        SurveyAnalyst = 2
        AnonymousUser = 1
    End Enum

#End Region

#Region " View State Titles "

    '
    ' Page Title Prefixes
    '
    Public Const MESSAGE_PREFIX_NEW_QUESTION As String = "Create a new question for the survey"
    Public Const MESSAGE_PREFIX_EDIT_QUESTION As String = "This is a question in the survey"

#End Region

#Region " XSD Enumerations "

    '
    ' XMLNS Declarations
    '
    Public Const XSD_XMLNS_ATTRIBUTE As String = "xmlns"
    ''' <summary>
    ''' Each value pairs with XSD_XMLNS_ATTRIBUTE as the namespace of one dataset schema.
    ''' </summary>
    Public Const XSD_XMLNS_VALUE_GET_ANALYSTS As String = "http://tempuri.org/GetAnalysts.xsd"
    Public Const XSD_XMLNS_VALUE_GET_SURVEYS As String = "http://tempuri.org/GetSurveys.xsd"
    Public Const XSD_XMLNS_VALUE_GET_ANSWER As String = "http://tempuri.org/GetAnswer.xsd"
    Public Const XSD_XMLNS_VALUE_GET_QUESTION As String = "http://tempuri.org/GetQuestion.xsd"
    Public Const XSD_XMLNS_VALUE_GET_USERS As String = "http://tempuri.org/Users.xsd"

#End Region

#Region " Permission Types "

    '
    ' Permission Types
    '
    Public Enum PermissionType As Integer
        ''' <summary>
        ''' Denied is 0 and Granted is 1.
        ''' </summary>
        Denied = 0
        Granted = 1
    End Enum
#End Region

End Module
