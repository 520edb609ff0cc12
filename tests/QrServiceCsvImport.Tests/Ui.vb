Imports System.Reflection
Imports System.Threading
Imports Oracle.DataAccess.Client

''' <summary>
''' Test helpers: starts the program's main form as the program does (default instance, module
''' state as at process start), runs each test on its own UI thread, and answers the modal
''' dialogs the program opens with the answers the test queued, one each.
''' </summary>
Friend Module Ui
    Friend ReadOnly Answers As New Queue(Of Action(Of Form))
    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Unanswered As New List(Of String)
    Private LastSeen As Form
    Friend ReadOnly AppDir As String = Windows.Forms.Application.StartupPath
    Private ReadOnly IniText As String = File.ReadAllText(Path.Combine(AppDir, "INI", "NNS_MATE.xml"))

    Friend Sub Run(ByVal body As Action)
        Dim err As Exception = Nothing
        Dim t As New Thread(Sub()
                                Dim tm As New Windows.Forms.Timer With {.Interval = 100}
                                AddHandler tm.Tick, AddressOf Answer
                                tm.Start()
                                Try
                                    body()
                                Catch ex As Exception
                                    err = ex
                                Finally
                                    tm.Stop()
                                    For Each f As Form In Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                                        f.Dispose()
                                    Next
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        Answers.Clear() : Messages.Clear() : Unanswered.Clear()
        t.Start()
        If Not t.Join(120000) Then Throw New TimeoutException("UI thread hung")
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
        Assert.Empty(Unanswered)
        Assert.Empty(Answers)
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Form = Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
        ' A dialog is answered once it has stayed open for a whole tick: one that closes itself is not.
        Dim blnSeen As Boolean = f IsNot Nothing AndAlso f Is LastSeen
        LastSeen = f
        If Not blnSeen Then Exit Sub
        LastSeen = Nothing
        Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(f)))
        If Answers.Count = 0 Then
            Unanswered.Add(f.Text & If(text Is Nothing, "", ": " & CStr(text.GetValue(f))))
            f.Close()
        Else
            Answers.Dequeue()(f)
        End If
    End Sub

    ''' <summary>Closes a message box (its OK, or Cancel where it has one).</summary>
    Friend ReadOnly CloseIt As Action(Of Form) = Sub(f) f.Close()

    ''' <summary>Picks the operator with this code in the lookup popup.</summary>
    Friend Function Pick(ByVal lngCD As Long) As Action(Of Form)
        Return Sub(f)
                   Dim popup As frmMASTER_GET.mfrmMASTER_GET = f
                   popup.lvwList.Items.Cast(Of ListViewItem).First(Function(i) CLng(i.Text) = lngCD).Selected = True
                   popup.btnOK.PerformClick()
               End Sub
    End Function

    ''' <summary>Types a number into the password dialog and confirms.</summary>
    Friend Function Password(ByVal strPass As String) As Action(Of Form)
        Return Sub(f)
                   Dim dlg As cls共通.mFrmPassWord = f
                   dlg.txtPassWord.Text = strPass
                   dlg.btnOK.PerformClick()
               End Sub
    End Function

    ''' <summary>Types a file name into an open or save dialog and confirms it.</summary>
    Friend Function FileName(ByVal strFile As String) As Action(Of Form)
        Return Sub(f)
                   Dim box As ComboBox = AllControls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox))
                   box.Text = strFile
                   f.AcceptButton.PerformClick()
               End Sub
    End Function

    Friend Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>
    ''' Starts the program as at process start: fresh module objects, the shipped settings file
    ''' (with these changes), no screen definition file unless the test writes one, and the main
    ''' form shown through its default instance.
    ''' </summary>
    Friend Function Start(Optional ByVal strOperator As String = "00001") As ImportForm
        gobjCommDB = New clsCommDB.mclsCommDB
        mcnnMate = New OracleConnection
        gobjTenpo = New clsTENPO.mclsTENPO
        gobjTanto = New clsTANTO_KC.mclsTANTO_KC
        gobjSystm = New clsSYSTM.mclsSYSTM
        gobjSname = New clsSNAME.mclsSNAME
        gobjBUNRI = New clsBUNRI.mclsBUNRI
        gobjDBNRI = New DbClassificationRepository
        gobjPassWord = New cls共通.mFrmPassWord
        gobjJan = New cls共通.mClsＪＡＮ管理
        gdtbTenpo = New DataTable : gdtbDBNRI = New DataTable : gdtbBUNRI = New DataTable
        gdtbSname = New DataTable : gdtbTanto = New DataTable
        File.WriteAllText(Path.Combine(AppDir, "INI", "NNS_MATE.xml"), IniText.Replace("<Xml担当者>00001<", "<Xml担当者>" & strOperator & "<"))
        Dim form As ImportForm = Global.QrServiceCsvImport.My.MyProject.Forms.ImportForm
        form.Show()
        Windows.Forms.Application.DoEvents()
        Return form
    End Function

    Friend ReadOnly Property DefinitionFile As String
        Get
            Return Path.Combine(AppDir, "INI", "H0518KC_QRサービスCSV取込.xml")
        End Get
    End Property

    ''' <summary>Presses function key n on the panel (n above 12: with Shift held).</summary>
    Friend Sub Press(ByVal form As ImportForm, ByVal intKey As Integer)
        If intKey > 12 Then form.CntFP.cntsubFP_Disp(2)
        form.CntFP.cntFkey_Down_Chk((intKey - 1) Mod 12 + 1)
        If Not form.IsDisposed AndAlso intKey > 12 Then form.CntFP.cntsubFP_Disp(1)
        Windows.Forms.Application.DoEvents()
    End Sub

    Friend Function Enabled(ByVal form As ImportForm) As String
        Return String.Join(" ", Enumerable.Range(1, 24).Where(Function(i) form.CntFP.mcntFPintF_FUNC(i)))
    End Function

    Friend Function Query(ByVal strSql As String) As DataTable
        Dim dt As New DataTable
        Using cnn As New OracleConnection(ConnectionString()), cmd As New OracleCommand(strSql, cnn)
            cnn.Open()
            dt.Load(cmd.ExecuteReader())
        End Using
        Return dt
    End Function

    Friend Sub Exec(ByVal strSql As String)
        Using cnn As New OracleConnection(ConnectionString()), cmd As New OracleCommand(strSql, cnn)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function ConnectionString() As String
        Return Xml.Linq.XDocument.Parse(IniText).Root.Element("Xmlオラクル").Value
    End Function
