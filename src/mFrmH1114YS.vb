' Turns sales lines marked ITAK = 1 in URTZM into purchase slips marked ITAK = 2, written through
' gobjSITZ for a chosen store, supplier and date range. Load connects to the database, shares the
' connection and gobjCommDB with every helper object, reads settings, the screen-definition XML
' and the system table, and builds the in-memory tables. Shown sets up the shared range dialog
' gFrmプリント範囲 and runs it modally, and the dialog's events call back into handlers here. F12, or an
' automatic start from the command line, runs Sub実行処理, which chains fetch, merge, sort, slip
' numbering and a single-transaction write. A successful run stores its end date in SNAME, and
' closing the form saves settings and releases the shared objects.
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports System.Xml.Serialization
Imports Oracle.DataAccess.Client

Imports Frm買掛売掛明細
Imports Frmプリント範囲

''' <summary>
''' The form itself only drives the lifecycle: the work happens through the dialog it shows in Shown
''' and the handlers it registers on that dialog.
''' </summary>
Public Class mFrmH1114YS

    ''' <summary>
    ''' subClose closes the connection only when this is True, so a connection handed in through
    ''' PcnnMate stays open for its owner.
    ''' </summary>
    Private mblnDBOpen As Boolean                                       '自分でDBオープンしていればTrue、親の接続を使う場合False
    ''' <summary>
    ''' Appended to gstrAPL_PATH in subXml_画面定義_Read; the leading backslash supplies the separator.
    ''' The same relative name is passed to the dialog in Shown.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\H1114YS_委託売上仕入.xml" '画面定義XMLファイル

    Private mstrXml画面定義_File As String        '画面定義XMLファイル(フルパス指定)
    ''' <summary>
    ''' The same encoding is used for reading and for writing the definition file, so a default file
    ''' written by subXML_NoFile reads back unchanged.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Public mXml画面定義 As New XmlData          'Xml画面定義Data
    ''' <summary>
    ''' One serializer handles both reading and writing; element names in the file follow the
    ''' XmlData field names, so renaming a field changes what existing files must contain.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData)) 'Xml宣言

    ''' <summary>
    ''' Number of merged rows after the sorted rebuild; zero means there is nothing to write, and it
    ''' is the detail count shown in the log and the message box.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0
    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    Private mstrCommand As String
    Private mintStepCo As Integer
    Private mintZan_S As Integer
    Private mintKYAKU As Integer
    Private mintHenpin As Integer
    Private mintTax As Integer
    Private mintSonota As Integer
    Private mintHarai As Integer
    Private mintZan_E As Integer
    Private mintTenpo_S As Integer = 0          '店舗範囲_FROM
    Private mintTenpo_E As Integer = 99999      '店舗範囲_TO
    Private mintSiire_S As Integer = 0          '仕入先範囲_FROM
    Private mintSiire_E As Integer = 999999     '仕入先範囲_TO
    ''' <summary>
    ''' Filled from the dialog dates by the F12 handler as yyyyMMdd integers; Sub実行処理 reads the
    ''' dialog again into the g-prefixed globals that the SQL uses.
    ''' </summary>
    Private mintDate_S As Integer
    Private mintDate_E As Integer
    Private mintCd_S As Integer
    Private mintCd_E As Integer
    Private mlngCCD As Long
    Private mintRANK As Integer
    Private mintKMF_UP4 As Integer
    Private mintKMF_UP2 As Integer
    Private mlngCD As Long
    Private mintPOINT As Integer
    Private mintSEQ As Integer
    Private mintMONSEQ As Integer
    ''' <summary>
    ''' Shared SQL buffer: each builder leaves its statement here and FncSQL_Write_Exec executes
    ''' whatever it holds, so a builder must finish assigning it before calling that function.
    ''' </summary>
    Private mstrSQL As String

    ''' <summary>
    ''' Written with the failing SQL to the error log by both SQL helpers.
    ''' </summary>
    Private Const C_PGMID As String = "H1114YS"

    ''' <summary>
    ''' Entry point when the form runs as its own program; Application.Run pumps messages until the
    ''' thread is told to exit.
    ''' </summary>
    Public Shared Sub Main()
        Dim frm As New mFrmH1114YS
        ' F1 closes this form from inside the dialog's modal loop, and under Mono that loop takes
        ' the quit message; the program's message loop is ended here instead.
        AddHandler frm.FormClosed, Sub() System.Windows.Forms.Application.ExitThread()
        Call System.Windows.Forms.Application.Run(frm)
    End Sub

    ''' <summary>
    ''' Whichever path closes the form, F1 in the dialog, the auto-run close, the close after
    ''' ShowDialog returns or the close after a failed definition read, ends up in subClose here.
    ''' </summary>
    Private Sub mFrmH1114YS_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        Call subClose()

    End Sub

    ''' <summary>
    ''' Writes the operator, operator level and last CSV write path back into the shared settings
    ''' before psb共通終了, closes the connection only if Load opened it, then drops the global helper
    ''' objects. Load and Shown test gobjCommDB Is Nothing afterwards to notice that the form was
    ''' closed early.
    ''' </summary>
    Private Sub subClose()

        ' The operator number is stored as a five-digit string, e.g. 42 becomes "00042".
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        Call gobjCommDB.psb共通終了()

        If mblnDBOpen = True Then
            Call gobjCommDB.mcnnMate.Close()
        End If

        gobjCommDB = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjSSyohn = Nothing
        gobjKMF = Nothing
        gFrmMs_Get = Nothing
        gFrm買掛売掛明細 = Nothing
        gFrmプリント範囲 = Nothing
        gobjURTZ = Nothing
        gobjSITZ = Nothing

    End Sub

    ''' <summary>
    ''' Startup order matters: common start, connection, wiring the connection and gobjCommDB into
    ''' the helpers, server date, settings, SNAME lookups, command line, screen definition, system
    ''' table and finally the two in-memory tables.
    ''' </summary>
    Private Sub mFrmH1114YS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intRet As Integer = 0

        gstrVER = "Ver " & Me.ProductVersion
        ' The startup folder is the base for the screen-definition path built in subXml_画面定義_Read.
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        'DLL共通・開始
        If gblnAutoRun = True Then
            intRet = 1
        End If
        If gobjCommDB.pfc共通開始(intRet) = False Then
            Call MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' An already open connection handed in through PcnnMate is reused and left to its owner;
        ' otherwise gobjCommDB opens one and this form owns it.
        If mcnnMate.State = ConnectionState.Closed Then ' ２重起動以外
            If gobjCommDB.pfcDBOpen() = False Then
                Call MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every helper gets the same connection, which is what lets gobjSITZ write under the
        ' transaction that Fnc委託仕入データ実行処理 begins on mcnnMate.
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKMF.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm買掛売掛明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjURTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = gobjCommDB.mcnnMate


        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSSyohn.mobjcommDB = gobjCommDB
        gobjKMF.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        gobjURTZ.mobjcommDB = gobjCommDB
        gobjSITZ.mobjcommDB = gobjCommDB

        ' The start date and time come from the database server through pfcGetSysdate, not from
        ' the local clock.
        Call gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '-----------------------------------------------------------
        '       Xmlデーター展開（初期設定）
        '-----------------------------------------------------------
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社                 'M0105_会社番号入力(YM0101)で取得・更新
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗                 'M0105_会社番号入力(YM0101)で取得・更新
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称                 'M0105_会社番号入力(YM0101)で取得・更新
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末                 'M0102_端末番号設定(YM0102)で取得・更新
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称             'M0102_端末番号設定(YM0102)で取得・更新
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者            'M0103_担当者終了(YM0103)で取得・更新

        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動             '初期設定(BM0101)で取得・更新

        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル             '初期設定(BM0101)で取得・更新
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast '初期設定(BM0101)で取得・更新
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast '初期設定(BM0101)で取得・更新
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last '初期設定(BM0101)で取得・更新
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH     '初期設定(BM0101)で取得・更新
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH                     '初期設定(BM0101)で取得・更新
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH         '初期設定(BM0101)で取得・更新
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG                   '初期設定(BM0101)で取得・更新

        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level       'M0102_端末番号設定(YM0102)で取得・更新
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level       'M0103_担当者終了(YM0103)で取得・更新

        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode     '初期設定(BM0101)で取得・更新
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック      '初期設定(BM0101)で取得・更新
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord '初期設定(BM0101)で取得・更新

        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo           '初期設定(BM0101)で取得・更新
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索                 '初期設定(BM0101)で取得・更新
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗             '初期設定(BM0101)で取得・更新
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター     '初期設定(BM0101)で取得・更新
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日     '初期設定(BM0101)で取得・更新

        '----------------------------------------------------------------------------
        'その他名テーブル検索（大分類）
        '----------------------------------------------------------------------------
        gintInType = 0
        ' Reads VALUE1 of SNAME row 999/144 for this company into gintInType; a failed lookup
        ' leaves it 0.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社   '会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 144
            If .fncその他名_get() = True Then
                gintInType = .mudtSNAME(0).mdecVALUE1
            End If

        End With
        '----------------------------------------------------------------------------
        'その他名テーブル検索（処理日付）
        '----------------------------------------------------------------------------
        gintDate = 0
        ' Row 999/434 holds a yyyyMMdd date that FncSNAME_434_Write updates with each successful
        ' run's end date; gFrmプリント範囲_ShownGo proposes the day after it as the next start date. A
        ' failed lookup leaves gintDate 0.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社   '会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 434
            If .fncその他名_get() = True Then
                gintDate = .mudtSNAME(0).mdecVALUE1
            End If

        End With
        ' The raw command line must be captured before subXml_画面定義_Read, because subXml_to_項目Data
        ' splits mstrCommand into gudtCommandData at its end.
        mstrCommand = Command()
        Call subXml_画面定義_Read()
        ' An unreadable definition closes the form, and subClose has released the objects below.
        If gobjCommDB Is Nothing Then Exit Sub
        '----------------------------------------------------------------------------
        'システムテーブル取得
        '----------------------------------------------------------------------------
        With gobjSystm
            Call .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社   '会社
            Call .fncシステム_get()
            gint期首 = .mudtSYSTM(0).mintHAJIME
            gint締日 = .mudtSYSTM(0).mintSIME
            gintSIDENGYO = .mudtSYSTM(0).mintSIDENGYO
            ' gintSIDENGYO caps the number of lines per slip in subgdtbMain_SEQ_SET; a stored 0
            ' falls back to 100.
            If gintSIDENGYO = 0 Then
                gintSIDENGYO = 100
            End If

        End With
        ' Builds the column layout of gdtbMain and gdtbSiire once; each run afterwards only clears
        ' their rows.
        Call subMainDataTable_Set()
        Call subSiireDataTable_Set()
    End Sub
    ''' <summary>
    ''' Sets up the shared range dialog and runs it modally. mblnFrmChg_Cancel stays True during
    ''' setup so the change handlers registered below ignore events raised while the dialog is
    ''' prepared, and it is cleared just before ShowDialog. When the dialog returns the form closes
    ''' itself, which, when started from Main, ends the message loop.
    ''' </summary>
    Private Sub FrmH1114YS_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim intI As Integer

        ' Mono raises Shown even for a form that Load has already closed.
        If gobjCommDB Is Nothing Then Exit Sub

        mblnFrmChg_Cancel = True

        '-----------------------------------------------------------
        '     プリント範囲
        '-----------------------------------------------------------
        With gFrmプリント範囲
            '     ★共通イベント登録
            AddHandler .Frmプリント範囲_ShownGo, AddressOf Me.gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Out, AddressOf Me.gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf Me.gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf Me.gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Txtchg, AddressOf Me.gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf Me.gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf Me.gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf Me.gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf Me.gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf Me.gFrmプリント範囲_Chk2Chg

            '     ★画面項目定義
            .mstr画面定義_File = mstr画面定義_File  '画面定義XMLファイル

            '★項目数設定
            ReDim .gudtCommandData(gudtCommandData.Length)        '    Command配列数
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)      '      都合（チェック、ラジオボックス）
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)

            ReDim .gudt項目Data(gudt項目Data.Length)             '      項目数

            '★変数へ引き渡し
            .gudtCommandData = gudtCommandData    'Command用
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data      'チェックボックス用
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            .gudt項目Data = gudt項目Data              '各項目

            '-------------------------------------------------------------------
            '       タイトル（Xml定義ファイルより取得）
            '-------------------------------------------------------------------
            gHeaderTitle = RTrim(gudt項目Data(0).mstrMemo1)      'タイトル（Xml定義ファイルより取得））
            .Text = " "

            '-----------------------------------------------------------
            '   Caption Set
            '   FunctionPanelのFunctionキーごとのCaption設定
            '-----------------------------------------------------------
            '     ヘッダパネル
            .CntHP.mcntHP_Init()                '基本色設定
            .CntHP.mcntHP_NAME(0) = gHeaderTitle  'タイトル（Xml定義ファイルより取得）
            .CntHP.mcntHP_NAME(1) = gstrPGMID   'プログラムID
            .CntHP.mcntHP_NAME(2) = gstrVER   'プログラムバージョン
            .CntHP.mcntHP_NAME(3) = "店舗番号:"      '店舗
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")     '店舗
            .CntHP.mcntHP_NAME(5) = "端末番号:"      '端末番号
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")    '端末
            .CntHP.mcntHP_NAME(7) = "担当者:"                '担当者番号
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")  '担当者
            ' The printer name is shown only when the definition supplies a non-blank one;
            ' subXML_NoFile writes an empty one.
            If Len(Trim(mXml画面定義.Xmlプリンター)) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター  'プリンター
            End If
            Call .CntHP.mcntHP_Disp()

            '     ファンクションパネルCaption Set
            '      区分　F1終了、F3中止、F5表示、F6即印字、F7PDF出力、F8CSV出力、F11拡大出力（設定サイズ以外の項目有り,12実行）
            '            F15スペース　ﾀﾞﾐｰ
            .CntFP.mcntFP_Init()

            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True            'F1   True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(1) = "F1"            'F1   ラベル名称
            .CntFP.mcntFPstrB_NAME(1) = "終了"        'F1   ボタン名称
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral            'F1   ボタン背景色
            .CntFP.mcntFPcolFColor(1) = Color.Black             'F1   ボタン文字色

            .CntFP.mcntFPintF_FUNC(3) = False           'F3   True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(3) = "F3"            'F3   ラベル名称
            .CntFP.mcntFPstrB_NAME(3) = "中止"        'F3   ボタン名称
            .CntFP.mcntFPcolBColor(3) = Color.LightPink            'F3   ボタン背景色
            .CntFP.mcntFPcolFColor(3) = Color.Red             'F3   ボタン文字色

            .CntFP.mcntFPintF_FUNC(5) = False           'F5   True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(5) = "F5"            'F5   ラベル名称
            .CntFP.mcntFPstrB_NAME(5) = "表示"        'F5   ボタン名称
            .CntFP.mcntFPcolBColor(5) = gcolB表示            'F5   ボタン背景色
            .CntFP.mcntFPcolFColor(5) = gcolF表示             'F5   ボタン文字色

            .CntFP.mcntFPintF_FUNC(6) = False           'F6   True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(6) = "F6"            'F6   ラベル名称
            .CntFP.mcntFPstrB_NAME(6) = "即印字"        'F6   ボタン名称
            .CntFP.mcntFPcolBColor(6) = gcolB即印字            'F6   ボタン背景色
            .CntFP.mcntFPcolFColor(6) = gcolF即印字             'F6   ボタン文字色

            .CntFP.mcntFPintF_FUNC(7) = False           'F7   True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(7) = "F7"            'F7   ラベル名称
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"        'F7   ボタン名称
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ            'F7   ボタン背景色
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ             'F7   ボタン文字色

            .CntFP.mcntFPintF_FUNC(8) = False           'F8   True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(8) = "F8"            'F8   ラベル名称
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"        'F8   ボタン名称
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ            'F8   ボタン背景色
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ             'F8   ボタン文字色

            .CntFP.mcntFPintF_FUNC(12) = True           'F12  True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(12) = "F12"          'F12  ラベル名称
            .CntFP.mcntFPstrB_NAME(12) = "実行"       'F12  ボタン名称
            .CntFP.mcntFPcolBColor(12) = Color.White            'F12  ボタン背景色
            .CntFP.mcntFPcolFColor(12) = Color.Black             'F12  ボタン文字色

            .CntFP.mcntFPintF_FUNC(13) = False           'F13  True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(13) = "F1 "          'F13  ラベル名称
            .CntFP.mcntFPstrB_NAME(13) = "担当者"       'F13  ボタン名称
            .CntFP.mcntFPcolBColor(13) = Color.LightGray            'F13  ボタン背景色
            .CntFP.mcntFPcolFColor(13) = Color.Black             'F13  ボタン文字色

            .CntFP.mcntFPintF_FUNC(17) = False           'F17  True：機能　False：ダミー
            .CntFP.mcntFPstrL_NAME(17) = "F5 "          'F17  ラベル名称
            .CntFP.mcntFPstrB_NAME(17) = "設定"       'F17  ボタン名称
            .CntFP.mcntFPcolBColor(17) = Color.LightGray            'F17  ボタン背景色
            .CntFP.mcntFPcolFColor(17) = Color.Black             'F17  ボタン文字色

            For intI = 1 To 24 Step 1
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next

            Call .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False

            ' The operator is redrawn zero-padded after the panel was first drawn with ####0, so
            ' 42 now shows as 00042 instead of 42.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")  '担当者
            Call .CntHP.mcntHP_Disp()
            ' These assignments run after the copy loop and override it: F3, F13 and F17 become
            ' active although their panel entries were set False, while F5 to F8 stay off.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = False
            .Fkey(6) = False
            .Fkey(7) = False
            .Fkey(8) = False
            .Fkey(12) = True
            .Fkey(13) = True
            .Fkey(17) = True

            .subFkey_Function()

            '   コマンド処理
            Call subCommand_処理()

            '--------------------------------------------
            mblnFrmChg_Cancel = False
            ' Blocks until the dialog closes, for example by F1 in gFrmプリント範囲_Out or by the
            ' auto-run branch of gFrmプリント範囲_ShownGo.
            .ShowDialog()

            If gblnAutoRun = True Then
                gobjCommDB.mbln起動終了No_Log = True
            End If

            Me.Close()

        End With

    End Sub

    ''' <summary>
    ''' An auto-run flag already set through PblnAutoRun is kept; otherwise auto-run is switched on
    ''' when the first command-line field holds text. VB compares an empty string as equal to
    ''' Nothing, so a blank command line, which Split turns into one empty field, leaves auto-run
    ''' off.
    ''' </summary>
    Private Sub subCommand_処理()

        If gblnAutoRun = False Then
            If gudtCommandData(1).mstrConnand = Nothing Then
                gblnAutoRun = False
            Else
                gblnAutoRun = True
            End If
        End If

    End Sub

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
End Class

