Imports System.Text.RegularExpressions

''' <summary>The error report shown (F5), printed (F6) and exported as PDF (F7).</summary>
Public Class ReportTests
    Private Const ErrorRow As String = "^2 +1 +数字 +,担当者\(N\)$"

    ''' <summary>Starts, chooses and reads a CSV whose second row is an error.</summary>
    Private Shared Function ReadWithErrors() As ImportForm
        Dim form As ImportForm = Start()
        Answers.Enqueue(FileName(Csv("report.csv", "1,良い,1", "X,数字,1", "3,長い名前ですあいうえおかき,1")))
        Press(form, 11)
        Press(form, 10)
        Return form
    End Function

    <Fact>
    Public Sub F5_ShowsTheTitleTheColumnTitlesAndEachErrorRow()
        Ui.Run(Sub()
                   Dim form As ImportForm = ReadWithErrors()
                   Dim strShown() As String = Nothing
                   Answers.Enqueue(Sub(f)
                                       ' The report is read from its only TextBox, then closed so
                                       ' that Press(form, 5) can return.
                                       strShown = AllControls(f).OfType(Of TextBox).Single().Lines
                                       f.Close()
                                   End Sub)
                   Press(form, 5)
                   ' The first data row has no error, so the first error row is at index 2, right
                   ' under the title and the column titles.
                   Assert.Equal("担当者CSV取込 処理", strShown(0))
                   Assert.Matches("^ライン +担当者 +名称 +エラー内容", strShown(1))
                   Assert.Matches(ErrorRow, strShown(2))
                   Assert.Matches("^3 +1 +,名前\(B\)$", strShown(3))
               End Sub)
    End Sub

    <Fact>
    Public Sub F6_PrintsTheErrorRowsToTheDefinitionsPrinter()
        Ui.Run(Sub()
                   Dim strPrinted As String = Path.Combine(Path.GetTempPath(), "DefaultPrinter.txt")
                   ' The file is deleted first so that one left by an earlier run cannot pass the
                   ' check.
                   File.Delete(strPrinted)
                   Dim form As ImportForm = ReadWithErrors()
                   Press(form, 6)
                   Assert.Equal("エラーの印字を終了しました。", form.CntFP.mcntFPstrMsg)
                   Dim strLines() As String = File.ReadAllLines(strPrinted)
                   ' There are four lines: the title, the column titles and the two error rows.
                   Assert.Equal(4, strLines.Length)
                   Assert.Matches(ErrorRow, strLines(2))
               End Sub)
    End Sub

    <Fact>
    Public Sub F7_ExportsThePdfToTheChosenFile_AndACancelWritesNothing()
        Ui.Run(Sub()
                   Dim strPdf As String = Path.Combine(Folder, "errors.pdf")
                   File.Delete(strPdf)
                   Dim form As ImportForm = ReadWithErrors()
                   ' This cancels the save dialog: no PDF is written, and the panel asks for a
                   ' file.
                   Answers.Enqueue(CloseIt)
                   Press(form, 7)
                   Assert.False(File.Exists(strPdf))
                   Assert.Equal("ＣＳＶファイルを指定してください。", form.CntFP.mcntFPstrMsg)

                   Answers.Enqueue(FileName(strPdf))
                   Press(form, 7)
                   ' With "-" as the output file, pdftotext writes the text to standard output.
                   ' The output is read to its end before WaitForExit, so a full pipe cannot block
                   ' the child process.
                   Dim p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & strPdf & """ -") With {
                                                   .UseShellExecute = False, .RedirectStandardOutput = True})
                   Dim strText() As String = p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                   p.WaitForExit()
                   Assert.Equal("担当者CSV取込 処理", strText(0).Trim())
                   ' The lines are split only on LF, so Trim removes any CR left at the end before
                   ' "$" is matched.
                   Assert.Matches(ErrorRow.Replace(" +", "\s+"), strText(2).Trim())
                   Assert.Contains(",名前(B)", strText(3))
               End Sub)
    End Sub
End Class
