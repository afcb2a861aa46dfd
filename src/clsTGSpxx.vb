Imports System.Windows.Forms
Imports System.Globalization
''' <summary>
''' Wraps a remote data service held in srvRemote. Each public method builds SQL text, runs it
''' through srvRemote.GetDataSet or ExecuteSQL, and either merges the result into a typed DataSet
''' passed in by the caller or returns a count. Call initGSpxx before any method that does not test
''' IsNothing(srvRemote) itself.
''' </summary>
Public Class clsTGSpxx
    ''' <summary>
    ''' Nothing until initGSpxx assigns it. Only IsExistRemoteSpxxFindByCzid2, GetRemoteSpxxSplb,
    ''' GetRemoteSpxxSplbCount2 and GetRemoteSpxxCount(strWhere) check it before use.
    ''' </summary>
    Private srvRemote As libUser.clsTVVReg
    ''' <summary>
    ''' Created in the constructor and shared by every method of the instance. It encrypts the SQL
    ''' logged into DBAUTODEAL, and decrypts that text in GetDbAutoDeal and ExecuteDbSql_Net.
    ''' </summary>
    Private sEncry As PCLASS_C001.pub.clsTCryptStr

    Private newIsDbReady As Boolean
    Public Property IsDbReady() As Boolean
        Get
            Return newIsDbReady
        End Get
        Set(ByVal value As Boolean)
            newIsDbReady = value
        End Set
    End Property
    ''' <summary>
    ''' Doubles each single quote so the value stays inside a '...' literal, e.g. O'Neil becomes
    ''' O''Neil. The result is only meaningful when the caller wraps it in quotes.
    ''' </summary>
    Private Shared Function SqlStr(ByVal strIn As String) As String
        Return Replace(strIn, "'", "''")
    End Function
    ''' <summary>
    ''' Parses with Float style and the invariant culture, then writes the number back out in
    ''' invariant form, so SQL always gets a '.' separator and no grouping, e.g. " 1e3 " becomes
    ''' "1000". Non-numeric text throws before any SQL is sent.
    ''' </summary>
    Private Shared Function SqlNum(ByVal strIn As String) As String
        Return Decimal.Parse(strIn, NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Stores the service reference that every remote call in this class goes through.
    ''' </summary>
    Public Sub initGSpxx(ByVal srvRemoteIn As libUser.clsTVVReg)
        Try
            srvRemote = srvRemoteIn
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Loads SPXX rows missing SPLB or SPLBID. The limit is 5000 rows when a filter is given and
    ''' 500 without one. strWhere is raw SQL joined after " and ", so the caller must escape its own
    ''' values. An empty string means no filter, and Nothing throws on .Length.
    ''' </summary>
    Public Function GetRemoteNoSplbSpxx(ByVal dsGSpxx As dsGSpxx, ByVal strWhere As String) As dsGSpxx
        Dim strGSpxxsql As String
        If strWhere.Length > 0 Then
            strGSpxxsql = "select TOP 5000 * from SPXX where  ((SPLB is null) or (SPLBID is null)) "
            strGSpxxsql = strGSpxxsql & " and " & strWhere
        Else
            strGSpxxsql = "select TOP 500 * from SPXX where  ((SPLB is null) or (SPLBID is null)) "
        End If
        ' Clearing first means the returned set holds only this query's rows and nothing left from
        ' an earlier call.
        dsGSpxx.Clear()
        dsGSpxx.Merge(srvRemote.GetDataSet(strGSpxxsql, "SPXX"))
        Return dsGSpxx
    End Function
    ''' <summary>
    ''' Same pattern as GetRemoteNoSplbSpxx, but selects rows that already have an SPLBID; SPLB
    ''' itself may still be null here.
    ''' </summary>
    Public Function GetRemoteSplbSpxx(ByVal dsGSpxx As dsGSpxx, ByVal strWhere As String) As dsGSpxx
        Dim strGSpxxsql As String
        If strWhere.Length > 0 Then
            strGSpxxsql = "select TOP 5000 * from SPXX where  (SPLBID is not null) "
            strGSpxxsql = strGSpxxsql & " and " & strWhere
        Else
            strGSpxxsql = "select TOP 500 * from SPXX where  (SPLBID is not null)"
        End If
        dsGSpxx.Clear()
        dsGSpxx.Merge(srvRemote.GetDataSet(strGSpxxsql, "SPXX"))
        Return dsGSpxx
    End Function
    ''' <summary>
    ''' strCzid must parse as a number, otherwise SqlNum throws and no delete is sent. Returns
    ''' whatever srvRemote.ExecuteSQL returns.
    ''' </summary>
    Public Function DelSpxx(ByVal strCzid As String) As Integer
        Dim strSql As String
        strSql = "delete from SPXX where CZID=" & SqlNum(strCzid) & ""
        Return srvRemote.ExecuteSQL(strSql)
    End Function
    ''' <summary>
    ''' Sets both category columns for one CZID. SPLB is quoted and escaped, while the integer
    ''' SPLBID is joined directly.
    ''' </summary>
    Public Function UpdateSpxxSplb(ByVal strCzid As String, ByVal strSplb As String, ByVal iSplbId As Integer) As Integer
        Dim strSql As String
        strSql = "update SPXX set SPLB='" & SqlStr(strSplb) & "',SPLBID=" & iSplbId & " where CZID=" & SqlNum(strCzid)

        Return srvRemote.ExecuteSQL(strSql)

    End Function
    ''' <summary>
    ''' Assigns a category to every still-uncategorized row whose SPMC contains the keyword, e.g.
    ''' keyword "ab" gives SPMC like '%ab%'. SqlStr only escapes quotes, so % and _ in the keyword
    ''' keep their LIKE meaning. Rows that already have both SPLB and SPLBID are left unchanged.
    ''' </summary>
    Public Function UpdateSpxxSplbByKeyword(ByVal strKeyword As String, ByVal strSplb As String, ByVal iSplbId As Integer) As Integer
        Dim strSql As String, strSqlAuto As String
        strSql = "update SPXX set SPLB='" & SqlStr(strSplb) & "',SPLBID=" & iSplbId & " where ((SPLB is null) or (SPLBID is null)) and (SPMC like '%" & SqlStr(strKeyword) & "%')"

        Dim iReturn As Integer = srvRemote.ExecuteSQL(strSql)
        ' Only an update that returned more than zero is logged. The exact statement is stored
        ' encrypted under DEALTYPE 'SPLB' so GetDbAutoDeal can read it back. The insert's own
        ' result is ignored, and iReturn still reflects the update.
        If iReturn > 0 Then
            strSqlAuto = "insert into DBAUTODEAL (DEALTYPE,AUTOSQL) values('SPLB','" & sEncry.EncryptString(strSql) & "')"
            srvRemote.ExecuteSQL(strSqlAuto)
        End If
        Return iReturn
    End Function
    ''' <summary>
    ''' Reads every DBAUTODEAL row of type SPLB and replaces each AUTOSQL value with its decrypted
    ''' text. Only the returned rows change; the database keeps the encrypted text.
    ''' </summary>
    Public Function GetDbAutoDeal(ByVal dsDbAutoDealIn As dsDbAutoDeal) As dsDbAutoDeal
        Dim strAutosql As String
        strAutosql = "select * from DBAUTODEAL where DEALTYPE='SPLB' "
        dsDbAutoDealIn.Clear()
        dsDbAutoDealIn.Merge(srvRemote.GetDataSet(strAutosql, "DBAUTODEAL"))
        If IsNothing(dsDbAutoDealIn) = False Then
            If dsDbAutoDealIn.DBAUTODEAL.Rows.Count > 0 Then
                Dim row As dsDbAutoDeal.DBAUTODEALRow
                For Each row In dsDbAutoDealIn.DBAUTODEAL.Rows
                    row.AUTOSQL = sEncry.DecryptString(row.AUTOSQL)
                Next
            End If
        End If
        Return dsDbAutoDealIn
    End Function
    ''' <summary>
    ''' Runs the stored procedure SP_DEAL_ALL. Failures are traced and swallowed, so the caller gets
    ''' no signal either way.
    ''' </summary>
    Public Sub SpDealAll()
        Try
            srvRemote.ExecuteSQL("execute SP_DEAL_ALL")
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Tests whether vw_spxx has a row with this 操作ID and returns False when no service is set.
    ''' dsSpxxIn only supplies its first table's name and is cleared; the query result is checked
    ''' for rows but not merged into it.
    ''' </summary>
    Public Function IsExistRemoteSpxxFindByCzid2(ByVal dsSpxxIn As dsVwSpxx, ByVal strCzid As String) As Boolean
        Dim strSql As String
        strSql = "select 操作ID from vw_spxx where 操作ID='" & SqlStr(strCzid) & "'"
        If IsNothing(srvRemote) Then Return False
        dsSpxxIn.Clear()
        If srvRemote.GetDataSet(strSql, dsSpxxIn.Tables(0).TableName).Tables(0).Rows.Count > 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns a tri-state value: 1 when the barcode exists in SPXX, 0 when it does not, and -1
    ''' when GetDataSet returns Nothing. Exceptions reach the caller.
    ''' </summary>
    Public Function IsExistRemoteSpxxByBarCode(ByVal strBarcode As String) As Int16
        Dim strSql As String
        Dim dsIn As DataSet
        strSql = "select 1 from SPXX where SPTM='" & SqlStr(strBarcode) & "'"
        dsIn = srvRemote.GetDataSet(strSql, "SPXX")
        If Not IsNothing(dsIn) Then
            If dsIn.Tables(0).Rows.Count > 0 Then
                Return 1
            Else
                Return 0
            End If
        End If
        Return -1
    End Function
    ''' <summary>
    ''' The TOP clause is added only when iTopN is above 0; zero or a negative value gives no limit.
    ''' "1=1" lets any filter be joined with " and ", e.g. iTopN 50 gives "select TOP 50 * from
    ''' VW_SPXX where 1=1  and &lt;strWhere&gt;". The set is not cleared, so rows from repeated
    ''' calls accumulate. Errors are traced, and the set is returned as it stands.
    ''' </summary>
    Public Function GetRemoteSpxx(ByVal dsSpxxIn As dsVwSpxx, ByVal strWhere As String, Optional ByVal iTopN As Integer = 0) As dsVwSpxx
        Dim strGSpxxsql As String
        If iTopN > 0 Then
            strGSpxxsql = "select TOP " & iTopN.ToString() & " * from VW_SPXX where 1=1 "
        Else
            strGSpxxsql = "select * from VW_SPXX where 1=1 "
        End If

        If strWhere.Length > 0 Then
            strGSpxxsql = strGSpxxsql & " and " & strWhere
        End If
        Try
            dsSpxxIn.Merge(srvRemote.GetDataSet(strGSpxxsql, "VW_SPXX"))
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
        End Try
        Return dsSpxxIn
    End Function
    ''' <summary>
    ''' Same query building as GetRemoteSpxx but on VW_SPXX_SPLB. It returns the untouched set when
    ''' no service has been set.
    ''' </summary>
    Public Function GetRemoteSpxxSplb(ByVal dsSpxxIn As dsGSpxxLbtj, ByVal strWhere As String, Optional ByVal iTopN As Integer = 0) As dsGSpxxLbtj
        Dim strGSpxxsql As String
        If IsNothing(srvRemote) Then Return dsSpxxIn
        If iTopN > 0 Then
            strGSpxxsql = "select TOP " & iTopN.ToString() & " * from VW_SPXX_SPLB where 1=1 "
        Else
            strGSpxxsql = "select * from VW_SPXX_SPLB where 1=1 "
        End If

        If strWhere.Length > 0 Then
            strGSpxxsql = strGSpxxsql & " and " & strWhere
        End If
        Try
            dsSpxxIn.Merge(srvRemote.GetDataSet(strGSpxxsql, "VW_SPXX_SPLB"))
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
        End Try
        Return dsSpxxIn
    End Function
    ''' <summary>
    ''' PDDATE comes from the server's getdate(). iVVId fills both CZY and VV_ID, and CZY is the
    ''' column GetRemotePdxx filters on. The Decimal arguments are joined by VB string conversion in
    ''' the current culture, not through SqlNum. Any exception yields -1 without tracing.
    ''' </summary>
    Public Function InsertRemotePdxx(ByVal strSptm As String, ByVal iSpxxCount As Integer, ByVal iCoId As Decimal, ByVal iVVId As Decimal) As Integer
        Dim strSql As String
        strSql = "insert into PDXX (SPTM,PDSL,PDDATE,CZY,CO_ID,VV_ID) values ('" & SqlStr(strSptm) & "'," & iSpxxCount & ",getdate()," & iVVId & "," & iCoId & "," & iVVId & ")"
        Dim iReturn As Integer
        Try
            iReturn = srvRemote.ExecuteSQL(strSql)

        Catch ex As Exception
            iReturn = -1
        End Try
        Return iReturn
    End Function
    ''' <summary>
    ''' The argument is Object, so Clear, Tables and Merge are late-bound. It needs at least one
    ''' table, whose name becomes the result table name. Clear runs outside the Try, so a Nothing
    ''' argument throws to the caller. Rows come back newest PDDATE first.
    ''' </summary>
    Public Function GetRemotePdxx(ByVal dsPdxxIn As Object, ByVal VVId As Decimal) As Object
        Dim strSql As String
        strSql = "select * from PDXX where Czy=" & VVId.ToString() & " order by PDDATE desc"
        dsPdxxIn.Clear()
        Try
            dsPdxxIn.Merge(srvRemote.GetDataSet(strSql, dsPdxxIn.Tables(0).TableName))
            Return dsPdxxIn
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
            Return dsPdxxIn
        End Try
    End Function
    ''' <summary>
    ''' A row is matched on all four columns. strPddate goes in as a quoted literal that the server
    ''' must convert to the stored date value. SqlNum runs before the Try, so non-numeric strCzy or
    ''' strPdsl throws to the caller instead of returning -1.
    ''' </summary>
    Public Function DelRemotePdxx(ByVal strCzy As String, ByVal strSptm As String, ByVal strPdsl As String, ByVal strPddate As String) As Integer
        Dim strSql As String
        strSql = "delete from PDXX where Czy=" & SqlNum(strCzy) & " and sptm='" & SqlStr(strSptm) & "' and pdsl=" & SqlNum(strPdsl) & " and pddate='" & SqlStr(strPddate) & "'"
        Dim iReturn As Integer
        Try
            iReturn = srvRemote.ExecuteSQL(strSql)
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
            iReturn = -1
        End Try
        Return iReturn
    End Function
    ''' <summary>
    ''' Converts the late-bound local row with the length limits of GetLocalSpxxRowToRemote, then
    ''' sends it through InsertRowData. Any exception yields 0.
    ''' </summary>
    Public Function InsertRemoteSpxx2(ByVal rowSpxxIn As Object) As Integer
        Dim dsVwSpxxRemote As New dsVwSpxx
        Try
            Dim rowVwSpxx As dsVwSpxx.VW_SPXXRow
            rowVwSpxx = GetLocalSpxxRowToRemote(rowSpxxIn, dsVwSpxxRemote)
            Return srvRemote.InsertRowData(rowVwSpxx, "")
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Copies each row of the caller's 商品信息 table to the remote side unless its 操作ID already exists
    ''' there. Returns the sum of the InsertRowData results. Unlike InsertRemoteSpxx2, nothing is
    ''' truncated here. An exception stops the loop; inserts already made stay, and their partial
    ''' sum is returned.
    ''' </summary>
    Public Function InsertLocalSpxxToRemote(ByVal dsSpxxLocal As Object) As Integer
        Dim dsVwSpxxRemote As New dsVwSpxx

        Dim iReturn As Integer = 0
        Try
            Dim rowLocalSpxxRow As System.Data.DataRow
            Dim rowVwSpxx As dsVwSpxx.VW_SPXXRow
            For Each rowLocalSpxxRow In dsSpxxLocal.商品信息.Rows
                ' Each row costs one remote existence query. dsVwSpxxRemote is reused, and the
                ' check clears it every time.
                If Not IsExistRemoteSpxxFindByCzid2(dsVwSpxxRemote, rowLocalSpxxRow.Item("操作ID")) Then '不存在时才插入远程数据库
                    rowVwSpxx = dsVwSpxxRemote.VW_SPXX.NewRow
                    rowVwSpxx.操作ID = rowLocalSpxxRow.Item("操作ID")
                    rowVwSpxx.操作员 = rowLocalSpxxRow.Item("操作员")
                    rowVwSpxx.商品名称 = rowLocalSpxxRow.Item("商品名称")
                    rowVwSpxx.商品条码 = rowLocalSpxxRow.Item("商品条码")
                    ' DBNull cannot convert to the typed String property and would throw, so
                    ' optional columns fall back to "". 操作ID, 操作员, 商品名称 and 商品条码 get no such
                    ' check.
                    If Not IsDBNull(rowLocalSpxxRow.Item("所属类别")) Then
                        rowVwSpxx.所属类别 = rowLocalSpxxRow.Item("所属类别")
                    Else
                        rowVwSpxx.所属类别 = ""
                    End If
                    If Not IsDBNull(rowLocalSpxxRow.Item("商品简码")) Then
                        rowVwSpxx.商品简码 = rowLocalSpxxRow.Item("商品简码")
                    Else
                        rowVwSpxx.商品简码 = ""
                    End If
                    If Not IsDBNull(rowLocalSpxxRow.Item("生产厂商")) Then
                        rowVwSpxx.生产厂商 = rowLocalSpxxRow.Item("生产厂商")
                    Else
                        rowVwSpxx.生产厂商 = ""
                    End If
                    If Not IsDBNull(rowLocalSpxxRow.Item("规格型号")) Then
                        rowVwSpxx.规格型号 = rowLocalSpxxRow.Item("规格型号")
                    Else
                        rowVwSpxx.规格型号 = ""
                    End If
                    If Not IsDBNull(rowLocalSpxxRow.Item("商品单位")) Then
                        rowVwSpxx.商品单位 = rowLocalSpxxRow.Item("商品单位")
                    Else
                        rowVwSpxx.商品单位 = ""
                    End If
                    iReturn = iReturn + srvRemote.InsertRowData(rowVwSpxx, "")

                End If
            Next
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
        End Try
        Return iReturn
    End Function
    ''' <summary>
    ''' Counts rows per non-empty 所属类别. The filter must be placed before GROUP BY, which is why each
    ''' branch adds its own tail. The set is merged, not cleared.
    ''' </summary>
    Public Function GetRemoteSpxxSplbCount2(ByVal dsIn As DataSet, ByVal strWhere As String) As DataSet
        If IsNothing(srvRemote) Then Return dsIn

        Dim strSpxxSql As String = "select 所属类别,count(1) as 商品数 from VW_SPXX where (所属类别<>'') and  (所属类别 is not null)"
        If strWhere.Length > 0 Then
            strSpxxSql = strSpxxSql & " and " & strWhere & " group by 所属类别 order by 所属类别 "
        Else
            strSpxxSql = strSpxxSql & " group by 所属类别 order by 所属类别"
        End If
        dsIn.Merge(srvRemote.GetDataSet(strSpxxSql, "VW_SPXX"))
        ' Keying the table on 所属类别 lets callers use Rows.Find by category. Grouping guarantees one
        ' row per category in each result, so the key holds.
        Dim PrimaryKeyColumns(0) As DataColumn
        PrimaryKeyColumns(0) = dsIn.Tables("VW_SPXX").Columns("所属类别")
        dsIn.Tables("VW_SPXX").PrimaryKey = PrimaryKeyColumns
        Return dsIn

    End Function

    ''' <summary>
    ''' Returns count(1) from VW_SPXX with an optional raw WHERE. The Object cell converts
    ''' implicitly to Integer. A missing service and any traced exception both give 0, which cannot
    ''' be told apart from an empty result. A Nothing strWhere throws before the Try.
    ''' </summary>
    Public Function GetRemoteSpxxCount(ByVal strWhere As String) As Integer
        Dim tableName As String = "VW_SPXX"
        Dim ds As New DataSet
        Dim sqlString As String = "select count(1) from " & tableName
        If strWhere.Length > 0 Then
            sqlString = sqlString & " where " & strWhere
        End If
        Try
            If IsNothing(srvRemote) Then Return 0
            ds.Merge(srvRemote.GetDataSet(sqlString, tableName))
            If Not IsNothing(ds) Then
                Return ds.Tables(tableName).Rows(0).Item(0)
            End If
            Return 0
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Inserts the first column of every row in dsIn's first table into LOCALSPTM under this VV_ID,
    ''' one statement per row. It then selects those codes that SPXX lacks. No LOCALSPTM rows are
    ''' removed here, so codes from earlier calls with the same VV_ID appear too. With no tables, an
    ''' empty DataSet is returned.
    ''' </summary>
    Public Function GetSptmNotInRemoteSpxx(ByVal dsIn As DataSet, ByVal strVVID As String) As DataSet
        Dim sptmdsin As New DataSet
        Dim strSelectSql As String
        If dsIn.Tables.Count > 0 Then
            ' Parsed once before the loop, so an invalid VV_ID throws before any insert happens.
            Dim strVVIDNum As String = SqlNum(strVVID)
            Dim row As DataRow
            For Each row In dsIn.Tables(0).Rows
                srvRemote.ExecuteSQL("insert into LOCALSPTM (SPTM,VV_ID) values('" & SqlStr(CStr(row(0))) & "'," & strVVIDNum & ")")
            Next
            strSelectSql = "select SPTM from LOCALSPTM where VV_ID=" + strVVIDNum + " and (SPTM not in (select SPTM from SPXX))"
            sptmdsin = srvRemote.GetDataSet(strSelectSql, "LOCALSPTM")
        End If
        Return sptmdsin
    End Function

    ''' <summary>
    ''' Builds a VW_SPXX row from a late-bound local row and cuts each text to a maximum length:
    ''' 商品名称 24, 商品条码 13, 所属类别 6, 商品简码 10, and the last three 13. For example, a 30-character name
    ''' keeps its first 24.
    ''' </summary>
    Private Function GetLocalSpxxRowToRemote(ByVal rowLocalSpxxRow As Object, ByVal dsSpxxRemote As dsVwSpxx) As dsVwSpxx.VW_SPXXRow
        Dim rowSpxxRemote As dsVwSpxx.VW_SPXXRow
        rowSpxxRemote = dsSpxxRemote.VW_SPXX.NewRow
        Try
            rowSpxxRemote.操作ID = rowLocalSpxxRow.Item("操作ID")
            ' 商品名称 and 商品条码 get no ToString, so a DBNull there fails here. The error is traced,
            ' and the partly filled row is still returned with the later fields unset.
            If rowLocalSpxxRow.Item("商品名称").Length > 24 Then
                rowSpxxRemote.商品名称 = rowLocalSpxxRow.Item("商品名称").Substring(0, 24)
            Else
                rowSpxxRemote.商品名称 = rowLocalSpxxRow.Item("商品名称")
            End If
            If rowLocalSpxxRow.Item("商品条码").Length > 13 Then
                rowSpxxRemote.商品条码 = rowLocalSpxxRow.Item("商品条码").Substring(0, 13)
            Else
                rowSpxxRemote.商品条码 = rowLocalSpxxRow.Item("商品条码")
            End If
            ' ToString turns DBNull into "", so the short branch stores an empty string. The
            ' Substring branch is reached only for real text.
            If rowLocalSpxxRow.Item("所属类别").ToString().Length > 6 Then
                rowSpxxRemote.所属类别 = rowLocalSpxxRow.Item("所属类别").Substring(0, 6)
            Else
                rowSpxxRemote.所属类别 = rowLocalSpxxRow.Item("所属类别").ToString()
            End If
            If rowLocalSpxxRow.Item("商品简码").ToString().Length > 10 Then
                rowSpxxRemote.商品简码 = rowLocalSpxxRow.Item("商品简码").Substring(0, 10)
            Else
                rowSpxxRemote.商品简码 = rowLocalSpxxRow.Item("商品简码").ToString()
            End If
            If rowLocalSpxxRow.Item("生产厂商").ToString().Length > 13 Then
                rowSpxxRemote.生产厂商 = rowLocalSpxxRow.Item("生产厂商").Substring(0, 13)
            Else
                rowSpxxRemote.生产厂商 = rowLocalSpxxRow.Item("生产厂商").ToString()
            End If
            If rowLocalSpxxRow.Item("规格型号").ToString().Length > 13 Then
                rowSpxxRemote.规格型号 = rowLocalSpxxRow.Item("规格型号").Substring(0, 13)
            Else
                rowSpxxRemote.规格型号 = rowLocalSpxxRow.Item("规格型号").ToString()
            End If
            If rowLocalSpxxRow.Item("商品单位").ToString().Length > 13 Then
                rowSpxxRemote.商品单位 = rowLocalSpxxRow.Item("商品单位").Substring(0, 13)
            Else
                rowSpxxRemote.商品单位 = rowLocalSpxxRow.Item("商品单位").ToString()
            End If
            rowSpxxRemote.操作员 = rowLocalSpxxRow.Item("操作员")


        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
        End Try
        Return rowSpxxRemote
    End Function
    ''' <summary>
    ''' Decrypts and runs each STRSQL in the first table. The return value counts statements whose
    ''' ExecuteSQL result was above zero, not rows affected. Empty strings are skipped. A DBNull in
    ''' CZ_ID or STRSQL, or any other exception, returns -1, and statements already run are not
    ''' undone.
    ''' </summary>
    Public Function ExecuteDbSql_Net(ByVal dsDbsqlIn As DataSet) As Integer
        Dim strDbsql As String = ""
        Dim sCzid As String = ""
        Dim iReturn As Integer = 0
        Try
            If Not IsNothing(dsDbsqlIn) Then
                If dsDbsqlIn.Tables(0).Rows.Count > 0 Then
                    Dim row As DataRow
                    For Each row In dsDbsqlIn.Tables(0).Rows
                        sCzid = CStr(row("CZ_ID"))
                        strDbsql = CType(row("STRSQL"), String)
                        If strDbsql.Length > 0 Then
                            strDbsql = sEncry.DecryptString(strDbsql)
                            If srvRemote.ExecuteSQL(strDbsql) > 0 Then
                                iReturn = iReturn + 1
                            End If
                        End If
                    Next
                End If
            End If
            Return iReturn
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Loads the whole mycolumns table into a new DataSet.
    ''' </summary>
    Public Function GetRemoteMyColumns() As DataSet
        Dim strSql As String
        strSql = "select * from mycolumns"
        Dim dsIn As New DataSet
        dsIn.Merge(srvRemote.GetDataSet(strSql, "mycolumns"))
        Return dsIn
    End Function
    ''' <summary>
    ''' Lists SPXXCOUNT codes absent from SPXX, highest NOCOUNTS first. It returns the service's
    ''' DataSet object directly instead of merging it into a new one.
    ''' </summary>
    Public Function GetRemoteSpxxCount() As DataSet
        Dim strSql As String
        strSql = "select SPTM,NOCOUNTS from SPXXCOUNT where SPTM not in(select SPTM from SPXX) order by NOCOUNTS desc"
        Dim dsIn As DataSet
        dsIn = srvRemote.GetDataSet(strSql, "SPXXCOUNT")
        Return dsIn
    End Function
    ''' <summary>
    ''' An empty strSplb returns the set untouched, not cleared. Otherwise it reloads up to 1000
    ''' rows for that category.
    ''' </summary>
    Public Function GetGSpxxClickBySplb(ByVal dsGSpxxClickIn As dsGSpxxClick, ByVal strSplb As String) As dsGSpxxClick
        If strSplb.Length > 0 Then
            Dim strSql As String
            strSql = "select top 1000 * from VW_GSPXX_CLICK where SPLB='" & SqlStr(strSplb) & "'"
            dsGSpxxClickIn.Clear()
            dsGSpxxClickIn.Merge(srvRemote.GetDataSet(strSql, "VW_GSPXX_CLICK"))
            Return dsGSpxxClickIn
        Else
            Return dsGSpxxClickIn
        End If
    End Function
    ''' <summary>
    ''' Replaces the set's content with the whole VW_GSPXX_LBTJ view.
    ''' </summary>
    Public Function GetRemoteSplbTj(ByVal dsGSpxxLbIn As dsGSpxxLbtj) As dsGSpxxLbtj
        Dim strSql As String
        strSql = "select * from VW_GSPXX_LBTJ "
        dsGSpxxLbIn.Clear()
        dsGSpxxLbIn.Merge(srvRemote.GetDataSet(strSql, "VW_GSPXX_LBTJ"))
        Return dsGSpxxLbIn
    End Function
    ''' <summary>
    ''' Searches the already-loaded set and makes no remote call. Doubling quotes also escapes the
    ''' value for DataTable.Select syntax. Returns the first match's SPLBID, or 0 when no row
    ''' matches, converted to the String return type.
    ''' </summary>
    Public Function getSplbIdFromSplb(ByVal dsGSplbSpxxIn As dsGSplbSpxx, ByVal strSplb As String) As String
        Dim RowsSplb() As dsGSplbSpxx.VW_GSPLB_GSPXXRow = CType(dsGSplbSpxxIn.VW_GSPLB_GSPXX.Select("SPLB='" & SqlStr(strSplb) & "'"), dsGSplbSpxx.VW_GSPLB_GSPXXRow())
        If RowsSplb.Length > 0 Then
            Return RowsSplb(0).SPLBID
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Parent and child categories are linked only through SPLBID: the children of id n lie
    ''' strictly between n*100 and n*100+99. For example, 12 takes 1201 to 1298, and 1201 takes
    ''' 120101 to 120198. Those ids are 10000 or more, so recursion stops there. A node is found by
    ''' its text, so duplicate names resolve to the first match.
    ''' </summary>
    Private Sub ShowChildNode(ByVal N As TreeNode, ByVal dsGSplbSpxxIn As dsGSplbSpxx)
        Dim iSplbId As Integer = getSplbIdFromSplb(dsGSplbSpxxIn, N.Text)
        If iSplbId > 0 Then
            Dim strFilter As String = "SPLBID>" & CStr(iSplbId * 100) & " and SPLBID<" & CStr((iSplbId * 100 + 99))
            Dim RowsSplb() As DataRow = dsGSplbSpxxIn.VW_GSPLB_GSPXX.Select(strFilter)

            Dim i As Integer
            For i = 0 To RowsSplb.Length - 1
                Dim rowSplb As dsGSplbSpxx.VW_GSPLB_GSPXXRow
                rowSplb = CType(RowsSplb(i), dsGSplbSpxx.VW_GSPLB_GSPXXRow)
                Dim NChild As New TreeNode
                NChild.Text = rowSplb.SPLB
                N.Nodes.Add(NChild)
                If rowSplb.SPLBID < 10000 Then
                    ShowChildNode(NChild, dsGSplbSpxxIn)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loads the category list that SetDictSplbTreeView and ShowChildNode read. Errors are traced,
    ''' and because Clear has already run, the set may come back empty.
    ''' </summary>
    Public Function GetRemoteDictSplb(ByVal dsGSplbSpxxIn As dsGSplbSpxx) As dsGSplbSpxx
        Dim strGetDictSplbSql As String = "select SPLBID,SPLB  from VW_GSPLB_GSPXX order by SPLBID"
        Try
            dsGSplbSpxxIn.Clear()
            dsGSplbSpxxIn.Merge(srvRemote.GetDataSet(strGetDictSplbSql, "VW_GSPLB_GSPXX"))
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
        End Try
        Return dsGSplbSpxxIn
    End Function
    ''' <summary>
    ''' Same load from DICT_SPLB into the library's dataset type, without a Try, so errors reach the
    ''' caller.
    ''' </summary>
    Public Function GetRemoteDictSplb(ByVal dsGSplbSpxxIn As libUser.dsDictSplb) As libUser.dsDictSplb
        Dim strGetDictSplbSql As String = "select SPLBID,SPLB  from DICT_SPLB order by SPLBID"
        dsGSplbSpxxIn.Clear()
        dsGSplbSpxxIn.Merge(srvRemote.GetDataSet(strGetDictSplbSql, "DICT_SPLB"))
        Return dsGSplbSpxxIn
    End Function
    ''' <summary>
    ''' Rebuilds the tree from the loaded set: ids below 100 become roots, and ShowChildNode hangs
    ''' their descendants. On error, the nodes added so far remain, and a message box shows the
    ''' exception text.
    ''' </summary>
    Public Sub SetDictSplbTreeView(ByVal dsGSplbSpxxIn As dsGSplbSpxx, ByVal tvIn As TreeView)
        Try
            tvIn.Nodes.Clear()
            Dim RowsSplb() As DataRow = dsGSplbSpxxIn.VW_GSPLB_GSPXX.Select("SPLBID<100")
            Dim i As Integer
            For i = 0 To RowsSplb.Length - 1
                Dim rowSplb As dsGSplbSpxx.VW_GSPLB_GSPXXRow
                rowSplb = CType(RowsSplb(i), dsGSplbSpxx.VW_GSPLB_GSPXXRow)
                Dim N As New TreeNode
                N.Text = rowSplb.SPLB
                tvIn.Nodes.Add(N)
                ShowChildNode(N, dsGSplbSpxxIn)
            Next
        Catch ex As Exception
            PCLASS_B001.pub.clsTTrace.TraceError(ex)
            MsgBox("生成树出错:" & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Only the crypt helper is created here; srvRemote stays Nothing until initGSpxx is called.
    ''' </summary>
    Public Sub New()
        Me.sEncry = New PCLASS_C001.pub.clsTCryptStr
    End Sub
End Class
