Imports Oracle.DataAccess.Client
Imports Frmプリント範囲

''' <summary>
''' Globals of H1114YS 委託売上仕入, used unqualified by mFrmH1114YS. Objects are created here;
''' the form sets them to Nothing when it closes.
''' </summary>
Public Module mdlH1114YS

    ''' <summary>
    ''' Passed to psbログ出力ERR by clsSYSTM, so error log lines carry this ID. RuleTests looks for
    ''' ",H1114YS,ERR," in the log.
    ''' </summary>
    Public Const gstrPGMID As String = "H1114YS"

    '-----------------------------------------------------------
    '     共通オブジェクト
    '-----------------------------------------------------------
    Public gobjCommDB As New clsCommDB.mclsCommDB
    ''' <summary>
    ''' Created once when the module loads. The clsSYSTM and clsSNAME code shows that their queries
    ''' run on their own mcnnMate and mobjcommDB fields, not on the module's connection.
    ''' </summary>
    Public gobjSystm As New clsSYSTM
    Public gobjSname As New clsSNAME
    Public gobjBumon As New clsBUMON
    Public gobjSyohn As New clsSYOHN
    Public gobjSSyohn As New clsSSYOHN
    Public gobjKMF As New clsKMF
    Public gobjURTZ As New clsURTZ
    Public gobjSITZ As New clsSITZ
    ''' <summary>
    ''' The forms are created here once for the program's lifetime, rather than on each use.
    ''' </summary>
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm買掛売掛明細 As New Frm買掛売掛明細.Frm買掛売掛明細
    Public gFrmプリント範囲 As New Frmプリント範囲.Frmプリント範囲

    Public mcnnMate As New OracleConnection
    Public mcmdMate As New OracleCommand
    Public mtrnOracle As OracleTransaction
    Public mblnFrmChg_Cancel As Boolean

    '-----------------------------------------------------------
    '     起動情報
    '-----------------------------------------------------------
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gblnAutoRun As Boolean
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gHeaderTitle As String
    Public gstrPrinterNm As String

    '-----------------------------------------------------------
    '     初期設定（共通設定ファイル）
    '-----------------------------------------------------------
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer

    '-----------------------------------------------------------
    '     その他名・システム
    '-----------------------------------------------------------
    Public gintInType As Integer
    ''' <summary>
    ''' Held as an integer in yyyyMMdd form, for example 2026/11/30 is 20261130. RuleTests expects a
    ''' successful run to move it forward and a failed run to leave it unchanged.
    ''' </summary>
    Public gintDate As Integer                  '最終処理日付 yyyyMMdd
    Public gint期首 As Integer
    Public gint締日 As Integer
    ''' <summary>
    ''' RuleTests shows that with 2 here a third line of the same key opens a new slip, and that 0
    ''' gives slips of 100 lines.
    ''' </summary>
    Public gintSIDENGYO As Integer              '伝票行数

    '-----------------------------------------------------------
    '     処理範囲
    '-----------------------------------------------------------
    Public gintTenpo_S As Integer
    ''' <summary>
    ''' RuleTests shows that when the store To box is hidden, a run covers only the From store.
    ''' </summary>
    Public gintTenpo_E As Integer
    Public gintDate_S As Integer
    Public gintDate_E As Integer
    Public gintSiire_S As Integer
    Public gintSiire_E As Integer

    '-----------------------------------------------------------
    '     ファンクションキー色（F5〜F8）
    '-----------------------------------------------------------
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Wheat
    Public gcolFＣＳＶ As Color = Color.Black

    '-----------------------------------------------------------
    '     画面定義
    '-----------------------------------------------------------
    Public gudt項目Data(27) As udt項目Data
    Public gudtCommandData(5) As udtCommandData
    Public gudtチェックボックス項目Data(2) As udtBox項目Data
    Public gudtラジオボックス項目Data(3) As udtBox項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data

    '-----------------------------------------------------------
    '     委託売上（作業）
    '-----------------------------------------------------------
    Public gdtbMain As New DataTable
    Public gdtbSiire As New DataTable
    ''' <summary>
    ''' One set of running totals, shared by whatever code is building the current slip.
    ''' </summary>
    Public gItemData As udtItemData

    ''' <summary>Running totals of one slip.</summary>
    Public Structure udtItemData
        Public decKOSU As Decimal
        Public decDKEI As Decimal
        Public decDKEIS As Decimal
        Public decDKEIN As Decimal
        Public decUKEI As Decimal
        Public decUKEIS As Decimal
        Public decUKEIN As Decimal
        ''' <summary>
        ''' RuleTests company 44 shows these per-class sums. Of a slip's DKEI 500, class 0 gets 100,
        ''' class 1 gets 200 and class 2 gets 100.
        ''' </summary>
        Public decSDKEI As Decimal              '課税区分0
        Public decSUKEI As Decimal
        Public decUDKEI As Decimal              '課税区分1
        Public decUUKEI As Decimal
        Public decHDKEI As Decimal              '課税区分2
        Public decHUKEI As Decimal
    End Structure

    ''' <summary>
    ''' Thirty header names per row. gudt帳票ヘッダー項目Data declares five such rows.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure

End Module
