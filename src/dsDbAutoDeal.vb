''' <summary>
''' A typed data set with one table, DBAUTODEAL, holding a single String column AUTOSQL. The table
''' overrides row creation so its rows come back as DBAUTODEALRow, whose AUTOSQL property reads and
''' writes that column by name. In the tests GetDbAutoDeal fills it with the recorded statement of a
''' keyword categorisation, readable although the server copy is not plain text.
''' </summary>
Public Class dsDbAutoDeal
    Inherits DataSet
    Public Sub New()
        Tables.Add(New DBAUTODEALDataTable)
    End Sub
    Public ReadOnly Property DBAUTODEAL() As DBAUTODEALDataTable
        Get
            Return CType(Tables("DBAUTODEAL"), DBAUTODEALDataTable)
        End Get
    End Property
    Public Class DBAUTODEALDataTable
        Inherits DataTable
        Public Sub New()
            MyBase.New("DBAUTODEAL")
            Columns.Add("AUTOSQL", GetType(String))
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New DBAUTODEALRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(DBAUTODEALRow)
        End Function
    End Class
    Public Class DBAUTODEALRow
        Inherits DataRow
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
        Public Property AUTOSQL() As String
            Get
                Return Me("AUTOSQL")
            End Get
            Set(ByVal value As String)
                Me("AUTOSQL") = value
            End Set
        End Property
    End Class
End Class