End Module

''' <summary>Files of the CSV tests, in a folder of their own.</summary>
Friend Module Files
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "qrs-tests")

    ''' <summary>A CSV with the kind line and the header line of the default definition.</summary>
    Friend Function Csv(ByVal strName As String, ParamArray rows() As String) As String
        Directory.CreateDirectory(Folder)
        Dim strFile As String = Path.Combine(Folder, strName)
        File.WriteAllLines(strFile, {"担当者", "サービス,名前,店舗"}.Concat(rows))
        Return strFile
    End Function

    ''' <summary>
    ''' Writes the default screen definition with its CSV folder and file and its archive
    ''' folders pointed at the test folder.
    ''' </summary>
    Friend Sub PointDefinitionAt(ByVal strFile As String)
        Dim sjis As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        If Not File.Exists(DefinitionFile) Then Start().Dispose()
        Dim strXml As String = File.ReadAllText(DefinitionFile, sjis)
        strXml = Text.RegularExpressions.Regex.Replace(strXml, "<Xmlファイルパス>.*</Xmlファイルパス>", "<Xmlファイルパス>" & Folder & "</Xmlファイルパス>")
        strXml = Text.RegularExpressions.Regex.Replace(strXml, "<Xmlファイル名>.*</Xmlファイル名>", "<Xmlファイル名>" & strFile & "</Xmlファイル名>")
        strXml = strXml.Replace("c:\Mate\READ_OK_FILE", Path.Combine(Folder, "ok")).Replace("c:\Mate\READ_NG_FILE", Path.Combine(Folder, "ng"))
        File.WriteAllText(DefinitionFile, strXml, sjis)
        For Each strSub As String In {"ok", "ng"}
            If Directory.Exists(Path.Combine(Folder, strSub)) Then Directory.Delete(Path.Combine(Folder, strSub), True)
            Directory.CreateDirectory(Path.Combine(Folder, strSub))
        Next
    End Sub

    ''' <summary>Empties the two tables the program writes.</summary>
    Friend Sub ClearServices()
        Exec("DELETE FROM QRSERVICE")
        Exec("DELETE FROM SQRSERVICE")
    End Sub
End Module
