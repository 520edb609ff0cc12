' Imports a comma-separated file of service ID, type name and numeric code rows into the QRSERVICE
' and SQRSERVICE tables, through a form driven by function keys or, when gblnAutoExecute is set,
' through the same steps with no input. On load the form opens or adopts the database connection
' and copies the start-up settings into globals. When shown, it reads the screen definition XML,
' or writes a default one, which sets the title, header-line flags, column layout and archive
' folders; it then prunes old archives and confirms the operator. A run goes search
' (FncCSV_File_Cheak counts and shape-checks the file), then read (FncCSV_Data_処理 validates each
' row into gudtQRSV and tallies clean and error rows), then execute (clean rows are inserted or
' updated as the two check boxes allow, every line is archived, and the source is deleted when all
' archive writes succeed). Fkey holds the key-enable state rewritten at each step, and gudtQRSV is
' indexed by data-row number from 1.
Imports frmMASTER_GET
Imports System.IO.Path
Imports System.IO
Imports Oracle.DataAccess.Client
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Public Class ImportForm
#Region "変数宣言"
    ''' <summary>
    ''' True only when Load opened the connection itself; FormClosed closes the connection only in
    ''' that case, so a connection already open when the form loaded is left open.
    ''' </summary>
    Private mblnDBOpen As Boolean
    ''' <summary>
    ''' Enable flags for function keys 1 to 24. Steps write the wanted state here, and
    ''' subFkey_Function then pushes all 24 into CntFP, so a change here has no visible effect until
    ''' that call.
    ''' </summary>
    Private Fkey() As Boolean = New Boolean(24) {}
    ''' <summary>
    ''' When True, subTANTO_Get skips the operator lookup entirely. subHome_Key_Down sets it before
    ''' showing the lookup popup, and subTANTO_Get resets it to False on every exit.
    ''' </summary>
    Private mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Result of the last operator check. subTANTO_Get sets it True on entry and only subTANTO_OK
    ''' clears it, so the retry loop in Shown runs until a code is accepted.
    ''' </summary>
    Private mblnERR_On As Boolean
    Private mblnFButton_On As Boolean
    ''' <summary>
    ''' Updated by subTextBox_Leave to whatever control is active after a text box loses focus.
    ''' </summary>
    Dim mconCONTROL As Control = New Control 'ｶｰｿﾙがあるコントロール
    Dim mlbl処理区分 As Label = New Label   '処理区分があるラベル
    Dim mintBumon As Integer                'ログインしてきた部門
    ''' <summary>
    ''' Raw definition record whose members are comma-separated strings, split later by
    ''' subXml_to_項目Data; it is filled either by deserializing the file or by subXML_NoFile.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing
    ''' <summary>
    ''' Appended to either the system folder or the start-up folder by subXml_画面定義_Read, which is
    ''' why it begins with a backslash.
    ''' </summary>
    Public mstr画面定義_File As String = "\INI\H0518KC_QRサービスCSV取込.xml"
    Public mstrXml画面定義_File As String
    ''' <summary>
    ''' Used both to read and to write the definition file, so its Japanese text round-trips; the
    ''' CSV data files are read with Encoding.Default instead.
    ''' </summary>
    Public Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Serialized as a whole by serializer. Most members follow the layout named by the default
    ''' Xml名称 (two leading fields, then Flag, col, Check, Num, Zero, Byte, Null); the report header
    ''' holds up to 30 titles, and the path, file name and printer are plain values.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml種別 As String
        Public Xmlヘダー As String
        Public Xmlサービス As String
        Public Xmlタイプ名称 As String
        Public Xml商品コード As String
        Public Xml帳票ヘッダーA As String
        Public Xmlファイルパス As String
        Public Xmlファイル名 As String
        Public Xml正常ファイル As String
        Public Xmlエラーファイル As String
        Public Xmlプリンター As String
    End Structure
    'XMLデータ書き込み用シリアライザの作成
    'XMLデータ読み込み用のシリアライザの作成
    Public serializer As _
    New System.Xml.Serialization.XmlSerializer(GetType(XmlData))



#End Region
#Region "ステータスバー処理 "
    ''' ***************************************************************
    ''' <summary>
    ''' フォームロード時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub mFrmH0518KC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'バージョン情報設定
        gstrVER = "Ver " & ProductVersion

        'コントロールボックス
        Me.ControlBox = False
        'タイトル表示
        Me.Text = " "
        'リサイズボックス
        Me.SizeGripStyle = SizeGripStyle.Hide
        'フォームの外観
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D

        ' The start-up folder is the fallback base for the definition file and is handed to the
        ' common DB object before it starts.
        gstrAPL_PATH = Application.StartupPath

        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' If the common start fails, End terminates the process at once, so the FormClosed
        ' clean-up does not run.
        If Not gobjCommDB.pfc共通開始 Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If
        ' mcnnMate may already be open elsewhere. An open one is adopted and marked as not owned;
        ' a closed one is replaced by a connection opened through gobjCommDB, which this form then
        ' owns.
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every master helper gets the same connection and common object, so the lookups and the
        ' SQL in this form share one session.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjBUNRI.mcnnMate = gobjCommDB.mcnnMate
        gobjDBNRI.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjBUNRI.mobjcommDB = gobjCommDB
        gobjDBNRI.mobjcommDB = gobjCommDB

        ' Taken once per form session. SubGobjQRSV_New copies this date and time into every
        ' imported row, and the OK archive lines carry them.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' Settings read by gobjCommDB at start-up are copied into globals; the operator, level and
        ' last-used CSV folders are written back in FormClosed.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode

        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗

        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

    End Sub