'----------------------------------------------------------------------------------
#Region " Xml関連 "
'----------------------------------------------------------------------------------
Partial Public Class mFrmH1114YS

    '-----------------------------------------------------------
    '     Xml 関連
    '-----------------------------------------------------------
    Public Structure XmlData
        ''' <summary>
        ''' Each field is one comma-separated definition string whose field 0 is a placeholder the
        ''' parsers skip; element names in the XML file follow these field names.
        ''' </summary>
        Public Xml名称 As String                '文字     名称

        Public Xmlタイトル As String             '文字     タイトル

        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xml品番 As String
        Public Xmlカラー As String
        Public Xmlサイズ As String
        Public Xml季節 As String
        Public Xml年月日 As String
        Public Xml年月日２ As String             '日付     日付
        Public Xml年月日３ As String             '日付     日付
        Public Xml年月日４ As String             '日付     日付
        Public Xml年月日５ As String             '日付     日付

        ''' <summary>
        ''' Xml年月日５, Xml店舗１ and Xmlテンダー may be missing from a file; XmlSerializer then leaves them
        ''' Nothing and subXml_to_項目Data skips them.
        ''' </summary>
        Public Xml店舗１ As String
        Public Xmlテンダー As String            'テンダー

        ''' <summary>
        ''' Check and radio strings use their own layout: flag, group caption, group position and
        ''' size, then eight groups of flag, X, Y and caption.
        ''' </summary>
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String

        ''' <summary>
        ''' Report header strings carry column captions from field 1 on; only fields 1 to 30 are
        ''' read.
        ''' </summary>
        Public Xml帳票ヘッダーA As String             '帳表ヘッダー
        Public Xml帳票ヘッダーB As String             '帳表ヘッダー
        Public Xml帳票ヘッダーC As String             '帳表ヘッダー
        Public Xml帳票ヘッダーD As String             '帳表ヘッダー

        Public Xmlプリンター As String           '文字     プリンター
    End Structure

    ''' <summary>
    ''' Loads the screen definition from the startup folder, creating a default file when none
    ''' exists, then converts it into the global item arrays. A file that exists but fails to
    ''' deserialise or to parse shows message 90/90 and closes the form; Load then stops because
    ''' subClose has cleared gobjCommDB.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        '-----------------------------------------------------------
        '     Xml_画面定義Read
        '-----------------------------------------------------------
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        If File.Exists(mstrXml画面定義_File) = True Then
            ' Opened before the Try so that the Catch can close it; the reader is closed on both
            ' the success and the failure path.
            Dim objStreamReader As New StreamReader(mstrXml画面定義_File, Shift_JIS)

            Try
                mXml画面定義 = CType(serializer.Deserialize(objStreamReader), XmlData)
                objStreamReader.Close()
                Call subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then          'FncGET_メッセージＭ("XmlRead,Open")
                        Call MsgBox(.mstrMsg_1)
                    End If
                End With

                objStreamReader.Close()
                Me.Close()
            End Try
        Else
            '新規画面定義
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If

    End Sub

    ''' <summary>
    ''' Fills every XmlData field with a built-in default and saves the whole structure in
    ''' Shift_JIS; it is called only when the file does not exist.
    ''' </summary>
    Private Sub subXML_NoFile()

        ' A legend for the item strings: positions 1 to 18 are Name, Flag, Key, PosX, PosY, Inde,
        ' Tabs, Home, Order, Note, NoteContents, ToTxtFlag, InitFrom, InitTo, NnsMaxByte,
        ' CopyFlag, Memo1 and Meno2, matching sub各項目定義変換処理. It is never passed to that parser.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,委託売上より仕入作成                                        ,                  ,"
        ' Reading the store entry: Flag 0001 means its ToTxtFlag 000000001 is kept, InitFrom 0 and
        ' InitTo 99999 give its range, and NnsMaxByte 5 matches the five digits of 99999.
        mXml画面定義.Xml店舗 = "Dummy,店舗*:         ,0001,003,0220,0110,0001,0001,0003,00000,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0110,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,処理日付*:　　 ,0001,001,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000099999999,0000000010,00000000,対象日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0200,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0000,006,0220,0250,0000,0000,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0001,007,0220,0210,0003,0001,0008,00000,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00000,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,顧客*:       ,0000,012,0220,0210,0000,0000,0022,00000,0000,得意先　              ,000000001,0000000000001,9999999999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0310,0000,0000,0014,00000,0000,担当者　　            ,000000001,0000000000000,9999999999999,0000000013,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00000,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,取引区分 :     ,0000,019,0220,0260,0000,0000,0999,00000,0001,1:商品移動 3:部門振替 ,000000001,0000000000001,0000000000003,0000000001,00000000,取引区分を設定してください　０－９９。　             　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,管理番号 : ,0000,015,0220,0210,0000,0000,0999,00000,0000,伝票番号              ,000000001,000000000000 ,0000000999999,0000000006,00000000,管理番号を設定してください。　０－９９９９９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00000,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' This is item 16, whose range stays text in the parser, so the blank InitFrom and the zzz
        ' InitTo are never converted to numbers.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0260,0000,0000,0030,00000,0000,品番番号　            ,000000001, ,zzzzzzzzzzzzzzz,0000000015,00000000,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,会社*:   　　,0000,021,0220,0220,0000,0000,1391,00000,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000003,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,船名*:   　　,0000,021,0220,0270,0000,0000,1392,00000,0000,船名　                ,000000001,0000000000000,0000000009999,0000000003,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,部署*:     　　,0000,021,0220,0320,0000,0000,1393,00000,0000,部署　　              ,000000001,0000000000000,0000000009999,0000000001,00000001,部署番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  伝票日付*: ,0000,001,0220,0410,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000010,00000000,伝票日付を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日５ = "Dummy,年月日５*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml店舗１ = "Dummy,移動先店舗*: ,0000,003,0220,0210,0000,0000,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,移動先店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xmlテンダー = "Dummy,テンダー*: ,0000,003,0220,0450,0000,0000,1307,00001,0000,テンダー              ,000000001,0000000000000,0000000000999,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"

        ' Checkbox layout worked through: field 1 is 0, field 2 the group caption, fields 3 to 6
        ' give X 220, Y 500, width 590 and height 62, and field 7 starts the first box with flag
        ' 1, X 100, Y 24 and its caption; a flag of 2 would pre-check it.
        mXml画面定義.Xmlチェック1 = "Dummy,0,区分選択  　,220,500,590,062,1,100,024,取置中　,1,250,024,引渡済み,1,400,024,取消済み,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,商品明細印字,220,410,590,050,1,175,017,する　  ,1,350,017,しない  ,0,040,080,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,店舗改頁    ,220,470,590,050,1,175,017,する　  ,1,350,017,しない  ,0,040,120,月　次  ,0,040,160,４半期  ,0,040,200,年　次  ,0,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        ' After the leading type field, fields 1 to 30 become header names in order; empty fields
        ' give empty captions.
        mXml画面定義.Xml帳票ヘッダーA = "帳表 ,番号,名称,開始日,終了日,品番,品番名称,ﾒｰｶｰ,ﾒｰｶｰ名称,売価(込),割引率,商品,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "CSV  ,店舗,店舗名称 ,番号,名称,開始日,終了日,品番,品番名称,ﾒｰｶｰ,ﾒｰｶｰ名称,売価(込),割引率,商品,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,合計数量,合計金額,入金１,金額１,入金２,金額２,入金３,金額３,入金４,金額４,入金５,金額５,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xmlプリンター = ""

        Dim objStreamWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(objStreamWriter, mXml画面定義)
        objStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Splits each definition string on commas and hands it to the matching parser with a fixed
    ''' slot: items 0 to 25 and 27, checkboxes 1 and 2, radio groups 1 to 3 and report headers 1 to
    ''' 4. The dialog finds a field by slot number, so slots must not move. When the file exists, an
    ''' exception here lands in the Catch of subXml_画面定義_Read.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        Dim strData() As String
        gudt項目Data(0).mintHome = 14               '売上日付対応 2011.08.03 ADD START END
        '-----------------------------------------------------------
        'タイトル
        '-----------------------------------------------------------
        strData = Split(mXml画面定義.Xmlタイトル, ",")        'タイトル
        Call sub各項目定義変換処理(strData, 0)

        '-----------------------------------------------------------
        '店舗
        '-----------------------------------------------------------
        strData = Split(mXml画面定義.Xml店舗, ",")        '店舗
        Call sub各項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml年月, ",")        '年月
        Call sub各項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml日付, ",")        '日付
        Call sub各項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml大分類, ",")        '大分類
        Call sub各項目定義変換処理(strData, 4)

        strData = Split(mXml画面定義.Xml分類, ",")        '分類
        Call sub各項目定義変換処理(strData, 5)

        strData = Split(mXml画面定義.Xml部門, ",")        '部門
        Call sub各項目定義変換処理(strData, 6)

        strData = Split(mXml画面定義.Xml仕入先, ",")        '仕入先
        Call sub各項目定義変換処理(strData, 7)

        strData = Split(mXml画面定義.Xmlメーカー, ",")        'メーカー
        Call sub各項目定義変換処理(strData, 8)

        strData = Split(mXml画面定義.Xml商品, ",")        '商品
        Call sub各項目定義変換処理(strData, 9)

        strData = Split(mXml画面定義.Xml得意先, ",")        '得意先
        Call sub各項目定義変換処理(strData, 10)

        strData = Split(mXml画面定義.Xml担当者, ",")        '担当者
        Call sub各項目定義変換処理(strData, 11)

        strData = Split(mXml画面定義.Xmlクラス, ",")        'クラス
        Call sub各項目定義変換処理(strData, 12)

        strData = Split(mXml画面定義.Xml委託, ",")        '委託
        Call sub各項目定義変換処理(strData, 13)

        strData = Split(mXml画面定義.Xmlレポート, ",")        'レポート
        Call sub各項目定義変換処理(strData, 14)

        strData = Split(mXml画面定義.Xmlレジ, ",")        'レジ
        Call sub各項目定義変換処理(strData, 15)

        strData = Split(mXml画面定義.Xml品番, ",")        '品番
        Call sub各項目定義変換処理(strData, 16)

        strData = Split(mXml画面定義.Xmlカラー, ",")        'カラー
        Call sub各項目定義変換処理(strData, 17)

        strData = Split(mXml画面定義.Xmlサイズ, ",")        'サイズ
        Call sub各項目定義変換処理(strData, 18)

        strData = Split(mXml画面定義.Xml季節, ",")        '季節
        Call sub各項目定義変換処理(strData, 19)

        strData = Split(mXml画面定義.Xml年月日, ",")        '年月日
        Call sub各項目定義変換処理(strData, 20)

        strData = Split(mXml画面定義.Xml年月日２, ",")       '年月日
        Call sub各項目定義変換処理(strData, 21)

        strData = Split(mXml画面定義.Xml年月日３, ",")       '年月日
        Call sub各項目定義変換処理(strData, 22)

        strData = Split(mXml画面定義.Xml年月日４, ",")       '年月日
        Call sub各項目定義変換処理(strData, 23)
        ' A missing element stays Nothing, and splitting it would give a single empty field, too
        ' short for the parser.
        If mXml画面定義.Xml年月日５ = Nothing Then

        Else
            strData = Split(mXml画面定義.Xml年月日５, ",")       '年月日
            Call sub各項目定義変換処理(strData, 24)
        End If

        If mXml画面定義.Xml店舗１ = Nothing Then

        Else
            strData = Split(mXml画面定義.Xml店舗１, ",")       '店舗１
            ' 店舗１ fills slot 27 and テンダー slot 25; slot 26 is not filled here.
            Call sub各項目定義変換処理(strData, 27)
        End If

        If mXml画面定義.Xmlテンダー = Nothing Then

        Else
            strData = Split(mXml画面定義.Xmlテンダー, ",")       'テンダー
            Call sub各項目定義変換処理(strData, 25)
        End If

        strData = Split(mXml画面定義.Xmlチェック1, ",")       'チェックボックス
        Call subチェックボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")       'チェックボックス
        Call subチェックボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ1, ",")         'ラジオボックス
        Call subラジオボックス定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")         '帳票ヘッダー項目
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        gstrPrinterNm = mXml画面定義.Xmlプリンター  '店別売上詳細出力時、処理終了メッセージを表示する場合プリンター名必要

        ' Command-line fields are parsed last; with no arguments Command() returns an empty
        ' string, which splits into one empty field.
        strData = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)
    End Sub

    ''' <summary>
    ''' Reads one checkbox group: fields 1 to 6 describe the group box, then each of eight boxes
    ''' takes four fields starting at 7, 11, 15 and so on up to 35, so the string needs at least 39
    ''' fields. A box whose flag is 2 starts checked, and boxes are checked independently, so
    ''' several may start checked. Numeric fields rely on implicit string conversion and throw on
    ''' non-numeric text.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = Trim(strData(10))
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = Trim(strData(14))
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = Trim(strData(18))
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = Trim(strData(22))
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = Trim(strData(26))
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = Trim(strData(30))
            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = Trim(strData(34))
            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = Trim(strData(38))
            If CInt(strData(7)) = 2 Then        'CheckBox1
                .mblnchkNm1_Chk = True
            End If
            If CInt(strData(11)) = 2 Then       'CheckBox2
                .mblnchkNm2_Chk = True
            End If
            If CInt(strData(15)) = 2 Then       'CheckBox3
                .mblnchkNm3_Chk = True
            End If
            If CInt(strData(19)) = 2 Then       'CheckBox4
                .mblnchkNm4_Chk = True
            End If
            If CInt(strData(23)) = 2 Then       'CheckBox5
                .mblnchkNm5_Chk = True
            End If
            If CInt(strData(27)) = 2 Then       'CheckBox6
                .mblnchkNm6_Chk = True
            End If
            If CInt(strData(31)) = 2 Then       'CheckBox7
                .mblnchkNm7_Chk = True
            End If
            If CInt(strData(35)) = 2 Then       'CheckBox8
                .mblnchkNm8_Chk = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same field layout as the checkbox parser, but the ElseIf chain pre-selects only the first
    ''' box whose flag is 2, as a radio group allows one selection; flags 1, 2, 2 select box 2 only.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = Trim(strData(10))
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = Trim(strData(14))
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = Trim(strData(18))
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = Trim(strData(22))
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = Trim(strData(26))
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = Trim(strData(30))
            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = Trim(strData(34))
            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = Trim(strData(38))
            If CInt(strData(7)) = 2 Then        'CheckBox1
                .mblnchkNm1_Chk = True
            ElseIf CInt(strData(11)) = 2 Then       'CheckBox2
                .mblnchkNm2_Chk = True
            ElseIf CInt(strData(15)) = 2 Then       'CheckBox3
                .mblnchkNm3_Chk = True
            ElseIf CInt(strData(19)) = 2 Then       'CheckBox4
                .mblnchkNm4_Chk = True
            ElseIf CInt(strData(23)) = 2 Then       'CheckBox5
                .mblnchkNm5_Chk = True
            ElseIf CInt(strData(27)) = 2 Then       'CheckBox6
                .mblnchkNm6_Chk = True
            ElseIf CInt(strData(31)) = 2 Then       'CheckBox7
                .mblnchkNm7_Chk = True
            ElseIf CInt(strData(35)) = 2 Then       'CheckBox8
                .mblnchkNm8_Chk = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Maps fields 1 to 18 of an item string into gudt項目Data(intI), so the string needs at least 19
    ''' fields. Slot 16 keeps its range as text, trimming only the upper bound; every other slot
    ''' converts the range to numbers, so non-numeric text there throws.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            ' Example: the default 店舗 string has Flag 0001, so ToTxtFlag becomes 1; the 年月 string
            ' has Flag 0000, so ToTxtFlag is 0 even though its field 12 is 000000001.
            If .mintFlag = 1 Then           'Flag=1の時の変換
                .mintToTxtFlag = strData(12)
            Else
                .mintToTxtFlag = 0
            End If

            If intI = 16 Then
                .mstrInitFrom = strData(13)
                .mstrInitTo = Trim(strData(14))
            Else
                .mlngInitFrom = strData(13)
                .mlngInitTo = strData(14)
            End If

            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With
    End Sub

    ''' <summary>
    ''' Copies up to five command-line fields into gudtCommandData slots 1 to 5 in order; extra
    ''' fields are ignored and missing ones leave their slots as they were. Only slot 1 is read in
    ''' this class, by subCommand_処理, to switch on auto-run.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        Dim intI As Integer

        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)     '起動_担当者（コマンドライン）
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)     '起動_処理日付（コマンドライン）
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)     '起動_開始店舗（コマンドライン）
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)     '起動_終了店舗（コマンドライン）
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)     '起動_即時出力（コマンドライン）
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Copies fields 1 to 30 unchanged, without trimming, into gudt帳票ヘッダー項目Data(intI); a string
    ''' with fewer than 31 fields throws.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub

