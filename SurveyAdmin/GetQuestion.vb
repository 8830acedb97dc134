''' <summary>
''' Typed DataSet of a survey's questions (questions.aspx): table Question, each column an XML attribute, read with ReadXml
''' from the logic tier's XML once the page has set the namespace below on its root.
''' </summary>
Public Class GetQuestion
    Inherits System.Data.DataSet

    Private tableQuestion As QuestionDataTable

    Public Sub New()
        MyBase.New()
        ' Equals the root element name GetQuestion, not Questions, that BusinessLogic.GetQuestions
        ' passes to RunList; the Question table takes the namespace set next.
        Me.DataSetName = "GetQuestion"
        Me.Namespace = Constants.XSD_XMLNS_VALUE_GET_QUESTION
        Me.tableQuestion = New QuestionDataTable
        Tables.Add(Me.tableQuestion)
    End Sub

    Public ReadOnly Property Question() As QuestionDataTable
        Get
            Return Me.tableQuestion
        End Get
    End Property

    Public Class QuestionDataTable
        Inherits System.Data.DataTable

        Friend Sub New()
            MyBase.New("Question")
            ' MappingType.Attribute makes ReadXml read each column from an attribute of a Question
            ' element rather than from child elements, matching what RunList writes.
            Columns.Add(New DataColumn("Id", GetType(System.Int64), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Index", GetType(System.Int64), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Text", GetType(System.String), Nothing, MappingType.Attribute))
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                ' Zero when RunList's XML has no Question element, as when the command fails
                ' before its first row.
                Return Rows.Count
            End Get
        End Property

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' NewRow and ReadXml both create rows through this override, so each row of the table
            ' is a QuestionRow.
            Return New QuestionRow(builder)
        End Function

        Protected Overrides Function GetRowType() As System.Type
            Return GetType(QuestionRow)
        End Function
    End Class

    Public Class QuestionRow
        Inherits System.Data.DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Id() As Long
            Get
                ' Throws InvalidCastException on a DBNull, as when the procedure returned NULL for
                ' Id and RunList wrote no attribute.
                Return CType(Me("Id"), Long)
            End Get
        End Property

        Public ReadOnly Property Index() As Long
            Get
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
