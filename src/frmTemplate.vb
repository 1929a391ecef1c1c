''' <summary>
''' Main screen (gFrmプリント範囲): the bill date, whether payments are printed, and print. The name
''' lists of SKUBN1 to SKUBN3 (SNAME MAIN 1 to 3) are read on Load for rptBill.
''' </summary>
Public Class frmTemplate

    ''' <summary>
    ''' Each table has the columns CD (SNAME SUB) and NM. It is read once on Load and searched by
    ''' fncGetNM_MyTable.
    ''' </summary>
    Public gdtbColor As DataTable           'SKUBN1 名称（SNAME MAIN 1）
    Public gdtbSize As DataTable            'SKUBN2 名称（SNAME MAIN 2）
    Public gdtbKisetu As DataTable          'SKUBN3 名称（SNAME MAIN 3）

    Private Sub frmTemplate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Today is the default date, in the yyyy/MM/dd form that the date picker also writes back.
        Me.txt年月日From.Text = Format(Now, "yyyy/MM/dd")
        gdtbColor = fncGetSname(1)
        gdtbSize = fncGetSname(2)
        gdtbKisetu = fncGetSname(3)
    End Sub

    Private Function fncGetSname(ByVal intMain As Integer) As DataTable
        ' SUB is renamed CD so that the result fits fncGetNM_MyTable. The company is gintIni会社,
        ' which the startup sets from the INI.
        Return gobjCommDB.pfcGetTable("SELECT SUB AS CD, NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN",
                                      "KAISYA", gintIni会社, "MAIN", intMain)
    End Function

    ''********************************************************************************
    ''*  処理概要     :名称の取得
    ''*  機能         :dtbTable（CD, NM）から lngCD の名称を返す。無ければ ""
    ''********************************************************************************
    Public Function fncGetNM_MyTable(ByVal dtbTable As DataTable, ByVal lngCD As Long) As String
        For Each row As DataRow In dtbTable.Rows
            ' The scan is linear and the first match wins, so with duplicate codes the earlier
            ' row's name is returned. The test gets "赤" for 5 and "" for 6.
            If CLng(row("CD")) = lngCD Then Return row("NM").ToString
        Next
        Return ""
    End Function

    ''********************************************************************************
    ''*  処理概要     :日付入力（mFrmMCalender）
    ''*  機能         :年月日の直下にカレンダーを開き、選ばれた日付を yyyy/MM/dd でセットする
    ''********************************************************************************
    Private Sub txt年月日From_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt年月日From.DoubleClick
        Dim frmCalender As New mFrmMCalender
        Dim dtmDate As Date

        ' Text that is not a date opens the calendar on today instead.
        If Not Date.TryParse(Me.txt年月日From.Text, dtmDate) Then dtmDate = Today
        frmCalender.mclMCalender1.SetDate(dtmDate)
        ' PointToScreen of (0, Height) is the text box's lower-left corner in screen coordinates,
        ' so the calendar opens just below it.
        frmCalender.Location = Me.txt年月日From.PointToScreen(New Point(0, Me.txt年月日From.Height))
        frmCalender.ShowDialog(Me)
        ' The tests show that Escape and F3 leave mblnOutFlag False, so the text is kept
        ' unchanged.
        If frmCalender.mblnOutFlag Then Me.txt年月日From.Text = Format(frmCalender.mdtmOutDate, "yyyy/MM/dd")
    End Sub

    ''********************************************************************************
    ''*  処理概要     :請求書の印刷
    ''********************************************************************************
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim objReport As rptBill

        ' The check box state is copied to the global before the report object is created.
        gbln入金印字 = Me.chk入金印字.Checked
        ' Sorting by SKUBN_CD first keeps each billing customer's rows consecutive. Within a
        ' customer, TYPE 0 rows come before TYPE 1, then rows go by date, slip and line.
        gdtbMain = gobjCommDB.pfcGetTable("SELECT * FROM SEIKY WHERE KAISYA = :KAISYA ORDER BY SKUBN_CD, TYPE, SDATE, DENP, LINE",
                                          "KAISYA", gintIni会社)
        objReport = New rptBill
        ' Run lays out all pages first. The printer name is needed only at Print, so it is set
        ' afterwards.
        objReport.Run()
        objReport.Document.Printer.PrinterName = fncCheckPrinter(gstrIniプリンター)
        objReport.Document.Print(False, False)
    End Sub

End Class