End Class
#End Region

#Region "クラス・モジュール内変数及び関数"
Partial Public Class mFrmH1114YS

    ''' <summary>
    ''' Runs a SELECT on mcnnMate and loads every row into dtbUrtz, returning the row count, 0 when
    ''' nothing matched, or -1 after logging the SQL on any error. Callers treat only -1 as failure.
    ''' The reader is closed in Finally whether or not loading succeeded.
    ''' </summary>
    Public Function FncSQL_DataTable_EXEC(ByVal strSQL As String, ByRef dtbUrtz As DataTable) As Integer

        Dim datOracle As OracleDataReader = Nothing

        FncSQL_DataTable_EXEC = 0

        dtbUrtz.Clear()

        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            datOracle = mcmdMate.ExecuteReader()

            '   データセット１へデータ取得
            dtbUrtz.Clear()
            dtbUrtz.Load(datOracle, LoadOption.OverwriteChanges)
            FncSQL_DataTable_EXEC = dtbUrtz.Rows.Count

        Catch oExcept As Exception

            Call gobjCommDB.psbログ出力ERR(C_PGMID, strSQL)
            FncSQL_DataTable_EXEC = -1

        Finally
            '後始末
            If (Not datOracle Is Nothing) Then
                datOracle.Close()
                datOracle.Dispose()
            End If
        End Try

    End Function

    '****************************************************************
    '
    '****************************************************************
    Public Function FncSQL_Write_Exec() As Boolean

        '  Return 値初期化

        Try
            '  コマンドの設定
            mcmdMate.Transaction = mtrnOracle

            ' Executes mstrSQL as a non-query inside mtrnOracle, so the transaction must already
            ' be begun. On an exception it rolls the transaction back, logs the SQL with C_PGMID
            ' and returns False; on success it returns True and leaves the commit to the caller.
            With mcmdMate                                           ' Command_obj
                .CommandType = CommandType.Text     '       CommandType.
                .Connection = mcnnMate  '       Connection名の指定
                .CommandText = mstrSQL                              '       SQL文( SELECT・・・・ )
            End With

            ' The number of affected rows is not checked, so a DELETE or UPDATE that matches
            ' nothing still returns True.
            Call mcmdMate.ExecuteNonQuery()

            FncSQL_Write_Exec = True

        Catch oExcept As Exception
            mtrnOracle.Rollback()
            Call gobjCommDB.psbログ出力ERR(C_PGMID, mstrSQL)
            FncSQL_Write_Exec = False

        End Try
    End Function

    ''' <summary>
    ''' Write-only setters let a calling program hand over its shared objects and run parameters
    ''' before showing the form; Load looks at the passed connection's state to decide whether to
    ''' reuse it.
    ''' </summary>
    Public WriteOnly Property PobjCommDB() As clsCommDB.mclsCommDB
        Set(ByVal value As clsCommDB.mclsCommDB)
            gobjCommDB = value
        End Set
    End Property

    ''' <summary>
    ''' If this connection is open when Load runs it is reused and subClose leaves it open; a closed
    ''' one makes Load open its own.
    ''' </summary>
    Public WriteOnly Property PcnnMate() As OracleConnection
        Set(ByVal value As OracleConnection)
            mcnnMate = value
        End Set
    End Property
    ''' <summary>
    ''' True makes subCommand_処理 keep auto-run on regardless of the command line, and ShownGo then
    ''' runs the job without waiting for input.
    ''' </summary>
    Public WriteOnly Property PblnAutoRun() As Boolean
        Set(ByVal value As Boolean)
            gblnAutoRun = value
        End Set
    End Property

    ''' <summary>
    ''' Stored into gintDate, the same global that Load later fills from SNAME 999/434.
    ''' </summary>
    Public WriteOnly Property PintRunDate() As Integer
        Set(ByVal value As Integer)
            gintDate = value
        End Set
    End Property
    Public WriteOnly Property PintTenpo_S() As Integer
        Set(ByVal value As Integer)
            mintTenpo_S = value
        End Set
    End Property

    Public WriteOnly Property PintTenpo_E() As Integer
        Set(ByVal value As Integer)
            mintTenpo_E = value
        End Set
    End Property

    ''' <summary>
    ''' Defines gdtbMain, the merge table filled by SubURTZ_To_gdtbMAIN. Its six-column primary key
    ''' (supplier, store, date, item code, type, unit price) is exactly the key array that method
    ''' builds for Rows.Find, so both orders must stay the same. Every column defaults to 0, so CInt
    ''' and CDec in SubSitzM_Data_Set do not meet DBNull in a column left unset.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        Dim dtcKey(5) As DataColumn
        gdtbMain.Clear()

        dtcKey(0) = gdtbMain.Columns.Add("SIIRE", GetType(System.Int32))
        dtcKey(1) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
        dtcKey(2) = gdtbMain.Columns.Add("SDATE", GetType(System.Int32))
        dtcKey(3) = gdtbMain.Columns.Add("JAN", GetType(System.Int64))
        dtcKey(4) = gdtbMain.Columns.Add("KUBN", GetType(System.Int32))
        ' The unit price is part of the key, so the same item sold at two prices stays on two
        ' rows.
        dtcKey(5) = gdtbMain.Columns.Add("DKINN", GetType(System.Decimal))

        gdtbMain.Columns("SIIRE").DefaultValue = 0
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns("SDATE").DefaultValue = 0
        gdtbMain.Columns("JAN").DefaultValue = 0
        gdtbMain.Columns("KUBN").DefaultValue = 0
        gdtbMain.Columns("DKINN").DefaultValue = 0
        gdtbMain.PrimaryKey = dtcKey

        gdtbMain.Columns.Add("SOUGAKU", GetType(System.Int32))
        gdtbMain.Columns("SOUGAKU").DefaultValue = 0
        gdtbMain.Columns.Add("CYOUAI", GetType(System.Int32))
        gdtbMain.Columns("CYOUAI").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU", GetType(System.Decimal))
        gdtbMain.Columns("KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("DKIN", GetType(System.Decimal))
        gdtbMain.Columns("DKIN").DefaultValue = 0
        gdtbMain.Columns.Add("DKINS", GetType(System.Decimal))
        gdtbMain.Columns("DKINS").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI", GetType(System.Decimal))
        gdtbMain.Columns("DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("DKEIS", GetType(System.Decimal))
        gdtbMain.Columns("DKEIS").DefaultValue = 0
        gdtbMain.Columns.Add("DKEIN", GetType(System.Decimal))
        gdtbMain.Columns("DKEIN").DefaultValue = 0
        gdtbMain.Columns.Add("UKIN", GetType(System.Decimal))
        gdtbMain.Columns("UKIN").DefaultValue = 0
        gdtbMain.Columns.Add("UKINS", GetType(System.Decimal))
        gdtbMain.Columns("UKINS").DefaultValue = 0
        gdtbMain.Columns.Add("UKINN", GetType(System.Decimal))
        gdtbMain.Columns("UKINN").DefaultValue = 0
        gdtbMain.Columns.Add("UKEI", GetType(System.Decimal))
        gdtbMain.Columns("UKEI").DefaultValue = 0
        gdtbMain.Columns.Add("UKEIS", GetType(System.Decimal))
        gdtbMain.Columns("UKEIS").DefaultValue = 0
        gdtbMain.Columns.Add("UKEIN", GetType(System.Decimal))
        gdtbMain.Columns("UKEIN").DefaultValue = 0
        gdtbMain.Columns.Add("MAKER", GetType(System.Int32))
        gdtbMain.Columns("MAKER").DefaultValue = 0
        gdtbMain.Columns.Add("BUMON", GetType(System.Int32))
        gdtbMain.Columns("BUMON").DefaultValue = 0
        gdtbMain.Columns.Add("TOKUBAI", GetType(System.Int32))
        gdtbMain.Columns("TOKUBAI").DefaultValue = 0

        gdtbMain.Columns.Add("HINBAN", GetType(System.String))
        gdtbMain.Columns("HINBAN").DefaultValue = 0
        gdtbMain.Columns.Add("COLOR", GetType(System.String))
        gdtbMain.Columns("COLOR").DefaultValue = 0
        gdtbMain.Columns.Add("SSIZE", GetType(System.String))
        gdtbMain.Columns("SSIZE").DefaultValue = 0
        gdtbMain.Columns.Add("COLONO", GetType(System.Int32))
        gdtbMain.Columns("COLONO").DefaultValue = 0
        gdtbMain.Columns.Add("SIZENO", GetType(System.Int32))
        gdtbMain.Columns("SIZENO").DefaultValue = 0

        gdtbMain.Columns.Add("KISETU", GetType(System.Int32))
        gdtbMain.Columns("KISETU").DefaultValue = 0
        gdtbMain.Columns.Add("URITAX", GetType(System.Int32))
        gdtbMain.Columns("URITAX").DefaultValue = 0
        gdtbMain.Columns.Add("SIRTAX", GetType(System.Int32))
        gdtbMain.Columns("SIRTAX").DefaultValue = 0
        gdtbMain.Columns.Add("STAXKUBN", GetType(System.Int32))
        gdtbMain.Columns("STAXKUBN").DefaultValue = 0
        ' SEQ, MoniterSEQ and GYO are not loaded from the database; subgdtbMain_SEQ_SET assigns
        ' them after the table is sorted.
        gdtbMain.Columns.Add("SEQ", GetType(System.Int32))
        gdtbMain.Columns("SEQ").DefaultValue = 0
        gdtbMain.Columns.Add("MoniterSEQ", GetType(System.Int32))
        gdtbMain.Columns("MoniterSEQ").DefaultValue = 0
        gdtbMain.Columns.Add("GYO", GetType(System.Int32))
        gdtbMain.Columns("GYO").DefaultValue = 0


        gdtbMain.Columns.Add("TAXNO", GetType(System.Int32)).DefaultValue = 0
        gdtbMain.Columns.Add("TAXRATE", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("TAXNO_D", GetType(System.Int32)).DefaultValue = 0
        gdtbMain.Columns.Add("TAXRATE_D", GetType(System.Decimal)).DefaultValue = 0
    End Sub

    ''' <summary>
    ''' Defines gdtbSiire keyed by supplier and store with a date column; in this class its rows are
    ''' only cleared before each fetch.
    ''' </summary>
    Private Sub subSiireDataTable_Set()
        Dim dtcKey(1) As DataColumn
        dtcKey(0) = gdtbSiire.Columns.Add("SIIRE", GetType(System.Int32))
        gdtbSiire.Columns("SIIRE").DefaultValue = 0
        dtcKey(1) = gdtbSiire.Columns.Add("TENPO", GetType(System.Int32))
        gdtbSiire.Columns("TENPO").DefaultValue = 0
        gdtbSiire.PrimaryKey = dtcKey

        gdtbSiire.Columns.Add("SDATE", GetType(System.Int32))
        gdtbSiire.Columns("SDATE").DefaultValue = 0
    End Sub

    '************************************************************************************
    '   ★プリント範囲
    '************************************************************************************
    Public Sub gFrmプリント範囲_ShownGo()
        ' Interactive use only moves the focus to the store field. In auto-run the handler adjusts
        ' the date range, runs the whole job once, restores the log flag, copies the operator back
        ' and closes the dialog, which lets ShowDialog in Shown return.
        With gFrmプリント範囲
            ' The start date is the day after the last processed date read in Load; Format with
            ' "0000/00/00" turns the yyyyMMdd number into a date string for CDate. Without a last
            ' processed date (0) the dialog's own start date stays.
            If gintDate <> 0 Then .txt日付From.Text = Format(CDate(Format(gintDate, "0000/00/00")).AddDays(1), "yyyy/MM/dd")
            If gblnAutoRun = False Then
                .txt店舗From.Focus()
            Else
                gobjCommDB.mbln起動終了No_Log = False          '起動終了ログ出力 1.出力に設定

                Call subAutoRun_Date_check()

                Call Sub実行処理()
                .mblnChk_Cancel = True
                gobjCommDB.mbln起動終了No_Log = True          '起動終了ログ出力 0.初期値
                ' Setting the flag before closing makes the change handlers here ignore events
                ' raised while the dialog closes.
                mblnFrmChg_Cancel = True
                ' The operator chosen in the dialog is copied back so that subClose saves it.
                glngIni担当者 = .glngIni担当者
                .Close()

            End If
        End With
    End Sub

    ''' <summary>
    ''' Moves the end date back one day when an auto-run starts before noon. Format(Now, "HHmmss")
    ''' turns the time into a number: 09:30:00 gives 93000, below 120000, so the date moves back,
    ''' while 13:45:00 gives 134500 and leaves it as it is. CDate needs the dialog's end-date text
    ''' to parse as a date.
    ''' </summary>
    Private Sub subAutoRun_Date_check()

        Dim datTo As Date
        Dim intNow As Integer

        With gFrmプリント範囲
            datTo = CDate(.txt日付To.Text)

            intNow = Format(Now, "HHmmss")

            If intNow < 120000 Then
                .txt日付To.Text = Format(datTo.AddDays(-1), "yyyy/MM/dd")
            End If
        End With

    End Sub

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Select Case e
            Case 27
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)
        With gFrmプリント範囲
            Select Case e
                Case 2
            End Select
        End With
    End Sub

    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        Select Case e
            Case 25
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)       '項目選択　商品などの選択
        If mblnFrmChg_Cancel = True Then GoTo gFrmプリント範囲_Rbn1Chg_Exit

        With gFrmプリント範囲
            Select Case e
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
            End Select
        End With

gFrmプリント範囲_Rbn1Chg_Exit:

    End Sub
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)       '項目選択　横軸、縦
        If mblnFrmChg_Cancel = True Then GoTo gFrmプリント範囲_Rbn2Chg_Exit

        With gFrmプリント範囲
            Select Case e
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
            End Select
        End With
