''' <summary>
''' Typed DataSet of the analysts of a survey (analysts.aspx): table Analyst, each column an XML attribute, read with ReadXml
''' from the logic tier's XML once the page has set the namespace below on its root.
''' </summary>
Public Class Analysts
    Inherits System.Data.DataSet

    ''' <summary>
    ''' The only table of this DataSet: the constructor creates and adds it, and the Analyst
    ''' property hands out this same instance.
    ''' </summary>
    Private tableAnalyst As AnalystDataTable

    Public Sub New()
        MyBase.New()
        ' Equals the root element name that BusinessLogic.GetAnalysts passes to RunList, and the
        ' Analyst table added below takes the namespace set next.
        Me.DataSetName = "Analysts"
        Me.Namespace = Constants.XSD_XMLNS_VALUE_GET_ANALYSTS
        Me.tableAnalyst = New AnalystDataTable
        Tables.Add(Me.tableAnalyst)
    End Sub

    Public ReadOnly Property Analyst() As AnalystDataTable
        Get
            Return Me.tableAnalyst
        End Get
    End Property

    Public Class AnalystDataTable
        Inherits System.Data.DataTable

        Friend Sub New()
            MyBase.New("Analyst")
            ' Names must equal the result columns of the analysts procedure, because RunList names
            ' each attribute after its reader column; a NULL value writes no attribute and leaves
            ' DBNull in the column.
            Columns.Add(New DataColumn("Id", GetType(System.Int64), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Alias", GetType(System.String), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Permission", GetType(System.Int64), Nothing, MappingType.Attribute))
        End Sub

        ''' <summary>
        ''' Zero when the XML holds only its root, which RunList writes even when no row comes back.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Every row this table creates, those ReadXml loads included, is an AnalystRow, so pages
        ''' can cast Rows(i) to it.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New AnalystRow(builder)
        End Function

        Protected Overrides Function GetRowType() As System.Type
            Return GetType(AnalystRow)
        End Function
    End Class

    Public Class AnalystRow
        Inherits System.Data.DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Id() As Long
            Get
                ' CType of a DBNull to Long throws InvalidCastException, so an Id that came back
                ' NULL fails here.
                Return CType(Me("Id"), Long)
            End Get
        End Property

        Public ReadOnly Property _Alias() As String
            Get
                Return CType(Me("Alias"), String)
            End Get
        End Property

        Public ReadOnly Property Permission() As Long
            Get
                Return CType(Me("Permission"), Long)
            End Get
        End Property
    End Class

End Class
