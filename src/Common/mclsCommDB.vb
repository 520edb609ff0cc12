Imports System.IO
Imports System.Xml.Serialization
Imports Oracle.DataAccess.Client

Namespace Global.clsCommDB
    ''' <summary>
    ''' 共通クラス: settings file (INI\NNS_MATE.xml), database connection, system date, messages,
    ''' and the CSV file dialogs and writes that every program of the system shares.
    ''' </summary>
    Public Class mclsCommDB
        ''' <summary>
        ''' XmlSerializer reads and writes these public fields as XML elements named after the
        ''' fields. Renaming a field therefore stops its value being read from existing files. Every
        ''' value is kept as text, and callers such as pfc共通開始 parse numbers with Val.
        ''' </summary>
        Public Structure XmlIniData
            Public Xml会社 As String
            Public Xml店舗 As String
            Public Xml名称 As String
            Public Xml端末 As String
            Public Xml端末名称 As String
            Public Xml担当者 As String
            Public Xml複数起動 As String
            Public Xmlオラクル As String
            Public XmlCSV_READ_PATH As String
            Public XmlCSV_READ_PATHLast As String
            Public XmlCSV_READ_Last As String
            Public XmlCSV_WRITE_PATH As String
            Public XmlCSV_WRITE_PATHLast As String
            Public XmlCSV_WRITE_Last As String
            Public XmlEXCEL_PATH As String
            Public XmlPDF_PATH As String
            Public XmlLOG_PATH As String
            Public XmlLOG As String
            Public Xml端末Level As String
            Public Xml担当Level As String
            Public XmlメンテMode As String
            Public Xml実行チェック As String
            Public XmlSuperPassWord As String
            Public XmlPrintNo As String
            Public Xml検索 As String
            Public Xml処理店舗 As String
            Public Xmlプリンター As String
            Public Xml週開始曜日 As String
            Public Xml下代表示 As String
            Public XmlTotalPage As String
            Public XmlSYS_TYPE As String
            Public XmlSYSTEM_DIR As String
        End Structure

        ''' <summary>
        ''' Filled by pfc共通開始 and written back unchanged by psb共通終了. Screens such as the settings
        ''' screen edit it in between.
        ''' </summary>
        Public Xml初期設定 As XmlIniData
        ''' <summary>
        ''' Base folder of the settings file. It must be set before pfc共通開始 or psb共通終了, because
        ''' IniFile builds the path from it.
        ''' </summary>
        Public mstrPATH As String = ""
        Public gintSYS_TYPE As Integer
        Public mstrSYSTEM_DIR As String = ""
        ''' <summary>
        ''' Shared connection opened by pfcDBOpen. The masters and pfcGetSysdate use it.
        ''' </summary>
        Public mcnnMate As New OracleConnection
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String = ""

        Public mstrCSV_Read_Title As String
        Public mstrCSV_Read_Path As String
        Public mstrCSV_Read_File_Name As String
        ''' <summary>
        ''' File-name pattern used both as the dialog filter and for the Like check in
        ''' pfcCSV_READ_Main.
        ''' </summary>
        Public mstrCSV_Raed_Name As String
        Public mintCSV_Read_Status As Integer

        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer

        ''' <summary>
        ''' One serializer per instance, shared by reading and writing so both use the same XML
        ''' layout.
        ''' </summary>
        Private ReadOnly serializer As New XmlSerializer(GetType(XmlIniData))

        Private Function IniFile() As String
            ' The path is the base folder, then INI, then the program's gstrName with .xml
            ' appended.
            Return mstrPATH & "\INI\" & Global.QrServiceCsvImport.gstrName & ".xml"
        End Function

        ''' <summary>設定ファイル読込み。読めないときは False。</summary>
        Public Function pfc共通開始() As Boolean
            Try
                Using sr As New StreamReader(IniFile(), System.Text.Encoding.UTF8)
                    ' Deserialize returns Object, which is converted to the structure. Elements
                    ' missing from the file leave their fields Nothing.
                    Xml初期設定 = serializer.Deserialize(sr)
                End Using
                ' Val reads leading digits only, so text that is not a number gives SYS_TYPE 0.
                gintSYS_TYPE = Val(Xml初期設定.XmlSYS_TYPE)
                mstrSYSTEM_DIR = Xml初期設定.XmlSYSTEM_DIR
                Return True
            Catch ex As Exception
                ' A missing file or malformed XML gives False. The assignment never ran, so
                ' Xml初期設定 keeps its previous contents.
                Return False
            End Try
        End Function

        ''' <summary>設定ファイル書込み。</summary>
        Public Sub psb共通終了()
            ' False means the file is overwritten, not appended. Write errors are not caught here
            ' and reach the caller.
            Using sw As New StreamWriter(IniFile(), False, System.Text.Encoding.UTF8)
                serializer.Serialize(sw, Xml初期設定)
            End Using
        End Sub

        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string comes from the settings. Any failure, including calling
                ' Open on a connection that is already open, returns False.
                mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>データベースの日付 (yyyyMMdd) と時刻 (HHmmss)。</summary>
        Public Function pfcGetSysdate() As Boolean
            ' The date and time come from the database server, not the client, and one query
            ' yields both.
            Using cmd As New OracleCommand("SELECT TO_CHAR(CURRENT_TIMESTAMP, 'YYYYMMDD') AS SYS_DATE, TO_CHAR(CURRENT_TIMESTAMP, 'HH24MISS') AS SYS_TIME FROM DUAL", mcnnMate)
                Using dr As OracleDataReader = cmd.ExecuteReader()
                    If Not dr.Read() Then Return False
                    ' The text converts implicitly to Integer. Eight digits peak at 99991231 and
                    ' HHmmss at 235959, both well within Integer range.
                    mintSYSDATE = dr.GetString(0)
                    mintSYSDATE_Time = dr.GetString(1)
                End Using
            End Using
            Return True
        End Function

        ''' <summary>メッセージ取得: mstrMsg_1 に範囲の最初のメッセージ。</summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' Cleared first, so a failure leaves an empty message.
            mstrMsg_1 = ""
            Try
                ' BETWEEN includes both ends, and ORDER BY makes the first row read the lowest
                ' MSG_NO present. For example, a range of 100 to 105 with only 102 and 104 stored
                ' gives message 102.
                Using cmd As New OracleCommand("SELECT MSG FROM MSGMST WHERE MSG_NO BETWEEN :MSG_FROM AND :MSG_TO ORDER BY MSG_NO", mcnnMate)
                    cmd.Parameters.Add("MSG_FROM", intFrom)
                    cmd.Parameters.Add("MSG_TO", intTo)
                    Using dr As OracleDataReader = cmd.ExecuteReader()
                        ' No message in the range gives False with mstrMsg_1 empty.
                        If Not dr.Read() Then Return False
                        mstrMsg_1 = dr.GetString(0)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' 読込ファイル選択。Status 0:選択 1:取消 2:名前が mstrCSV_Raed_Name に合わない 3:エラー
        ''' </summary>
        Public Sub pfcCSV_READ_Main()
            Try
                Using fd As New OpenFileDialog
                    fd.Title = mstrCSV_Read_Title
                    fd.InitialDirectory = mstrCSV_Read_Path
                    fd.FileName = mstrCSV_Read_File_Name
                    ' The pattern serves as both label and filter. For example, "*.csv" gives
                    ' "CSVファイル(*.csv)|*.csv|すべてのファイル(*.*)|*.*".
                    fd.Filter = "CSVファイル(" & mstrCSV_Raed_Name & ")|" & mstrCSV_Raed_Name & "|すべてのファイル(*.*)|*.*"
                    If fd.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Read_Status = 1
                    ElseIf Not UCase(Path.GetFileName(fd.FileName)) Like UCase(mstrCSV_Raed_Name) Then
                        mintCSV_Read_Status = 2
                    Else
                        ' Kept only on success, so the next dialog opens in the folder just used.
                        mstrCSV_Read_File_Name = fd.FileName
                        mstrCSV_Read_Path = Path.GetDirectoryName(fd.FileName)
                        mintCSV_Read_Status = 0
                    End If
                End Using
            Catch ex As Exception
                ' Any exception, for example from the dialog, gives 3, and the name and path
                ' fields keep their previous values.
                mintCSV_Read_Status = 3
            End Try
        End Sub

        ''' <summary>
        ''' 書出しファイル選択。Status 0:選択 1:取消 2:拡張子が mstrCSV_Write_Filter_Chk でない 3:エラー
        ''' </summary>
        Public Sub pfcCSV_Write_Main()
            Try
                Using fd As New SaveFileDialog
                    fd.Title = mstrCSV_Write_Title
                    fd.InitialDirectory = mstrCSV_Write_Path
                    fd.FileName = mstrCSV_Write_Name
                    ' Must be in the dialog's "text|pattern" form. A malformed string makes the
                    ' Filter setter throw, which ends as status 3.
                    fd.Filter = mstrCSV_Write_Filter
                    If fd.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Write_Status = 1
                    ElseIf UCase(Path.GetExtension(fd.FileName)) <> UCase(mstrCSV_Write_Filter_Chk) Then
                        mintCSV_Write_Status = 2
                    Else
                        ' Saved so the following pfcCSV_Write_Item calls write to this file and
                        ' the next dialog starts in its folder.
                        mstrCSV_Write_File_Name = fd.FileName
                        mstrCSV_Write_Path = Path.GetDirectoryName(fd.FileName)
                        mintCSV_Write_Status = 0
                    End If
                End Using
            Catch ex As Exception
                mintCSV_Write_Status = 3
            End Try
        End Sub

        ''' <summary>mstrCSV_Write_File_Name へ 1 行書込み。blnAppend が False なら新しいファイル。</summary>
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
            Try
                ' Each call opens and closes the file, so the first line of an export is written
                ' with blnAppend False to start a new file and later lines with True.
                ' Encoding.Default is the system's ANSI code page.
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, System.Text.Encoding.Default)
                    sw.WriteLine(strData)
                End Using
                Return True
            Catch ex As Exception
                ' Any I/O error, such as a locked file or a bad path, returns False and the line
                ' is not written.
                Return False
            End Try
        End Function
    End Class
End Namespace
