''' <summary>
''' Lists survey users for an administrator and lets the administrator remove one. Each load
''' restores roles from the session, sends anyone outside the SurveyAdministrator role to sorry.aspx
''' and carries out a delete requested through the query string. It then gets the users as XML from
''' SurveyAdminLogic.BusinessLogic and loads them into the typed Users dataset. Rows are sorted by
''' role into three tables; each table starts with a header row and is swapped for a label when it
''' holds no users. Users, with its nested UserDataTable and UserRow, is a typed DataSet over one
''' User table of Id, Role and Alias columns.
''' </summary>
Public Class UsersPage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'The Web Form Designer requires this call.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ID = "UsersPage"


    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Instance Variables "
    ''' <summary>
    ''' Controls declared in the page markup; the three tables receive rows built in code on each
    ''' load, and each label stands in for a table that ends up with no users.
    ''' </summary>
    Protected WithEvents btnAddUser As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents OwnersTable As System.Web.UI.WebControls.Table
    Protected WithEvents lblAnalystCount As System.Web.UI.WebControls.Label
    Protected WithEvents lblAdministratorCount As System.Web.UI.WebControls.Label
    Protected WithEvents lblOwnerCount As System.Web.UI.WebControls.Label
    Protected WithEvents AnalystsTable As System.Web.UI.WebControls.Table
    Protected WithEvents AdministratorTable As System.Web.UI.WebControls.Table
#End Region

#Region " Page Lifecycle Methods "
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The order matters: roles are restored before the role check, the check runs before any
        ' delete, and the delete runs before the tables are filled. Response.Redirect ends the
        ' response, so a refused user or a finished delete never reaches the later steps.
        InitializeRoleBasedSecurity()
        RefuseUnauthorizedRoles()
        RespondToUserAction()
        InitializeDisplay()

    End Sub
#End Region

#Region " Control Event Handling "
    ''' <summary>
    ''' Both buttons only navigate away; InitializeDisplay sets whether they are enabled.
    ''' </summary>
    Private Sub btnAddUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddUser.Click
        Response.Redirect("newuser.aspx")
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Redirect("surveys.aspx")
    End Sub
#End Region

#Region " Security "
    ''' <summary>
    ''' Passes the string array kept under Session("Roles") to RoleBasedSecurity.RestoreRoles;
    ''' Page_Load runs this ahead of RefuseUnauthorizedRoles, which reads User.IsInRole.
    ''' </summary>
    Private Sub InitializeRoleBasedSecurity()
        Dim oSecurity As New RoleBasedSecurity
        Dim sRoles() As String = Session("Roles")

        oSecurity.RestoreRoles(sRoles)

        oSecurity = Nothing
    End Sub

    ''' <summary>
    ''' The redirect ends the response here, so the page body is never built for a user outside the
    ''' SurveyAdministrator role.
    ''' </summary>
    Private Sub RefuseUnauthorizedRoles()
        If Not User.IsInRole("SurveyAdministrator") Then
            Response.Redirect("sorry.aspx")
        End If
    End Sub
#End Region