#End Region
#Region "フォーム表示時処理 "
    ''' ***************************************************************
    ''' <summary>
    ''' フォーム表示時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub FrmH0518KC_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim intI As Integer

        ' Clears the first six enable flags; sub各項目定義変換処理 then sets a flag for each item index it
        ' converts.
        For intI = 0 To 5
            gobjTanto.mbln有効(intI) = False
        Next

        ' The definition must load first: it sets the title, header-line flags, column layout and
        ' the archive folders and names that SetDelFile uses next.
        Call subXml_画面定義_Read()
        ' An unreadable definition has closed the form, and FormClosed has released the globals.
        If IsDisposed Then Exit Sub
        ' Builds today's OK and NG archive file names and deletes archives older than each keep
        ' period.
        Call SetDelFile()


        CntHP.mcntHP_Init()
        CntFP.mcntFP_Init()

        ' Header slots 0 to 8 take the title, program ID, version and label/value pairs; slot 9
        ' later receives the operator name or the not-registered text from the operator check.
        CntHP.mcntHP_NAME(0) = gHeaderTitle
        CntHP.mcntHP_NAME(1) = gstrPGMID
        CntHP.mcntHP_NAME(2) = gstrVER
        CntHP.mcntHP_NAME(3) = "店舗番号:"
        CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
        CntHP.mcntHP_NAME(5) = "端末番号:"
        CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
        CntHP.mcntHP_NAME(7) = "担当者:"
        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
        CntHP.mcntHP_Disp()

        ' Indices 1 to 12 label the plain keys; 13, 17 and 21 repeat the key names F1, F5 and F9
        ' with a trailing space for the operator, settings and definition-change actions.
        CntFP.mcntFPintF_FUNC(0) = True
        CntFP.mcntFPintF_FUNC(1) = True
        CntFP.mcntFPstrL_NAME(1) = "F1"
        CntFP.mcntFPstrB_NAME(1) = "終了"
        CntFP.mcntFPcolBColor(1) = System.Drawing.Color.LightCoral
        CntFP.mcntFPcolFColor(1) = System.Drawing.Color.Black
        CntFP.mcntFPintF_FUNC(3) = True
        CntFP.mcntFPstrL_NAME(3) = "F3"
        CntFP.mcntFPstrB_NAME(3) = "中止"
        CntFP.mcntFPcolBColor(3) = System.Drawing.Color.LightPink
        CntFP.mcntFPcolFColor(3) = System.Drawing.Color.Red

        CntFP.mcntFPintF_FUNC(5) = True
        CntFP.mcntFPstrL_NAME(5) = "F5"
        CntFP.mcntFPstrB_NAME(5) = "ｴﾗｰ表示"
        CntFP.mcntFPcolBColor(5) = gcolBフリー
        CntFP.mcntFPcolFColor(5) = gcolFフリー

        CntFP.mcntFPintF_FUNC(6) = True
        CntFP.mcntFPstrL_NAME(6) = "F6"
        CntFP.mcntFPstrB_NAME(6) = "ｴﾗｰ印字"
        CntFP.mcntFPcolBColor(6) = gcolB新規
        CntFP.mcntFPcolFColor(6) = gcolF新規

        CntFP.mcntFPintF_FUNC(7) = True
        CntFP.mcntFPstrL_NAME(7) = "F7"
        CntFP.mcntFPstrB_NAME(7) = "ｴﾗｰＰＤＦ"
        CntFP.mcntFPcolBColor(7) = gcolB変更
        CntFP.mcntFPcolFColor(7) = gcolF変更
        CntFP.mcntFPintF_FUNC(8) = True
        CntFP.mcntFPstrL_NAME(8) = "F8"
        CntFP.mcntFPstrB_NAME(8) = "ｴﾗｰＣＳＶ"
        CntFP.mcntFPcolBColor(8) = gcolB削除
        CntFP.mcntFPcolFColor(8) = gcolF削除

        CntFP.mcntFPintF_FUNC(9) = True
        CntFP.mcntFPstrL_NAME(9) = "F9"
        CntFP.mcntFPstrB_NAME(9) = "定義確認"
        CntFP.mcntFPcolBColor(9) = gcolB印字
        CntFP.mcntFPcolFColor(9) = gcolF印字

        CntFP.mcntFPintF_FUNC(10) = True
        CntFP.mcntFPstrL_NAME(10) = "F10"
        CntFP.mcntFPstrB_NAME(10) = "読込"
        CntFP.mcntFPcolBColor(10) = Color.LightGray
        CntFP.mcntFPcolFColor(10) = Color.Black

        CntFP.mcntFPintF_FUNC(11) = True
        CntFP.mcntFPstrL_NAME(11) = "F11"
        CntFP.mcntFPstrB_NAME(11) = "検索"
        CntFP.mcntFPcolBColor(11) = Color.LightGray
        CntFP.mcntFPcolFColor(11) = Color.Black

        CntFP.mcntFPintF_FUNC(12) = True
        CntFP.mcntFPstrL_NAME(12) = "F12"
        CntFP.mcntFPstrB_NAME(12) = "実行"
        CntFP.mcntFPcolBColor(12) = Color.WhiteSmoke
        CntFP.mcntFPcolFColor(12) = Color.DarkGreen

        CntFP.mcntFPintF_FUNC(13) = True
        CntFP.mcntFPstrL_NAME(13) = "F1 "
        CntFP.mcntFPstrB_NAME(13) = "担当者"
        CntFP.mcntFPcolBColor(13) = Color.LightGray
        CntFP.mcntFPcolFColor(13) = Color.Black

        CntFP.mcntFPintF_FUNC(21) = True
        CntFP.mcntFPstrL_NAME(21) = "F9 "
        CntFP.mcntFPstrB_NAME(21) = "定義変更"
        CntFP.mcntFPcolBColor(21) = Color.LightPink
        CntFP.mcntFPcolFColor(21) = Color.Red

        CntFP.mcntFPintF_FUNC(17) = True
        CntFP.mcntFPstrL_NAME(17) = "F5 "
        CntFP.mcntFPstrB_NAME(17) = "設定"
        CntFP.mcntFPcolBColor(17) = Color.LightGray
        CntFP.mcntFPcolFColor(17) = Color.Black




        ' Snapshot of the flags just configured, kept in Fkey so later steps can change them and
        ' restore them through subFkey_Function.
        For intI = 1 To 24
            Fkey(intI) = CntFP.mcntFPintF_FUNC(intI)
        Next
        CntFP.cntsubFP_Disp(1)

        '***********************       初期処理     ****************************************
        Call sub画面初期化()

        ' Cleared so that the first subTANTO_Get really checks the code taken from the settings.
        mblnChk_Cancel = False

        ' Repeats until a known operator is checked. Each failed check opens the lookup popup.
        Call subTANTO_Get(False)
        ' Reformats slot 8 from glngIni担当者, which subTANTO_OK updates on success; "####0" shows
        ' code 12 as 12.
        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
        ' Cancelling the popup leaves mblnERR_On True and slot 8 unchanged, so the next pass
        ' checks the same code and opens the popup again; only an accepted pick ends the loop.
        Do While mblnERR_On
            Call subTANTO_Get(False)
        Loop

        CntHP.mcntHP_Disp()

        ' Both boxes start checked, so a default run inserts new keys and updates existing ones.
        chkNEW.Checked = True
        chkUPDATE.Checked = True
        ' Adds the key columns and loads the master tables; Columns.Add throws on a name already
        ' present, so this runs once per form.
        Call SubDataTable_set()

        ' Unattended mode sets the process exit code from AutoExecute (0, or -1 when the file
        ' check fails, or -2 when the read fails) and closes the form without waiting for input.
        If gblnAutoExecute Then
            Environment.ExitCode = AutoExecute()
            Me.Close()
        End If
    End Sub
#End Region
#Region "ステータスバー処理 "
    ''' ***************************************************************
    ''' <summary>
    ''' 機能ボタン使用可否設定サブルーチン
    ''' </summary>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub subFkey_Function()
        Dim intI As Integer

        ' Copies all 24 Fkey entries into the panel and redraws page 1, so Fkey overrides any
        ' enable state set directly on CntFP.
        For intI = 1 To 24
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next intI

        CntFP.cntsubFP_Disp(1)

    End Sub
    ''' ***************************************************************
    ''' <summary>
    ''' テキストボックスリーブイベント処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub subTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Records the control that holds focus after the text box is left.
        mconCONTROL = Me.ActiveControl
    End Sub
    ''' ***************************************************************
    ''' <summary>
    ''' キーダウンイベント処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub FrmH0518KC_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Holding Shift switches the panel to its second page; KeyUp restores page 1 when Shift is
        ' released.
        If e.KeyCode = Keys.ShiftKey Then
            CntFP.cntsubFP_Disp(2)
        ElseIf (e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F24) Then
            ' Keys.F1 to Keys.F24 are consecutive values, so subtracting Keys.F1 - 1 turns them
            ' into 1 to 24: F1 gives 1 and F12 gives 12. That index goes to the panel's key check.
            CntFP.cntFkey_Down_Chk(e.KeyCode - (Keys.F1 - 1))

        ElseIf e.KeyCode = Keys.Home Then
            Exit Sub
        End If

    End Sub
    ''' ***************************************************************
    ''' <summary>
    ''' フォーカス処理
    ''' </summary>
    ''' <param name="intTabIndex"></param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub subForcus実行(ByVal intTabIndex As Integer)

    End Sub
    ''' ***************************************************************
    ''' <summary>
    ''' キーアップイベント処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub FrmH0518KC_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.ShiftKey Then
            CntFP.cntsubFP_Disp(1)
        End If
        e.Handled = True

    End Sub
    Private Sub CntFP_cntFkey_Mouse(ByVal e As Boolean, ByVal intI As Integer) Handles CntFP.cntFkey_Mouse

    End Sub
    ''' ***************************************************************
    ''' <summary>
    ''' Fキー処理 
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
        Dim FrmPrint As mFrmRptPrint
        Dim intRtn As Integer
        Dim FrmH0518KC_設定フォーム As FrmH0518KC_設定
        Dim FrmH0518KC_変更フォーム As FrmH0518KC_変更

        ' Dispatches on the key index from the panel; each C_ constant names one action, and the
        ' current Fkey state decides which keys are enabled.
        Select Case e
            Case C_終了
                Me.Close()
            Case C_中止
                Call sub画面初期化()
            Case C_表示
                FrmPrint = New mFrmRptPrint
                ' gintPrintType is set before each report dialog: 1 for display, 2 for printing
                ' and 3 for PDF after a target file has been chosen.
                gintPrintType = 1
                FrmPrint.ShowDialog()
                FrmPrint = Nothing
            Case C_印字
                FrmPrint = New mFrmRptPrint
                gintPrintType = 2

                With gobjCommDB
                    ' Messages 24 and 25 bracket the print dialog in the panel's message area; the
                    ' panel is refreshed so the first message shows while printing.
                    If .FncGET_MSG(24, 24) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With

                CntFP.cntsubFP_Disp(5)
                CntFP.Refresh()

                FrmPrint.ShowDialog()
                FrmPrint = Nothing

                With gobjCommDB
                    If .FncGET_MSG(25, 25) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With

                CntFP.cntsubFP_Disp(5)

            Case C_ＰＤＦ
                FrmPrint = New mFrmRptPrint
                With gobjCommDB
                    If .FncGET_MSG(28, 28) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With

                CntFP.cntsubFP_Disp(5)
                ' The report form opens for PDF only when the save step returned status 0; any
                ' other status leaves only the message that FncPDFFile_Out displayed.
                intRtn = FncPDFFile_Out()

                If intRtn = 0 Then
                    gintPrintType = 3
                    FrmPrint.ShowDialog()
                    FrmPrint = Nothing

                End If

            Case C_ＣＳＶ
                ' The panel message is cleared after the export, replacing the result message set
                ' inside subＣＳＶ書出処理.
                Call subＣＳＶ書出処理()
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
            Case C_検索
                ' A failed search resets the screen. A good one shows the chosen path and its
                ' data-row count and enables only end, cancel and read, so read must come next.
                If FncCSV検索処理() = False Then
                    Call sub画面初期化()
                Else
                    txtCSV_File.Text = gstrCSV_File_Name
                    lblRead_Co.Text = Format(gintCSV_File_Co, "#,##0")

                    Fkey(C_終了) = True
                    Fkey(C_中止) = True
                    Fkey(C_表示) = False
                    Fkey(C_印字) = False
                    Fkey(C_ＰＤＦ) = False
                    Fkey(C_ＣＳＶ) = False
                    Fkey(C_確認) = False
                    Fkey(C_読込) = True
                    Fkey(C_検索) = False
                    Fkey(C_実行) = False
                    Fkey(C_担当) = False
                    Fkey(C_変更) = False
                    Fkey(C_設定) = False

                    Call subFkey_Function()

                    Call CntFP.cntsubFP_Focus(C_読込)

                End If

            Case C_読込
                ' A read that stops on a short row resets the screen. Otherwise the error outputs
                ' are enabled only when at least one row failed, and execute only when at least
                ' one row is clean; for example, 10 clean rows and 0 errors leave the error keys
                ' off.
                If FncCSV読込処理(gstrCSV_File_Name) = False Then
                    Call sub画面初期化()
                Else
                    'データー入力

                    lblOK_Co.Text = Format(gintOK_Co, "#0")
                    lblNG_Co.Text = Format(gintNG_Co, "#0")

                    Fkey(C_終了) = True
                    Fkey(C_中止) = True
                    If gintNG_Co = 0 Then
                        Fkey(C_表示) = False
                        Fkey(C_印字) = False
                        Fkey(C_ＰＤＦ) = False
                        Fkey(C_ＣＳＶ) = False
                    Else
                        Fkey(C_表示) = True
                        Fkey(C_印字) = True
                        Fkey(C_ＰＤＦ) = True
                        Fkey(C_ＣＳＶ) = True
                    End If
                    Fkey(C_読込) = False
                    Fkey(C_確認) = False
                    Fkey(C_検索) = False
                    If gintOK_Co = 0 Then
                        Fkey(C_実行) = False
                    Else
                        Fkey(C_実行) = True
                    End If
                    Fkey(C_担当) = False
                    Fkey(C_変更) = False
                    Fkey(C_設定) = False

                    Call subFkey_Function()

                    Call CntFP.cntsubFP_Focus(C_実行)
                End If

            Case C_実行
                Call sub実行処理()

            Case C_担当
                ' Set so that no operator check runs until the popup returns a pick.
                mblnChk_Cancel = True
                Call subHome_Key_Down(0)

            Case C_設定
                FrmH0518KC_設定フォーム = New FrmH0518KC_設定
                FrmH0518KC_設定フォーム.ShowDialog()
                FrmH0518KC_設定フォーム = Nothing
                CntFP.cntsubFP_Disp(1)

            Case C_確認
                ' Definition view opens the change form read-only and copies nothing into it.
                FrmH0518KC_変更フォーム = New FrmH0518KC_変更
                FrmH0518KC_変更フォーム.gblnRead_only = True
                FrmH0518KC_変更フォーム.ShowDialog()
                FrmH0518KC_変更フォーム = Nothing
                CntFP.cntsubFP_Disp(1)
            Case C_変更
                FrmH0518KC_変更フォーム = New FrmH0518KC_変更
                ' Copies every definition member into the change form; when that form reports a
                ' save through gblnSetFlag, the screen is reset.
                FrmH0518KC_変更フォーム.mXml画面定義.Xml名称 = mXml画面定義.Xml名称
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlタイトル = mXml画面定義.Xmlタイトル
                FrmH0518KC_変更フォーム.mXml画面定義.Xml種別 = mXml画面定義.Xml種別
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlヘダー = mXml画面定義.Xmlヘダー
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlサービス = mXml画面定義.Xmlサービス
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlタイプ名称 = mXml画面定義.Xmlタイプ名称
                FrmH0518KC_変更フォーム.mXml画面定義.Xml商品コード = mXml画面定義.Xml商品コード
                FrmH0518KC_変更フォーム.mXml画面定義.Xml帳票ヘッダーA = mXml画面定義.Xml帳票ヘッダーA
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlファイルパス = mXml画面定義.Xmlファイルパス
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlファイル名 = mXml画面定義.Xmlファイル名
                FrmH0518KC_変更フォーム.mXml画面定義.Xml正常ファイル = mXml画面定義.Xml正常ファイル
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlエラーファイル = mXml画面定義.Xmlエラーファイル
                FrmH0518KC_変更フォーム.mXml画面定義.Xmlプリンター = mXml画面定義.Xmlプリンター
                FrmH0518KC_変更フォーム.gblnRead_only = False
                FrmH0518KC_変更フォーム.ShowDialog()
                If FrmH0518KC_変更フォーム.gblnSetFlag = True Then
                    Call sub画面初期化()
                End If
                FrmH0518KC_変更フォーム = Nothing
                CntFP.cntsubFP_Disp(1)
        End Select
        e = 0

    End Sub
