' One short test a job of clsTGSpxx (../shared/design.md), on the database that stubs/db.sh starts.
Public Class clsTGSpxxTests
    Private ReadOnly srvRemote As New libUser.clsTVVReg
    Private ReadOnly gspxx As New clsTGSpxx

    Public Sub New()
        For Each strTable As String In {"SPXX", "DICT_SPLB", "SPXXCOUNT", "LOCALSPTM", "DBAUTODEAL", "PDXX", "mycolumns"}
            srvRemote.ExecuteSQL("delete from " & strTable)
        Next
        srvRemote.ExecuteSQL("insert into SPXX (CZID,SPMC,SPTM,SPLB,SPLBID,CZY) values (1,'苹果汁','6900000000011',null,null,7),(2,'橙汁','6900000000028','饮料',10,7),(3,'苹果','6900000000035',null,null,7)")
        srvRemote.ExecuteSQL("insert into DICT_SPLB values (10,'饮料'),(1001,'果汁'),(100101,'苹果汁'),(20,'食品')")
        gspxx.initGSpxx(srvRemote)
    End Sub

    Private Function Scalar(ByVal strSql As String) As Object
        Return srvRemote.GetDataSet(strSql, "T").Tables(0).Rows(0)(0)
    End Function

    <Fact>
    Public Sub ListsProductsWithoutCategory()
        Dim dsOut As dsGSpxx = gspxx.GetRemoteNoSplbSpxx(New dsGSpxx, "")
        Assert.Equal({1D, 3D}, dsOut.Tables("SPXX").Select("", "CZID").Select(Function(r) CDec(r("CZID"))))
        dsOut = gspxx.GetRemoteNoSplbSpxx(dsOut, "SPMC like '%汁%'")
        Assert.Equal("苹果汁", dsOut.Tables("SPXX").Rows.Cast(Of DataRow).Single()("SPMC"))
    End Sub
End Class
