''' <summary>F11 choose, F10 read, F12 execute, F3 cancel, F8 error CSV, command line.</summary>
Public Class ImportTests

    <Fact>
    Public Sub F11_ChoosesAFile_ShowsItsRowCount_AndLeavesOnlyF10()
        Ui.Run(Sub()
                   Dim strFile As String = Csv("choose.csv", "1,良い,1", "2,良い,1")
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(FileName(strFile))
                   Press(form, 11)
                   Assert.EndsWith("choose.csv", form.txtCSV_File.Text)
                   Assert.Equal("2", form.lblRead_Co.Text)
                   ' Enabled lists the enabled function keys. Once a file is chosen, only 1, 3 and
                   ' 10 remain.
                   Assert.Equal("1 3 10", Enabled(form))
               End Sub)
    End Sub

    <Fact>
    Public Sub F11_RefusesAWrongKindAShortRowAndAFileWithoutData()
        Ui.Run(Sub()
                   Dim form As ImportForm = Start()
                   Dim strWrong As String = Csv("kind.csv", "1,良い,1")
                   ' The file is rewritten with a first line of 商品, so its kind check fails.
                   File.WriteAllLines(strWrong, {"商品", "サービス,名前,店舗", "1,良い,1"})
                   For Each strFile As String In {strWrong, Csv("short.csv", "1,良い,1", "2,短い"), Csv("empty.csv")}
                       Answers.Enqueue(FileName(strFile))
                       Answers.Enqueue(CloseIt)
                       Press(form, 11)
                       Assert.Equal("", form.txtCSV_File.Text)
                       ' After each refusal, the file box is cleared and the first key set comes
                       ' back.
                       Assert.Equal("1 3 9 11 13 17 21", Enabled(form))
                   Next
                   Assert.Equal("ファイルの種別が違います。", Messages(0))
                   Assert.Contains("行番号 : 4", Messages(1))
                   Assert.Equal("有効なデーターがありません。", Messages(2))
               End Sub)
    End Sub

    <Fact>
    Public Sub F10_ChecksEachRow_CountsOkAndErrors_AndEnablesTheKeys()
        Ui.Run(Sub()
                   ' Each bad row breaks one rule: ID empty (Nu), not numeric (N), zero (Z), a
                   ' name of eleven double-width characters over its byte limit (名前 B), or a shop
                   ' value too long (店舗 B). The last row repeats ID 1.
                   Dim strFile As String = Csv("read.csv", "1,良い,1", ",空,1", "X,数字,1", "0,ゼロ,1", "5,あいうえおかきくけこさ,1", "6,店舗,12345", "1,良い,2")
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(FileName(strFile))
                   Press(form, 11)
                   Press(form, 10)
                   Assert.Equal("1", form.lblOK_Co.Text)
                   Assert.Equal("6", form.lblNG_Co.Text)
                   ' The duplicate is marked on the first row, "(重複:7)", which points at row 7.
                   ' Row 7 keeps " " (no error) and is the one OK row, which gives 1 OK and 6 NG.
                   Assert.Equal({" ,(重複:7)", " ,担当者(Nu)", " ,担当者(N)", " ,担当者(Z)", " ,名前(B)", " ,店舗(B)", " "},
                                gudtQRSV.Skip(1).Select(Function(d) d.mstrErr).ToArray())
                   ' ID 1 is stored as the two-digit "01".
                   Assert.Equal("01", gudtQRSV(7).mstrSVID)
                   Assert.Equal("1 3 5 6 7 8 12", Enabled(form))
               End Sub)
    End Sub

    <Fact>
    Public Sub F12_InsertsAndUpdatesBothTables_ArchivesTheRows_AndDeletesTheSource()
        Ui.Run(Sub()
                   ClearServices()
                   ' A row with '02' already exists, so the CSV row with ID 2 must update it (JAN
                   ' 5 to 22) while ID 1 is inserted.
                   Exec("INSERT INTO QRSERVICE (KAISYA, KC_QRSV_ID, KC_QRTY_NM, JAN) VALUES (1, '02', '既存', 5)")
                   Dim strFile As String = Csv("run.csv", "1,新規,11", "2,既存,22", "X,誤り,1")
                   PointDefinitionAt(strFile)
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(FileName(strFile))
                   Answers.Enqueue(CloseIt)
                   Press(form, 11)
                   Press(form, 10)
                   Press(form, 12)
                   Assert.Equal("実行処理を終了しました。", Messages.Single())
                   Assert.Equal("1 3 9 11 13 17 21", Enabled(form))
                   Dim qr As DataTable = Query("SELECT KC_QRSV_ID, KC_QRTY_NM, JAN FROM QRSERVICE ORDER BY KC_QRSV_ID")
                   Assert.Equal({"01 新規 11", "02 既存 22"}, qr.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {r(1)} {r(2)}"))
                   Dim sqr As DataTable = Query("SELECT KC_QRSV_ID, JAN, DELFLAG, PGMID FROM SQRSERVICE ORDER BY KC_QRSV_ID")
                   ' Both IDs are also written to SQRSERVICE with DELFLAG 0 and PGMID H0518KC.
                   Assert.Equal({"01 11 0 H0518KC", "02 22 0 H0518KC"}, sqr.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {r(1)} {r(2)} {r(3)}"))
                   Dim strOK() As String = File.ReadAllLines(gstrOKFile)
                   Assert.Equal(2, strOK.Length)
                   ' An OK archive line is 正常, the row number, two 8-digit dates (the first equal
                   ' to gintSTART_Date), then the CSV fields. The archive has 2 lines, one for
                   ' each row taken in.
                   Assert.Matches("^正常,1,\d{8},\d{8},1,新規,11$", strOK(0))
                   Assert.Equal(gintSTART_Date, CInt(strOK(0).Split(","c)(2)))
                   Assert.NotEqual(0, gintSTART_Date)
                   ' Row 3 ("X" as ID) goes only to the NG file, together with its error text.
                   Assert.Equal("処理エラー,3, 担当者(N),X,誤り,1", File.ReadAllLines(gstrNGFile).Single())
                   ' After a run that succeeds, the source CSV is deleted.
                   Assert.False(File.Exists(strFile))
               End Sub)
        File.Delete(DefinitionFile)
    End Sub

    <Fact>
    Public Sub F12_WithTheUpdateBoxCleared_LeavesExistingKeysAlone()
        Ui.Run(Sub()
                   ClearServices()
                   Exec("INSERT INTO QRSERVICE (KAISYA, KC_QRSV_ID, KC_QRTY_NM, JAN) VALUES (1, '02', '既存', 5)")
                   Dim strFile As String = Csv("new-only.csv", "1,新規,11", "2,既存,22")
                   PointDefinitionAt(strFile)
                   ' The OK archive cannot be written, so the source must stay.
                   Directory.Delete(Path.Combine(Folder, "ok"))
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(FileName(strFile))
                   Answers.Enqueue(CloseIt)
                   Press(form, 11)
                   Press(form, 10)
                   ' The update box is cleared, so the existing '02' row keeps JAN 5 and only ID 1
                   ' is added. That makes gintTouroku_Co 1.
                   form.chkUPDATE.Checked = False
                   Press(form, 12)
                   Assert.Equal("5", Query("SELECT JAN FROM QRSERVICE WHERE KC_QRSV_ID = '02'").Rows(0)(0).ToString())
                   Assert.Equal(1, Query("SELECT JAN FROM QRSERVICE WHERE KC_QRSV_ID = '01'").Rows.Count)
                   Assert.Equal(1, Query("SELECT JAN FROM SQRSERVICE").Rows.Count)
                   Assert.Equal(1, gintTouroku_Co)
                   Assert.True(File.Exists(strFile))
               End Sub)
        File.Delete(DefinitionFile)
    End Sub

    <Fact>
    Public Sub F12_ARowTheDatabaseRefuses_StopsTheRun_AndKeepsTheSource()
        Ui.Run(Sub()
                   ClearServices()
                   ' The CHECK constraint makes the database refuse the row named 拒否, which is the
                   ' second of the three.
                   Exec("ALTER TABLE QRSERVICE ADD CONSTRAINT REFUSE_TEST CHECK (KC_QRTY_NM <> '拒否')")
                   Try
                       Dim strFile As String = Csv("refused.csv", "1,通る,1", "2,拒否,1", "3,後,1")
                       PointDefinitionAt(strFile)
                       Dim form As ImportForm = Start()
                       Answers.Enqueue(FileName(strFile))
                       Answers.Enqueue(CloseIt)
                       Press(form, 11)
                       Press(form, 10)
                       Press(form, 12)
                       Assert.Equal("実行中にエラーが発生しました。", Messages.Single())
                       Assert.True(File.Exists(strFile))
                       Assert.False(File.Exists(gstrOKFile))
                       ' Exactly one of the three rows reaches QRSERVICE. The source stays, and no
                       ' OK archive is written.
                       Assert.Equal(1, Query("SELECT * FROM QRSERVICE").Rows.Count)
                   Finally
                       ' The constraint is dropped in Finally, so that later tests can insert
                       ' freely even when an assertion fails.
                       Exec("ALTER TABLE QRSERVICE DROP CONSTRAINT REFUSE_TEST")
                       File.Delete(DefinitionFile)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub F3_Cancel_ReturnsTheScreenToItsFirstState()
        Ui.Run(Sub()
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(FileName(Csv("cancel.csv", "1,良い,1")))
                   Press(form, 11)
                   Press(form, 3)
                   Assert.Equal("", form.txtCSV_File.Text)
                   Assert.Equal("", form.lblRead_Co.Text)
                   Assert.Equal("1 3 9 11 13 17 21", Enabled(form))
               End Sub)
    End Sub

    <Fact>
    Public Sub F8_WritesTheErrorRowsWithTheTitleLines()
        Ui.Run(Sub()
                   Dim strOut As String = Path.Combine(Folder, "errors.csv")
                   File.Delete(strOut)
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(FileName(Csv("f8.csv", "1,良い,1", "X,数字,1")))
                   Answers.Enqueue(FileName(strOut))
                   Press(form, 11)
                   Press(form, 10)
                   Press(form, 8)
                   ' Error CSV layout: the title, a blank line, the column titles with the code
                   ' legend, then one line per error row. Here the error row is data row 2, ID 1,
                   ' 数字, with error 担当者(N).
                   Assert.Equal({"担当者CSV取込処理(H0518KC)", "", "ライン,担当者,名称,エラー内容 (Nu)=Null(N)=Numeric(Z)=Zero(B)=Byte(C)=MFCheck,", "2,1,数字, ,担当者(N),"},
                                File.ReadAllLines(strOut))
               End Sub)
    End Sub

    <Fact>
    Public Sub CommandLine_ImportsTheDefinitionsFile_AndExitsWithItsResult()
        Ui.Run(Sub()
                   ClearServices()
                   Dim strFile As String = Csv("auto.csv", "7,自動,1")
                   PointDefinitionAt("auto.csv")
                   ' With gblnAutoExecute set, Start imports the file the definition names and
                   ' closes the form on its own. The result is left in Environment.ExitCode.
                   gblnAutoExecute = True
                   Try
                       Answers.Enqueue(CloseIt)
                       Dim form As ImportForm = Start()
                       Assert.True(form.IsDisposed)
                       Assert.Equal(0, Environment.ExitCode)
                       Assert.Equal("実行処理を終了しました。", Messages.Single())
                       Assert.Equal(1, Query("SELECT * FROM QRSERVICE WHERE KC_QRSV_ID = '07'").Rows.Count)
                       Assert.False(File.Exists(strFile))

                       Answers.Enqueue(CloseIt)
                       ' The source was deleted by the first run, so this second start ends with
                       ' exit code -1.
                       Start()
                       Assert.Equal(-1, Environment.ExitCode)
                   Finally
                       gblnAutoExecute = False
                       ' Reset, so that the test host does not inherit -1.
                       Environment.ExitCode = 0
                       File.Delete(DefinitionFile)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Start_DeletesArchivesOlderThanTheirRetention()
        Ui.Run(Sub()
                   PointDefinitionAt("none.csv")
                   Dim strOld As String = Path.Combine(Folder, "ok", "OK_担当者File_20000101.csv")
                   Dim strNew As String = Path.Combine(Folder, "ok", "OK_担当者File_" & Format(Now, "yyyyMMdd") & ".csv")
                   File.WriteAllText(strOld, "")
                   ' Dated 2000 like strOld, but the extra _コピー part means it is not deleted by
                   ' the retention pass, while strOld is.
                   Dim strCopy As String = Path.Combine(Folder, "ok", "OK_担当者File_20000101_コピー.csv")
                   File.WriteAllText(strNew, "")
                   File.WriteAllText(strCopy, "")
                   Start()
                   Assert.False(File.Exists(strOld))
                   Assert.True(File.Exists(strCopy))
                   Assert.True(File.Exists(strNew))
                   File.Delete(DefinitionFile)
               End Sub)
    End Sub
End Class