#End Region
#Region "ポップアップ処理 "
    ''' ***************************************************************
    ''' <summary>
    ''' ポップアップ サブルーチン
    ''' </summary>
    ''' <param name="intTag">コントロール TAG</param>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub subHome_Key_Down(ByVal intTag As Integer)


        Dim intColam As Integer
        Dim frmMasterGet As frmMASTER_GET.mfrmMASTER_GET

        ' The item's column number chooses the master to look up. Item 0's column comes from the
        ' title definition (14 in the default file), and the result switch below treats 14 as the
        ' operator master.
        intColam = gudt項目Data(intTag).intColam
        frmMasterGet = New frmMASTER_GET.mfrmMASTER_GET

        With frmMasterGet
            'ポップアップ画面へ値を引き渡し
            .mobjCmn = gobjCommDB
            .mcnnMate = gobjCommDB.mcnnMate
            .mblnInCond1_Flag = False
            .mstrInCond1_Name = ""
            .mlngInCond1_From = 0
            .mlngInCond1_To = 0

            .mblnInCond2_Flag = False
            .mstrInCond2_Name = ""
            .mlngInCond2_From = 0
            .mlngInCond2_To = 0

            .mintInMaster = intColam
            .mintInKaisya = gintIni会社

            ' Stays True after a cancelled pick; only a pick of master 14 clears it before
            ' rechecking.
            mblnChk_Cancel = True

            'ポップアップ画面呼出し
            If .mblnInCond1_Flag Then
                .Height = 500
                If .mblnInCond2_Flag Then
                    .Height = 525
                End If
            End If

            .ShowDialog()
            If .mblnOutFlag = True Then

                Select Case .mintInMaster
                    Case 14 '担当者
                        ' The pick is written to slot 8 and rechecked with blnCheck True, which
                        ' asks for a password. A pick of 7 is stored as 0007 here, and subTANTO_OK
                        ' then reformats it to 00007.
                        CntHP.mcntHP_NAME(8) = Format(.mlngOutCD, "0000")
                        mblnChk_Cancel = False

                        Call subTANTO_Get(True)

                        Me.SelectNextControl(Me.ActiveControl, True, True, True, True)

                        Call subFkey_Function()
                    Case 25 'ＶＬＰ
                    Case Else

                End Select

            Else
                ' On cancel, only intTag 0 restores the key panel from Fkey.
                If intTag = 0 Then

                    Call subFkey_Function()
                End If

            End If

            frmMasterGet = Nothing
        End With
    End Sub

#End Region
#Region "担当者 "
    ''' ***************************************************************
    ''' <summary>
    ''' 担当者コード チェック処理 
    ''' </summary>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub subTANTO_Get(ByVal blnCheck As Boolean)
        Dim blnTanto As Boolean
        Dim lngTanto As Long

        ' Failure is assumed at the start; only subTANTO_OK clears the flag.
        mblnERR_On = True
        If mblnChk_Cancel = False Then

            ' The slot-8 text converts implicitly to Long, so 00012 becomes 12; text that is not
            ' numeric throws.
            lngTanto = CntHP.mcntHP_NAME(8)
            gobjTanto.mintKAISYA = gintIni会社
            gobjTanto.mlngCD = lngTanto

            blnTanto = gobjTanto.fncTANTO_Check() '１：OK  ０：NG
            If blnTanto = True Then
                ' With blnCheck False the code only has to exist. With True, an operator whose
                ' stored password is non-zero must also enter it.
                If blnCheck = False Then
                    Call subTANTO_OK(lngTanto)
                Else
                    If gobjTanto.mintPassWord = 0 Then
                        Call subTANTO_OK(lngTanto)

                    Else
                        ' The shared password dialog's entered value is compared as a number with
                        ' the operator's stored one.
                        gobjPassWord.ShowDialog()

                        If gobjTanto.mintPassWord = gobjPassWord.mintPassWord Then
                            Call subTANTO_OK(lngTanto)
                        Else
                            ' A wrong password reopens the lookup, and a new pick calls this
                            ' method again through subHome_Key_Down.
                            MsgBox("パスワードが違います。担当者入力できません")
                            mblnERR_On = True
                            Call subHome_Key_Down(0)
                        End If
                    End If
                End If
            Else
                ' An unknown code shows the not-registered text in the name slot and opens the
                ' lookup.
                CntHP.mcntHP_NAME(9) = "担当者未登録"
                mblnERR_On = True
                Call subHome_Key_Down(0)
            End If
        End If

        ' Redraws the header and clears the cancel flag whatever the outcome, so the next call
        ' performs a real check.
        CntHP.mcntHP_Disp()
        mblnChk_Cancel = False

    End Sub
    Private Sub subTANTO_OK(ByVal lngTANTO As Long)

        ' Stores the accepted code five digits wide (12 becomes 00012) and makes it the operator
        ' and level saved on close.
        CntHP.mcntHP_NAME(8) = Format(lngTANTO, "00000")
        CntHP.mcntHP_NAME(9) = gobjTanto.mstrTANTO_Name
        glngIni担当者 = lngTANTO
        gintIni担当Level = gobjTanto.mintLevel

        mblnERR_On = False
    End Sub

#End Region

    ''' ***************************************************************
    ''' <summary>
    ''' フォーム終了時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>終了時処理後解放(必須)</remarks>
    ''' ***************************************************************
    Private Sub mFrmH0518KC_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        '初期設定ファイルへ書込み
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' The read and write last-used folders saved next are the ones the CSV dialogs open next
        ' time when the remember-last setting is 1.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")

        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast = gstrIniCSV_READ_PATHLast

        ' Runs before the globals are cleared below, because it is called on gobjCommDB.
        gobjCommDB.psb共通終了()

        ' Closes the connection only if Load opened it.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        gobjCommDB = Nothing

        gobjTenpo = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSname = Nothing
        gobjBUNRI = Nothing
        gobjDBNRI = Nothing


        gobjPassWord = Nothing
        gobjJan = Nothing

    End Sub
#Region "自動実行"

    ''' ***************************************************************
    ''' <summary>
    ''' 自動実行処理
    ''' </summary>
    ''' <remarks>コマンドラインでの実行時</remarks>
    ''' ***************************************************************
    Private Function AutoExecute() As Integer

        Dim intRtn As Integer = 0

        ' Uses the folder and file name from the definition. A missing or unreadable file makes
        ' the check return False, which gives -1.
        If FncCSV_File_Cheak(gstrCSV_File_Path & "\" & gstrCSV_File_Name) = False Then
            Return -1
        End If
        ' FncCSV_File_Cheak has replaced gstrCSV_File_Name with the full path it checked, so the
        ' box shows that path and the read below opens it.
        txtCSV_File.Text = gstrCSV_File_Name

        ' The read sizes its progress bar from this label and the execute step reads its row count
        ' back from it, so it must be set before both.
        lblRead_Co.Text = Format(gintCSV_File_Co, "#,##0")

        If FncCSV読込処理(gstrCSV_File_Name) = False Then
            Return -2
        End If

        ' Returns 0 once execution has been attempted; the outcome of the execute step shows only
        ' through its message boxes.
        Call sub実行処理()
        Return 0
    End Function
#End Region

    Private Sub subＣＳＶ書出処理()
        Dim intStatus As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With

        CntFP.cntsubFP_Disp(5)

        ' Title and file name drop full-width and half-width spaces from the header title, so a
        ' title such as "A 処理" gives "A処理_", then the program ID and ".csv".
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' A setting of 1 reopens the folder used last; any other value uses the configured default
        ' folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        ' The common write routine returns its dialog result in mintCSV_Write_Status. Only 0
        ' proceeds to writing; 1, 2 and other values only choose message 21, 22 or 20.
        gobjCommDB.pfcCSV_Write_Main()

        intStatus = gobjCommDB.mintCSV_Write_Status

        If intStatus = 0 Then
            If fncCSV_Write_Head() Then
                If fncCSV_Write_Item() Then
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) Then
                            CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With

                    CntFP.cntsubFP_Disp(5)

                    ' Remembered only after both the header and the rows were written; FormClosed
                    ' then saves it to the settings.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

                End If
            End If

        ElseIf intStatus = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            CntFP.cntsubFP_Disp(5)

        ElseIf intStatus = 2 Then

            With gobjCommDB
                If .FncGET_MSG(22, 22) Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            CntFP.cntsubFP_Disp(5)

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            CntFP.cntsubFP_Disp(5)

        End If

    End Sub
    Private Function fncCSV_Write_Head() As Boolean

        Dim strDATA As String

        ' The first line is the title with the program ID in parentheses. It is the only write in
        ' this export that passes False as the second argument; the title and row writes pass
        ' True.
        strDATA = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strDATA) Then


            '項目タイトル
            If fncCSV_Write_Title() = False Then
                Return False
            End If
            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With

            Return False

        End If

    End Function
    Private Function fncCSV_Write_Title() As Boolean


        Dim strTitle(7) As String
        Dim strData As String

        With gudt帳票ヘッダー項目Data(1) ' CSVタイトル
            strTitle(1) = .mstrHeaderNm1
            strTitle(2) = .mstrHeaderNm2
            strTitle(3) = .mstrHeaderNm3
            strTitle(4) = .mstrHeaderNm4
            strTitle(5) = .mstrHeaderNm5
            strTitle(6) = .mstrHeaderNm6
            strTitle(7) = .mstrHeaderNm7

        End With


        strData = ""

        ' Column titles come from header row 0, filled from the report header definition: four
        ' titles, one for each value that fncCSV_Write_Item writes per row, each followed by a
        ' comma.
        With gudt帳票ヘッダー項目Data(0)
            strData &= .mstrHeaderNm1 & ","
            strData &= .mstrHeaderNm2 & ","
            strData &= .mstrHeaderNm3 & ","
            strData &= .mstrHeaderNm4 & ","
        End With

        '項目タイトル

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) Then

            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If

    End Function
    Private Function fncCSV_Write_Item() As Boolean

        fncCSV_Write_Item = True

        Dim intI As Integer
        Dim strData As String

        ' gudtQRSV(0) is never a data row, so the bar runs from 1 to the last index.
        CntFP.mcntFPintPbar(0) = gudtQRSV.Length - 1 '← プログレスバーの最大値
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)

        For intI = 1 To gudtQRSV.Length - 1
            With gudtQRSV(intI)
                strData = ""
                If gudtQRSV(intI).mintERR <> 0 Then
                    strData = strData & Format(intI, "#0") & ","
                    strData = strData & Format(.mlngCD, "#0") & ","
                    strData = strData & .mstrTypeNM & ","
                    strData = strData & .mstrErr & ","
                    If FncCSV_Write(strData) = False Then
                        fncCSV_Write_Item = False
                        Exit Function
                    Else
                        ' The bar advances only on written rows, so it jumps past clean ones.
                        CntFP.mcntFPintPbar(1) = intI
                        CntFP.cntsubFP_Disp(6)
                    End If
                End If
            End With
        Next
    End Function
    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        FncCSV_Write = True

        ' Each row is a separate call to the common write routine; the first failure shows message
        ' 20 and stops the export.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) Then
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If

    End Function

    ''' ***************************************************************
    ''' <summary>
    ''' CSV選定処理
    ''' </summary>
    ''' <returns>0:Error 1:正常</returns>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Function FncCSV検索処理() As Boolean

        FncCSV検索処理 = True

        With gobjCommDB
            .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
            ' Same remember-last rule as the export: 1 opens the last read folder, any other value
            ' the default.
            If gintIniCSV_READ_Last = 1 Then
                .mstrCSV_Read_Path = gstrIniCSV_READ_PATHLast
            Else
                .mstrCSV_Read_Path = gstrIniCSV_READ_PATH
            End If
            .mstrCSV_Read_File_Name = "*.CSV"
            .mstrCSV_Raed_Name = "*.CSV"
            .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
            .pfcCSV_READ_Main()

            ' Status 0 passes the name left in mstrCSV_Read_File_Name to FncCSV_File_Cheak, whose
            ' result becomes the return value. Statuses 1 and 2 show messages 21 and 22, and 3
            ' returns False with no message.
            Select Case .mintCSV_Read_Status
                Case 0
                    FncCSV検索処理 = FncCSV_File_Cheak(.mstrCSV_Read_File_Name)
                Case 1
                    With gobjCommDB
                        If .FncGET_MSG(21, 21) Then
                            CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With

                    CntFP.cntsubFP_Disp(5)

                    Return False
                Case 2
                    With gobjCommDB
                        If .FncGET_MSG(22, 22) Then
                            CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    CntFP.cntsubFP_Disp(5)

                    Return False
                Case 3
                    Return False
            End Select


        End With

    End Function
    ''' ***************************************************************
    ''' <summary>
    ''' CSV読み込みフォームチェック処理
    ''' </summary>
    ''' <returns>0:Error 1:正常</returns>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Function FncCSV_File_Cheak(ByVal strFile As String) As Boolean
        Try

            Dim intCount As Integer = 0
            Dim intLineCount As Integer = 0
            Dim btYesno As Boolean = True
            Dim strData As String
            Dim strDatas() As String
            ' Data files are read in the system default ANSI code page, not the Shift_JIS used for
            ' the definition file.
            Dim sr As StreamReader = New StreamReader(strFile, System.Text.Encoding.Default)

            While sr.Peek() <> -1  'ファイル終端に達したことを検出
                intCount += 1
                strData = sr.ReadLine()       '１行ずつ読み込み
                ' Split ignores quotes, so a quoted value that contains a comma counts as extra
                ' columns.
                strDatas = Split(strData, ",") '１行ずつ区切文字を取得

                If gint1LineFlag > 0 And intCount = 1 And gstr種別 <> "" Then
                    If Trim(strDatas(0)) <> Trim(gstr種別) Then
                        MsgBox("ファイルの種別が違います。")
                        btYesno = False
                        Exit While
                    End If
                End If

                If intCount = 1 Then
                    If gint1LineFlag > 0 Or gint2LineFlag > 0 Then
                    Else
                        ' gintMax_colam is the highest column of any enabled item. With the
                        ' default definition it is 3, so a line "a,b" fails with 2 columns.
                        If strDatas.Length < gintMax_colam Then
                            MsgBox("ファイルフォーマットエラーがありました" & vbCrLf & vbCrLf & "行番号 : " & Format(intCount, "#0") & vbCrLf & "カラムが : " & Format(strDatas.Length, "#0") & " カラムしかありません。")
                            btYesno = False
                            Exit While
                        End If
                    End If
                End If

                If intCount = 2 Then
                    If gint1LineFlag > 0 And gint2LineFlag > 0 Then
                    Else
                        If strDatas.Length < gintMax_colam Then
                            MsgBox("ファイルフォーマットエラーがありました" & vbCrLf & vbCrLf & "行番号 : " & Format(intCount, "#0") & vbCrLf & "カラムが : " & Format(strDatas.Length, "#0") & " カラムしかありません。")
                            btYesno = False
                            Exit While
                        End If
                    End If

                End If

                If intCount > 2 Then
                    If strDatas.Length < gintMax_colam Then
                        MsgBox("ファイルフォーマットエラーがありました" & vbCrLf & vbCrLf & "行番号 : " & Format(intCount, "#0") & vbCrLf & "カラムが : " & Format(strDatas.Length, "#0") & " カラムしかありません。")
                        btYesno = False
                        Exit While
                    End If
                End If

            End While

            ' Reading stops at the first bad line, so a file is accepted or rejected as a whole.
            sr.Close()

            If btYesno = True Then
                ' The full path checked is kept for the read, execute and archive steps.
                gstrCSV_File_Name = strFile

                ' Header lines are removed from the count: with a type line and 11 lines in all,
                ' 10 data rows are reported. A file with no data rows is rejected.
                If gint1LineFlag > 0 Then intCount -= 1
                If gint2LineFlag > 0 Then intCount -= 1
                If intCount < 1 Then
                    MsgBox("有効なデーターがありません。")
                    btYesno = False
                Else
                    gintCSV_File_Co = intCount
                End If
            End If

            Return btYesno

        Catch ex As Exception

            ' Any exception while opening or reading the file, such as a missing file, ends here
            ' with False.
            MsgBox("ファイルの読み込みでエラーが発生しました。")

            Return False
        End Try
    End Function
    ''' ***************************************************************
    ''' <summary>
    ''' CSV読込処理
    ''' </summary>
    ''' <returns>0:Error 1:正常</returns>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Function FncCSV読込処理(ByVal strFile As String) As Boolean
        FncCSV読込処理 = True

        Dim sr As StreamReader = New StreamReader(strFile, System.Text.Encoding.Default)
        Dim strData As String
        Dim intCount As Integer = 0
        Dim intLine As Integer = 0

        gintOK_Co = 0
        gintNG_Co = 0

        ' Index 0 is a placeholder. FncCSV_Data_処理 grows the array so each data row gets the next
        ' index from 1.
        ReDim gudtQRSV(0)

        ' The maximum is converted from the read-count label text set by the search or by
        ' AutoExecute.
        CntFP.mcntFPintPbar(0) = Trim(lblRead_Co.Text) '← プログレスバーの最大値
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)

        ' The reader is closed however the row checks end.
        Try
            While sr.Peek() <> -1  'ファイル終端に達したことを検出

                strData = sr.ReadLine()       '１行ずつ読み込み

                intCount += 1

                ' Header lines are skipped by the same rules FncCSV_File_Cheak applies, so intLine
                ' numbers only data rows and ends at the count shown.
                If intCount = 1 Then
                    If gint1LineFlag > 0 Or gint2LineFlag > 0 Then
                    ElseIf intCount = 1 Then
                        intLine = intLine + 1
                        If FncCSV_Data_処理(strData, intLine) = False Then
                            FncCSV読込処理 = False
                            Exit While
                        End If
                    End If
                End If

                If intCount = 2 Then
                    If gint1LineFlag > 0 And gint2LineFlag > 0 Then
                    Else
                        intLine = intLine + 1
                        If FncCSV_Data_処理(strData, intLine) = False Then
                            FncCSV読込処理 = False
                            Exit While
                        End If
                    End If

                End If

                ' FncCSV_Data_Check_Main always returns True, so only a row with too few columns
                ' returns False here; that ends the read and the caller resets the screen.
                If intCount > 2 Then
                    intLine = intLine + 1
                    If FncCSV_Data_処理(strData, intLine) = False Then
                        FncCSV読込処理 = False
                        Exit While
                    End If

                End If


                ' Counts are redrawn every 100 lines, so they show during long reads without a
                ' redraw per line.
                If intCount Mod 100 = 0 Then
                    lblOK_Co.Text = Format(gintOK_Co, "#,##0")
                    lblNG_Co.Text = Format(gintNG_Co, "#,##0")
                    lblOK_Co.Refresh()
                    lblNG_Co.Refresh()
                End If

                CntFP.mcntFPintPbar(1) = intLine
                CntFP.cntsubFP_Disp(6)

            End While
        Finally
            sr.Close()
        End Try


    End Function
    ''' ***************************************************************
    ''' <summary>
    ''' データチェック処理
    ''' </summary>
    ''' <param name="strData"></param>
    ''' <param name="intLine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Function FncCSV_Data_処理(ByVal strData As String, ByVal intLine As Integer) As Boolean

        FncCSV_Data_処理 = True
        Dim intXml As Integer
        Dim intLC As Integer
        Dim strDatas() As String = Split(strData, ",") '１行ずつ区切文字を取得

        ' ReDim Preserve grows the array by one per row and keeps the earlier rows; the new entry
        ' is reset before any check writes to it.
        ReDim Preserve gudtQRSV(intLine)
        Call SubGobjQRSV_New(intLine)

        '★データチェック
        '
        If strDatas.Length < gintMax_colam Then
            ' A short row is marked with its column count, such as "全体長(2)", and returns False
            ' after being tallied as an error below.
            FncCSV_Data_Set(intLine, 90, "1")  '処理フラグ
            FncCSV_Data_Set(intLine, 91, "全体長(" & strDatas.Length & ")")  '処理フラグ
            FncCSV_Data_処理 = False
        Else
            ' For each column position, every item definition from 2 to 80 with Flag exactly 1 and
            ' col equal to the position plus one checks that value. With the default file, column
            ' 0 goes to item 2, column 1 to item 3 and column 2 to item 5.
            For intLC = 0 To gintMax_colam - 1
                For intXml = 2 To 80
                    If gudt項目Data(intXml).intFlag = 1 Then
                        If gudt項目Data(intXml).intColam = intLC + 1 Then
                            If FncCSV_Data_Check_Main(intLine, intXml, Trim(strDatas(intLC))) = False Then
                                FncCSV_Data_処理 = False
                                Exit For
                            End If
                        End If
                    End If
                Next intXml
                If FncCSV_Data_処理 = False Then
                    Exit For
                End If
            Next intLC
        End If

        Dim intLC2 As Integer
        ' Duplicate check, only for a clean row. The first earlier row not already marked 1 with
        ' the same service ID and type name becomes an error naming the later line, and one count
        ' moves from OK to NG; the current row stays clean. Rows 2 and 5 with the same key leave
        ' row 2 with ",(重複:5)".
        If gudtQRSV(intLine).mintERR = 0 Then
            For intLC2 = 1 To intLine - 1
                If gudtQRSV(intLC2).mintERR <> 1 Then
                    With gudtQRSV(intLine)
                        If gudtQRSV(intLC2).mstrSVID = .mstrSVID And gudtQRSV(intLC2).mstrTypeNM = .mstrTypeNM Then
                            gudtQRSV(intLC2).mintERR = 1
                            With gudtQRSV(intLC2)
                                .mstrErr = .mstrErr & ",(重複:" & Format(intLine, "0") & ")"
                            End With
                            gintOK_Co = gintOK_Co - 1
                            gintNG_Co = gintNG_Co + 1
                            Exit For

                        End If
                    End With
                End If
            Next
        End If
        ' Each row is counted once here; a duplicate found later moves it from OK to NG.
        If gudtQRSV(intLine).mintERR = 0 Then
            gintOK_Co = gintOK_Co + 1
        Else
            gintNG_Co = gintNG_Co + 1
        End If

    End Function
    Private Function FncCSV_Data_Check_Main(ByVal intLine As Integer, ByVal intXml As Integer, ByVal strData As String) As Boolean

        FncCSV_Data_Check_Main = True

        Dim intNull As Integer
        Dim intByte As Integer
        Dim intNumeric As Integer
        Dim intZero As Integer
        Dim strName As String


        ' The item's rules come from its definition: Num 1 means numeric, Zero 1 forbids zero,
        ' Byte is the size limit, and a non-zero Null forbids an empty value.
        With gudt項目Data(intXml)
            strName = Trim(.strName)
            intNumeric = .intNumeric
            intZero = .intZero
            intByte = .intByte
            intNull = .intNull
        End With

        ' An empty value is an error only when the null field is non-zero. Otherwise it becomes "
        ' " or "0", but that value is not passed to FncCSV_Data_Set, so the record keeps what
        ' SubGobjQRSV_New gave it.
        If strData = vbNullString Then

            If intNull = 0 Then
                If intNumeric = 0 Then
                    strData = " "
                Else
                    strData = "0"
                End If
            Else
                FncCSV_Data_Set(intLine, 90, "1")
                FncCSV_Data_Set(intLine, 91, strName & "(Nu)")
            End If
        ElseIf FncNumeric_check(strData, intNumeric) = True Then
            'Numericチェック
            If FncZero_check(strData, intZero, intNumeric) = True Then
                'Zeroチェック
                If FncByte_check(strData, intByte, intNumeric) = True Then
                    'Byteチェック
                    FncCSV_Data_Set(intLine, intXml, strData)
                Else
                    ' With the default service ID rule (numeric, non-zero, 4 digits), 0 gives (Z),
                    ' 12345 gives (B), and 5 is stored and later padded to 05.
                    FncCSV_Data_Set(intLine, 90, "1")
                    FncCSV_Data_Set(intLine, 91, strName & "(B)")
                End If
            Else
                FncCSV_Data_Set(intLine, 90, "1")
                FncCSV_Data_Set(intLine, 91, strName & "(Z)")
            End If
        Else
            ' Each failure marks the row through code 90 and appends the item label with a suffix
            ' through code 91. Checks stop at the first failure, so "abc" reports only (N).
            FncCSV_Data_Set(intLine, 90, "1")
            FncCSV_Data_Set(intLine, 91, strName & "(N)")

            'Error
        End If

    End Function
    Private Function FncNumeric_check(ByVal strData As String, ByVal intNumeric As Integer) As Boolean
        FncNumeric_check = True

        ' Only items flagged numeric are tested. IsNumeric accepts signs and decimals, so "-1.5"
        ' passes.
        If intNumeric = 1 Then
            If IsNumeric(strData) = True Then
            Else
                FncNumeric_check = False
            End If
        End If
    End Function
    Private Function FncZero_check(ByVal strData As String, ByVal intZero As Integer, ByVal intNumeric As Integer) As Boolean
        FncZero_check = True

        If intNumeric = 1 Then
            ' Math.Round rounds halves to even: 0.4 and 0.5 become 0 and fail, while 0.6 and 1.5
            ' pass.
            If intZero = 1 Then
                ' Decimals that IsNumeric accepted are rounded as CLng rounds them, and values
                ' outside the Long range are compared as Double.
                If Math.Round(CDbl(strData)) = 0 Then
                    FncZero_check = False
                End If
            End If
        End If
    End Function
    Private Function FncByte_check(ByVal strData As String, ByVal intByte As Integer, ByVal intnumeric As Integer) As Boolean

        FncByte_check = True
        If intnumeric = 0 Then
            Dim intByteCount As Integer

            ' Text length is counted in Shift_JIS bytes, where full-width characters take 2; with
            ' a limit of 20, ten full-width characters pass and eleven fail.
            intByteCount = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strData) '文字のバイト数を求める

            If intByteCount > intByte Then
                FncByte_check = False
            End If
        Else
            Dim lngMax As Long
            ' Numbers are limited by digit count: a limit of 4 gives 9999, so 9999.4 passes, while
            ' 9999.5 rounds to 10000 and fails.
            lngMax = Math.Pow(10, intByte) - 1

            If Math.Round(CDbl(strData)) > lngMax Then
                FncByte_check = False
            End If

        End If

    End Function

    Private Function FncCSV_Data_Set(ByVal intLine As Integer, ByVal intXml As Integer, ByVal strData As String) As Boolean
        FncCSV_Data_Set = True

        Dim strName As String = ""

        ' Codes 90 and 91 are row flags, not items, so no label is looked up for them.
        If intXml < 90 Then
            strName = Trim(gudt項目Data(intXml).strName)
        End If

        With gudtQRSV(intLine)
            ' Only items 2, 3 and 5 are stored; any other item is validated but leaves the record
            ' unchanged.
            Select Case intXml
                Case 2
                    If Trim(strData) = "" Then
                        .mintERR = 1
                        .mstrErr = .mstrErr & "," & strName & "(NULL)"
                    Else


                        ' Short IDs are left-padded with zeros to two characters, so 5 becomes 05
                        ' and 123 stays 123; the duplicate check and the SQL key both use this
                        ' padded form.
                        .mstrSVID = Trim(strData).PadLeft(2, "0"c)
                    End If
                Case 3
                    .mstrTypeNM = Trim(strData)
                Case 5
                    ' Converted implicitly to Long, so 0012 is stored as 12.
                    .mlngCD = Trim(strData)
                Case 90

                    ' Any call with 90 marks the row as an error, whatever value is passed.
                    .mintERR = 1

                Case 91


                    ' Messages pile up after the leading space set by SubGobjQRSV_New, giving text
                    ' such as " ,名前(B)".
                    .mstrErr = .mstrErr & "," & strData


            End Select
        End With
    End Function
    Private Sub SubGobjQRSV_New(ByVal intLine As Integer)
        With gudtQRSV(intLine)

            .mintKAISYA = 0 '会社
            .mstrSVID = ""
            .mstrTypeNM = ""
            .mlngCD = 0

            .mintERR = 0
            ' All rows of one form session carry the date and time captured in Load.
            .mintSyoriDate = gintSTART_Date
            .mintSyoriTime = gintSTART_Time
            ' Starts with a space, so the error text is never empty and each appended message
            ' begins with a comma.
            .mstrErr = " "

        End With

    End Sub

    Public Sub SetDelFile()

        '読み込みファイルの保持期間
        Dim strType As String = ""
        Dim StrNm As String = ""
        Dim intDelDate As Integer = 0

        ' Items 12 and 13 come from the OK and error file definitions: field 0 is the archive
        ' folder, field 1 the file-name head, and Flag the days to keep. Names end in today's date
        ' as yyyyMMdd.
        gstrOKFile = gudt項目Data(12).strDummy & "\" & gudt項目Data(12).strName & "_" & Format(Now, "yyyyMMdd") & ".csv"
        gstrNGFile = gudt項目Data(13).strDummy & "\" & gudt項目Data(13).strName & "_" & Format(Now, "yyyyMMdd") & ".csv"

        strType = gudt項目Data(12).strDummy
        StrNm = gudt項目Data(12).strName
        ' The cut-off is today minus the keep days, as a yyyyMMdd number. With 30 days, a file
        ' stamped 31 days ago is deleted and one stamped 30 days ago is kept.
        intDelDate = Format(Now.AddDays(gudt項目Data(12).intFlag * -1), "yyyyMMdd")

        Call DelFile(strType, StrNm, intDelDate)

        strType = gudt項目Data(13).strDummy
        StrNm = gudt項目Data(13).strName
        intDelDate = Format(Now.AddDays(gudt項目Data(13).intFlag * -1), "yyyyMMdd")

        Call DelFile(strType, StrNm, intDelDate)


    End Sub

    Public Sub DelFile(ByVal strFolder As String, ByVal strFileHead As String, ByVal intDelDate As Integer)

        Dim strFileName As String
        Dim intFileData As Integer = 0
        ' A folder that does not exist is skipped.
        If System.IO.Directory.Exists(strFolder) Then
            ' yyyyMMdd numbers compare in date order, so a plain integer comparison with the
            ' cut-off is enough.
            For Each strFileName In System.IO.Directory.GetFiles(strFolder, strFileHead & "_*.csv")
                'ファイル名の日付による削除処理
                ' A file whose suffix is not a date, such as a renamed copy, is kept.
                If Integer.TryParse(Replace(Replace(System.IO.Path.GetFileName(strFileName), strFileHead & "_", ""), ".csv", ""), intFileData) AndAlso intFileData < intDelDate Then
                    System.IO.File.Delete(strFileName)
                End If
            Next strFileName
        End If

    End Sub
