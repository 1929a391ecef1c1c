Imports System.Data.OracleClient
''' <summary>
''' Program-wide settings and shared objects. gobjCommDB, gobjSname and gdtbTANI must be set up
''' before the functions below are called.
''' </summary>
Module modHS0910

    Public gView As DataView
    ''***************************************************
    '   アプリケーション基本定数
    '***************************************************
    Public gstrName As String = "WELVOLOR_MATE"                      'NNS複数起動セマフォーキー名称
    ''' <summary>
    ''' Empty by default. Nothing in this module fills it.
    ''' </summary>
    Public gstrVER As String = ""                          'バージョン（ver.2.00.01)
    Public gstrPGMID As String = "HS0910"                  'プログラムＩＤ

    ''' <summary>
    ''' This stays Nothing until it is set. GetTaxValue uses it without a check.
    ''' </summary>
    Public gobjCommDB As clsCommDB.mclsCommDB = Nothing
    ''' <summary>
    ''' These New fields are created when the module is first used, unlike gobjBumon and the other
    ''' objects below, which stay Nothing until they are assigned.
    ''' </summary>
    Public gobj日付管理 As New cls共通.mCls日付管理
    Public gobjBumon As clsBUMON.mclsBUMON
    Public gobjKMF As clsKMF.mclsKMF
    Public gobjSyohn As clsSYOHN.mclsSYOHN
    Public gobjSname As clsSNAME.mclsSNAME
    Public gFrm買掛売掛明細 As New Frm買掛売掛明細.mFrm買掛売掛明細

    ''' <summary>
    ''' Declared WithEvents so that procedures with a Handles clause can receive its events. It
    ''' stays Nothing until a form is assigned.
    ''' </summary>
    Public WithEvents gFrmプリント範囲 As frmTemplate


    ''INIファイル用

    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long

    Public gintInt複数起動 As Integer

    Public gstrIniオラクル As String

    Public gstrIniCSV_READ_PATH As String       'CSVファイルの出力先（フルパス）
    Public gstrIniCSV_READ_PATHLast As String   'CSVファイルの出力先最後に保存したパス
    Public gintIniCSV_READ_Last As Integer      'CSVファイルの出力先最後に保存したパスの使用フラグ
    Public gstrIniCSV_WRITE_PATH As String      'CSVファイルの出力先（フルパス）
    Public gstrIniCSV_WRITE_PATHLast As String  'CSVファイルの出力先最後に保存したパス
    Public gintIniCSV_WRITE_Last As Integer     'CSVファイルの出力先最後に保存したパスの使用フラグ
    Public gstrIniEXCEL_PATH As String

    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer          ''2007/08 added
    Public gintIniメンテMode As Integer        ''2007/03 メンテナンスモード（０：通常モード）
    Public gblnIni実行chk As Boolean

    Public gintIniSuperPassWord As Integer     ''2007/03 スーパーパスワードの定義  0であればスーパーパス無効
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer           ''2007/03
    Public gintIni週開始曜日 As Integer 'US DateTimePiker用　2007/10

    Public gstrIniプリンター As String      '2008/06/16 追加

    Public gintIni合計検証 As Int32
    Public gintIni複数実行 As Int32         '2009/01/26 add
    Public gintIni履歴実行 As Int32         '2009/01/26 add
    Public gintIniMATE As Int32     'MATE連動
    Public gintIni発仕分配 As Int32 '発注時仕分配有無
    Public gintIni伝票変更Pass As Integer
    Public gintIni伝票削除Pass As Integer
    Public gintIni下代表示 As Integer

    ''*******************************************************************************
    ''**2007/02  インスタンス宣言
    ''*******************************************************************************

    '共通　Object
    Public gobj共通TAX As New cls共通.mclsTAX


