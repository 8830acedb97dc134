''' <summary>
''' Typed DataSet of the surveys list (surveys.aspx): table Survey, each column an XML attribute, read with ReadXml
''' from the logic tier's XML once the page has set the namespace below on its root.
''' </summary>
Public Class Surveys
    Inherits System.Data.DataSet

    Private tableSurvey As SurveyDataTable

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "Surveys"
        ' The Survey table takes this namespace, and DataSetName above equals the Surveys root
        ' that BusinessLogic.GetSurveys passes to RunList.
        Me.Namespace = Constants.XSD_XMLNS_VALUE_GET_SURVEYS
        Me.tableSurvey = New SurveyDataTable
        Tables.Add(Me.tableSurvey)
    End Sub

    Public ReadOnly Property Survey() As SurveyDataTable
        Get
            Return Me.tableSurvey
        End Get
    End Property

    Public Class SurveyDataTable
        Inherits System.Data.DataTable

        Friend Sub New()
            MyBase.New("Survey")
            ' Id is text here, unlike the Int64 ids of the other lists: ReadXml keeps the
            ' attribute as RunList wrote it, and BusinessLogic takes survey ids as String
            ' arguments, such as sSurveyId of DeleteSurvey and GetAnalysts.
            Columns.Add(New DataColumn("Id", GetType(System.String), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Title", GetType(System.String), Nothing, MappingType.Attribute))
            Columns.Add(New DataColumn("Owner", GetType(System.String), Nothing, MappingType.Attribute))
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                ' Rows.Count under a typed name; zero for a root with no Survey element.
                Return Rows.Count
            End Get
        End Property

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Every row the table creates, those ReadXml loads included, is a SurveyRow.
            Return New SurveyRow(builder)
        End Function

        Protected Overrides Function GetRowType() As System.Type
            Return GetType(SurveyRow)
        End Function
    End Class

    Public Class SurveyRow
        Inherits System.Data.DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Id() As String
            Get
                ' All three getters use CType to String, which throws InvalidCastException when
                ' the column holds DBNull because its attribute was missing.
                Return CType(Me("Id"), String)
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return CType(Me("Title"), String)
            End Get
        End Property

        Public ReadOnly Property Owner() As String
            Get
                Return CType(Me("Owner"), String)
            End Get
        End Property
    End Class

End Class
