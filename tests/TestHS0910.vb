Imports System.Data.OracleClient
Imports Xunit
Imports HS0910

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The start and the helpers of modHS0910, on company 9 of the MariaDB that stubs/mariadb.sh
''' starts. sub準備 sets the program up through sub初期設定 on a test INI after loading the given rows.
''' </summary>
Public Class TestHS0910

    Friend Shared Sub sub実行(ByVal strSQL As String)
        ' This uses the connection that sub初期設定 sets up, so it works only after sub準備's first call
        ' to it.
        Call New OracleCommand(strSQL, gobjCommDB.mcnnMate).ExecuteNonQuery()
    End Sub

    Friend Shared Sub sub準備(ByVal ParamArray strSQL() As String)
        Dim strIni As String = IO.Path.Combine(IO.Path.GetTempPath(), "HS0910.test.ini")
        ' The shipped INI is copied with 会社=1 changed to 会社=9, so the program's queries use
        ' company 9, as the startup test checks.
        IO.File.WriteAllText(strIni, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HS0910.ini")).Replace("会社=1", "会社=9"))
        ' The first call connects, so the deletes and inserts below can run. The second call,
        ' after them, rereads startup values such as the tax rate from the new rows.
        sub初期設定(strIni)
        For Each strTable In {"SYSTM", "TENPO", "KMF", "SNAME", "TAXMF", "SEIKY"}
            ' Every table the tests fill is emptied for company 9, so each test starts from its
            ' own rows only.
            sub実行("DELETE FROM " & strTable & " WHERE KAISYA = 9")
        Next
        For Each strLine In strSQL
            sub実行(strLine)
        Next
        sub初期設定(strIni)
    End Sub

    <Fact>
    Public Sub 起動_INIと税率を読み_メイン画面に名称と日付を出す()
        sub準備("INSERT INTO TAXMF (KAISYA, CD, RITU1) VALUES (9, 1, 10)",
                "INSERT INTO SNAME VALUES (9, 1, 5, '赤')")
        gFrmプリント範囲 = New frmTemplate
        gFrmプリント範囲.Show()

        Assert.Equal(9, gintIni会社)
        Assert.Equal(10D, gdec税率)
        Assert.Equal(Format(Now, "yyyy/MM/dd"), gFrmプリント範囲.txt年月日From.Text)
        Assert.Equal("赤", gFrmプリント範囲.fncGetNM_MyTable(gFrmプリント範囲.gdtbColor, 5))
        Assert.Equal("", gFrmプリント範囲.fncGetNM_MyTable(gFrmプリント範囲.gdtbColor, 6))
        gFrmプリント範囲.Close()
    End Sub

    <Fact>
    Public Sub GetTaxValue_変更日の前はRITU1_当日以降はRITU2_行が無ければ0()
        sub準備("INSERT INTO TAXMF VALUES (9, 1, 0, 8, 10)")
        Assert.Equal(8D, GetTaxValue())
        ' GetTaxValue reads the table on each call, so these updates take effect without running
        ' sub準備 again. A change date far in the future keeps the earlier rate, 8.
        sub実行("UPDATE TAXMF SET ZDATE = 99991231 WHERE KAISYA = 9")
        Assert.Equal(8D, GetTaxValue())
        ' A change date equal to today's date already gives the later rate, 10.
        sub実行("UPDATE TAXMF SET ZDATE = TO_CHAR(SYSDATE, 'YYYYMMDD') WHERE KAISYA = 9")
        Assert.Equal(10D, GetTaxValue())
        ' With no TAXMF row, the result is 0 rather than an error.
        sub実行("DELETE FROM TAXMF WHERE KAISYA = 9")
        Assert.Equal(0D, GetTaxValue())
    End Sub

    <Theory>
    <InlineData(1007, 0, 1087)>
    <InlineData(1007, 1, 1088)>
    <InlineData(1005, 2, 1086)>
    <InlineData(-1005, 2, -1086)>
    Public Sub fncGet税込額_端数処理(ByVal dec税抜額 As Decimal, ByVal int端数処理 As Integer, ByVal decExpected As Decimal)
        ' At 8%, 1007 × 1.08 = 1087.56, which is cut to 1087 or rounded to 1088. 1005 × 1.08 =
        ' 1085.4, which rounds up to 1086, and -1005 goes to -1086, away from zero.
        Assert.Equal(decExpected, fncGet税込額(dec税抜額, int端数処理, 8D))
    End Sub

    <Theory>
    <InlineData(1100, 0, 1018)>
    <InlineData(1100, 1, 1019)>
    <InlineData(1099, 2, 1018)>
    Public Sub fncGet税抜額_端数処理(ByVal dec税込額 As Decimal, ByVal int端数処理 As Integer, ByVal decExpected As Decimal)
        ' 1100 / 1.08 = 1018.52, which is cut to 1018 or rounded to 1019. 1099 / 1.08 = 1017.59,
        ' which rounds up to 1018.
        Assert.Equal(decExpected, fncGet税抜額(dec税込額, int端数処理, 8D))
    End Sub

    <Fact>
    Public Sub GetSyohnTani_名称を引き_二度目は保持した行を使う()
        sub準備("INSERT INTO SNAME VALUES (9, 18, 3, '箱')")
        ' Names come from SNAME rows of MAIN 18; code 0 and a code with no row both give "".
        Assert.Equal("", GetSyohnTani(0))
        Assert.Equal("箱", GetSyohnTani(3))
        Assert.Equal("", GetSyohnTani(4))
        sub実行("UPDATE SNAME SET NM = 'ケース' WHERE KAISYA = 9")
        ' The old name still comes back after the update: the rows read on the first call are kept
        ' and not read again.
        Assert.Equal("箱", GetSyohnTani(3))
    End Sub

End Class