#Region "XML定義読込み"
#Region "ファイル読込み"
    Private Sub subXml_画面定義_Read()
        Dim sr As StreamReader
        With gobjCommDB
            ' With system type 1 the system folder's copy wins and the start-up folder is the
            ' fallback; otherwise only the start-up folder is used.
            If .gintSYS_TYPE = 1 Then
                mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File
                If File.Exists(mstrXml画面定義_File) = False Then
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
                End If

            Else
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        End With

        If File.Exists(mstrXml画面定義_File) Then
            sr = New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                '逆シリアル化してインスタンスを得る
                mXml画面定義 = serializer.Deserialize(sr)
                sr.Close()
                Call subXml_to_項目Data()
            Catch ex As Exception
                ' A failure while deserializing or converting the fields, such as too few fields
                ' or non-numeric text where a number is expected, shows message 90 and closes the
                ' form.
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                sr.Close()
                Me.Close()

            End Try

        Else
            ' With no file, the defaults are written to the chosen path and then converted the
            ' same way, so the next start reads them from disk.
            subXML_NoFile()

            Call subXml_to_項目Data()
        End If

    End Sub
    Private Sub subXML_NoFile()
        ' Defaults in the nine-field layout. The service line's 0001,001,00000,001,0001,0004,0001
        ' reads as enabled, column 1, Check 0, numeric, non-zero, at most 4 digits, empty not
        ' allowed.
        mXml画面定義.Xml名称 = "Dummy,           担当者ＣＳＶ取込,Flag,col,Check,Num,Zero,Byte,Null,"
        mXml画面定義.Xmlタイトル = "Dummy,     担当者CSV取込 処理,0001,014,00000,000,0000,0000,0000,"
        mXml画面定義.Xml種別 = "Dummy,                     担当者,0001,000,00000,000,0000,0000,0000,"
        mXml画面定義.Xmlヘダー = "Dummy,                     商品,0001,000,00000,000,0000,0000,0000,"
        mXml画面定義.Xmlサービス = "Dummy,                   担当者,0001,001,00000,001,0001,0004,0001,"
        mXml画面定義.Xmlタイプ名称 = "Dummy,                       名前,0001,002,00000,000,0001,0020,0000,"
        mXml画面定義.Xml商品コード = "Dummy,                       店舗,0001,003,00001,001,0000,0004,0000,"
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,ライン,担当者,名称,エラー内容 (Nu)=Null(N)=Numeric(Z)=Zero(B)=Byte(C)=MFCheck,,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xmlファイルパス = "C:\MATE\CSV"
        mXml画面定義.Xmlファイル名 = "test.csv"
        ' Archive definitions put the folder in field 0 and keep files 30 days through Flag 0030.
        mXml画面定義.Xml正常ファイル = "c:\Mate\READ_OK_FILE,OK_担当者File,0030,000,00000,000,0000,0000,0000,"
        mXml画面定義.Xmlエラーファイル = "c:\Mate\READ_NG_FILE,NG_担当者File,0030,000,00000,000,0000,0000,0000,"

        mXml画面定義.Xmlプリンター = ""
        ' Overwrites any file at the path (append False) in Shift_JIS; an exception here
        ' propagates out of subXml_画面定義_Read.
        Dim objStWriter As New System.IO.StreamWriter( _
            mstrXml画面定義_File, False, Shift_JIS)
        'シリアル化し、XMLファイルに保存
        serializer.Serialize(objStWriter, mXml画面定義)
        objStWriter.Close()
    End Sub
