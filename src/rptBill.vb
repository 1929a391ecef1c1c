' Builds an ActiveReports invoice from the global table gdtbMain, one billing code (SKUBN_CD) per
' page and transactions (DENP) as subgroups. DataInitialize sets up groups and fields, loads
' company, store bank and sequence data, then calls ReMakeDataTable. ReMakeDataTable splits
' gdtbMain into per-code totals (mlstSum) and printable detail rows (mdtbMeisai). FetchData then
' feeds mdtbMeisai row by row, and GroupHeader1_Format looks up the totals for the current code.
' Shared fields carry state between these events.
Imports DataDynamics.ActiveReports

Public Class rptBill

    '明細データのインデックス
    Private mintI As Integer = 0
    '明細DataRow
    Private mRow_Main As DataRow
    ''' <summary>
    ''' Date of the previous printed row. -1 means the date has not yet been printed for the current
    ''' transaction, so the next row shows it.
    ''' </summary>
    Private mintOldSDate As Integer = -1
    ''' <summary>
    ''' Classification codes taken from the first row of each billing code in FetchData, then turned
    ''' into names by GroupHeader1_Format.
    ''' </summary>
    Private mintSKUBN1 As Integer
    Private mintSKUBN2 As Integer
    Private mintSKUBN3 As Integer
    ''' <summary>
    ''' Invoice sequence number shown in the page header. It is refreshed whenever the billing code
    ''' changes.
    ''' </summary>
    Private mintSeikySEQ As Integer
    ''' <summary>
    ''' Billing code and transaction number of the previous fetched row. They start at -1 so the
    ''' first row always counts as a change.
    ''' </summary>
    Private mlngOldSKUBN_CD As Long = -1
    Private mlngOldDENP As Long = -1
    ''' <summary>
    ''' Per-billing-code totals filled by ReMakeDataTable and searched by code in
    ''' GroupHeader1_Format.
    ''' </summary>
    Private mlstSum As New List(Of Sum)
    Private mdtbMeisai As New DataTable

    ''' <summary>
    ''' Because Sum is a value type, mlstSum.Add stores a copy, so clearing udtSum afterwards does
    ''' not alter the stored entry.
    ''' </summary>
    Private Structure Sum
        Dim lngSKUBN_CD As Long
        Dim decZENZAN As Decimal
        Dim decNYU As Decimal
        Dim decKURI As Decimal
        Dim decURI As Decimal
        Dim decTAX As Decimal
        Dim decZAN As Decimal

        ''' <summary>
        ''' Sets the code to -1. ReMakeDataTable only adds the last group to mlstSum when its code
        ''' is not negative.
        ''' </summary>
        Sub Clear()
            Me.lngSKUBN_CD = -1
            Me.decZENZAN = 0
            Me.decNYU = 0
            Me.decKURI = 0
            Me.decURI = 0
            Me.decTAX = 0
            Me.decZAN = 0
        End Sub
    End Structure


    Public Sub New()
        '初期化
        InitializeReport()

    End Sub

    Private Sub rptBill_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        Dim strDATE As String
        Dim objSYSTM As clsSYSTM.mclsSYSTM

        Dim objTENPO As clsTENPO.mclsTENPO

        '請求書
        With Me.GroupHeader1
            .DataField = "SKUBN_CD"                           '請求先コード
            ' Each billing code starts a new page, and the whole group is kept together.
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.All
            .KeepTogether = True
            .NewPage = DataDynamics.ActiveReports.NewPage.Before
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.None
        End With
        '取引内訳
        With Me.GroupHeader2
            .DataField = "DENP"                         '取引番号
            ' A transaction header stays with its first detail line and is repeated on every page
            ' the transaction spans.
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
            .KeepTogether = False
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPageIncludeNoDetail
        End With


        Fields.Add("SKUBN_CD")
        Fields.Add("KYAKU_CD")
        Fields.Add("K_NM")
        Fields.Add("ZENZAN")
        Fields.Add("NYU")
        Fields.Add("KURI")
        Fields.Add("URI")
        Fields.Add("ZAN")
        Fields.Add("SDATE")
        Fields.Add("KUBNNM")
        Fields.Add("DENP")
        Fields.Add("JANNM")
        Fields.Add("KOSU")
        Fields.Add("URKIN")
        Fields.Add("URKEI")
        Fields.Add("DENP_KEI")
        Fields.Add("TANI_NM")

        Fields.Add("TAX")


        ' Slashes are removed so CInt can read the text as an 8-digit number, which Format then
        ' lays out as year, month and day. Text that is not numeric makes CInt throw.
        strDATE = Replace(gFrmプリント範囲.txt年月日From.Text, "/", "")
        Me.txtYMD.Text = Format(CInt(strDATE), "0000年00月00日")

        objSYSTM = New clsSYSTM.mclsSYSTM
        With objSYSTM
            .mcnnMate = gobjCommDB.mcnnMate         'ADO.net Connection
            .mobjcommDB = gobjCommDB                '共通クラス
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            .fncシステム_get()
            With .mudtSYSTM(0)
                Me.txtNM.Text = .mstrNM
                Me.txtADDR1.Text = .mstrADDR1
                Me.txtADDR2.Text = .mstrADDR2
                Me.txtZIP.Text = "〒" & .mstrZIPCD
                Me.txtTEL.Text = "TEL." & .mstrTEL
                Me.txtFAX.Text = "FAX." & .mstrFAX
                ' The rounding mode is stored globally because ReMakeDataTable passes it to the
                ' tax functions. It must be set before ReMakeDataTable runs.
                gint端数処理 = .mintHASU
            End With
        End With

        objTENPO = New clsTENPO.mclsTENPO
        With objTENPO
            .mcnnMate = gobjCommDB.mcnnMate         'ADO.net Connection
            .mobjcommDB = gobjCommDB                '共通クラス
            With .mudtTENPO(0)
                .mintKAISYA = gintIni会社
                .mintCD = gintIni店舗
                If objTENPO.fnc店舗_get() Then       '入金口座をセット
                    Me.txtBank.Text = .mstrFBANK & " " & .mstrFSTEN
                    ' KKUBN 0 prints the ordinary-account prefix and 1 the current-account prefix.
                    ' Any other value prints the account number alone.
                    If .mintKKUBN = 0 Then
                        Me.txtBankID.Text = "普通 " & .mlngFKOZA.ToString
                    ElseIf .mintKKUBN = 1 Then
                        Me.txtBankID.Text = "当座 " & .mlngFKOZA.ToString
                    Else
                        Me.txtBankID.Text = .mlngFKOZA.ToString
                    End If
                End If

            End With
        End With

        gobjCommDB.pfcGetSeikySEQ_999()
        mintSeikySEQ = gobjCommDB.mintSeikySEQ_999

        ' The previous-balance, payment and carry-over totals are shown only when payments are
        ' printed. ReMakeDataTable also leaves the carry-over out of the balance in that case.
        Me.txtSumZENZAN.Visible = gbln入金印字
        Me.txtSumNYU.Visible = gbln入金印字
        Me.txtSumKURI.Visible = gbln入金印字

        'データ集計
        mlstSum.Clear()
        '明細データ作成
        ReMakeDataTable()

    End Sub

    ''' <summary>
    ''' 明細データ作成
    ''' </summary>
    Private Sub ReMakeDataTable()
        Dim flgSum As Boolean = True
        Dim curZENZAN As Decimal
        Dim curNYU As Decimal
        Dim curKURI As Decimal
        Dim curURI As Decimal
        Dim curTAX As Decimal
        Dim curZAN As Decimal
        Dim curKURI対象_D As Decimal
        Dim curKURI対象_S As Decimal
        Dim curKURI対象_H As Decimal
        Dim curTAISYOU_D As Decimal
        Dim curTAISYOU_S As Decimal
        Dim curTAISYOU_H As Decimal
        Dim curTAX_TOTAL As Decimal = 0
        Dim curTAX_TOTAL_UCHI As Decimal = 0
        Dim lngOldSKUBN_CD As Long = -1
        Dim lngSKUBN_CD As Long
        Dim udtSum As New Sum
        Dim row As DataRow

        ' Clone copies the schema of gdtbMain without its rows, so ImportRow can add selected rows
        ' later.
        mdtbMeisai = gdtbMain.Clone
        For Each row In gdtbMain.Rows
            lngSKUBN_CD = CLng(row("SKUBN_CD"))
            ' A change of billing code after the first row closes the running total. The totals
            ' are correct only when the rows of one code are contiguous. Otherwise a code gets
            ' several entries and GroupHeader1_Format uses the first one.
            If (lngOldSKUBN_CD = lngSKUBN_CD) = False And flgSum = False Then
                mlstSum.Add(udtSum)
                udtSum.Clear()
            End If
            lngOldSKUBN_CD = lngSKUBN_CD

            flgSum = False
            ' TYPE 0 rows hold balance figures and only feed the totals. All other rows are
            ' candidates for detail lines.
            If CInt(row("TYPE")) = 0 Then
                curKURI対象_D = CDec(row("KURI_TAISYOU_D"))
                curKURI対象_S = CDec(row("KURI_TAISYOU_S"))
                curKURI対象_H = CDec(row("KURI_TAISYOU_H"))
                curTAX_TOTAL = 0
                curTAX_TOTAL_UCHI = 0
                ' D amounts are tax-exclusive, so the carried-over tax is the tax-inclusive amount
                ' minus the amount. S and H carry-over amounts are added as they are.
                If curKURI対象_D <> 0 Then
                    curTAX_TOTAL = fncGet税込額(curKURI対象_D, gint端数処理, gdec税率) - curKURI対象_D
                End If
                curZENZAN = CDec(row("ZENZAN")) + curKURI対象_D + curKURI対象_S + curKURI対象_H + curTAX_TOTAL
                curNYU = CDec(row("NYU"))
                ' Carry-over is the previous balance less payments.
                curKURI = curZENZAN - curNYU
                curTAISYOU_D = CDec(row("TAISYOU_D"))
                curTAISYOU_S = CDec(row("TAISYOU_S"))
                curTAISYOU_H = CDec(row("TAISYOU_H"))
                curTAX_TOTAL = 0
                curTAX_TOTAL_UCHI = 0
                ' Example, if fncGet税込額 gives 1100 for D=1000 and fncGet税抜額 gives 500 for S=550:
                ' external tax is 100 and internal tax is 50. With H=200, URI = 1000+550-50+200 =
                ' 1700 and TAX = 150.
                If curTAISYOU_D <> 0 Then
                    curTAX_TOTAL = fncGet税込額(curTAISYOU_D, gint端数処理, gdec税率) - curTAISYOU_D
                End If
                If curTAISYOU_S <> 0 Then
                    curTAX_TOTAL_UCHI = curTAISYOU_S - fncGet税抜額(curTAISYOU_S, gint端数処理, gdec税率)
                End If
                ' URI is the net sales amount: S is tax-inclusive, so its internal tax is removed,
                ' and H is added without tax.
                curURI = curTAISYOU_D + curTAISYOU_S - curTAX_TOTAL_UCHI + curTAISYOU_H
                curTAX = curTAX_TOTAL + curTAX_TOTAL_UCHI
                ' With payments printed, the balance is carry-over plus sales plus tax (for the
                ' example above, KURI+1850). Otherwise it is sales plus tax only (1850).
                If gbln入金印字 Then
                    curZAN = curKURI + curURI + curTAX_TOTAL + curTAX_TOTAL_UCHI
                Else
                    curZAN = curURI + curTAX_TOTAL + curTAX_TOTAL_UCHI
                End If

                udtSum.lngSKUBN_CD = lngSKUBN_CD
                udtSum.decZENZAN = udtSum.decZENZAN + curZENZAN
                udtSum.decNYU = udtSum.decNYU + curNYU
                udtSum.decKURI = udtSum.decKURI + curKURI
                udtSum.decURI = udtSum.decURI + curURI
                udtSum.decTAX = udtSum.decTAX + curTAX
                udtSum.decZAN = udtSum.decZAN + curZAN
            Else
                '明細
                If CInt(row("LINE")) <> 99999999 Then
                    ' KUBN 30 to 39 rows are skipped by Continue For, so they never reach the
                    ' detail table.
                    If (CInt(row("KUBN")) >= 30) And (CInt(row("KUBN")) < 40) Then
                        Continue For
                    End If
                    mdtbMeisai.ImportRow(row)
                End If
            End If
        Next row

        ' A group with no TYPE 0 row keeps the -1 code set by Clear and is not added.
        If 0 <= udtSum.lngSKUBN_CD Then
            mlstSum.Add(udtSum)
        End If
    End Sub

    ''' <summary>
    ''' Unbound data source: mintI is the cursor into mdtbMeisai, and EOF is set once it passes the
    ''' last row.
    ''' </summary>
    Private Sub rptBill_FetchData(ByVal sender As System.Object, ByVal eArgs As ActiveReport.FetchEventArgs) Handles Me.FetchData
        If mintI > mdtbMeisai.Rows.Count - 1 Then
            eArgs.EOF = True
        Else
            mRow_Main = mdtbMeisai.Rows(mintI)
            Fields.Item("SKUBN_CD").Value = mRow_Main("SKUBN_CD")   '取引先コード
            Fields.Item("KYAKU_CD").Value = mRow_Main("KYAKUCD")   '取引先コード
            Fields.Item("K_NM").Value = mRow_Main("KYAKUNM").ToString & "  様"
            ' Per-line values are blanked first, so a hidden or payment line does not show the
            ' previous row's values.
            Fields.Item("DENP_KEI").Value = ""
            Fields.Item("URKEI").Value = ""
            Fields.Item("KOSU").Value = ""
            Fields.Item("URKIN").Value = ""
            Fields.Item("TANI_NM").Value = ""
            ' A new transaction resets the date marker, so the date prints once per transaction.
            If mlngOldDENP <> CLng(mRow_Main("DENP")) Then mintOldSDate = -1
            mlngOldDENP = CLng(mRow_Main("DENP"))
            ' On a new billing code, the sequence number and classification codes are reloaded for
            ' the header and page header to use.
            If mlngOldSKUBN_CD <> CLng(mRow_Main("SKUBN_CD")) Then
                gobjCommDB.pfcGetSeikySEQ_999()
                mintSeikySEQ = gobjCommDB.mintSeikySEQ_999
                mintSKUBN1 = CInt(mRow_Main("SKUBN1"))
                mintSKUBN2 = CInt(mRow_Main("SKUBN2"))
                mintSKUBN3 = CInt(mRow_Main("SKUBN3"))
            End If
            mlngOldSKUBN_CD = CLng(mRow_Main("SKUBN_CD"))
            If CInt(mRow_Main("TYPE")) = 0 Then
                mintOldSDate = -1
                Me.Detail.Visible = False
            Else
                If mintOldSDate = -1 Then
                    Fields.Item("SDATE").Value = Format(mRow_Main("SDATE"), "0000/00/00")    '日付
                Else
                    Fields.Item("SDATE").Value = ""
                End If
                mintOldSDate = CInt(mRow_Main("SDATE"))
                Fields.Item("KUBNNM").Value = mRow_Main("KUBNNM")   '取引区分
                Fields.Item("DENP").Value = mRow_Main("DENP")   '取引番号
                If CStr(mRow_Main("KUBNNM")) = "入金" Then
                    Me.Detail.Visible = False
                ElseIf CInt(mRow_Main("LINE")) = 99999999 Then
                    Me.Detail.Visible = False
                Else
                    Fields.Item("JANNM").Value = mRow_Main("JANNM")   '商品名
                    Fields.Item("KOSU").Value = mRow_Main("KOSU")   '個数
                    Fields.Item("URKEI").Value = mRow_Main("URKEI")   '売上計
                    Fields.Item("URKIN").Value = mRow_Main("URKIN")   '売上金額
                    ' The unit name comes from GetSyohnTani using the row's JAN_TANI code.
                    Fields.Item("TANI_NM").Value = GetSyohnTani(CInt(mRow_Main("JAN_TANI")))

                    Me.Detail.Visible = True
                End If
            End If
            mintI = mintI + 1
            eArgs.EOF = False

        End If

    End Sub

    ''' <summary>
    ''' Detail visibility is decided in FetchData, so nothing is done here.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
    End Sub

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As EventArgs) Handles GroupHeader1.Format
        Dim intI As Integer
        With gFrmプリント範囲
            ' Names for the three classification codes are read from the lookup tables held on the
            ' print-range form.
            Me.txtSKUBN1_NM.Text = .fncGetNM_MyTable(.gdtbColor, mintSKUBN1)
            Me.txtSKUBN2_NM.Text = .fncGetNM_MyTable(.gdtbSize, mintSKUBN2)
            Me.txtSKUBN3_NM.Text = .fncGetNM_MyTable(.gdtbKisetu, mintSKUBN3)
        End With


        With gobjKMF
            .mudtKMF(0).mintKAISYA = gintIni会社
            ' The customer is looked up with the billing code parsed from txtSKUBN_CD. If it is
            ' not found, only the postal mark is printed and the address lines are blank.
            .mudtKMF(0).mlngCD = CLng(Me.txtSKUBN_CD.Text)
            If .fnc顧客_get = True Then
                Me.txtKYAKU_ZIPCD.Text = "〒" & .mudtKMF(0).mstrZIPCD
                Me.txtKYAKU_ADDR1.Text = .mudtKMF(0).mstrADDR1
                Me.txtKYAKU_ADDR2.Text = .mudtKMF(0).mstrADDR2
            Else
                Me.txtKYAKU_ZIPCD.Text = "〒"
                Me.txtKYAKU_ADDR1.Text = ""
                Me.txtKYAKU_ADDR2.Text = ""
            End If
        End With
        ' The first entry with a matching code fills the totals. If none matches, the total boxes
        ' keep their previous values.
        For intI = 0 To mlstSum.Count - 1
            If mlstSum(intI).lngSKUBN_CD = CLng(Me.txtSKUBN_CD.Text) Then
                With mlstSum(intI)
                    Me.txtSumZENZAN.Value = .decZENZAN
                    Me.txtSumNYU.Value = .decNYU
                    Me.txtSumKURI.Value = .decKURI
                    Me.txtSumURI.Value = .decURI
                    Me.txtSumTAX.Value = .decTAX
                    Me.txtSumZAN.Value = .decZAN
                End With
                Exit For
            End If
        Next

    End Sub
    Private Sub GroupHeader1_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.BeforePrint

    End Sub
    Private Sub GroupHeader1_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.AfterPrint
    End Sub

    Private Sub GroupHeader2_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.BeforePrint

    End Sub

    Private Sub GroupHeader2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.Format

    End Sub

    Private Sub GroupHeader2_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.AfterPrint

    End Sub

    Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.Format
        ' Prints the invoice sequence number without leading zeros and with at least one digit, so
        ' 0 prints as 0.
        Me.txtSEIKYSEQ.Text = Format(mintSeikySEQ, "#####0")
    End Sub
    Private Sub PageHeader_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.BeforePrint

    End Sub

    Private Sub PageFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFooter.Format

    End Sub
    Private Sub PageFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFooter.BeforePrint

    End Sub
    Private Sub PageFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFooter.AfterPrint
    End Sub


    Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format

    End Sub

End Class