#Region " 変数定義 "
    ''*******************************************************************************
    ''** 名称    : グローバル変数定義  
    ''*******************************************************************************
    Public gintType As Integer
    Public gbln入金印字 As Boolean      ''2007/03/06

    ''2007/04/09
    Public gKYAKU_Item() As KYAKUdata 'GetPrmMatomeT'5掛区分設定, 'GetPrmM_7883 7883
    ''' <summary>
    ''' Sits beside gKYAKU_Item. Nothing in this module assigns either of them.
    ''' </summary>
    Public gKYAKU_Max As Integer

    ''2007/04/16 未使用
    Public gHeaderTitle As String

    ''' <summary>
    ''' Both tables stay Nothing until they are assigned, so callers must check before they use
    ''' Rows.
    ''' </summary>
    Public gdtbMain As DataTable = Nothing      ''2007/05/24  メイン用
    Public gdtbTotal As DataTable = Nothing     ''2007/05/24　最下行今回科目ごと
    ''' <summary>
    ''' Cache for GetSyohnTani. It needs columns CD and NM and a primary key on CD, since Rows.Find
    ''' throws when the table has no primary key.
    ''' </summary>
    Public gdtbTANI As DataTable                ''2007/07/21

    Public gblnCancel As Boolean                ''2007/10/25  数量入力のEscapeキーを押下検知

    ''
    ''消費税率設定
    ''
    Public gdec税率 As Decimal
    ''' <summary>
    ''' Not assigned in this module, so it stays 0 unless it is set before fncGet税込額 or fncGet税抜額 is
    ''' called with it.
    ''' </summary>
    Public gint端数処理 As Integer
#End Region

#Region "関数宣言"

    ''********************************************************************************
    ''*  処理概要     :初期設定
    ''*  関数名       :sub初期設定
    ''*  機能         :INIファイル（KEY=VALUE）を読み、DBに接続して共通オブジェクトと消費税率を設定する
    ''*  備考         :起動時（MyApplication_Startup）に呼ばれる
    ''********************************************************************************
    Public Sub sub初期設定(ByVal strIniPath As String)

        ' Each line is split at its first "=", and both key and value are trimmed. Lines without
        ' "=" and unknown keys are ignored, and a repeated key keeps its last value. Because only
        ' the first "=" splits, "オラクル = Data Source=db;User Id=u" keeps "Data Source=db;User Id=u"
        ' whole as the connection string. CInt throws when 会社 or 店舗 is not numeric, which stops
        ' start-up before the database is touched.
        For Each strLine As String In IO.File.ReadAllLines(strIniPath)
            Dim intPos As Integer = strLine.IndexOf("="c)
            If intPos < 0 Then Continue For
            Dim strValue As String = strLine.Substring(intPos + 1).Trim
            Select Case strLine.Substring(0, intPos).Trim
                Case "会社" : gintIni会社 = CInt(strValue)
                Case "店舗" : gintIni店舗 = CInt(strValue)
                Case "オラクル" : gstrIniオラクル = strValue
                Case "プリンター" : gstrIniプリンター = strValue
            End Select
        Next

        ' gobjCommDB is assigned before Open, so if Open throws it is already non-Nothing but
        ' holds an unopened connection.
        gobjCommDB = New clsCommDB.mclsCommDB
        gobjCommDB.mcnnMate = New OracleConnection(gstrIniオラクル)
        gobjCommDB.mcnnMate.Open()

        ' The KMF and SNAME objects share the one open connection and the same gobjCommDB rather
        ' than opening their own. gobjBumon and gobjSyohn are not created here.
        gobjKMF = New clsKMF.mclsKMF
        gobjKMF.mcnnMate = gobjCommDB.mcnnMate
        gobjKMF.mobjcommDB = gobjCommDB
        gobjSname = New clsSNAME.mclsSNAME
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mobjcommDB = gobjCommDB

        ' Calling this Sub again replaces the unit-name cache, so names looked up earlier are
        ' fetched again.
        gdtbTANI = New DataTable
        gdtbTANI.Columns.Add("CD", GetType(Integer))
        gdtbTANI.Columns.Add("NM", GetType(String))
        gdtbTANI.PrimaryKey = New DataColumn() {gdtbTANI.Columns("CD")}

        ' This must run last, because GetTaxValue reads gobjCommDB and gintIni会社, which are set
        ' above. gdec税率 becomes 0 when no tax record is found.
        gdec税率 = GetTaxValue()

    End Sub

    ''********************************************************************************
    ''*  処理概要     :単位設定の取得
    ''*  関数名       :GetSyohnTani
    ''*  戻り値       :文字列(単位設定名称）
    ''*  機能         :引数の単位設定コードに該当する名称を返す
    ''*  備考         :
    ''*  作成日       :2007/07/21
    ''*  変更履歴     :
    ''********************************************************************************
    Public Function GetSyohnTani(ByVal intTANI As Integer) As String

        Dim strName As String
        Dim arrKey(0) As Object
        Dim udtRow As DataRow

        ' Code 0 returns "" at once, without a lookup or a cache row.
        GetSyohnTani = ""
        strName = ""
        If intTANI = 0 Then
            Exit Function
        End If

        ' The key array has one element to match the single-column primary key on CD.
        arrKey(0) = intTANI
        udtRow = gdtbTANI.Rows.Find(arrKey)
        If udtRow IsNot Nothing Then
            strName = udtRow.Item("NM").ToString()
        Else
            ' On a cache miss the name is read through the shared gobjSname, using the INI
            ' company, main code 18 and the unit code as sub code. For example, the first call
            ' with 5 queries and caches the result, and a second call with 5 is answered by
            ' Rows.Find.
            With gobjSname
                .mintKaisya = gintIni会社
                .mintMain = 18
                .mlngSub = intTANI
                .fncSname_Check()
                strName = .mstrSname_Name
            End With

            ' The name is cached even when it is empty, so a code is looked up at most once while
            ' the table lives.
            udtRow = gdtbTANI.NewRow
            udtRow.Item("CD") = intTANI
            udtRow.Item("NM") = strName
            gdtbTANI.Rows.Add(udtRow)

        End If

        Return strName

    End Function

    '********************************************************************************
    ''*  処理概要     :プリンター名の取得
    ''*  関数名       :fncCheckPrinter()
    ''*  戻り値       :文字列
    ''*  機能         :引数と使用中のPC内に存在するプリンター名から設定するプリンター名称を返す
    ''*  備考         :
    ''*  作成日       :2008/04/04
    ''*  変更履歴     :
    ''********************************************************************************
    Public Function fncCheckPrinter(ByVal strMyPrinter As String) As String

        ' Priority is strMyPrinter if it is installed, then the INI printer if it is installed,
        ' then the default printer. The result is "" when none of these exists.
        Dim strActivPrinter As String = ""
        Dim blnIniExist As Boolean = False
        Dim objPrinterSettings As System.Drawing.Printing.PrinterSettings
        objPrinterSettings = New System.Drawing.Printing.PrinterSettings()

        ' The loop returns as soon as strMyPrinter is met, so the default and INI flags matter
        ' only when strMyPrinter is not installed.
        For Each sPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            objPrinterSettings.PrinterName = sPrinter

            ' IsDefaultPrinter reports on whichever name was just assigned to PrinterName, so each
            ' installed printer is tested in turn.
            If objPrinterSettings.IsDefaultPrinter Then
                strActivPrinter = sPrinter        '標準プリンター
            End If

            If sPrinter = gstrIniプリンター Then      'ＩＮＩプリンター
                blnIniExist = True
            End If

            If sPrinter = strMyPrinter Then           'マイプリンター
                Return strMyPrinter
            End If

        Next

        If blnIniExist = True Then
            Return gstrIniプリンター
        End If

        Return strActivPrinter

    End Function

    ''********************************************************************************
    ''*  処理概要     :消費税率の取得
    ''*  関数名       :GetTaxValue()
    ''*  戻り値       :ref_decimal
    ''*  機能         :
    ''*  備考         :New-Create:2010/01/14
    ''*               :
    ''********************************************************************************
    Public Function GetTaxValue() As Decimal

        ' The tax master record is looked up by the INI company together with this code.
        Dim intCD As Integer = 1
        Dim bln As Boolean
        ' The result stays 0 when fncTAXMF_Check returns False.
        GetTaxValue = 0

        bln = True

        Dim objTAXMF As New clsTAXMF.mclsTAXMF
        With objTAXMF
            .mcnnMate = gobjCommDB.mcnnMate
            .mobjcommDB = gobjCommDB
            ' Index 0 is read below, so the array is given one element before the check.
            ReDim .mudtTAXMF(0)
            With objTAXMF
                .mintKAISYA = gintIni会社
                .mintCD = intCD
                bln = .fncTAXMF_Check()
                If bln Then
                    ' Refreshes mintSYSDATE so the comparison uses the current date.
                    gobjCommDB.pfcGetSysdate()
                    ' A ZDATE of 0, or one later than today, selects RITU1. A ZDATE on or before
                    ' today selects RITU2. For example, if ZDATE equals mintSYSDATE, RITU2 is
                    ' returned.
                    If .mudtTAXMF(0).mintZDATE = 0 Or .mudtTAXMF(0).mintZDATE > gobjCommDB.mintSYSDATE Then
                        GetTaxValue = .mdecRITU1
                    Else
                        GetTaxValue = .mdecRITU2
                    End If
                End If
            End With
        End With

    End Function

    ''********************************************************************************
    ''*  処理概要     :税込額の取得
    ''*  関数名       :fncGet税込額()
    ''*  戻り値       :ref_decimal
    ''*  機能         :
    ''*  備考         :New-Create:2010/01/14
    ''*               :
    ''********************************************************************************
    Public Function fncGet税込額(ByVal dec税抜額 As Decimal, ByVal int端数処理 As Integer, ByVal dec税率 As Decimal) As Decimal
        ' Every call overwrites the fields of the one shared gobj共通TAX, so the result is read
        ' straight after subTAXIN, before another call can change it. CInt rounds the rate to a
        ' whole number, so only whole rates pass through unchanged.
        With gobj共通TAX
            .mdecTAXOutData = dec税抜額
            .mintInType = int端数処理
            .mintInKeta = 0
            .mintTAX = CInt(dec税率)
            .subTAXIN()
        End With
        Return gobj共通TAX.mdecTAXInData

    End Function

    ''********************************************************************************
    ''*  処理概要     :税抜額の取得
    ''*  関数名       :fncGet税抜額()
    ''*  戻り値       :ref_decimal
    ''*  機能         :
    ''*  備考         :New-Create:2010/01/14
    ''*               :
    ''********************************************************************************
    Public Function fncGet税抜額(ByVal dec税込額 As Decimal, ByVal int端数処理 As Integer, ByVal dec税率 As Decimal) As Decimal
        ' This mirrors fncGet税込額. The input goes into mdecTAXInData and the result is read from
        ' mdecTAXOutData after subTAXOut, on the same shared object.
        With gobj共通TAX
            .mdecTAXInData = dec税込額
            .mintInType = int端数処理
            .mintInKeta = 0
            .mintTAX = CInt(dec税率)
            .subTAXOut()
        End With
        Return gobj共通TAX.mdecTAXOutData
    End Function


#End Region

#Region "構造体宣言"
    ''' <summary>
    ''' Element type of gKYAKU_Item. It is a value type, so reading an element into a variable gives
    ''' a copy, and changes to that copy do not reach the array.
    ''' </summary>
    Public Structure KYAKUdata

        Public lngKYAKU As Long     ''必要項目を追加して下さい
        Public intSime_DateS As Integer
        Public intSime_DateE As Integer
        Public intDENP As Integer
        Public intSKUBN1 As Integer
        Public intSKUBN2 As Integer
        Public intSKUBN3 As Integer
        Public strNM As String

    End Structure
#End Region

End Module
