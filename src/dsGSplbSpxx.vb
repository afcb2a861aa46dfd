''' <summary>
''' A typed data set with one table, VW_GSPLB_GSPXX, of an Integer SPLBID and a String SPLB per row.
''' Row creation is overridden so rows are VW_GSPLB_GSPXXRow, with typed properties over those two
''' columns. The tests and the example fill it with GetRemoteDictSplb and pass it to
''' getSplbIdFromSplb, which gives an id as text or "0" for an unknown name, and to
''' SetDictSplbTreeView, which nests ids 10, 1001 and 100101 as 饮料\果汁\苹果汁.
''' </summary>
Public Class dsGSplbSpxx
    Inherits DataSet
    Public Sub New()
        Tables.Add(New VW_GSPLB_GSPXXDataTable)
    End Sub
    Public ReadOnly Property VW_GSPLB_GSPXX() As VW_GSPLB_GSPXXDataTable
        Get
            Return CType(Tables("VW_GSPLB_GSPXX"), VW_GSPLB_GSPXXDataTable)
        End Get
    End Property
    Public Class VW_GSPLB_GSPXXDataTable
        Inherits DataTable
        Public Sub New()
            MyBase.New("VW_GSPLB_GSPXX")
            Columns.Add("SPLBID", GetType(Integer))
            Columns.Add("SPLB", GetType(String))
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New VW_GSPLB_GSPXXRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(VW_GSPLB_GSPXXRow)
        End Function
    End Class
    Public Class VW_GSPLB_GSPXXRow
        Inherits DataRow
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
        Public Property SPLBID() As Integer
            Get
                Return Me("SPLBID")
            End Get
            Set(ByVal value As Integer)
                Me("SPLBID") = value
            End Set
        End Property
        Public Property SPLB() As String
            Get
                Return Me("SPLB")
            End Get
            Set(ByVal value As String)
                Me("SPLB") = value
            End Set
        End Property
    End Class
End Class
