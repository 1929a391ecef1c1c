Imports Xunit
Imports HS0910

''' <summary>
''' Print pressed on the main screen prints one bill per billing customer through rptBill; the
''' engine stand-in writes the pages to standard output.
''' </summary>
Public Class TestPrint

    Private Shared Function fnc印刷(ByVal bln入金印字 As Boolean) As String()
        Dim objOut As New IO.StringWriter
        ' Standard output is swapped for a StringWriter to capture the printed pages. Finally
        ' restores it even if printing throws.
        Dim objStdOut As IO.TextWriter = Console.Out
        gFrmプリント範囲 = New frmTemplate
        gFrmプリント範囲.Show()
        ' A fixed bill date, so that the first page can be checked for 2026年12月20日.
        gFrmプリント範囲.txt年月日From.Text = "2026/12/20"
        gFrmプリント範囲.chk入金印字.Checked = bln入金印字
        Console.SetOut(objOut)
        Try
            gFrmプリント範囲.btnPrint.PerformClick()
        Finally
            Console.SetOut(objStdOut)
            gFrmプリント範囲.Close()
        End Try
        ' Splitting with StringSplitOptions.None keeps empty lines, so the array matches the
        ' output line for line.
        Return objOut.ToString.Split({Environment.NewLine}, StringSplitOptions.None)
    End Function

    <Fact>
    Public Sub 印刷_請求先ごとに一枚_合計と明細()
        TestHS0910.sub準備(
            "INSERT INTO SYSTM VALUES (9, 'テスト商事', '東京都中央区1-1', '本社ビル', '104-0001', '03-0000-1111', '03-0000-2222', 0)",
            "INSERT INTO TENPO VALUES (9, 1, 'さくら銀行', '駅前支店', 1, 7654321)",
            "INSERT INTO TAXMF VALUES (9, 1, 0, 10, 10)",
            "INSERT INTO KMF VALUES (9, 1001, '530-0001', '大阪市北区1-2', '梅田ビル')",
            "INSERT INTO SNAME VALUES (9, 1, 5, '赤')",
            "INSERT INTO SNAME VALUES (9, 18, 3, '箱')",
            "INSERT INTO SEIKY (KAISYA, SKUBN_CD, TYPE, SKUBN1, KYAKUCD, KYAKUNM, ZENZAN, NYU, KURI_TAISYOU_D, TAISYOU_D, TAISYOU_S, TAISYOU_H)" &
            " VALUES (9, 1001, 0, 5, 1001, '大阪商店', 30000, 20000, 100, 1000, 1100, 500)",
            "INSERT INTO SEIKY (KAISYA, SKUBN_CD, TYPE, SKUBN1, KYAKUCD, KYAKUNM, SDATE, DENP, LINE, KUBN, KUBNNM, JANNM, JAN_TANI, KOSU, URKIN, URKEI) VALUES" &
            " (9, 1001, 1, 5, 1001, '大阪商店', 20261201, 501, 1, 10, '売上', 'ボールペン', 3, 10, 100, 1000)," &
            " (9, 1001, 1, 5, 1001, '大阪商店', 20261201, 501, 2, 10, '売上', 'ノート', 0, 5, 220, 1100)," &
            " (9, 1001, 1, 5, 1001, '大阪商店', 20261203, 502, 1, 10, '入金', '振込入金', 0, 0, 0, 20000)," &
            " (9, 1001, 1, 5, 1001, '大阪商店', 20261205, 503, 1, 30, '値引', '値引品', 0, 1, 0, 100)," &
            " (9, 1001, 1, 5, 1001, '大阪商店', 20261206, 504, 99999999, 10, '売上', '伝票合計', 0, 0, 0, 2100)",
            "INSERT INTO SEIKY (KAISYA, SKUBN_CD, TYPE, KYAKUCD, KYAKUNM, TAISYOU_H) VALUES (9, 2002, 0, 2002, '京都物産', 500)",
            "INSERT INTO SEIKY (KAISYA, SKUBN_CD, TYPE, KYAKUCD, KYAKUNM, SDATE, DENP, LINE, KUBN, KUBNNM, JANNM, KOSU, URKIN, URKEI)" &
            " VALUES (9, 2002, 1, 2002, '京都物産', 20261210, 601, 1, 10, '売上', '消しゴム', 5, 100, 500)")

        ' Both check box settings run over the same rows, and only the totals differ between them.
        For Each bln入金印字 In {True, False}
            Dim strLines() As String = fnc印刷(bln入金印字)
            ' Each page's header line holds "====" twice, so the page's heading text and its body
            ' become separate parts. strPages(1) is the first page's body.
            Dim strPages() As String = String.Join(vbLf, strLines).Split({"===="}, StringSplitOptions.RemoveEmptyEntries)
            ' Each line is found as the first one holding the customer code followed by " TEL.".
            Dim str請求1 As String = strLines.First(Function(s) s.Contains("1001 TEL."))
            Dim str請求2 As String = strLines.First(Function(s) s.Contains("2002 TEL."))

            Assert.Equal(4, strPages.Length)            'page heading and page, for each customer
            Assert.Contains("2026年12月20日", strPages(1))
            Assert.Contains("テスト商事 東京都中央区1-1 本社ビル FAX.03-0000-2222", str請求1)
            Assert.Contains("さくら銀行 駅前支店 当座 7654321", str請求1)
            ' 赤 is the name for SNAME MAIN 1, SUB 5, which is the SKUBN1 of customer 1001's rows.
            Assert.Contains("〒530-0001 赤", str請求1)
            Assert.Contains("大阪市北区1-2 梅田ビル", str請求1)
            Assert.Contains(" 2,500 ", str請求1)         '売上 1000 + 1100 - 100 + 500
            Assert.Contains(" 200 ", str請求1)           '消費税 100 (D) + 100 (S の内税)
            Assert.Contains("御振込先", str請求2)
            ' Customer 2002 has no KMF row. Its postal mark therefore stands alone, and no address
            ' from 1001 carries over.
            Assert.Contains(" 〒 ", str請求2)
            Assert.DoesNotContain("大阪市", str請求2)
            If bln入金印字 Then
                '前回 30000 + 100 + 10, 入金 20000, 繰越 10110, 今回請求 10110 + 2500 + 200
                Assert.Contains("10,110 20,000 30,110 12,810", str請求1)
            Else
                ' Without payments, the amount billed is only this period's sales plus tax: 2,500
                ' + 200.
                Assert.Contains("今回御請求額 2,700 御中", str請求1)
                Assert.DoesNotContain("30,110", str請求1)
            End If
            ' The fields appear as slip, kind, URKEI, URKIN, KOSU, name, date and unit name, so
            ' 1000, 100 and 10 show as "1,000 100 10". 箱 is MAIN 18, SUB 3, from JAN_TANI 3.
            Assert.Contains("501 売上 1,000 100 10 ボールペン 2026/12/01 箱", strLines)
            Assert.Contains("501 売上 1,100 220 5 ノート", strLines)
            Assert.Contains("601 売上 500 100 5 消しゴム 2026/12/10", strLines)
            ' Slip 502 (入金), the 値引 line and the line numbered 99999999 are in SEIKY but must not
            ' print as detail lines.
            Assert.DoesNotContain(strLines, Function(s) s.StartsWith("502 ") OrElse s.Contains("値引品") OrElse s.Contains("伝票合計"))
        Next
    End Sub

End Class
