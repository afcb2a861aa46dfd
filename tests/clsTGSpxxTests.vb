' One short test a job of clsTGSpxx (../shared/design.md), on the database that stubs/db.sh starts.
Public Class clsTGSpxxTests
    ''' <summary>
    ''' Used by the fixture and by Scalar to run SQL directly on the database named by GSPXX_DB;
    ''' gspxx is given this same object.
    ''' </summary>
    Private ReadOnly srvRemote As New libUser.clsTVVReg
    Private ReadOnly gspxx As New clsTGSpxx

    ''' <summary>
    ''' xUnit makes a new instance per test, so the tables are emptied and reseeded before each one
    ''' and no test sees another's changes.
    ''' </summary>
    Public Sub New()
        For Each strTable As String In {"SPXX", "DICT_SPLB", "SPXXCOUNT", "LOCALSPTM", "DBAUTODEAL", "PDXX", "mycolumns"}
            srvRemote.ExecuteSQL("delete from " & strTable)
        Next
        ' Products 1 and 3 have no category and both names contain 苹果; product 2 is in 饮料 with id
        ' 10; all three have CZY 7.
        srvRemote.ExecuteSQL("insert into SPXX (CZID,SPMC,SPTM,SPLB,SPLBID,CZY) values (1,'苹果汁','6900000000011',null,null,7),(2,'橙汁','6900000000028','饮料',10,7),(3,'苹果','6900000000035',null,null,7)")
        ' The tree test expects 1001 and 100101 beneath 10 as 饮料\果汁\苹果汁, and 20 with no children.
        srvRemote.ExecuteSQL("insert into DICT_SPLB values (10,'饮料'),(1001,'果汁'),(100101,'苹果汁'),(20,'食品')")
        gspxx.initGSpxx(srvRemote)
    End Sub

    Private Function Scalar(ByVal strSql As String) As Object
        ' Takes the first column of the first row; count(1) comes back as Long, hence the 0L and
        ' 2L expectations elsewhere.
        Return srvRemote.GetDataSet(strSql, "T").Tables(0).Rows(0)(0)
    End Function

    <Fact>
    Public Sub ListsProductsWithoutCategory()
        Dim dsOut As dsGSpxx = gspxx.GetRemoteNoSplbSpxx(New dsGSpxx, "")
        ' Only CZID 1 and 3 have a null SPLB; the rows are sorted by CZID first because the query
        ' order is not what is checked.
        Assert.Equal({1D, 3D}, dsOut.Tables("SPXX").Select("", "CZID").Select(Function(r) CDec(r("CZID"))))
        ' Passing the same data set back with an extra SQL filter leaves only 苹果汁, so the earlier
        ' rows are replaced, not added to.
        dsOut = gspxx.GetRemoteNoSplbSpxx(dsOut, "SPMC like '%汁%'")
        Assert.Equal("苹果汁", dsOut.Tables("SPXX").Rows.Cast(Of DataRow).Single()("SPMC"))
    End Sub

    <Fact>
    Public Sub ListsProductsWithCategory()
        Dim dsOut As dsGSpxx = gspxx.GetRemoteSplbSpxx(New dsGSpxx, "")
        Assert.Equal(2D, dsOut.Tables("SPXX").Rows.Cast(Of DataRow).Single()("CZID"))
    End Sub

    <Fact>
    Public Sub DeletesProduct()
        Assert.Equal(1, gspxx.DelSpxx("1"))
        ' The id goes in as text and the affected row count, 1, comes back.
        Assert.Equal(0L, Scalar("select count(1) from SPXX where CZID=1"))
    End Sub

    <Fact>
    Public Sub GivesProductCategory()
        ' The check below needs SPLBID 1001 and SPLB 果汁 on the same row, so both are written.
        Assert.Equal(1, gspxx.UpdateSpxxSplb("1", "果汁", 1001))
        Assert.Equal(1001, Scalar("select SPLBID from SPXX where CZID=1 and SPLB='果汁'"))
    End Sub

    <Fact>
    Public Sub CategorisesByKeywordAndRecordsRuleEncrypted()
        ' No product name contains 香蕉, so nothing changes.
        Assert.Equal(0, gspxx.UpdateSpxxSplbByKeyword("香蕉", "果汁", 1001))
        ' 苹果汁 and 苹果 both match, giving 2; 橙汁 does not.
        Assert.Equal(2, gspxx.UpdateSpxxSplbByKeyword("苹果", "果汁", 1001))
        Assert.Equal(2L, Scalar("select count(1) from SPXX where SPLBID=1001"))
        ' The stored rule is not plain text, since it lacks the table name, yet GetDbAutoDeal
        ' below returns it readable.
        Assert.DoesNotContain("SPXX", CStr(Scalar("select AUTOSQL from DBAUTODEAL")))
        Dim rowRule As dsDbAutoDeal.DBAUTODEALRow = gspxx.GetDbAutoDeal(New dsDbAutoDeal).DBAUTODEAL.Rows.Cast(Of dsDbAutoDeal.DBAUTODEALRow).Single()
        Assert.StartsWith("update SPXX set SPLB='果汁',SPLBID=1001 where", rowRule.AUTOSQL)
        ' Only the start and end of the rule are fixed; what lies between where and the like
        ' clause is left open.
        Assert.EndsWith("(SPMC like '%苹果%')", rowRule.AUTOSQL)
    End Sub

    <Fact>
    Public Sub CountsBarcodesTheServerLacks()
        Dim dsLocal As New DataSet
        dsLocal.Tables.Add().Columns.Add("SPTM")
        ' 111 is new, 222 is new and repeated, and 6900000000011 already belongs to product 1.
        For Each strSptm As String In {"111", "222", "222", "6900000000011"}
            dsLocal.Tables(0).Rows.Add(strSptm)
        Next
        ' Only the barcodes the server lacks come back in LOCALSPTM, duplicates kept: 111, 222,
        ' 222.
        Dim dsLacking As DataSet = gspxx.GetSptmNotInRemoteSpxx(dsLocal, "5")
        Assert.Equal({"111", "222", "222"}, dsLacking.Tables("LOCALSPTM").Select("", "SPTM").Select(Function(r) CStr(r("SPTM"))))
        ' Afterwards LOCALSPTM is empty and SPXXCOUNT holds 222 with NOCOUNTS 2 ahead of 111.
        gspxx.SpDealAll()
        Assert.Equal(0L, Scalar("select count(1) from LOCALSPTM"))
        Dim rowsCount As DataRowCollection = gspxx.GetRemoteSpxxCount().Tables("SPXXCOUNT").Rows
        Assert.Equal({"222", "111"}, rowsCount.Cast(Of DataRow).Select(Function(r) CStr(r("SPTM"))))
        Assert.Equal(2, rowsCount(0)("NOCOUNTS"))
    End Sub

    <Fact>
    Public Sub FindsProductById()
        Assert.True(gspxx.IsExistRemoteSpxxFindByCzid2(New dsVwSpxx, "3"))
        Assert.False(gspxx.IsExistRemoteSpxxFindByCzid2(New dsVwSpxx, "99"))
    End Sub

    <Fact>
    Public Sub FindsNoProductBeforeInit()
        ' Without initGSpxx the lookup answers False instead of throwing.
        Assert.False(New clsTGSpxx().IsExistRemoteSpxxFindByCzid2(New dsVwSpxx, "3"))
    End Sub

    <Fact>
    Public Sub ChecksBarcode()
        ' The answer is a Short: 1 for found, 0 for absent.
        Assert.Equal(1S, gspxx.IsExistRemoteSpxxByBarCode("6900000000028"))
        Assert.Equal(0S, gspxx.IsExistRemoteSpxxByBarCode("6900000000099"))
    End Sub

    <Fact>
    Public Sub ChecksBarcodeOnFailingServer()
        Dim strConnection As String = Environment.GetEnvironmentVariable("GSPXX_DB")
        ' clsTVVReg reads the variable when it is constructed, so the bad database name stays with
        ' srvFailing and the variable can be restored at once.
        Environment.SetEnvironmentVariable("GSPXX_DB", strConnection & ";Database=GSPXX_MISSING")
        Dim srvFailing As New libUser.clsTVVReg
        Environment.SetEnvironmentVariable("GSPXX_DB", strConnection)
        gspxx.initGSpxx(srvFailing)
        ' -1 marks a failed query, apart from the 0 of an absent barcode.
        Assert.Equal(-1S, gspxx.IsExistRemoteSpxxByBarCode("6900000000028"))
    End Sub

    <Fact>
    Public Sub QueriesProductViewWithTopN()
        ' Two products match the view-column filter, and the row limit of 1 leaves only product
        ' 1's.
        Dim dsOut As dsVwSpxx = gspxx.GetRemoteSpxx(New dsVwSpxx, "商品名称 like '%苹果%'", 1)
        Assert.Equal("6900000000011", dsOut.VW_SPXX.Rows.Cast(Of dsVwSpxx.VW_SPXXRow).Single().商品条码)
    End Sub

    <Fact>
    Public Sub QueriesProductsWithCategory()
        Dim rowOut As DataRow = gspxx.GetRemoteSpxxSplb(New dsGSpxxLbtj, "SPTM='6900000000028'").Tables("VW_SPXX_SPLB").Rows.Cast(Of DataRow).Single()
        Assert.Equal("饮料", rowOut("SPLB"))
    End Sub

    <Fact>
    Public Sub CountsProducts()
        Assert.Equal(2, gspxx.GetRemoteSpxxCount("商品名称 like '%苹果%'"))
    End Sub

    <Fact>
    Public Sub CountsAllWithEmptyFilter()
        Assert.Equal(3, gspxx.GetRemoteSpxxCount(""))
    End Sub

    <Fact>
    Public Sub CountsProductsPerCategory()
        Dim dsOut As DataSet = gspxx.GetRemoteSpxxSplbCount2(New DataSet, "")
        ' The second call reuses dsOut after product 1 joins 饮料; one row with 2 shows the old rows
        ' neither remain nor add up.
        srvRemote.ExecuteSQL("update SPXX set SPLB='饮料' where CZID=1")
        Dim rowOut As DataRow = gspxx.GetRemoteSpxxSplbCount2(dsOut, "").Tables("VW_SPXX").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"饮料", "2"}, {CStr(rowOut("所属类别")), CStr(rowOut("商品数"))})
    End Sub

    <Fact>
    Public Sub ReadsCategoryStatistics()
        Dim tblOut As DataTable = gspxx.GetRemoteSplbTj(New dsGSpxxLbtj).Tables("VW_GSPXX_LBTJ")
        ' All four dictionary categories appear, and 10 counts its one product.
        Assert.Equal(4, tblOut.Rows.Count)
        Assert.Equal("1", CStr(tblOut.Select("SPLBID=10")(0)("SPSL")))
    End Sub

    <Fact>
    Public Sub ListsLookupCountsOfCategory()
        ' 苹果汁's count of 9 stays out because product 1 is not in 饮料.
        srvRemote.ExecuteSQL("insert into SPXXCOUNT values ('6900000000028',4),('6900000000011',9)")
        Dim rowOut As DataRow = gspxx.GetGSpxxClickBySplb(New dsGSpxxClick, "饮料").Tables("VW_GSPXX_CLICK").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"橙汁", "4"}, {CStr(rowOut("SPMC")), CStr(rowOut("NOCOUNTS"))})
    End Sub

    <Fact>
    Public Sub LeavesLookupCountsUnchangedForEmptyCategory()
        Dim dsIn As New dsGSpxxClick
        dsIn.Tables.Add("KEPT")
        ' An empty category returns the same data set untouched, KEPT still its only table.
        Assert.Same(dsIn, gspxx.GetGSpxxClickBySplb(dsIn, ""))
        Assert.Equal("KEPT", dsIn.Tables.Cast(Of DataTable).Single().TableName)
    End Sub

    <Fact>
    Public Sub RecordsListsAndDeletesStockCounts()
        srvRemote.ExecuteSQL("insert into PDXX values ('6900000000011',1,'2026-01-01 08:00:00',7,2,7)")
        ' One row added, so 1 comes back.
        Assert.Equal(1, gspxx.InsertRemotePdxx("6900000000028", 5, 2, 7))
        Dim dsPdxx As New DataSet
        dsPdxx.Tables.Add("PDXX")
        Dim rowsOut As DataRowCollection = gspxx.GetRemotePdxx(dsPdxx, 7).Tables("PDXX").Rows
        ' The new row comes ahead of the seeded one.
        Assert.Equal({"6900000000028", "6900000000011"}, rowsOut.Cast(Of DataRow).Select(Function(r) CStr(r("SPTM"))))
        ' Four text keys equal to the seeded row's values, the time included, delete exactly that
        ' row.
        Assert.Equal(1, gspxx.DelRemotePdxx("7", "6900000000011", "1", "2026-01-01 08:00:00"))
        Assert.Equal("6900000000028", Scalar("select SPTM from PDXX"))
    End Sub

    Private Shared Function NewLocalSpxx() As dsLocalSpxx
        Dim dsLocal As New dsLocalSpxx
        Dim tblLocal As DataTable = dsLocal.Tables.Add("商品信息")
        tblLocal.Columns.Add("操作ID", GetType(Decimal))
        tblLocal.Columns.Add("操作员", GetType(Decimal))
        For Each strColumn As String In {"商品名称", "商品条码", "所属类别", "商品简码", "生产厂商", "规格型号", "商品单位"}
            tblLocal.Columns.Add(strColumn)
        Next
        Return dsLocal
    End Function

    <Fact>
    Public Sub UploadsOneProductCutToFieldSizes()
        Dim tblLocal As DataTable = NewLocalSpxx().商品信息
        ' The name has 25 characters and the barcode 14 digits.
        Dim rowLocal As DataRow = tblLocal.Rows.Add(10D, 8D, "一二三四五六七八九十一二三四五六七八九十一二三四五", "69000000001234", "饮料", "YSW", "厂", "500ml", "瓶")
        Assert.Equal(1, gspxx.InsertRemoteSpxx2(rowLocal))
        ' Over-long values are cut, not refused: 24 name characters and 13 barcode digits are
        ' kept, and 操作员 8 lands in CZY.
        Assert.Equal("一二三四五六七八九十一二三四五六七八九十一二三四|6900000000123|8", Scalar("select concat(SPMC,'|',SPTM,'|',CZY) from SPXX where CZID=10"))
        ' DBNull in 所属类别 and 商品简码 still uploads, and 商品单位 lands in SPDW.
        rowLocal = tblLocal.Rows.Add(11D, 8D, "矿泉水", "6900000000110", DBNull.Value, DBNull.Value, "厂", "500ml", "瓶")
        Assert.Equal(1, gspxx.InsertRemoteSpxx2(rowLocal))
        Assert.Equal("瓶|8", Scalar("select concat(SPDW,'|',CZY) from SPXX where CZID=11"))
    End Sub

    <Fact>
    Public Sub UploadsLocalProductsTheServerLacks()
        Dim dsLocal As dsLocalSpxx = NewLocalSpxx()
        ' Its barcode is product 1's, so this row is skipped and the upload count is 2.
        dsLocal.商品信息.Rows.Add(1D, 8D, "已有", "6900000000011", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
        dsLocal.商品信息.Rows.Add(11D, 8D, "矿泉水", "6900000000110", "饮料", "KQS", "", "", "瓶")
        dsLocal.商品信息.Rows.Add(12D, 8D, "面包", "6900000000127", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
        Assert.Equal(2, gspxx.InsertLocalSpxxToRemote(dsLocal))
        Dim dsOut As dsVwSpxx = gspxx.GetRemoteSpxx(New dsVwSpxx, "操作员=8")
        Assert.Equal({"矿泉水|6900000000110", "面包|6900000000127"}, dsOut.VW_SPXX.Select("", "操作ID").Cast(Of dsVwSpxx.VW_SPXXRow).Select(Function(r) r.商品名称 & "|" & r.商品条码))
        Assert.Equal(1S, gspxx.IsExistRemoteSpxxByBarCode("6900000000110"))
        Assert.Equal(1S, gspxx.IsExistRemoteSpxxByBarCode("6900000000127"))
    End Sub

    <Fact>
    Public Sub RunsEncryptedStatements()
        Dim sEncry As New PCLASS_C001.pub.clsTCryptStr
        Dim dsDbsql As New DataSet
        ' The row with an empty STRSQL is passed along with the two encrypted statements.
        dsDbsql.Tables.Add().Columns.AddRange({New DataColumn("CZ_ID"), New DataColumn("STRSQL")})
        dsDbsql.Tables(0).Rows.Add("1", sEncry.EncryptString("delete from SPXX where CZID=1"))
        dsDbsql.Tables(0).Rows.Add("2", "")
        dsDbsql.Tables(0).Rows.Add("3", sEncry.EncryptString("delete from SPXX where CZID=99"))
        ' Only the first statement removes a row, so 1 comes back and 2 products remain.
        Assert.Equal(1, gspxx.ExecuteDbSql_Net(dsDbsql))
        Assert.Equal(2L, Scalar("select count(1) from SPXX"))
    End Sub

    <Fact>
    Public Sub ReadsColumnSettings()
        srvRemote.ExecuteSQL("insert into mycolumns values ('SPXX','SPMC','商品名称',120)")
        Assert.Equal("商品名称", gspxx.GetRemoteMyColumns().Tables("mycolumns").Rows(0)("CAPTION"))
    End Sub

    <Fact>
    Public Sub FillsCategoryTreeFromDictionary()
        ' Read into libUser.dsDictSplb, the dictionary arrives as table DICT_SPLB with all 4 rows.
        Assert.Equal(4, gspxx.GetRemoteDictSplb(New libUser.dsDictSplb).Tables("DICT_SPLB").Rows.Count)
        Dim dsSplb As dsGSplbSpxx = gspxx.GetRemoteDictSplb(New dsGSplbSpxx)
        Assert.Equal("1001", gspxx.getSplbIdFromSplb(dsSplb, "果汁"))
        Dim tvSplb As New TreeView
        gspxx.SetDictSplbTreeView(dsSplb, tvSplb)
        Assert.Equal({"饮料", "食品"}, tvSplb.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal("饮料\果汁\苹果汁", tvSplb.Nodes(0).Nodes(0).Nodes(0).FullPath)
        ' 20 食品 has no child ids, so its node stays empty.
        Assert.Equal(0, tvSplb.Nodes(1).Nodes.Count)
    End Sub

    <Fact>
    Public Sub GivesNoCategoryIdForUnknownName()
        ' A name not in the dictionary gives "0".
        Assert.Equal("0", gspxx.getSplbIdFromSplb(gspxx.GetRemoteDictSplb(New dsGSplbSpxx), "香蕉"))
    End Sub
End Class

' the caller's own local data set, with its table 商品信息
Public Class dsLocalSpxx
    Inherits DataSet
    ''' <summary>
    ''' NewLocalSpxx must add 商品信息 first, or this gives Nothing.
    ''' </summary>
    Public ReadOnly Property 商品信息() As DataTable
        Get
            Return Tables("商品信息")
        End Get
    End Property
End Class
