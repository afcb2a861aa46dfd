''' <summary>
''' A typed data set over one table, VW_SPXX, whose nine columns carry the same names and types as
''' the caller's local 商品信息 table: two Decimal ids and seven strings. Overriding NewRowFromBuilder
''' and GetRowType makes each row the table creates a VW_SPXXRow, so rows can be cast and read
''' through its typed properties. GetRemoteSpxx fills it from the server, and the tests read 商品名称
''' and 商品条码 from the result.
''' </summary>
Public Class dsVwSpxx
    Inherits DataSet
    Public Sub New()
        Tables.Add(New VW_SPXXDataTable)
    End Sub
    Public ReadOnly Property VW_SPXX() As VW_SPXXDataTable
        Get
            ' CType gives Nothing if the table was removed and throws InvalidCastException if a
            ' plain DataTable of that name took its place.
            Return CType(Tables("VW_SPXX"), VW_SPXXDataTable)
        End Get
    End Property
    Public Class VW_SPXXDataTable
        Inherits DataTable
        Public Sub New()
            MyBase.New("VW_SPXX")
            ' Decimal matches the ids the local rows hold, such as 10D in the upload tests.
            Columns.Add("操作ID", GetType(Decimal))
            Columns.Add("操作员", GetType(Decimal))
            Columns.Add("商品名称", GetType(String))
            Columns.Add("商品条码", GetType(String))
            Columns.Add("所属类别", GetType(String))
            Columns.Add("商品简码", GetType(String))
            Columns.Add("生产厂商", GetType(String))
            Columns.Add("规格型号", GetType(String))
            Columns.Add("商品单位", GetType(String))
        End Sub
        ''' <summary>
        ''' Without this override NewRow and Rows.Add would build plain DataRow objects, and the
        ''' Cast(Of VW_SPXXRow) in the tests would fail.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New VW_SPXXRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(VW_SPXXRow)
        End Function
    End Class
    Public Class VW_SPXXRow
        Inherits DataRow
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
        Public Property 操作ID() As Decimal
            Get
                ' The Object from the column is narrowed to Decimal implicitly, so a DBNull here
                ' throws rather than giving zero.
                Return Me("操作ID")
            End Get
            Set(ByVal value As Decimal)
                Me("操作ID") = value
            End Set
        End Property
        Public Property 操作员() As Decimal
            Get
                Return Me("操作员")
            End Get
            Set(ByVal value As Decimal)
                Me("操作员") = value
            End Set
        End Property
        Public Property 商品名称() As String
            Get
                Return Me("商品名称")
            End Get
            Set(ByVal value As String)
                Me("商品名称") = value
            End Set
        End Property
        Public Property 商品条码() As String
            Get
                Return Me("商品条码")
            End Get
            Set(ByVal value As String)
                Me("商品条码") = value
            End Set
        End Property
        Public Property 所属类别() As String
            Get
                ' The string properties convert the same way, so a DBNull 所属类别, as uploads may
                ' leave, throws when read.
                Return Me("所属类别")
            End Get
            Set(ByVal value As String)
                Me("所属类别") = value
            End Set
        End Property
        Public Property 商品简码() As String
            Get
                Return Me("商品简码")
            End Get
            Set(ByVal value As String)
                Me("商品简码") = value
            End Set
        End Property
        Public Property 生产厂商() As String
            Get
                Return Me("生产厂商")
            End Get
            Set(ByVal value As String)
                Me("生产厂商") = value
            End Set
        End Property
        Public Property 规格型号() As String
            Get
                Return Me("规格型号")
            End Get
            Set(ByVal value As String)
                Me("规格型号") = value
            End Set
        End Property
        Public Property 商品单位() As String
            Get
                Return Me("商品单位")
            End Get
            Set(ByVal value As String)
                Me("商品单位") = value
            End Set
        End Property
    End Class
End Class