#End Region
#Region "XML定義 項目定義へ代入"
    Public Sub subXml_to_項目Data()
        Dim strData() As String

        ' Placeholder for the lookup master number; converting the title definition below replaces
        ' it with the title's col field, 14 in the default file.
        gudt項目Data(0).intColam = 14

        strData = Split(mXml画面定義.Xml名称, ",")
        gstrH0518KCTitle = Trim(strData(1))

        strData = Split(mXml画面定義.Xmlタイトル, ",")
        gHeaderTitle = Trim(strData(1))

        strData = Split(mXml画面定義.Xml種別, ",")
        gint1LineFlag = strData(2)
        gstr種別 = Trim(strData(1))
        strData = Split(mXml画面定義.Xmlヘダー, ",")
        gint2LineFlag = strData(2)
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        ' Reset after item 0 so the title's col does not count as a data column; only the later
        ' conversions can raise it.
        gintMax_colam = 0
        strData = Split(mXml画面定義.Xmlサービス, ",")
        Call sub各項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlタイプ名称, ",")
        Call sub各項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml商品コード, ",")
        Call sub各項目定義変換処理(strData, 5)

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 0)

        gstrPrinterNm = mXml画面定義.Xmlプリンター
        ' AutoExecute builds its input path from these two values.
        gstrCSV_File_Path = mXml画面定義.Xmlファイルパス
        gstrCSV_File_Name = mXml画面定義.Xmlファイル名


        ' The OK and error archive definitions reuse the item layout, and SetDelFile reads them
        ' from items 12 and 13.
        strData = Split(mXml画面定義.Xml正常ファイル, ",")
        Call sub各項目定義変換処理(strData, 12)
        strData = Split(mXml画面定義.Xmlエラーファイル, ",")
        Call sub各項目定義変換処理(strData, 13)


    End Sub
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Needs at least nine fields. Numeric fields convert implicitly (0004 becomes 4), and
        ' non-numeric text throws.
        With gudt項目Data(intI)
            .strDummy = strData(0)
            .strName = strData(1)
            .intFlag = strData(2)
            gobjTanto.mbln有効(intI) = Not .intFlag = 0
            .intColam = strData(3)
            .intCheck = strData(4)
            .intNumeric = strData(5)
            .intZero = strData(6)
            .intByte = strData(7)
            .intNull = strData(8)
            ' Keeps the highest column among enabled items; the file check and the read use it as
            ' the minimum field count per line.
            If .intFlag > 0 AndAlso .intColam > gintMax_colam Then
                gintMax_colam = .intColam
            End If

        End With
    End Sub
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
    End Sub
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Needs at least 31 fields; field 0 is skipped and fields 1 to 30 become the header
        ' titles.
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
#End Region
#End Region
#Region "DataTable Index設定"
    Private Sub SubDataTable_set()
        ' Each call adds a key column and loads that master for the configured company.
        Call SubDataTable_Tenpo()
        Call SubDataTable_DBNRI()
        Call SubDataTable_BUNRI()
        Call SubDataTable_Tanto()
        Call SubDataTable_Sname()
    End Sub
    Private Sub SubDataTable_Tenpo()
        Dim udt店舗(0) As DataColumn
        '-------------------------------------------------------------------------------
        '   店舗マスター
        '-------------------------------------------------------------------------------
        '主キーになるフィールドを設定する
        udt店舗(0) = gdtbTenpo.Columns.Add("CD", GetType(Integer))
        gdtbTenpo.PrimaryKey = udt店舗

        With gobjTenpo
            .mintKAISYA = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbTenpo)
        End With
    End Sub
    Private Sub SubDataTable_DBNRI()
        Dim udtDBNRI(0) As DataColumn

        '主キーになるフィールドを設定する
        udtDBNRI(0) = gdtbDBNRI.Columns.Add("CD", GetType(Integer))
        gdtbDBNRI.PrimaryKey = udtDBNRI

        With gobjDBNRI
            .mintKAISYA = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbDBNRI)
        End With

    End Sub
    Private Sub SubDataTable_BUNRI()
        Dim udtBUNRI(0) As DataColumn

        '主キーになるフィールドを設定する
        udtBUNRI(0) = gdtbBUNRI.Columns.Add("CD", GetType(Integer))
        gdtbBUNRI.PrimaryKey = udtBUNRI

        With gobjBUNRI
            .mintKAISYA = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbBUNRI)
        End With

    End Sub
    Private Sub SubDataTable_Tanto()
        Dim udtTanto(0) As DataColumn

        '-------------------------------------------------------------------------------
        '   担当者マスター
        '-------------------------------------------------------------------------------

        '主キーになるフィールドを設定する
        udtTanto(0) = gdtbTanto.Columns.Add("CD", GetType(Long))
        gdtbTanto.PrimaryKey = udtTanto

        With gobjTanto
            .mintKAISYA = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbTanto)
        End With
    End Sub
    Private Sub SubDataTable_Sname()
        Dim udtSname(1) As DataColumn

        '主キーになるフィールドを設定する
        udtSname(0) = gdtbSname.Columns.Add("Main", GetType(Integer))
        ' Two-part key, so Find must be given both values in this order.
        udtSname(1) = gdtbSname.Columns.Add("Sub", GetType(Integer))
        gdtbSname.PrimaryKey = udtSname

        With gobjSname
            .mintKaisya = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbSname)
        End With
    End Sub