gFrmプリント範囲_Rbn2Chg_Exit:

    End Sub
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        If mblnFrmChg_Cancel = True Then GoTo gFrmプリント範囲_Rbn3Chg_Exit

        Select Case e                      '高速
            Case 4
            Case 5
            Case 1
            Case 2
            Case 3

        End Select

gFrmプリント範囲_Rbn3Chg_Exit:
    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        If mblnFrmChg_Cancel = True Then GoTo gFrmプリント範囲_Chk1Chg_Exit

        Select Case e   'タブストップFalse
            Case 4
            Case 5
            Case 1
            Case 2
            Case 3

        End Select

gFrmプリント範囲_Chk1Chg_Exit:
    End Sub

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        If mblnFrmChg_Cancel = True Then GoTo gFrmプリント範囲_Chk2Chg_Exit

        Select Case e   'タブストップFalse
            Case 4
            Case 5
            Case 1
            Case 2
            Case 3

        End Select

gFrmプリント範囲_Chk2Chg_Exit:
    End Sub

    ''' <summary>
    ''' Function-key handler, with e as the key number. It clears the progress bar and message
    ''' first; then 17 opens the FrmHACYU_設定 dialog, 1 closes the dialog and this form, 3 does
    ''' nothing further and 12 reads the ranges and runs the job. mblnFrmChg_Cancel is True while
    ''' the key is handled, and both cancel flags are cleared at the end whichever key was pressed.
    ''' </summary>
    Public Sub gFrmプリント範囲_Out(ByVal e As Integer)

        mblnFrmChg_Cancel = True

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.mcntFPintPbar(1) = 0
            Call .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            Call .CntFP.cntsubFP_Disp(5)
            Select Case e
                Case 17
                    ' Opened modally; the function panel is redrawn after it closes.
                    Dim obj帳票フォーマット作成 As FrmHACYU_設定 = New FrmHACYU_設定
                    obj帳票フォーマット作成.ShowDialog()
                    obj帳票フォーマット作成 = Nothing
                    Call .CntFP.cntsubFP_Disp(1)
                Case 1              'F1:終了
                    mblnFrmChg_Cancel = True
                    glngIni担当者 = .glngIni担当者
                    ' Closing the dialog lets ShowDialog in Shown return, and this form is closed
                    ' directly as well.
                    .Close()
                    Me.Close()
                Case 3              'F3：中止
                    mblnFrmChg_Cancel = True
                Case 12             '実行
                    '売上元帳取得を行う
                    '対象月を取得する

                    mintTenpo_S = CInt(.txt店舗From.Text)
                    ' With the store To box hidden, the range collapses to the single store in
                    ' From.
                    If (.txt店舗To.Visible) Then
                        mintTenpo_E = CInt(.txt店舗To.Text)
                    Else
                        mintTenpo_E = mintTenpo_S
                    End If

                    mintDate_S = CInt(Replace(.txt日付From.Text, "/", ""))
                    mintDate_E = CInt(Replace(.txt日付To.Text, "/", ""))
                    If Fnc実行条件チェック() = True Then
                        Call Sub実行処理()
                    End If
            End Select

            .mblnChk_Cancel = False
            mblnFrmChg_Cancel = False

        End With
    End Sub

    Private Function Fnc実行条件チェック() As Boolean
        Fnc実行条件チェック = True

    End Function

    ''' <summary>
    ''' Runs one complete job: reads the ranges from the dialog into the globals the SQL uses,
    ''' fetches and merges the sales lines, numbers the slips, writes them in one transaction and
    ''' reports the result. Log entries are written in both modes, but message boxes appear only
    ''' when not auto-running, so an unattended run never waits for a click.
    ''' </summary>
    Private Sub Sub実行処理()

        With gFrmプリント範囲
            ' Store and supplier bounds go through CInt, so an empty or non-numeric box throws
            ' here before any database work.
            gintTenpo_S = CInt(.txt店舗From.Text)   '店舗
            If (.txt店舗To.Visible) Then
                gintTenpo_E = CInt(.txt店舗To.Text)     '店舗
            Else
                gintTenpo_E = gintTenpo_S
            End If
            ' Removing the slashes turns "yyyy/MM/dd" text into the eight-digit yyyyMMdd number
            ' that the SQL compares with S_DATE.
            gintDate_S = CInt(Replace(.txt日付From.Text, "/", ""))   '日付
            gintDate_E = CInt(Replace(.txt日付To.Text, "/", ""))     '日付
            gintSiire_S = CInt(.txt仕入先From.Text)   '仕入先
            gintSiire_E = CInt(.txt仕入先To.Text)     '仕入先
        End With

        '/// タイトル・プログレスバー設定（初期処理）
        With gobjCommDB
            ' Message 37/37 from FncGET_MSG is shown in the panel while the fetch runs.
            If .FncGET_MSG(37, 37) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
            Call gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Call gFrmプリント範囲.CntFP.Refresh()
        End With

        ' Three outcomes are reported: the fetch failed, the fetch left no merged rows, or rows
        ' were found, in which case the write may still succeed or fail.
        If Fnc委託売上データ取得処理() = True Then
            mdecRec_Cnt = gdtbMain.Rows.Count
            ' This counts merged rows, not source lines: three sales lines for one item at one
            ' price under one supplier, store, date and type count as one.
            If mdecRec_Cnt > 0 Then
                Call subgdtbMain_SEQ_SET()

                If Fnc委託仕入データ実行処理() = True Then
                    Call gobjCommDB.psbログ出力("H1114YS,委託売上仕入処理の仕入出力しました。" & " ,処理日付 : " & gintDate_E & " ,明細数 : " & mdecRec_Cnt)
                    If gblnAutoRun = True Then
                    Else
                        Call MsgBox("委託売上仕入処理の仕入出力しました。" & vbCrLf & vbCrLf & _
                                    "処理日付 : " & Format(gintDate_E, "0000/00/00") & vbCrLf & _
                                    "　明細数 : " & Format(mdecRec_Cnt, "#0") & vbCrLf)
                    End If

                    With gFrmプリント範囲
                        .CntFP.mcntFPintPbar(0) = 0
                        .CntFP.mcntFPintPbar(1) = 0
                        Call .CntFP.cntsubFP_Disp(6)
                        .CntFP.mcntFPstrMsg = ""
                        Call .CntFP.cntsubFP_Disp(5)
                        Call .CntFP.Refresh()
                    End With
                Else
                    Call gobjCommDB.psbログ出力("H1114YS,委託売上仕入処理の仕入出力に失敗しました。" & " ,処理日付 : " & gintDate_E)
                    If gblnAutoRun = True Then
                    Else
                        Call MsgBox("委託売上仕入処理の仕入出力に失敗しました。" & " ,処理日付 : " & Format(gintDate_E, "0000/00/00"))
                    End If
                End If

            Else
                Call gobjCommDB.psbログ出力("H1114YS,委託売上仕入処理のデーターはありませんでした。" & " ,処理日付 : " & gintDate_E)
                If gblnAutoRun = True Then
                Else
                    Call MsgBox("委託売上仕入処理のデーターはありませんでした。" & " ,処理日付 : " & Format(gintDate_E, "0000/00/00"))
                End If
            End If
        Else
            Call gobjCommDB.psbログ出力("H1114YS,委託売上仕入処理の売上取得に失敗しました。" & " ,処理日付 : " & gintDate_S)
            If gblnAutoRun = True Then
                Exit Sub
            Else
                Call MsgBox("委託売上仕入処理の売上取得に失敗しました。" & " ,処理日付 : " & Format(gintDate_E, "0000/00/00"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Gives each merged row a slip number (SEQ from pfcGetSirtzSEQ_999), a MoniterSEQ from
    ''' pfcGetSirtzSEQ_888 and a line number (GYO). A new pair is fetched whenever supplier, store,
    ''' date or type differ from the previous row, and when the slip already holds gintSIDENGYO
    ''' lines. The SQL only admits KUBN 1 or 2, so the first row never matches the zero-initialised
    ''' previous values and always gets a fresh pair. It relies on gdtbMain being sorted by those
    ''' four columns.
    ''' </summary>
    Private Sub subgdtbMain_SEQ_SET()

        Dim intI As Integer

        Dim intSIIRE_old As Integer = 0
        Dim intS_Date_old As Integer = 0
        Dim intKubn_old As Integer = 0

        Dim intSIIRE As Integer
        Dim intKubn As Integer
        Dim intS_Date As Integer
        Dim intSEQ_999 As Integer
        Dim intMoniterSEQ_888 As Integer
        Dim intCounter As Integer = 0
        Dim intTENPO_old As Integer = 0
        Dim intTENPO As Integer

        For intI = 0 To gdtbMain.Rows.Count - 1

            Dim Row As DataRow = gdtbMain.Rows(intI)


            intSIIRE = CInt(Row("SIIRE"))
            intTENPO = CInt(Row("TENPO"))
            intS_Date = CInt(Row("SDATE"))
            intKubn = CInt(Row("KUBN"))

            If intSIIRE <> intSIIRE_old Or intTENPO <> intTENPO_old Or intS_Date <> intS_Date_old Or intKubn <> intKubn_old Then
                intCounter = 0
                With gobjCommDB
                    .pfcGetSirtzSEQ_999()
                    intSEQ_999 = .mintSirtzSEQ_999
                    .pfcGetSirtzSEQ_888()
                    intMoniterSEQ_888 = .mintSirtzSEQ_888
                End With
            End If
            ' Worked example with gintSIDENGYO 100: 250 rows in one group get GYO 1 to 100 on the
            ' first SEQ; at row 101 the counter is 100, above 99, so a new SEQ starts and GYO
            ' restarts at 1, giving slips of 100, 100 and 50 lines.
            If intCounter > gintSIDENGYO - 1 Then
                intCounter = 0
                With gobjCommDB
                    .pfcGetSirtzSEQ_999()
                    intSEQ_999 = .mintSirtzSEQ_999
                    .pfcGetSirtzSEQ_888()
                    intMoniterSEQ_888 = .mintSirtzSEQ_888
                End With

            End If
            intCounter = intCounter + 1

            Row("SEQ") = intSEQ_999
            Row("MoniterSEQ") = intMoniterSEQ_888
            Row("GYO") = intCounter

            intSIIRE_old = intSIIRE
            intTENPO_old = intTENPO
            intS_Date_old = intS_Date
            intKubn_old = intKubn
        Next

    End Sub

    ''' <summary>
    ''' Writes the merged rows in a single transaction on mcnnMate, which is also handed to gobjSITZ
    ''' so its inserts join it. The steps run in order and stop at the first failure: delete earlier
    ''' ITAK 2 output for the same ranges, insert the new slips, then store the end date in SNAME
    ''' 999/434. Commit happens only when all three succeed.
    ''' </summary>
    Private Function Fnc委託仕入データ実行処理() As Boolean
        Fnc委託仕入データ実行処理 = True

        With gFrmプリント範囲
            ' The progress maximum is the row count; FncSITZ_Write_Main advances the position row
            ' by row.
            .CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
            .CntFP.mcntFPintPbar(1) = 1
            Call .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = "委託仕入データ出力中です。"
            Call .CntFP.cntsubFP_Disp(5)
            Call .CntFP.Refresh()
        End With

        mtrnOracle = mcnnMate.BeginTransaction()
        gobjSITZ.mtrnOracle = mtrnOracle

        With gobjSITZ
            .mintKaisya = gintIni会社
            ' Company, program id, operator and terminal are set after Sub初期設定, so these are the
            ' values in place when the inserts run.
            .Sub初期設定()

            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mlngTANTO = glngIni担当者
            .mintTNMTNO = gintIni端末


            ' Deleting before inserting makes a rerun over the same store, supplier and date
            ' ranges replace its earlier output instead of adding to it.
            If FncSITZM_ITAKU_Clear() = True Then                       ' 委託データー取消
                If FncSITZ_Write_Main() = True Then
                    If FncSNAME_434_Write() = True Then

                    Else
                        Fnc委託仕入データ実行処理 = False
                    End If
                Else
                    Fnc委託仕入データ実行処理 = False
                End If
            Else
                Fnc委託仕入データ実行処理 = False
            End If
        End With

        If Fnc委託仕入データ実行処理 = True Then
            mtrnOracle.Commit()
        End If
    End Function
    ''' <summary>
    ''' Deletes SITZM rows first and SITZT rows only if that succeeded; a failure in either returns
    ''' False.
    ''' </summary>
    Private Function FncSITZM_ITAKU_Clear() As Boolean
        FncSITZM_ITAKU_Clear = True

        With gobjSITZ
            .mintKaisya = gintIni会社

            If FncSITZM_ITAK_Clear() = True Then
                If FncSITZT_ITAK_Clear() = True Then
                Else
                    FncSITZM_ITAKU_Clear = False
                End If
            Else
                FncSITZM_ITAKU_Clear = False
            End If
        End With
    End Function

    ''' <summary>
    ''' Builds a DELETE limited to this company, the three ranges and ITAK = 2, the value this job
    ''' writes on its slips. The ranges are the same globals the fetch used, so the deleted set and
    ''' the rewritten set cover the same stores, suppliers and dates.
    ''' </summary>
    Private Function FncSITZM_ITAK_Clear() As Boolean

        FncSITZM_ITAK_Clear = True

        'SITZM用  KEY項目　 KAISYA ,S_DATE  ,TENPO,KUBN,SIIRE,SEQ   + ITAK

        mstrSQL = ""
        mstrSQL = mstrSQL & "DELETE  FROM  SITZM A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "   AND A.TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL = mstrSQL & "   AND A.SIIRE  BETWEEN " & gintSiire_S & " AND " & gintSiire_E
        mstrSQL = mstrSQL & "   AND A.S_DATE BETWEEN " & gintDate_S & " AND " & gintDate_E

        mstrSQL = mstrSQL & "   AND A.ITAK = 2 "

        FncSITZM_ITAK_Clear = FncSQL_Write_Exec()

    End Function

    ''' <summary>
    ''' Same conditions as FncSITZM_ITAK_Clear, applied to SITZT.
    ''' </summary>
    Private Function FncSITZT_ITAK_Clear() As Boolean

        FncSITZT_ITAK_Clear = True

        'SITZT用  KEY項目　 KAISYA ,S_DATE  ,TENPO,KUBN,SIIRE   + ITAK

        mstrSQL = ""
        mstrSQL = mstrSQL & "DELETE  FROM  SITZT A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "   AND A.TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL = mstrSQL & "   AND A.SIIRE  BETWEEN " & gintSiire_S & " AND " & gintSiire_E
        mstrSQL = mstrSQL & "   AND A.S_DATE BETWEEN " & gintDate_S & " AND " & gintDate_E

        mstrSQL = mstrSQL & "   AND A.ITAK = 2 "

        FncSITZT_ITAK_Clear = FncSQL_Write_Exec()
    End Function
    ''' <summary>
    ''' Stores the run's end date in VALUE1 of SNAME 999/434, the row Load reads into gintDate, so
    ''' the next start date proposed by gFrmプリント範囲_ShownGo is the day after this end date. If no
    ''' such row exists the UPDATE changes nothing and still reports success.
    ''' </summary>
    Private Function FncSNAME_434_Write() As Boolean
        FncSNAME_434_Write = True

        mstrSQL = ""
        mstrSQL = "UPDATE SNAME SET "
        mstrSQL = mstrSQL & "  VALUE1 = " & gintDate_E

        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "   AND MAIN   = 999 "
        mstrSQL = mstrSQL & "   AND SUB    = 434 "

        FncSNAME_434_Write = FncSQL_Write_Exec()

    End Function

    Private Function FncSITZ_Write_Main() As Boolean

        Dim intGyo As Integer, I As Integer
        Dim intSEQ_Ken_old As Integer
        Dim intSEQ_Ken As Integer
        Dim intMoniterSEQ_old As Integer
        Dim intMoniterSEQ As Integer
        Dim Row As DataRow
        FncSITZ_Write_Main = True

        With gobjSITZ
            .mintKaisya = gintIni会社

            intSEQ_Ken_old = 0

            For I = 0 To gdtbMain.Rows.Count - 1

                ' The progress position is the 1-based row number; the maximum was set to the row
                ' count before this loop.
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = I + 1
                Call gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                Call gFrmプリント範囲.CntFP.Refresh()

                Row = gdtbMain.Rows(I)
                intSEQ_Ken = CInt(Row("SEQ"))
                intMoniterSEQ = CInt(Row("MoniterSEQ"))

                ' The previous SEQ starts at 0, so the first row never triggers a write.
                If intSEQ_Ken_old > 0 Then
                    If intSEQ_Ken <> intSEQ_Ken_old Then
                        If FncSITZ_Write(intSEQ_Ken_old, intMoniterSEQ_old) = True Then
                            intGyo = 0
                        Else
                            FncSITZ_Write_Main = False
                            Exit For
                        End If
                    End If
                End If

                intGyo = intGyo + 1

                Call SubSitzM_Data_Set(intGyo, Row)
                intSEQ_Ken_old = intSEQ_Ken
                intMoniterSEQ_old = intMoniterSEQ

            Next


            ' The trailing slip is written only when no earlier write failed.
            If FncSITZ_Write_Main = True Then
                If FncSITZ_Write(intSEQ_Ken_old, intMoniterSEQ_old) = True Then
                Else
                    FncSITZ_Write_Main = False
                End If
            End If

        End With

    End Function

    Private Sub SubSitzM_Data_Set(ByVal intGyo As Integer, ByVal Row As DataRow)

        With gobjSITZ
            If intGyo = 1 Then


                ' ReDim to -1 empties the arrays; ReDim Preserve below then grows mudtM to intGyo,
                ' so detail lines sit at indexes 1 to intGyo and index 0 keeps default values.
                ReDim .mudtM(-1)
                ReDim .mudtMB(-1)
                ReDim .mudtMD(-1)

                .mudtKey.intKAISYA = gintIni会社
                .mudtKey.intS_DATE = CInt(Row("SDATE"))
                .mudtKey.intTENPO = CInt(Row("TENPO"))
                .mudtKey.intKUBN = CInt(Row("KUBN"))
                .mudtKey.intSIIRE = CInt(Row("SIIRE"))
                .mudtKey.intSEQ = CInt(Row("SEQ"))
                ' SEQ serves as both key sequence and slip number, and the sale date as slip date.
                .mudtKey.intDDATE = CInt(Row("SDATE"))
                .mudtKey.intDENP = CInt(Row("SEQ"))
                .mudtKey.intCYOUAI = CInt(Row("CYOUAI"))

                gItemData.decKOSU = 0
                gItemData.decDKEI = 0
                gItemData.decDKEIS = 0
                gItemData.decDKEIN = 0
                gItemData.decUKEI = 0
                gItemData.decUKEIS = 0
                gItemData.decUKEIN = 0
                gItemData.decSDKEI = 0
                gItemData.decSUKEI = 0
                gItemData.decUDKEI = 0
                gItemData.decUUKEI = 0
                gItemData.decHDKEI = 0
                gItemData.decHUKEI = 0

            End If
            ReDim Preserve .mudtM(intGyo)

            With .mudtM(intGyo)
                ' Every line is marked ITAK 2, the value the clear step deletes on a rerun.
                .intITAK = 2
                .intERR = 0
                .intMKUBN = 0
                .intBGYO = 0
                .intLine = intGyo
                .lngTANTO = glngIni担当者
                .intMAKER = CInt(Row("MAKER"))
                .intBUMON = CInt(Row("BUMON"))
                .lngJAN = CLng(Row("JAN"))
                .intTOKUBAI = CInt(Row("TOKUBAI"))
                .intHAHOU = 0
                .intTAXKUBN = CInt(Row("SOUGAKU"))
                .decKOSU = CDec(Row("KOSU"))
                .decDKIN = CDec(Row("DKIN"))
                .decDKINS = CDec(Row("DKINS"))
                .decDKINN = CDec(Row("DKINN"))
                .decUKIN = CDec(Row("UKIN"))
                .decUKINS = CDec(Row("UKINS"))
                .decUKINN = CDec(Row("UKINN"))
                .decDKEI = CDec(Row("DKEI"))
                .decDKEIS = CDec(Row("DKEIS"))
                .decDKEIN = CDec(Row("DKEIN"))
                .decUKEI = CDec(Row("UKEI"))
                .decUKEIS = CDec(Row("UKEIS"))
                .decUKEIN = CDec(Row("UKEIN"))
                .intZKOSIN = 0
                .strHINBAN = CStr(Row("HINBAN"))
                .intCOLONO = CInt(Row("COLONO"))
                .intSIZENO = CInt(Row("SIZENO"))
                .intKISETU = CInt(Row("KISETU"))
                .strCOLONAME = CStr(Row("COLOR"))
                .strSIZENAME = CStr(Row("SSIZE"))
                ' The K totals of each line copy its D totals unchanged.
                .decKKEI = CDec(Row("DKEI"))
                .decKKEIS = CDec(Row("DKEIS"))
                .decKKEIN = CDec(Row("DKEIN"))
                .decPKEIN = 0
                .intNDATE = 0
                .intHSDate = 0
                .intHDenp = 0
                .intHGyo = 0
                .intMGyo = 0
                .intSIZEPAT = 0
                .intNFLAG = 0

                .intTAXNO = CInt(Row("TAXNO"))           '課税区分2006/10/1
                .decTAXRATE = CDec(Row("TAXRATE"))       '消費税率2006/10/1
                .intTAXNO_D = CInt(Row("TAXNO_D"))           '課税区分2006/10/1
                .decTAXRATE_D = CDec(Row("TAXRATE_D"))       '消費税率2006/10/1

                gItemData.decKOSU = gItemData.decKOSU + CDec(Row("KOSU"))
                gItemData.decDKEI = gItemData.decDKEI + CDec(Row("DKEI"))
                gItemData.decDKEIS = gItemData.decDKEIS + CDec(Row("DKEIS"))
                gItemData.decDKEIN = gItemData.decDKEIN + CDec(Row("DKEIN"))
                gItemData.decUKEI = gItemData.decUKEI + CDec(Row("UKEI"))
                gItemData.decUKEIS = gItemData.decUKEIS + CDec(Row("UKEIS"))
                gItemData.decUKEIN = gItemData.decUKEIN + CDec(Row("UKEIN"))

                ' SIRTAX picks the bucket: 0 adds to the S pair, 1 to the U pair, 2 to the H pair,
                ' and 9 looks up the department and uses its SIRTAX instead. Other values, or 9
                ' with a failed lookup or a department value outside 0 to 2, add to no bucket
                ' though the row still counts in the overall totals. Example: lines with DKEI 1000
                ' (SIRTAX 0) and 500 (SIRTAX 1) give decSDKEI 1000, decUDKEI 500 and decDKEI 1500.
                Select Case CInt(Row("SIRTAX"))
                    Case 0
                        gItemData.decSDKEI = gItemData.decSDKEI + CDec(Row("DKEI"))
                        gItemData.decSUKEI = gItemData.decSUKEI + CDec(Row("UKEI"))
                    Case 1
                        gItemData.decUDKEI = gItemData.decUDKEI + CDec(Row("DKEI"))
                        gItemData.decUUKEI = gItemData.decUUKEI + CDec(Row("UKEI"))
                    Case 2
                        gItemData.decHDKEI = gItemData.decHDKEI + CDec(Row("DKEI"))
                        gItemData.decHUKEI = gItemData.decHUKEI + CDec(Row("UKEI"))
                    Case 9
                        'その他

                        With gobjBumon
                            Call .sub部門_Clear_All()
                            .mudtBUMON(0).mintKAISYA = gintIni会社
                            .mudtBUMON(0).mintCD = CInt(Row("BUMON"))
                            If .fnc部門_get = True Then
                                Select Case .mudtBUMON(0).mintSIRTAX
                                    Case 0
                                        gItemData.decSDKEI = gItemData.decSDKEI + CDec(Row("DKEI"))
                                        gItemData.decSUKEI = gItemData.decSUKEI + CDec(Row("UKEI"))
                                    Case 1
                                        gItemData.decUDKEI = gItemData.decUDKEI + CDec(Row("DKEI"))
                                        gItemData.decUUKEI = gItemData.decUUKEI + CDec(Row("UKEI"))
                                    Case 2
                                        gItemData.decHDKEI = gItemData.decHDKEI + CDec(Row("DKEI"))
                                        gItemData.decHUKEI = gItemData.decHUKEI + CDec(Row("UKEI"))
                                End Select
                            End If
                        End With

                End Select

            End With

            ' Header counts: mudtM holds intGyo lines, the MB and MD arrays none.
            .mintM_udt_Max = intGyo
            .mintMB_udt_Max = 0
            .mintMD_udt_Max = 0

            Call SubSitzT_data_Set(Row)

        End With

    End Sub

    ''' <summary>
    ''' Copies the running totals from gItemData into the slip header and fixes its remaining
    ''' fields; it runs after every detail line, so the values that end up written are those after
    ''' the slip's last line.
    ''' </summary>
    Private Sub SubSitzT_data_Set(ByVal Row As DataRow)

        With gobjSITZ

            .mudtT.intITAK = 2             '実績-委託=2,150511auto
            .mudtT.intGYO = 1              '行 = 1,150511auto
            .mudtT.lngTANTO = glngIni担当者 '担当者

            .mudtT.decTKOSU = gItemData.decKOSU
            .mudtT.decTDKEI = gItemData.decDKEI
            .mudtT.decTDKEIS = gItemData.decDKEIS
            .mudtT.decTDKEIN = gItemData.decDKEIN
            .mudtT.decTUKEI = gItemData.decUKEI
            .mudtT.decTUKEIS = gItemData.decUKEIS
            .mudtT.decTUKEIN = gItemData.decUKEIN
            .mudtT.decSZEI_TAISYO_D = gItemData.decSDKEI
            .mudtT.decSZEI_TAISYO_U = gItemData.decSUKEI
            .mudtT.decUZEI_TAISYO_D = gItemData.decUDKEI
            .mudtT.decUZEI_TAISYO_U = gItemData.decUUKEI
            .mudtT.decHZEI_TAISYO_D = gItemData.decHDKEI
            .mudtT.decHZEI_TAISYO_U = gItemData.decHUKEI
            .mudtT.decNEBIKI = 0
            .mudtT.decTAXKIN = 0
            .mudtT.decSKEI = 0
            .mudtT.lngTEGATA = 0
            .mudtT.intTEDATE = 0
            .mudtT.decTESURYO = 0
            .mudtT.lngZAN = 0
            .mudtT.strMEMO = "委託売上から仕入"
            .mudtT.intDENPR = 0

            ' Header K totals mirror the D totals, as the detail lines do.
            .mudtT.decTKKEI = gItemData.decDKEI
            .mudtT.decTKKEIS = gItemData.decDKEIS
            .mudtT.decTKKEIN = gItemData.decDKEIN
            .mudtT.decTPKEIN = 0

            .mudtT.decSZEI_TAISYO_K = gItemData.decSDKEI

            ' Tax is filled only when the row's supplier has STAXKUBN 1: the tax-inclusive total
            ' minus the plain one, e.g. DKEIS 1100 and DKEI 1000 give 100. Every line of a slip
            ' has the same supplier, so the choice holds for the whole slip.
            If CInt(Row("STAXKUBN")) = 1 Then
                .mudtT.decTAXKKIN = gItemData.decDKEIS - gItemData.decDKEI
            Else
                .mudtT.decTAXKKIN = 0
            End If

            .mudtT.intEXCODE = 0
            .mudtT.intEXDATE = 0
            .mudtT.decEXRATE = 0
            .mudtT.intNDATE = 0
            .mudtT.intODATE = 0

        End With
    End Sub

    '******************************************************************************
    '  SITZ being Insert
    '******************************************************************************
    Private Function FncSITZ_Write(ByVal intSEQ As Integer, ByVal intMoniterSEQ As Integer) As Boolean

        ' Passes the slip's SEQ and MoniterSEQ to gobjSITZ for the insert; the commit in
        ' Fnc委託仕入データ実行処理 follows only after every slip and the SNAME update succeed.
        FncSITZ_Write = True

        With gobjSITZ
            .mintMoniterSEQ = intMoniterSEQ
            FncSITZ_Write = .FncSITZ_Insert_NonCmmit(intSEQ)
        End With

    End Function

    ''' <summary>
    ''' Clears both work tables, fetches and merges the sales lines, then replaces gdtbMain with a
    ''' copy sorted by strSort. Returns False only when the query fails; zero rows return True with
    ''' an empty table. The progress bar and message are reset at the end in every case.
    ''' </summary>
    Private Function Fnc委託売上データ取得処理() As Boolean
        Fnc委託売上データ取得処理 = True
        ' The first four columns are the grouping keys used for slip numbering; JAN and DKINN only
        ' order the lines within a slip.
        Dim strSort As String = " SIIRE , TENPO , SDATE , KUBN ,  JAN , DKINN "

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 1
            .CntFP.mcntFPintPbar(1) = 0
            Call .CntFP.cntsubFP_Disp(6)
            '/// タイトル・プログレスバー設定（初期処理）
            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                Call gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End With

        gdtbMain.Clear()
        gdtbSiire.Clear()

        If Fnc委託売上仕入_URTZM_Get() = True Then
            With gFrmプリント範囲
                .CntFP.mcntFPintPbar(1) = 1
                Call .CntFP.cntsubFP_Disp(6)

                ' The grouping in subgdtbMain_SEQ_SET and FncSITZ_Write_Main needs rows ordered by
                ' supplier, store, date and type. Rows added through Find and Add are in arrival
                ' order, so the table is rebuilt from a sorted view. Clone copies the schema and
                ' primary key but no rows.
                Dim dv As DataView = gdtbMain.DefaultView
                Dim dt As DataTable = gdtbMain.Clone

                dv.Sort = strSort

                For Each drv As DataRowView In dv
                    dt.ImportRow(drv.Row)
                Next
                gdtbMain.Clear()

                ' From here gdtbMain refers to the new sorted table object; the old one is left
                ' empty.
                gdtbMain = dt
            End With

        Else
            Fnc委託売上データ取得処理 = False
        End If
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.mcntFPintPbar(1) = 0
            Call .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            Call .CntFP.cntsubFP_Disp(5)
        End With

    End Function
    ''' <summary>
    ''' Fetches into a local table and merges it into gdtbMain; an empty result is not an error. The
    ''' overload taking a DataTable builds and runs the query.
    ''' </summary>
    Private Function Fnc委託売上仕入_URTZM_Get() As Boolean


        Fnc委託売上仕入_URTZM_Get = True

        Dim dtbMAIN_URTZ As New DataTable

        '/// ローカル変数の初期化

        dtbMAIN_URTZ.Clear()

        If Fnc委託売上仕入_URTZM_Get(dtbMAIN_URTZ) = True Then
            If dtbMAIN_URTZ.Rows.Count > 0 Then
                Call SubURTZ_To_gdtbMAIN(dtbMAIN_URTZ)
            End If
        Else
            Fnc委託売上仕入_URTZM_Get = False
        End If

    End Function
    ''' <summary>
    ''' Selects sales lines from URTZM for this company with ITAK = 1, KUBN 1 or 2, MKUBN 0 or 1 and
    ''' DELDATE 0, within the store, supplier and date ranges. SIIRE and SYOHN are joined with
    ''' Oracle's (+) outer-join syntax, so a sale without a supplier or product record is still
    ''' returned with the NVL defaults of 0 or a single space. NVL on every column keeps the later
    ''' CInt, CLng and CDec conversions away from DBNull.
    ''' </summary>
    Private Function Fnc委託売上仕入_URTZM_Get(ByRef dtbURTZ As DataTable) As Boolean

        Fnc委託売上仕入_URTZM_Get = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & "  NVL(A.SIIRE   , 0 ) AS SIIRE "
        mstrSQL = mstrSQL & " ,NVL(A.TENPO   , 0 ) AS TENPO "
        mstrSQL = mstrSQL & " ,NVL(A.S_DATE  , 0 ) AS SDATE "
        mstrSQL = mstrSQL & " ,NVL(A.JAN     , 0 ) AS JAN " & vbCrLf

        mstrSQL = mstrSQL & " ,NVL(A.KUBN    , 0 ) AS KUBN "   'A.KUBN 区分 NUMBER(1)

        mstrSQL = mstrSQL & " ,NVL(A.KOSU    , 0 ) AS KOSU "   'A.KOSU 数量 NUMBER(9)
        mstrSQL = mstrSQL & " ,NVL(A.DKIN    , 0 ) AS DKIN " & vbCrLf  'A.DKIN 単価金額 NUMBER(9)

        mstrSQL = mstrSQL & " ,NVL(A.DKINS   , 0 ) AS DKINS "
        mstrSQL = mstrSQL & " ,NVL(A.DKEI    , 0 ) AS DKEI "  'A.DKEI 単価計 NUMBER(10)
        mstrSQL = mstrSQL & " ,NVL(A.DKEIS   , 0 ) AS DKEIS " 'A.DKEIS 単価計(税込) NUMBER(10)

        mstrSQL = mstrSQL & " ,NVL(A.UKIN    , 0 ) AS UKIN " & vbCrLf  'A.UKIN 売上金額 NUMBER(9)

        mstrSQL = mstrSQL & " ,NVL(A.UKINS   , 0 ) AS UKINS "
        mstrSQL = mstrSQL & " ,NVL(A.UKEI    , 0 ) AS UKEI "  'A.UKEI 売上計 NUMBER(10)
        mstrSQL = mstrSQL & " ,NVL(A.UKEIS   , 0 ) AS UKEIS " 'A.UKEIS 売上計(税込) NUMBER(10)

        mstrSQL = mstrSQL & " ,NVL(A.TOKUBAI , 0 ) AS TOKUBAI " & vbCrLf
        mstrSQL = mstrSQL & " ,NVL(A.TAXKUBN , 0 ) AS TAXKUBN " 'A.TAXKUBN 課税区分
        mstrSQL = mstrSQL & " ,NVL(A.TANTO   , 0 ) AS TANTO "    'A.TANTO 担当者 NUMBER(5)
        mstrSQL = mstrSQL & " ,NVL(C.SOUGAKU , 0 ) AS SOUGAKU "
        mstrSQL = mstrSQL & " ,NVL(C.CYOUAI  , 0 ) AS CYOUAI "
        mstrSQL = mstrSQL & " ,NVL(C.TAXKUBN , 0 ) AS STAXKUBN " '消費税表示区分
        mstrSQL = mstrSQL & " ,NVL(D.BUMON   , 0 ) AS BUMON "
        mstrSQL = mstrSQL & " ,NVL(D.MAKER   , 0 ) AS MAKER " & vbCrLf
        mstrSQL = mstrSQL & " ,NVL(D.HINBAN  ,' ') AS HINBAN "
        mstrSQL = mstrSQL & " ,NVL(D.COLOR   ,' ') AS COLOR "
        mstrSQL = mstrSQL & " ,NVL(D.SSIZE   ,' ') AS SSIZE "
        mstrSQL = mstrSQL & " ,NVL(D.COLONO  , 0 ) AS COLONO "
        mstrSQL = mstrSQL & " ,NVL(D.SIZENO  , 0 ) AS SIZENO " & vbCrLf

        mstrSQL = mstrSQL & " ,NVL(D.KISETU  , 0 ) AS KISETU "
        mstrSQL = mstrSQL & " ,NVL(D.URITAX  , 0 ) AS URITAX "
        mstrSQL = mstrSQL & " ,NVL(D.SIRTAX  , 0 ) AS SIRTAX "

        mstrSQL = mstrSQL & " ,NVL(A.TAXNO     ,0 ) AS TAXNO " '消費税区分
        mstrSQL = mstrSQL & " ,NVL(A.TAXRATE   ,0 ) AS TAXRATE " '消費税率
        mstrSQL = mstrSQL & " ,NVL(A.TAXNO_D   ,0 ) AS TAXNO_D " '消費税区分
        mstrSQL = mstrSQL & " ,NVL(A.TAXRATE_D ,0 ) AS TAXRATE_D " '消費税率

        mstrSQL = mstrSQL & " FROM URTZM A , SIIRE C , SYOHN D " & vbCrLf

        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "   AND A.KUBN    IN( 1 , 2 ) "
        mstrSQL = mstrSQL & "   AND A.MKUBN   IN( 0 , 1 ) "
        mstrSQL = mstrSQL & "   AND A.DELDATE = 0 " & vbCrLf

        mstrSQL = mstrSQL & "   AND A.ITAK = 1 "

        mstrSQL = mstrSQL & "   AND A.TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL = mstrSQL & "   AND A.SIIRE  BETWEEN " & gintSiire_S & " AND " & gintSiire_E
        mstrSQL = mstrSQL & "   AND A.S_DATE BETWEEN " & gintDate_S & " AND " & gintDate_E


        ' The company is matched as a constant on the joined tables inside the outer join, so the
        ' sales line is kept even when no supplier or product matches.
        mstrSQL = mstrSQL & "   AND " & gintIni会社 & " = C.KAISYA(+) " 'A.KAISYA 会社 NUMBER(2)
        mstrSQL = mstrSQL & "   AND A.SIIRE      = C.CD(+) " & vbCrLf
        mstrSQL = mstrSQL & "   AND " & gintIni会社 & " = D.KAISYA(+) " 'A.KAISYA 会社 NUMBER(2)
        ' Products are matched by store and item code, so the same item code can carry different
        ' product data in different stores.
        mstrSQL = mstrSQL & "   AND A.TENPO  = D.TENPO(+) "    'A.JAN    = D.CD(+) 得意先外商品追加
        mstrSQL = mstrSQL & "   AND A.JAN    = D.CD(+) " & vbCrLf

        dtbURTZ.Clear()
        ' Only -1 is failure; zero rows leave the result True.
        If FncSQL_DataTable_EXEC(mstrSQL, dtbURTZ) = -1 Then
            Fnc委託売上仕入_URTZM_Get = False
        End If

    End Function

    ''' <summary>
    ''' Merges the fetched lines into gdtbMain by the six-part key. The unit price in the key is
    ''' DKIN when the supplier's SOUGAKU is 0 and DKINS otherwise, and the same choice fills the N
    ''' columns. Type 2 lines are negated before merging. Example: two type-1 lines with KOSU 3 and
    ''' 2 and DKEI 300 and 200 under one key merge into KOSU 5 and DKEI 500; a type-2 line for that
    ''' item stays on its own row because KUBN is in the key.
    ''' </summary>
    Private Sub SubURTZ_To_gdtbMAIN(ByVal dtbURTZ As DataTable)


        Dim objRow As DataRow
        Dim intI As Integer
        Dim keys(5) As Object

        ' Unlocked so the negation below can write back into the fetched rows; the source table is
        ' changed in place.
        dtbURTZ.Columns("KOSU").ReadOnly = False
        dtbURTZ.Columns("DKEI").ReadOnly = False
        dtbURTZ.Columns("DKEIS").ReadOnly = False
        dtbURTZ.Columns("UKEI").ReadOnly = False
        dtbURTZ.Columns("UKEIS").ReadOnly = False

        For intI = 0 To dtbURTZ.Rows.Count - 1
            With dtbURTZ.Rows(intI)

                keys(0) = CInt(.Item("SIIRE"))
                keys(1) = CInt(.Item("TENPO"))
                keys(2) = CInt(.Item("SDATE"))
                keys(3) = CLng(.Item("JAN"))
                keys(4) = CInt(.Item("KUBN"))
                If CInt(.Item("SOUGAKU")) = 0 Then
                    keys(5) = CDec(.Item("DKIN"))
                Else
                    keys(5) = CDec(.Item("DKINS"))
                End If

                ' Find runs before the negation, which does not affect matching because none of
                ' the negated columns is part of the key.
                objRow = gdtbMain.Rows.Find(keys)

                If CInt(.Item("KUBN")) = 2 Then
                    .Item("KOSU") = CDec(.Item("KOSU")) * -1
                    .Item("DKEI") = CDec(.Item("DKEI")) * -1
                    .Item("DKEIS") = CDec(.Item("DKEIS")) * -1
                    .Item("UKEI") = CDec(.Item("UKEI")) * -1
                    .Item("UKEIS") = CDec(.Item("UKEIS")) * -1
                End If

                ' A new key copies every column; the unit prices come from the first line with
                ' that key, and later lines only add quantity and totals.
                If objRow Is Nothing Then
                    objRow = gdtbMain.NewRow
                    objRow.Item("SIIRE") = CInt(.Item("SIIRE"))
                    objRow.Item("TENPO") = CInt(.Item("TENPO"))
                    objRow.Item("SDATE") = CInt(.Item("SDATE"))
                    objRow.Item("JAN") = CLng(.Item("JAN"))
                    objRow.Item("KUBN") = CDec(.Item("KUBN"))
                    objRow.Item("SOUGAKU") = CDec(.Item("SOUGAKU"))
                    If CInt(.Item("SOUGAKU")) = 0 Then
                        objRow.Item("DKINN") = CDec(.Item("DKIN"))
                        objRow.Item("DKEIN") = CDec(.Item("DKEI"))
                        objRow.Item("UKINN") = CDec(.Item("UKIN"))
                        objRow.Item("UKEIN") = CDec(.Item("UKEI"))
                    Else

                        objRow.Item("DKINN") = CDec(.Item("DKINS"))
                        objRow.Item("DKEIN") = CDec(.Item("DKEIS"))
                        objRow.Item("UKINN") = CDec(.Item("UKINS"))
                        objRow.Item("UKEIN") = CDec(.Item("UKEIS"))
                    End If
                    objRow.Item("CYOUAI") = CDec(.Item("CYOUAI"))

                    objRow.Item("KOSU") = CDec(.Item("KOSU"))     '数量
                    objRow.Item("DKIN") = CDec(.Item("DKIN"))
                    objRow.Item("DKINS") = CDec(.Item("DKINS"))
                    objRow.Item("DKEI") = CDec(.Item("DKEI"))
                    objRow.Item("DKEIS") = CDec(.Item("DKEIS"))

                    objRow.Item("UKIN") = CDec(.Item("UKIN"))
                    objRow.Item("UKINS") = CDec(.Item("UKINS"))
                    objRow.Item("UKEI") = CDec(.Item("UKEI"))
                    objRow.Item("UKEIS") = CDec(.Item("UKEIS"))

                    objRow.Item("MAKER") = CInt(.Item("MAKER"))
                    objRow.Item("BUMON") = CInt(.Item("BUMON"))
                    objRow.Item("TOKUBAI") = CInt(.Item("TOKUBAI"))
                    objRow.Item("HINBAN") = CStr(.Item("HINBAN"))
                    objRow.Item("COLOR") = CStr(.Item("COLOR"))
                    objRow.Item("SSIZE") = CStr(.Item("SSIZE"))
                    objRow.Item("COLONO") = CInt(.Item("COLONO"))
                    objRow.Item("SIZENO") = CInt(.Item("SIZENO"))

                    objRow.Item("KISETU") = CInt(.Item("KISETU"))
                    objRow.Item("URITAX") = CInt(.Item("URITAX"))
                    objRow.Item("SIRTAX") = CInt(.Item("SIRTAX"))
                    objRow.Item("STAXKUBN") = CInt(.Item("STAXKUBN"))

                    objRow.Item("TAXNO") = CInt(.Item("TAXNO"))           '課税区分2006/10/1
                    objRow.Item("TAXRATE") = CInt(.Item("TAXRATE"))       '消費税率2006/10/1
                    objRow.Item("TAXNO_D") = CInt(.Item("TAXNO_D"))           '課税区分2006/10/1
                    objRow.Item("TAXRATE_D") = CInt(.Item("TAXRATE_D"))       '消費税率2006/10/1

                    gdtbMain.Rows.Add(objRow)
                Else
                    ' For an existing key the N totals add whichever of the plain or S totals the
                    ' SOUGAKU flag selects, matching how the row was first filled.
                    If CInt(.Item("SOUGAKU")) = 0 Then
                        objRow.Item("DKEIN") = CDec(objRow.Item("DKEIN")) + CDec(.Item("DKEI"))
                        objRow.Item("UKEIN") = CDec(objRow.Item("UKEIN")) + CDec(.Item("UKEI"))
                    Else
                        objRow.Item("DKEIN") = CDec(objRow.Item("DKEIN")) + CDec(.Item("DKEIS"))
                        objRow.Item("UKEIN") = CDec(objRow.Item("UKEIN")) + CDec(.Item("UKEIS"))
                    End If

                    objRow.Item("KOSU") = CDec(objRow.Item("KOSU")) + CDec(.Item("KOSU"))     '数量
                    objRow.Item("DKEI") = CDec(objRow.Item("DKEI")) + CDec(.Item("DKEI"))
                    objRow.Item("DKEIS") = CDec(objRow.Item("DKEIS")) + CDec(.Item("DKEIS"))

                    objRow.Item("UKEI") = CDec(objRow.Item("UKEI")) + CDec(.Item("UKEI"))
                    objRow.Item("UKEIS") = CDec(objRow.Item("UKEIS")) + CDec(.Item("UKEIS"))

                End If
            End With
        Next

    End Sub
End Class
#End Region
