''' <summary>
''' Typed DataSet of a question's answers (answers.aspx, editquestion.aspx): table Answer, each column an XML attribute, read with ReadXml
''' from the logic tier's XML once the page has set the namespace below on its root.
''' </summary>
Public Class Answers
    Inherits System.Data.DataSet

    Private tableAnswer As AnswerDataTable

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "Answers"
        ' The Answer table takes this namespace, so the XML's root and row elements must carry it;
        ' DataSetName above equals the root name that BusinessLogic.GetAnswers gives RunList.
        Me.Namespace = Constants.XSD_XMLNS_VALUE_GET_ANSWER
        Me.tableAnswer = New AnswerDataTable
        Tables.Add(Me.tableAnswer)
    End Sub

    Public ReadOnly Property Answer() As AnswerDataTable
        Get
            Return Me.tableAnswer
        End Get
    End Property

    Public Class AnswerDataTable
        Inherits System.Data.DataTable

        Friend Sub New()
            MyBase.New("Answer")
            ' Attribute names come from the answers procedure's result columns through RunList, so
            ' renaming only one side leaves that column DBNull after ReadXml.
            Columns.Add(New DataColumn("Id", GetType(System.Int64), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Index", GetType(System.Int64), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Text", GetType(System.String), Nothing, MappingType.Attribute))
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                ' Same as Rows.Count; zero after ReadXml of a root with no Answer element.
                Return Rows.Count
            End Get
        End Property

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New AnswerRow(builder)
        End Function

        ''' <summary>
        ''' Reports AnswerRow as the row type, which DataTable uses where it builds typed arrays of
        ''' rows.
        ''' </summary>
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(AnswerRow)
        End Function
    End Class

    Public Class AnswerRow
        Inherits System.Data.DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Id() As Long
            Get
                Return CType(Me("Id"), Long)
            End Get
        End Property

        Public ReadOnly Property Index() As Long
            Get
                ' Index and Id are Int64 columns, so ReadXml parses their attribute text; a NULL
                ' value gives DBNull, and this CType then throws InvalidCastException.
                Return CType(Me("Index"), Long)
            End Get
        End Property

        Public ReadOnly Property _Text() As String
            Get
                Return CType(Me("Text"), String)
            End Get
        End Property
    End Class

End Class