#End Region
#Region "DataTable検索"
    Private Function FncTenpo_Check(ByVal intCD As Integer) As Boolean
        Dim udtKey(0) As Object
        Dim foundRow As DataRow

        FncTenpo_Check = True
        ' Code 0 counts as valid without a lookup.
        If intCD = 0 Then Exit Function

        udtKey(0) = intCD
        foundRow = gdtbTenpo.Rows.Find(udtKey)
        If foundRow Is Nothing Then
            FncTenpo_Check = False
        End If

    End Function
    Private Function FncDBNRI_Check(ByVal intCD As Integer) As Boolean
        Dim udtKey(0) As Object
        Dim foundRow As DataRow

        FncDBNRI_Check = True
        If intCD = 0 Then Exit Function

        udtKey(0) = intCD
        foundRow = gdtbDBNRI.Rows.Find(udtKey)
        If foundRow Is Nothing Then
            FncDBNRI_Check = False
        End If

    End Function
    Private Function FncBUNRI_Check(ByVal intCD As Integer) As Boolean
        Dim udtKey(0) As Object
        Dim foundRow As DataRow

        FncBUNRI_Check = True
        If intCD = 0 Then Exit Function

        udtKey(0) = intCD
        foundRow = gdtbBUNRI.Rows.Find(udtKey)
        If foundRow Is Nothing Then
            FncBUNRI_Check = False
        End If

    End Function
    Private Function FncTanto_Check(ByVal lngCD As Long) As Boolean
        Dim udtKey(0) As Object
        Dim foundRow As DataRow

        FncTanto_Check = True
        If lngCD = 0 Then Exit Function

        udtKey(0) = lngCD
        foundRow = gdtbTanto.Rows.Find(udtKey)
        If foundRow Is Nothing Then
            FncTanto_Check = False
        End If

    End Function
    Private Function FncSName_Check(ByVal intMain As Integer, ByVal intSub As Integer) As Boolean
        Dim udtKey(1) As Object
        Dim foundRow As DataRow

        FncSName_Check = True
        ' Only a zero sub code skips the lookup; the main code is always part of the key.
        If intSub = 0 Then Exit Function

        udtKey(0) = intMain
        udtKey(1) = intSub
        foundRow = gdtbSname.Rows.Find(udtKey)
        If foundRow Is Nothing Then
            FncSName_Check = False
        End If

    End Function
    Private Function FncDate_Check(ByVal intdate As Integer) As Boolean

        FncDate_Check = True

        If intdate <> 0 Then
            ' The yyyyMMdd integer is formatted with slashes and parsed, so an impossible month or
            ' day fails while 0 passes.
            If IsDate(Format(intdate, "0000/00/00")) = True Then
            Else
                FncDate_Check = False
            End If
        End If
    End Function
    Private Sub subTextBox_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim conText As TextBox

        ' sender must be a TextBox; the implicit cast throws for any other control.
        conText = sender
        conText.SelectAll()

    End Sub
