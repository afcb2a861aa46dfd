' The library's one short example: the caller's part of a shop's desktop program, on the server of GSPXX_DB.
Module Program
    ''' <summary>
    ''' The service object passed to initGSpxx is what every later call on gspxx runs its SQL
    ''' through, so it must be set before any other call.
    ''' </summary>
    Sub Main()
        Dim gspxx As New clsTGSpxx
        gspxx.initGSpxx(New libUser.clsTVVReg)

        Dim dsLocal As New dsLocalSpxx
        ' The local table is built by hand with the same nine columns, names and types as VW_SPXX
        ' in dsVwSpxx: the two ids are Decimal, and the seven added without a type default to
        ' String.
        With dsLocal.Tables.Add("商品信息").Columns
            .Add("操作ID", GetType(Decimal))
            .Add("操作员", GetType(Decimal))
            For Each strColumn As String In {"商品名称", "商品条码", "所属类别", "商品简码", "生产厂商", "规格型号", "商品单位"}
                .Add(strColumn)
            Next
        End With
        ' Values follow the column order above: 操作ID, 操作员, then the seven strings, with 所属类别 left
        ' as DBNull.
        dsLocal.商品信息.Rows.Add(101D, 1D, "苹果汁", "6901234567892", DBNull.Value, "PGZ", "果园", "1L", "瓶")
        dsLocal.商品信息.Rows.Add(102D, 1D, "矿泉水", "6901234567908", DBNull.Value, "KQS", "山泉", "550ml", "瓶")
        ' Per UploadsLocalProductsTheServerLacks, a row whose barcode the server already has is
        ' not uploaded, so a second run would print 0.
        Console.WriteLine("Uploaded: " & gspxx.InsertLocalSpxxToRemote(dsLocal))

        Dim dsSplb As dsGSplbSpxx = gspxx.GetRemoteDictSplb(New dsGSplbSpxx)
        ' The id comes from the dictionary read on the line before; for a name not there
        ' getSplbIdFromSplb gives "0", and the keyword update still runs with it.
        Console.WriteLine("Categorised by the keyword 苹果 as 果汁: " & gspxx.UpdateSpxxSplbByKeyword("苹果", "果汁", gspxx.getSplbIdFromSplb(dsSplb, "果汁")))

        Console.WriteLine("Without a category:")
        PrintProducts(gspxx.GetRemoteNoSplbSpxx(New dsGSpxx, ""))
        Console.WriteLine("With a category:")
        PrintProducts(gspxx.GetRemoteSplbSpxx(New dsGSpxx, ""))

        Dim tvSplb As New TreeView
        gspxx.SetDictSplbTreeView(dsSplb, tvSplb)
        Console.WriteLine("Category tree:")
        PrintNodes(tvSplb.Nodes, "  ")
    End Sub

    Private Sub PrintProducts(ByVal dsGSpxxIn As dsGSpxx)
        For Each rowSpxx As DataRow In dsGSpxxIn.Tables("SPXX").Rows
            ' String.Join over objects uses each value's ToString, so a DBNull SPLB prints as an
            ' empty last field.
            Console.WriteLine("  " & String.Join(" ", rowSpxx("CZID"), rowSpxx("SPMC"), rowSpxx("SPTM"), rowSpxx("SPLB")))
        Next
    End Sub

    Private Sub PrintNodes(ByVal nodesIn As TreeNodeCollection, ByVal strIndent As String)
        For Each nodeSplb As TreeNode In nodesIn
            Console.WriteLine(strIndent & nodeSplb.Text)
            ' The indent grows by two spaces per level, so 苹果汁 under 饮料\果汁 prints with six spaces.
            PrintNodes(nodeSplb.Nodes, strIndent & "  ")
        Next
    End Sub
End Module

' the caller's own local data set, with its table 商品信息
Public Class dsLocalSpxx
    Inherits DataSet
    ''' <summary>
    ''' Tables looks the table up by name, so this gives Nothing until a table 商品信息 has been added,
    ''' as Main does first.
    ''' </summary>
    Public ReadOnly Property 商品信息() As DataTable
        Get
            Return Tables("商品信息")
        End Get
    End Property
End Class