#Region " User Defined Methods "
    ''' <summary>
    ''' A header row goes into each table before any data, so a visible table always starts with the
    ''' Alias and Action captions. Each User row goes to the table that matches its Role; rows whose
    ''' role matches none of the three RoleType cases are neither shown nor counted. For example,
    ''' two administrators and no owners or analysts give an administrator table of three rows with
    ''' its label hidden, while the owner and analyst tables are hidden and their labels shown.
    ''' </summary>
    Private Sub InitializeDisplay()
        Dim bIsUserAnAdministrator As Boolean = User.IsInRole("SurveyAdministrator")

        Dim sKey As String = Session("Key")
        Dim iAdminCount As Integer = 0
        Dim iOwnerCount As Integer = 0
        Dim iAnalystCount As Integer = 0
        Dim oUsers As Users
        Dim oRow As Users.UserRow

        btnCancel.Enabled = bIsUserAnAdministrator
        btnAddUser.Enabled = bIsUserAnAdministrator

        AppendUserTableRow(True, AdministratorTable)
        AppendUserTableRow(True, OwnersTable)
        AppendUserTableRow(True, AnalystsTable)

        ' When GetUsersDataSet throws or returns Nothing, oUsers stays Nothing, the loop is
        ' skipped and all three tables give way to their labels.
        Try
            oUsers = GetUsersDataSet(sKey)
        Catch ex As Exception
        End Try

        If Not oUsers Is Nothing AndAlso oUsers.User.Count > 0 Then
            For Each oRow In oUsers.User.Rows
                Select Case oRow.Role
                    Case Constants.RoleType.SurveyAdministrator
                        iAdminCount += 1
                        ' oRow.Id is a Long and is passed to the String parameter sUserId, which
                        ' ends up in the row's Remove link.
                        AppendUserTableRow(False, AdministratorTable, oRow._Alias, oRow.Id)

                    Case Constants.RoleType.SurveyOwner
                        iOwnerCount += 1
                        AppendUserTableRow(False, OwnersTable, oRow._Alias, oRow.Id)

                    Case Constants.RoleType.SurveyAnalyst
                        iAnalystCount += 1
                        AppendUserTableRow(False, AnalystsTable, oRow._Alias, oRow.Id)

                End Select
            Next
        End If

        ' A count of zero hides the whole table, header row included, and shows its label instead;
        ' the owner and analyst blocks below follow the same rule.
        If iAdminCount > 0 Then
            lblAdministratorCount.Visible = False
        Else
            lblAdministratorCount.Visible = True
            AdministratorTable.Visible = False
        End If

        If iOwnerCount > 0 Then
            lblOwnerCount.Visible = False
        Else
            lblOwnerCount.Visible = True
            OwnersTable.Visible = False
        End If

        If iAnalystCount > 0 Then
            lblAnalystCount.Visible = False
        Else
            lblAnalystCount.Visible = True
            AnalystsTable.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Adds one two-cell row to oTable. Header rows get bold text, the header colour and the
    ''' captions Alias and Action; data rows get the data colour, the encoded alias and a Remove
    ''' link. sAlias and sUserId are read only for data rows, so header calls can leave them out.
    ''' Cell widths are percentages from Constants, and the row width is in pixels.
    ''' </summary>
    Private Sub AppendUserTableRow(ByVal bHeader As Boolean, ByRef oTable As System.Web.UI.WebControls.Table, Optional ByVal sAlias As String = "", Optional ByVal sUserId As String = "")
        Dim oRow As New System.Web.UI.WebControls.TableRow
        Dim oColor As System.Drawing.Color
        Dim oAliasCell As New System.Web.UI.WebControls.TableCell
        Dim oActionCell As New System.Web.UI.WebControls.TableCell
        Dim oDeleteLink As New System.Web.UI.WebControls.HyperLink

        'Set cell-independent formatting
        If bHeader Then
            oColor = Constants.GRID_COLOR_HEADER
        Else
            oColor = Constants.GRID_COLOR_DATA
        End If

        'Set cell-dependent formatting
        oAliasCell.Font.Bold = bHeader
        oAliasCell.BackColor = oColor
        oAliasCell.Width = System.Web.UI.WebControls.Unit.Percentage(Constants.GRID_USERS_ALIAS_WIDTH)

        oActionCell.Font.Bold = bHeader
        oActionCell.BackColor = oColor
        oActionCell.Width = System.Web.UI.WebControls.Unit.Percentage(Constants.GRID_USERS_ACTION_WIDTH)

        'Set the row contents
        If bHeader Then
            oAliasCell.Text = "Alias"
            oActionCell.Text = "Action"
        Else
            ' HtmlEncode stops characters such as < or & in an alias from being read as markup; an
            ' alias of a<b is shown as the literal text a<b.
            oAliasCell.Text = Server.HtmlEncode(sAlias)
            oDeleteLink = New System.Web.UI.WebControls.HyperLink
            oDeleteLink.Text = "Remove"
            ' The arguments pass this page, the uid key, the user's id and the delete value, which
            ' match what RespondToUserAction reads from the query string on the next request.
            oDeleteLink.NavigateUrl = Constants.BuildQueryString("users.aspx", "uid", sUserId, "delete")

            'This avoids a vs.net crash
            oActionCell.Controls.Add(oDeleteLink)
        End If

        'Add the cells to the row
        oRow.Width = System.Web.UI.WebControls.Unit.Pixel(Constants.GRID_WIDTH_PIXELS)
        ' The alias cell comes first and the action cell second, in the same order as the header
        ' captions.
        oRow.Cells.Add(oAliasCell)
        oRow.Cells.Add(oActionCell)

        'Add the row to the table
        oTable.Rows.Add(oRow)
    End Sub

    ''' <summary>
    ''' Handles a Remove link. Nothing happens unless the query string is non-empty and its
    ''' QUERY_TOKEN value equals ActionToken(), and delete is the only action recognised. The uid is
    ''' converted with CInt and passed with the session key to DeleteUser. A missing or non-numeric
    ''' uid raises an error inside the Try, where it is swallowed. Every branch of the result switch
    ''' redirects to users.aspx with no query string, so the next load carries no action to repeat.
    ''' </summary>
    Private Sub RespondToUserAction()
        Dim sKey As String = CType(Session("Key"), String)
        Dim sAction As String = Request.QueryString("action")
        Dim sUserId As String = Request.QueryString("uid")

        Dim iResultCode As Integer

        If Request.QueryString.Count > 0 AndAlso Request.QueryString(QUERY_TOKEN) = ActionToken() Then
            Select Case sAction
                Case "delete"
                    Dim oBusiness As New SurveyAdminLogic.BusinessLogic

                    Try
                        oBusiness.DeleteUser(sKey, CInt(sUserId), iResultCode)
                    Catch ex As Exception

                    End Try

                    oBusiness = Nothing

                    Select Case iResultCode
                        Case Constants.RETURN_SUCCESS
                            Response.Redirect("users.aspx")

                        Case Constants.RETURN_INVALID_USER_ID
                            Response.Redirect("users.aspx")

                        Case Constants.RETURN_ACCESS_DENIED
                            Response.Redirect("users.aspx")

                        Case Else
                            Response.Redirect("users.aspx")

                    End Select

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns a Users dataset filled from the XML string that BusinessLogic.GetUsers returns. It
    ''' returns Nothing when the call throws, when it yields an empty string or when it reports any
    ''' code other than RETURN_SUCCESS. In VB a Nothing string compares equal to String.Empty, so a
    ''' call that threw before sResult was assigned also skips parsing.
    ''' </summary>
    Private Function GetUsersDataSet(ByVal sKey As String) As Users

        Dim oDataSet As New Users
        Dim oReader As System.IO.StringReader
        Dim oBusiness As New SurveyAdminLogic.BusinessLogic
        Dim oXmlDoc As New Xml.XmlDocument
        Dim iResultCode As Integer
        Dim sResult As String
        Dim oAttr As Xml.XmlAttribute

        Try
            sResult = oBusiness.GetUsers(sKey, iResultCode)
        Catch ex As Exception

        End Try

        oBusiness = Nothing

        If sResult <> String.Empty Then
            Select Case iResultCode
                Case Constants.RETURN_SUCCESS
                    ' With XmlResolver set to Nothing, the document does not resolve external
                    ' resources such as DTDs while it loads.
                    oXmlDoc.XmlResolver = Nothing
                    oXmlDoc.LoadXml(sResult)
                    oReader = New System.IO.StringReader(sResult)
                    oXmlDoc.Load(oReader)

                    ' The first node gets an xmlns attribute set to the same namespace that
                    ' InitClass gives the Users dataset. ReadXml then matches its elements to the
                    ' typed User table instead of treating them as belonging to another namespace.
                    oAttr = oXmlDoc.CreateAttribute("xmlns")
                    oXmlDoc.FirstChild.Attributes.Append(oAttr)
                    oXmlDoc.FirstChild.Attributes("xmlns").Value = "http://tempuri.org/Users.xsd"

                    ' ReadSchema applies any inline schema before rows are loaded. Id, Role and
                    ' Alias are taken from XML attributes because InitClass maps those columns as
                    ' attributes.
                    oDataSet.ReadXml(New System.IO.StringReader(oXmlDoc.InnerXml), XmlReadMode.ReadSchema)

                    Return oDataSet

                Case Constants.ERROR_CONNECTION_TROUBLE
                    'The user has permission problems

                Case Constants.RETURN_ACCESS_DENIED
                    'The user key is not in the database

            End Select
        End If
    End Function