#End Region

    Private Function FncPDFFile_Out() As Integer
        Dim intStatus As Integer
        ' Reuses gobjCommDB's CSV write settings for the PDF save dialog; the folder is always the
        ' configured PDF folder, with no remember-last choice.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        gobjCommDB.pfcCSV_Write_Main()

        intStatus = gobjCommDB.mintCSV_Write_Status

        ' Status 0 shows message 29; 1, 2 and other values show 22, 23 and 20. The status is
        ' returned so the caller opens the report only on 0.
        If intStatus = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            CntFP.cntsubFP_Disp(5)
        ElseIf intStatus = 1 Then
            With gobjCommDB
                If .FncGET_MSG(22, 22) Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            CntFP.cntsubFP_Disp(5)
        ElseIf intStatus = 2 Then
            With gobjCommDB
                If .FncGET_MSG(23, 23) Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            CntFP.cntsubFP_Disp(5)

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            CntFP.cntsubFP_Disp(5)

        End If
        Return intStatus
    End Function

#Region "実行処理"
    ''' ***************************************************************
    ''' <summary>
    ''' 実行処理サブルーチン
    ''' </summary>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Sub sub実行処理()
        gblnInsert = chkNEW.Checked
        gblnUpdate = chkUPDATE.Checked

        ' Only after a run that succeeded: it archives every row and then, when every row was
        ' written, deletes the source file.
        If Fnc実行処理_Main() Then
            Call Fnc実行後処理()
        End If

    End Sub
#Region "実行処理 Main"
    ''' ***************************************************************
    ''' <summary>
    ''' 実行処理メイン
    ''' </summary>
    ''' <remarks></remarks>
    ''' ***************************************************************
    Private Function Fnc実行処理_Main() As Boolean

        Dim intCount As Integer
        Dim intMaxCount As Integer
        Dim FncWriteItemMainFlag As Boolean
        Dim Fnc_Main_Flag As Boolean
        Dim intWrite_Co As Integer
        ' The label text set from gintCSV_File_Co is read back as the row count, so it must still
        ' hold that count, and gudtQRSV must have that many entries.
        intMaxCount = lblRead_Co.Text
        FncWriteItemMainFlag = True
        Fnc_Main_Flag = True
        gintWrite_Co = 0
        gintTouroku_Co = 0

        CntFP.mcntFPintPbar(0) = intMaxCount '← プログレスバーの最大値
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)

        ' Error rows are skipped and not counted. The first clean row that fails stops the loop:
        ' later rows are not written, and earlier rows stay committed.
        For intCount = 1 To intMaxCount

            If gudtQRSV(intCount).mintERR = 0 Then

                gintWrite_Co += 1
                FncWriteItemMainFlag = FncWrite_Item_main(intCount)
                If FncWriteItemMainFlag = False Then
                    Fnc_Main_Flag = False
                End If

                If FncWriteItemMainFlag = False Then
                    Exit For
                End If

            End If

            ' Labels are redrawn whenever a counter sits on a multiple of 100, including 0, so
            ' they can redraw on consecutive rows while that counter is not moving.
            If gintWrite_Co Mod 100 = 0 Then
                lblSyori_Co.Text = Format(gintWrite_Co, "#,##0")
                lblSyori_Co.Refresh()
            End If
            If gintTouroku_Co Mod 100 = 0 Then
                lblTouroku_Co.Text = Format(gintTouroku_Co, "#,##0")
                lblTouroku_Co.Refresh()
            End If
            CntFP.mcntFPintPbar(1) = intCount
            CntFP.cntsubFP_Disp(6)

        Next intCount

        ' On success the final counts show during the message, and sub画面初期化 then clears them. The
        ' reset leaves gudtQRSV and gstrCSV_File_Name intact for the after-processing.
        If Fnc_Main_Flag = True Then
            lblSyori_Co.Text = Format(gintWrite_Co, "#,##0")
            lblTouroku_Co.Text = Format(gintTouroku_Co, "#,##0")
            MsgBox("実行処理を終了しました。")
            Call sub画面初期化()
        Else
            MsgBox("実行中にエラーが発生しました。")
        End If
        Return Fnc_Main_Flag

    End Function
    Private Function FncWrite_Item_main(ByVal intLine As Integer) As Boolean

        FncWrite_Item_main = True
        Dim strHensyuu As String = ""
        Dim dt As New DataTable
        Dim blnRtn As Boolean

        ' Looks up the key (company, service ID, type name) in QRSERVICE; callers use only the row
        ' count, not the JAN value.
        strHensyuu = MakeGetQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM)

        blnRtn = SetDBData(strHensyuu, dt)

        ' An existing key is updated only when the update box is checked. A new key is inserted
        ' only when the insert box is checked. Rows that match neither return True and are not
        ' counted as registered. A failed SELECT fails the row, which stops the run.
        If blnRtn = False Then
            FncWrite_Item_main = False
        ElseIf dt.Rows.Count > 0 Then
            If gblnUpdate Then
                FncWrite_Item_main = UpdateQRSERVICE(intLine)
                gintTouroku_Co += 1
            End If
        ElseIf gblnInsert = True Then
            FncWrite_Item_main = InsertQRSERVICE(intLine)
            gintTouroku_Co += 1
        End If


    End Function

    ''' ***************************************************************
    ''' <summary>
    ''' INSERT
    ''' </summary>
    ''' <param name="intLine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InsertQRSERVICE(ByVal intLine As Integer) As Boolean

        InsertQRSERVICE = False
        Dim strHensyuu As String = ""
        Dim dt As DataTable

        '★QRSERVICE
        strHensyuu = MakeInsertQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM, gudtQRSV(intLine).mlngCD)
        ' Each ExecSql is its own transaction, so if a later step fails the QRSERVICE insert stays
        ' committed.
        InsertQRSERVICE = ExecSql(strHensyuu)
        If InsertQRSERVICE = True Then
            dt = New DataTable
            ' Mirrors the code into SQRSERVICE: an existing row is updated with DELFLAG 0,
            ' otherwise a new row is inserted. If this SELECT fails, dt is empty and the return is
            ' already False, so neither write runs.
            strHensyuu = MakeGetSQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM)
            InsertQRSERVICE = SetDBData(strHensyuu, dt)
            If dt.Rows.Count > 0 Then
                strHensyuu = MakeUpdateSQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM, gudtQRSV(intLine).mlngCD, 0)
                InsertQRSERVICE = ExecSql(strHensyuu)
            ElseIf InsertQRSERVICE Then
                strHensyuu = MakeInsertSQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM, gudtQRSV(intLine).mlngCD)
                InsertQRSERVICE = ExecSql(strHensyuu)
            End If
        Else
            Exit Function
        End If

    End Function
    ''' ***************************************************************
    ''' <summary>
    ''' UPDATE
    ''' </summary>
    ''' <param name="intLine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateQRSERVICE(ByVal intLine As Integer) As Boolean

        UpdateQRSERVICE = False
        Dim strHensyuu As String = ""
        Dim dt As DataTable

        '★QRSERVICE
        strHensyuu = MakeUpdateQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM, gudtQRSV(intLine).mlngCD)
        ' Same order as InsertQRSERVICE, except the QRSERVICE row is updated first; the SQRSERVICE
        ' step is identical.
        UpdateQRSERVICE = ExecSql(strHensyuu)
        If UpdateQRSERVICE = True Then
            dt = New DataTable
            strHensyuu = MakeGetSQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM)
            UpdateQRSERVICE = SetDBData(strHensyuu, dt)
            If dt.Rows.Count > 0 Then
                strHensyuu = MakeUpdateSQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM, gudtQRSV(intLine).mlngCD, 0)
                UpdateQRSERVICE = ExecSql(strHensyuu)
            ElseIf UpdateQRSERVICE Then
                strHensyuu = MakeInsertSQRSERVICE(gudtQRSV(intLine).mstrSVID, gudtQRSV(intLine).mstrTypeNM, gudtQRSV(intLine).mlngCD)
                UpdateQRSERVICE = ExecSql(strHensyuu)
            End If
        Else
            Exit Function
        End If

    End Function

#End Region
    Private Function Fnc実行後処理() As Boolean
        Dim fi As System.IO.FileInfo
        Fnc実行後処理 = True

        If Fnc実行後処理_Go() = True Then

            ' gstrCSV_File_Name holds the full path stored by FncCSV_File_Cheak.
            fi = New System.IO.FileInfo(gstrCSV_File_Name)
            fi.Delete()
        Else
            Fnc実行後処理 = False
        End If


    End Function
    Private Function Fnc実行後処理_Go() As Boolean
        Fnc実行後処理_Go = True

        Dim intCount As Integer = 0
        Dim strdata As String
        Dim sr As StreamReader = New StreamReader(gstrCSV_File_Name, System.Text.Encoding.Default)
        CntFP.mcntFPstrMsg = "後処理中です。"
        CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()
        CntFP.cntsubFP_Disp(6)
        CntFP.Refresh()

        If gint1LineFlag > 0 And gint2LineFlag > 0 Then
            intCount = -2
        ElseIf gint1LineFlag > 0 Or gint2LineFlag > 0 Then
            intCount = -1
        End If

        While sr.Peek() <> -1  'ファイル終端に達したことを検出
            strdata = sr.ReadLine()
            intCount += 1
            If intCount > 0 Then
                ' Each line goes to the OK or NG archive by its row's mintERR. Rows left unwritten
                ' because the check boxes excluded them still count as 正常.
                If gudtQRSV(intCount).mintERR = 0 Then
                    gobjCommDB.mstrCSV_Write_File_Name = gstrOKFile
                    ' OK lines are prefixed with the status, row number and the 8-digit start date
                    ' and time, followed by the original line.
                    strdata = "正常," & Format(intCount, "#0") & "," & Format(gudtQRSV(intCount).mintSyoriDate, "00000000") & "," & Format(gudtQRSV(intCount).mintSyoriTime, "00000000") & "," & strdata

                    If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strdata) = False Then Fnc実行後処理_Go = False

                Else
                    gobjCommDB.mstrCSV_Write_File_Name = gstrNGFile

                    If gudtQRSV(intCount).mintERR = 9 Then
                        ' Commas are removed from the error text so it stays in one column: "
                        ' ,名前(B)" becomes " 名前(B)". mintERR 9 gets its own label, although the
                        ' read shown here only sets 0 or 1.
                        strdata = "未処理エラー," & Format(intCount, "#0") & "," & Replace(gudtQRSV(intCount).mstrErr, ",", "") & "," & strdata
                    Else
                        strdata = "処理エラー," & Format(intCount, "#0") & "," & Replace(gudtQRSV(intCount).mstrErr, ",", "") & "," & strdata
                    End If

                    ' A failed write does not stop the loop; it only keeps the source file from
                    ' being deleted.
                    If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strdata) = False Then Fnc実行後処理_Go = False

                End If
                CntFP.mcntFPintPbar(1) = intCount
                CntFP.cntsubFP_Disp(6)
            End If
        End While

        sr.Close()

        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()

    End Function
