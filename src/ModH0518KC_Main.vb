' Holds the program-wide shared state as public members of one module, so every form and routine
' in the program reads and writes the same instances without passing them around. It declares
' integer codes for function-key actions, the Oracle connection, command and reader, data-class
' objects and their DataTables, colour and caption sets per processing mode, structures for import
' item definitions, report headers and per-record results, INI-derived settings, and arrays of
' item-name controls. Objects created with New exist as soon as the module is first touched, while
' arrays without a size and members without New stay Nothing until some other code assigns them.
Imports clsCommDB.mclsCommDB
Imports Oracle.DataAccess.Client
Imports clsTENPO.mclsTENPO
Imports clsTANTO_KC.mclsTANTO_KC
Imports clsSYSTM.mclsSYSTM
Imports clsSNAME.mclsSNAME
Imports clsBUNRI.mclsBUNRI
Imports cls共通.mFrmPassWord
Module ModH0518KC_Main
    '**********************************************************************
    '*                     定数エリア
    '**********************************************************************
    Public Const C_終了 As Integer = 1
    ''' <summary>
    ''' Integer action codes; every value in this list differs from the others and they are not in
    ''' ascending order, so a new code must take a number not already used here.
    ''' </summary>
    Public Const C_中止 As Integer = 3
    Public Const C_表示 As Integer = 5
    Public Const C_印字 As Integer = 6
    Public Const C_ＰＤＦ As Integer = 7
    Public Const C_ＣＳＶ As Integer = 8
    Public Const C_確認 As Integer = 9
    Public Const C_読込 As Integer = 10
    Public Const C_検索 As Integer = 11
    Public Const C_実行 As Integer = 12
    Public Const C_担当 As Integer = 13
    Public Const C_変更 As Integer = 21
    Public Const C_設定 As Integer = 17

    '**********************************************************************
    '*                     変数エリア
    '**********************************************************************
    Public gstrName As String = "NNS_MATE" '// パラメーター名を設定してください
    Public gstrVER As String = ""
    Public gstrPGMID As String = "H0518KC"
    '// 共通
    Public gobjCommDB As New clsCommDB.mclsCommDB
    ''' <summary>
    ''' Declared without New, so it is Nothing until a query result is assigned; only the connection
    ''' and command below are created when the module loads.
    ''' </summary>
    Public drdMate As OracleDataReader
    Public mcnnMate As New OracleConnection
    Public mcmdMate As New OracleCommand
    ''' <summary>
    ''' Both dialogs stay Nothing until assigned, so any code using them must create them first.
    ''' </summary>
    Public gobjReadFD As OpenFileDialog
    Public gobjWriteFD As SaveFileDialog
    '// データー用
    Public gobjTenpo As New clsTENPO.mclsTENPO
    ' 追加START--------------------------------------------------------------------------------------------
    Public gobjTanto As New clsTANTO_KC.mclsTANTO_KC
    ' 追加END----------------------------------------------------------------------------------------------
    Public gobjSystm As New clsSYSTM.mclsSYSTM
    Public gobjSname As New clsSNAME.mclsSNAME
    Public gobjBUNRI As New clsBUNRI.mclsBUNRI
    Public gobjDBNRI As New DbClassificationRepository
    Public gobjPassWord As New cls共通.mFrmPassWord
    Public gobjJan As New cls共通.mClsＪＡＮ管理
    Public gobj画面 As New cls画面.mcls画面

    ' フォームキー色設定
    Public gcolFフリー As Color = Color.Black
    Public gcolF新規 As Color = Color.Blue
    ''' <summary>
    ''' The F colours and the B colours further down form pairs with the caption strings, one set
    ''' each for free, new, change, delete and print modes; for example, the change set uses RGB
    ''' 255,130,0 for the key colour, 255,255,190 for the background and the caption "[ 変更処理 ]".
    ''' </summary>
    Public gcolF変更 As Color = Color.FromArgb(&HFF, &H82, 0)
    Public gcolF削除 As Color = Color.FromArgb(&HFF, 0, &H82)
    Public gcolF印字 As Color = Color.FromArgb(0, &H82, &HFF)
    ' フォームの背景色設定
    Public gcolBフリー As Color = Color.FromArgb(&HEB, &HEB, &HEB)
    Public gcolB新規 As Color = Color.LightCyan
    Public gcolB変更 As Color = Color.FromArgb(&HFF, &HFF, &HBE)
    Public gcolB削除 As Color = Color.FromArgb(&HFF, &HBE, &HFF)
    Public gcolB印字 As Color = Color.FromArgb(&HBE, &HFF, &HFF)

    ''' <summary>
    ''' The free-mode caption is empty, unlike the bracketed captions of the other four modes.
    ''' </summary>
    Public gstrフリー処理 As String = ""
    Public gstr新規処理 As String = "[ 新規処理 ]"
    Public gstr変更処理 As String = "[ 変更処理 ]"
    Public gstr削除処理 As String = "[ 削除処理 ]"
    Public gstr印字処理 As String = "[ 出力処理 ]"

    ''' <summary>
    ''' Each table is created empty with no columns, so its schema and rows come from whatever code
    ''' fills it.
    ''' </summary>
    Public gdtbTenpo As New DataTable
    Public gdtbDBNRI As New DataTable
    Public gdtbBUNRI As New DataTable
    Public gdtbSname As New DataTable
    Public gdtbTanto As New DataTable

    '取込データデータの項目
    Public gudt項目Data(100) As 項目Data

    '*********************************************
    '**　ヘッダ用の構造体
    '*********************************************
    Public gHeaderTitle As String
    ''' <summary>
    ''' A bound of 4 in VB gives five elements, indexed 0 to 4; in the same way the item array above
    ''' it, with a bound of 100, has 101 elements.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目
    Public gcntFP As New cntFkeyPanel.cntFkeyPanel
    Public gstrH0518KCTitle As String
    Public gint1LineFlag As Integer
    Public gstr種別 As String
    Public gint2LineFlag As Integer
    Public gintMax_colam As Integer
    Public gstrOKFile As String
    Public gstrNGFile As String
    Public gstrCSV_File_Name As String
    Public gintCSV_File_Co As Integer
    Public gstrCSV_File_Path As String
    Public gblnAutoExecute As Boolean
    Public gintOK_Co As Integer
    Public gintNG_Co As Integer
    Public gintWrite_Co As Integer
    Public gintTouroku_Co As Integer
    Public gblnInsert As Boolean
    Public gblnUpdate As Boolean
    ''' <summary>
    ''' Dynamic array with no size, so it is Nothing until a ReDim allocates it.
    ''' </summary>
    Public gintTenpo() As Integer
    Public gintTenpo_max As Integer
    Public gintPrintType As Integer
    Public gstrPrinterNm As String
    ''' <summary>
    ''' Thirty string fields, each Nothing in a fresh instance of the structure until it is
    ''' assigned.
    ''' </summary>
    Public Structure 帳票ヘッダー項目
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure

    '----------------------------------------------
    '** 項目ヘッダー
    '-----------------------------------------------

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer

    ''' <summary>
    ''' The fields hold one item's name together with integer settings for flag, column, check,
    ''' numeric, zero, byte and null.
    ''' </summary>
    Public Structure 項目Data
        Dim strDummy As String
        Dim strName As String
        Dim intFlag As Integer
        Dim intColam As Integer
        Dim intCheck As Integer
        Dim intNumeric As Integer
        Dim intZero As Integer
        Dim intByte As Integer
        Dim intNull As Integer
    End Structure

    ''' <summary>
    ''' One record's result, holding a company number, an id string, a type name, a Long code, an
    ''' error number and message, and the processing date and time.
    ''' </summary>
    Public Structure Data
        Dim mintKAISYA As Integer
        Dim mstrSVID As String
        Dim mstrTypeNM As String
        Dim mlngCD As Long
        Dim mintERR As Integer
        Dim mstrErr As String
        Dim mintSyoriDate As Integer
        Dim mintSyoriTime As Integer
    End Structure
    ''' <summary>
    ''' Unsized like the store array, so it must be ReDim'd before any element is used.
    ''' </summary>
    Public gudtQRSV() As Data

    ''**********************************************************************
    ''*                     変数エリア
    ''**********************************************************************
    ''// ＩＮＩに定義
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

    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    Public gstrAPL_PATH As String

    Public Gint処理区分 As Integer

    ' 項目名のコントロール
    Public glblM(80) As Label
    ''' <summary>
    ''' Each of the four control arrays has 81 slots, indexed 0 to 80, and every slot holds Nothing
    ''' until a control is stored in it.
    ''' </summary>
    Public gChkT(80) As CheckBox
    Public gtxtC(80) As NnsTextBox.NnsTextBox
    Public gchkM(80) As CheckBox

End Module