#End Region

End Class

''' <summary>
''' A typed DataSet holding one User table. Its constructors, Clone, ReadXmlSerializable and
''' SchemaChanged all end by pointing tableUser at the current User table, because the typed
''' accessors reach their columns through that cached reference.
''' </summary>
<System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.ToolboxItem(True), _
 System.Serializable()> _
Public Class Users
    Inherits System.Data.DataSet

    ''' <summary>
    ''' Cached reference to the User table, refreshed by InitVars whenever the table collection may
    ''' have changed.
    ''' </summary>
    Private tableUser As UserDataTable

    ''' <summary>
    ''' Builds the default schema in InitClass, then watches the table and relation collections so
    ''' that a removal runs InitVars again.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitClass()
        Dim schemaChangedDelegate As System.ComponentModel.CollectionChangeEventHandler = _
          New System.ComponentModel.CollectionChangeEventHandler(AddressOf Me.SchemaChanged)
        AddHandler Tables.CollectionChanged, schemaChangedDelegate
        AddHandler Relations.CollectionChanged, schemaChangedDelegate
    End Sub

    ''' <summary>
    ''' Rebuilds the dataset during binary deserialization. When a schema string was stored under
    ''' XmlSchema, the User table is created from it without columns and the dataset settings are
    ''' copied. Merge with MissingSchemaAction.Add then brings in the columns, and InitVars binds
    ''' the column fields. Without a stored schema, InitClass supplies the default one.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                      ByVal context As System.Runtime.Serialization.StreamingContext)
        Dim strSchema As String = CType(info.GetValue("XmlSchema", _
                                                      GetType(System.String)), String)
        If Not strSchema Is Nothing Then
            Dim ds As DataSet = New DataSet
            ds.ReadXmlSchema(New Xml.XmlTextReader(New System.IO.StringReader(strSchema)))
            If Not ds.Tables("User") Is Nothing Then
                Tables.Add(New UserDataTable(ds.Tables("User")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
            InitVars()
        Else
            InitClass()
        End If

        GetSerializationData(info, context)
        Dim schemaChangedDelegate As System.ComponentModel.CollectionChangeEventHandler = _
          New System.ComponentModel.CollectionChangeEventHandler(AddressOf Me.SchemaChanged)
        AddHandler Tables.CollectionChanged, schemaChangedDelegate
        AddHandler Relations.CollectionChanged, schemaChangedDelegate
    End Sub

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
     Public ReadOnly Property User() As UserDataTable
        Get
            Return Me.tableUser
        End Get
    End Property

    ''' <summary>
    ''' InitVars rebinds the clone's cached table and column fields to the clone's own User table
    ''' before it is returned.
    ''' </summary>
    Public Overrides Function Clone() As DataSet
        Dim cln As Users = CType(MyBase.Clone(), Users)
        cln.InitVars()
        Return cln
    End Function

    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return False
    End Function

    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Clears the dataset, reads the XML into an untyped DataSet, then rebuilds the typed User
    ''' table from it in the same way as the deserialization constructor.
    ''' </summary>
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As System.Xml.XmlReader)
        Me.Reset()
        Dim ds As DataSet = New DataSet
        ds.ReadXml(reader)
        If Not ds.Tables("User") Is Nothing Then
            Tables.Add(New UserDataTable(ds.Tables("User")))
        End If
        Me.DataSetName = ds.DataSetName
        Me.Prefix = ds.Prefix
        Me.Namespace = ds.Namespace
        Me.Locale = ds.Locale
        Me.CaseSensitive = ds.CaseSensitive
        Me.EnforceConstraints = ds.EnforceConstraints
        Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
        InitVars()
    End Sub

    ''' <summary>
    ''' The schema is written into a memory stream, which is rewound to position 0 so that
    ''' XmlSchema.Read starts at its beginning.
    ''' </summary>
    Protected Overrides Function GetSchemaSerializable() As System.Xml.Schema.XmlSchema
        Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream
        WriteXmlSchema(New Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return System.Xml.Schema.XmlSchema.Read(New Xml.XmlTextReader(stream), Nothing)
    End Function

    ''' <summary>
    ''' Tables("User") must be a UserDataTable or the cast fails; when there is no such table,
    ''' tableUser becomes Nothing and no column fields are rebound.
    ''' </summary>
    Friend Sub InitVars()
        Me.tableUser = CType(Tables("User"), UserDataTable)
        If Not (Me.tableUser Is Nothing) Then
            Me.tableUser.InitVars()
        End If
    End Sub

    ''' <summary>
    ''' Default schema: the dataset name Users, an en-US locale, case-insensitive comparisons and
    ''' enforced constraints, plus one User table with its three columns.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "Users"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/Users.xsd"
        Me.Locale = New System.Globalization.CultureInfo("en-US")
        Me.CaseSensitive = False
        Me.EnforceConstraints = True
        Me.tableUser = New UserDataTable
        Tables.Add(Me.tableUser)
    End Sub

    Private Function ShouldSerializeUser() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Only removals are handled, since a removal can leave tableUser pointing at a table that is
    ''' no longer in the dataset.
    ''' </summary>
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
        If e.Action = System.ComponentModel.CollectionChangeAction.Remove Then
            InitVars()
        End If
    End Sub

    Public Delegate Sub UserRowChangeEventHandler(ByVal sender As Object, ByVal e As UserRowChangeEvent)

    ''' <summary>
    ''' Typed table for the User rows. NewRowFromBuilder and GetRowType make every row a UserRow,
    ''' and each row-change notification is raised again as a typed UserRow event after the base
    ''' handlers run.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class UserDataTable
        Inherits System.Data.DataTable
        Implements System.Collections.IEnumerable

        Public Event UserRowChanged As UserRowChangeEventHandler
        Public Event UserRowChanging As UserRowChangeEventHandler
        Public Event UserRowDeleted As UserRowChangeEventHandler
        Public Event UserRowDeleting As UserRowChangeEventHandler

        Private columnId As DataColumn
        Private columnRole As DataColumn
        Private column_Alias As DataColumn

        Friend Sub New()
            MyBase.New("User")
            InitClass()
        End Sub

        ''' <summary>
        ''' Copies only the settings that differ from the source table's dataset, so inherited
        ''' values stay inherited. No columns are created here; that is left to the Merge that
        ''' follows in the callers. The source table must belong to a DataSet, because table.DataSet
        ''' is read.
        ''' </summary>
        Friend Sub New(ByVal table As System.Data.DataTable)
            MyBase.New(table.TableName)
            If table.CaseSensitive <> table.DataSet.CaseSensitive Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If table.Locale.ToString <> table.DataSet.Locale.ToString Then
                Me.Locale = table.Locale
            End If
            If table.Namespace <> table.DataSet.Namespace Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Friend ReadOnly Property IdColumn() As DataColumn
            Get
                Return Me.columnId
            End Get
        End Property

        Friend ReadOnly Property RoleColumn() As DataColumn
            Get
                Return Me.columnRole
            End Get
        End Property

        Friend ReadOnly Property _AliasColumn() As DataColumn
            Get
                Return Me.column_Alias
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As UserRow
            Get
                Return CType(Rows(index), UserRow)
            End Get
        End Property

        Public Sub AddUserRow(ByVal row As UserRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Values go in column order Id, Role, Alias, matching InitClass; AddUserRow(7, 2, "ann")
        ''' gives Id 7, Role 2 and Alias ann.
        ''' </summary>
        Public Function AddUserRow(ByVal Id As Long, ByVal Role As Long, ByVal _Alias As String) As UserRow
            Dim rowUserRow As UserRow = CType(Me.NewRow, UserRow)
            rowUserRow.ItemArray = New Object() {Id, Role, _Alias}
            Rows.Add(rowUserRow)
            Return rowUserRow
        End Function

        ''' <summary>
        ''' Enumerating the table yields its rows, which InitializeDisplay walks as UserRow.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        Public Overrides Function Clone() As DataTable
            Dim cln As UserDataTable = CType(MyBase.Clone, UserDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' Looks up the column fields by name after a clone or merge, so the UserRow properties
        ''' read this table's columns; a missing column leaves its field Nothing.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnId = Columns("Id")
            Me.columnRole = Columns("Role")
            Me.column_Alias = Columns("Alias")
        End Sub

        Private Sub InitClass()
            ' All three columns map to XML attributes with no namespace, so each user is read and
            ' written as attributes of a single element.
            Me.columnId = New DataColumn("Id", GetType(System.Int64), Nothing, System.Data.MappingType.Attribute)
            Columns.Add(Me.columnId)
            Me.columnRole = New DataColumn("Role", GetType(System.Int64), Nothing, System.Data.MappingType.Attribute)
            Columns.Add(Me.columnRole)
            Me.column_Alias = New DataColumn("Alias", GetType(System.String), Nothing, System.Data.MappingType.Attribute)
            Columns.Add(Me.column_Alias)
            Me.columnId.Namespace = ""
            Me.columnRole.Namespace = ""
            Me.column_Alias.Namespace = ""
        End Sub

        Public Function NewUserRow() As UserRow
            Return CType(Me.NewRow, UserRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As System.Data.DataRowBuilder) As System.Data.DataRow
            Return New UserRow(builder)
        End Function

        Protected Overrides Function GetRowType() As System.Type
            Return GetType(UserRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent UserRowChanged(Me, New UserRowChangeEvent(CType(e.Row, UserRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent UserRowChanging(Me, New UserRowChangeEvent(CType(e.Row, UserRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent UserRowDeleted(Me, New UserRowChangeEvent(CType(e.Row, UserRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent UserRowDeleting(Me, New UserRowChangeEvent(CType(e.Row, UserRow), e.Action))
        End Sub

        Public Sub RemoveUserRow(ByVal row As UserRow)
            Rows.Remove(row)
        End Sub

    End Class

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class UserRow
        Inherits System.Data.DataRow

        ''' <summary>
        ''' The typed table this row belongs to, used by the properties to reach the column objects.
        ''' </summary>
        Private tableUser As UserDataTable

        Friend Sub New(ByVal rb As System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableUser = CType(Me.Table, UserDataTable)
        End Sub

        ''' <summary>
        ''' Reading DBNull makes the cast throw InvalidCastException, which is rethrown as
        ''' StrongTypingException; call IsIdNull first when the value may be missing. Role and
        ''' _Alias follow the same pattern.
        ''' </summary>
        Public Property Id() As Long
            Get
                Try
                    Return CType(Me(Me.tableUser.IdColumn), Long)
                Catch e As InvalidCastException
                    Throw New StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set(ByVal Value As Long)
                Me(Me.tableUser.IdColumn) = Value
            End Set
        End Property

        Public Property Role() As Long
            Get
                Try
                    Return CType(Me(Me.tableUser.RoleColumn), Long)
                Catch e As InvalidCastException
                    Throw New StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set(ByVal Value As Long)
                Me(Me.tableUser.RoleColumn) = Value
            End Set
        End Property

        Public Property _Alias() As String
            Get
                Try
                    Return CType(Me(Me.tableUser._AliasColumn), String)
                Catch e As InvalidCastException
                    Throw New StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set(ByVal Value As String)
                Me(Me.tableUser._AliasColumn) = Value
            End Set
        End Property

        Public Function IsIdNull() As Boolean
            Return Me.IsNull(Me.tableUser.IdColumn)
        End Function

        Public Sub SetIdNull()
            ' After a Set...Null method stores DBNull, the matching typed getter throws until a
            ' value is set again.
            Me(Me.tableUser.IdColumn) = System.Convert.DBNull
        End Sub

        Public Function IsRoleNull() As Boolean
            Return Me.IsNull(Me.tableUser.RoleColumn)
        End Function

        Public Sub SetRoleNull()
            Me(Me.tableUser.RoleColumn) = System.Convert.DBNull
        End Sub

        Public Function Is_AliasNull() As Boolean
            Return Me.IsNull(Me.tableUser._AliasColumn)
        End Function

        Public Sub Set_AliasNull()
            Me(Me.tableUser._AliasColumn) = System.Convert.DBNull
        End Sub
    End Class

    ''' <summary>
    ''' Event arguments that pair the changed UserRow with the DataRowAction reported by the base
    ''' table.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class UserRowChangeEvent
        Inherits System.EventArgs

        Private eventRow As UserRow
        Private eventAction As DataRowAction

        Public Sub New(ByVal row As UserRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As UserRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