#End Region
#Region "画面初期化"

    ''' ***************************************************************
    ''' <summary>
    ''' 画面初期処理サブルーチン
    ''' </summary>
    ''' <remarks>画面項目を初期値に戻したりする</remarks>
    ''' ***************************************************************
    Public Sub sub画面初期化()
        Dim intColam As Integer
        Dim intCount As Integer

        lblTiTle.Text = Trim(gstrH0518KCTitle) '名称 

        ' The header-line labels treat only a flag of exactly 1 as present.
        If gint1LineFlag = 1 Then
            If gstr種別 = "" Then
                lbl種別.Text = "種別の行があります。"
            Else
                lbl種別.Text = "種別の行があります。種別は : " & gstr種別 & " です。 "
            End If
        Else
            lbl種別.Text = "種別の行はありません。"
        End If

        If gint2LineFlag = 1 Then
            lblヘッド.Text = "ヘッドの行があります。"
        Else
            lblヘッド.Text = "ヘッドの行はありません。"
        End If

        txtCSV_File.Text = "" '読込ファイル

        '各項目を初期表示状態に
        lblRead_Co.Text = "" '読込件数
        lblOK_Co.Text = "" '正常件数
        lblNG_Co.Text = "" '不正件数
        lblSyori_Co.Text = ""
        lblTouroku_Co.Text = ""

        ' Initial key state: search, definition view, operator, settings and definition change are
        ' on; read, execute and the error outputs stay off until search and read enable them.
        Fkey(C_終了) = True
        Fkey(C_中止) = True
        Fkey(C_表示) = False
        Fkey(C_印字) = False
        Fkey(C_ＰＤＦ) = False
        Fkey(C_ＣＳＶ) = False
        Fkey(C_読込) = False
        Fkey(C_確認) = True
        Fkey(C_検索) = True
        Fkey(C_実行) = False
        Fkey(C_担当) = True
        Fkey(C_設定) = True
        Fkey(C_変更) = True

        Call subFkey_Function()

        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)

        ' A maximum of 0 empties the progress bar until the next step sets a new maximum.
        CntFP.mcntFPintPbar(0) = 0 '← プログレスバーの最大値
        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)

    End Sub

#End Region
#Region "SQL発行"

#Region "SELECT"
    ''' ***************************************************************
    ''' <summary>
    '''  QRSERVICE SELECT
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeGetQRSERVICE(ByVal strSeviceId As String, ByVal strTypeNm As String) As String
        ' Single quotes in text values are doubled so they stay inside the SQL literal; numbers
        ' are inserted as text, and NVL returns 0 where JAN is null.
        MakeGetQRSERVICE = " SELECT "
        MakeGetQRSERVICE &= "  NVL(JAN     , 0  ) AS JAN"
        MakeGetQRSERVICE &= " FROM QRSERVICE "
        MakeGetQRSERVICE &= " WHERE "
        MakeGetQRSERVICE &= "       KAISYA  = " & gintIni会社
        MakeGetQRSERVICE &= "    AND KC_QRSV_ID   = '" & Replace(strSeviceId, "'", "''") & "' "
        MakeGetQRSERVICE &= "    AND KC_QRTY_NM   = '" & Replace(strTypeNm, "'", "''") & "' "
    End Function
#End Region

#Region "QRSERVICE"
    ''' ***************************************************************
    ''' <summary>
    ''' QRSERVICE INSERT
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeInsertQRSERVICE(ByVal strSeviceId As String, ByVal strTypeNm As String, ByVal lngJanCd As Long) As String
        MakeInsertQRSERVICE = ""
        MakeInsertQRSERVICE &= " INSERT  INTO  QRSERVICE  ( "
        '1.システム項目
        MakeInsertQRSERVICE &= "   KAISYA "             '会社コード
        MakeInsertQRSERVICE &= "  ,KC_QRSV_ID "         'サービスID
        MakeInsertQRSERVICE &= "  ,KC_QRTY_NM "         'タイプ名称
        MakeInsertQRSERVICE &= "  ,JAN "         'JANコード
        MakeInsertQRSERVICE &= "  )  VALUES  ( "

        ' Values come from the configured company, the padded service ID, the type name and the
        ' code from column 3.
        MakeInsertQRSERVICE &= "   " & gintIni会社
        MakeInsertQRSERVICE &= "  , '" & Replace(strSeviceId, "'", "''") & "' "
        MakeInsertQRSERVICE &= "  , '" & Replace(strTypeNm, "'", "''") & "' "
        MakeInsertQRSERVICE &= "  , " & lngJanCd
        MakeInsertQRSERVICE &= "  ) "
    End Function
    ''' ***************************************************************
    ''' <summary>
    '''  QRSERVICE UPDATE
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeUpdateQRSERVICE(ByVal strSeviceId As String, ByVal strTypeNm As String, ByVal lngJanCd As Long) As String
        MakeUpdateQRSERVICE = ""
        MakeUpdateQRSERVICE &= " UPDATE QRSERVICE "
        MakeUpdateQRSERVICE &= " SET "
        ' Changes only JAN on the row matching this company, service ID and type name.
        MakeUpdateQRSERVICE &= " JAN = " & lngJanCd
        MakeUpdateQRSERVICE &= " WHERE KAISYA =  " & gintIni会社
        MakeUpdateQRSERVICE &= " AND  KC_QRSV_ID = '" & Replace(strSeviceId, "'", "''") & "' "
        MakeUpdateQRSERVICE &= " AND  KC_QRTY_NM = '" & Replace(strTypeNm, "'", "''") & "' "
    End Function
#End Region
#Region "SQRSERVICE"
    ''' ***************************************************************
    ''' <summary>
    ''' SQRSERVICE SELECT
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeGetSQRSERVICE(ByVal strSeviceId As String, ByVal strTypeNm As String) As String
        MakeGetSQRSERVICE = " SELECT "
        MakeGetSQRSERVICE &= "  NVL(JAN     , 0  ) AS JAN"
        MakeGetSQRSERVICE &= " FROM SQRSERVICE "
        MakeGetSQRSERVICE &= " WHERE "
        MakeGetSQRSERVICE &= "       KAISYA  = " & gintIni会社
        MakeGetSQRSERVICE &= "    AND KC_QRSV_ID   = '" & Replace(strSeviceId, "'", "''") & "' "
        MakeGetSQRSERVICE &= "    AND KC_QRTY_NM   = '" & Replace(strTypeNm, "'", "''") & "' "
    End Function
    ''' ***************************************************************
    ''' <summary>
    ''' SQRSERVICE INSERT
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeInsertSQRSERVICE(ByVal strSeviceId As String, ByVal strTypeNm As String, ByVal lngJanCd As Long) As String
        MakeInsertSQRSERVICE = ""
        MakeInsertSQRSERVICE &= " INSERT  INTO  SQRSERVICE  ( "
        '1.システム項目
        MakeInsertSQRSERVICE &= "   KAISYA "             '会社コード
        MakeInsertSQRSERVICE &= "  ,KC_QRSV_ID "         'サービスID
        MakeInsertSQRSERVICE &= "  ,KC_QRTY_NM "         'タイプ名称
        MakeInsertSQRSERVICE &= "  ,JAN "         'JANコード
        MakeInsertSQRSERVICE &= "  ,DELFLAG "         '削除フラグ
        MakeInsertSQRSERVICE &= " ,PGMID "
        MakeInsertSQRSERVICE &= "  )  VALUES  ( "

        MakeInsertSQRSERVICE &= "   " & gintIni会社
        MakeInsertSQRSERVICE &= "  , '" & Replace(strSeviceId, "'", "''") & "' "
        MakeInsertSQRSERVICE &= "  , '" & Replace(strTypeNm, "'", "''") & "' "
        MakeInsertSQRSERVICE &= "  , " & lngJanCd
        ' New rows start with DELFLAG 0 and record the program ID.
        MakeInsertSQRSERVICE &= "  , 0"
        MakeInsertSQRSERVICE &= "  , '" & gstrPGMID & "' "
        MakeInsertSQRSERVICE &= "  ) "
    End Function
    ''' ***************************************************************
    ''' <summary>
    '''  SQRSERVICE UPDATE
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeUpdateSQRSERVICE(ByVal strSeviceId As String, ByVal strTypeNm As String, ByVal lngJanCd As Long, ByVal intDelFlg As Integer) As String
        MakeUpdateSQRSERVICE = ""
        MakeUpdateSQRSERVICE &= "  UPDATE SQRSERVICE "
        MakeUpdateSQRSERVICE &= "  SET "
        MakeUpdateSQRSERVICE &= "  JAN = " & lngJanCd
        ' Callers here pass 0, so an update also clears any delete flag.
        MakeUpdateSQRSERVICE &= " ,DELFLAG = " & intDelFlg
        MakeUpdateSQRSERVICE &= " ,PGMID = '" & gstrPGMID & "' "
        MakeUpdateSQRSERVICE &= "  WHERE KAISYA =  " & gintIni会社
        MakeUpdateSQRSERVICE &= "  AND  KC_QRSV_ID =  '" & Replace(strSeviceId, "'", "''") & "' "
        MakeUpdateSQRSERVICE &= "  AND  KC_QRTY_NM =  '" & Replace(strTypeNm, "'", "''") & "' "
    End Function
#End Region
#Region "DATA　SELECT ＆　EXECUTE"
    '********************************************************************************
    'メモ：DataTableへデータをセットする
    '********************************************************************************
    Private Function SetDBData(ByVal strSql As String, ByRef dt As DataTable) As Boolean

        SetDBData = True
        drdMate = Nothing

        Try

            ' Shares mcmdMate with ExecSql. Any exception returns False, and dt may then be empty
            ' or partly loaded.
            With mcmdMate
                .CommandText = strSql
                .Connection = gobjCommDB.mcnnMate
            End With
            drdMate = mcmdMate.ExecuteReader()

            dt.Load(drdMate)

        Catch ex As Exception
            SetDBData = False
        End Try

    End Function
    Private Function ExecSql(ByVal strSQL As String) As Boolean

        ExecSql = True
        '新しい明示トランザクション開始
        Dim mtrnMate As OracleTransaction
        ' One transaction per statement: begun before the Try, committed on success, rolled back
        ' on any exception, so a failure undoes only this statement.
        mtrnMate = gobjCommDB.mcnnMate.BeginTransaction()
        Try

            With mcmdMate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
            End With
            mcmdMate.Transaction = mtrnMate
            mcmdMate.ExecuteNonQuery()

            mtrnMate.Commit()


        Catch ex As Exception
            'エラーならロールバック
            mtrnMate.Rollback()

            ExecSql = False
        End Try

    End Function
#End Region
#End Region
End Class
