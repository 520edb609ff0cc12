Imports GrapeCity.ActiveReports.Export.Pdf.Section

''' <summary>
''' エラーリスト出力: builds the report of the error rows of gudtQRSV and, by gintPrintType, shows
''' it until closed (1), prints it to the definition's printer (2) or exports it as PDF to the
''' file FncPDFFile_Out chose (3).
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Friend WithEvents Viewer1 As New GrapeCity.ActiveReports.Viewer.Win.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = gHeaderTitle & " エラーリスト"
        ClientSize = New Size(1000, 700)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(Viewer1)
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Dim rpt As New rptH0518KC
        Dim dt As New DataTable
        Dim intI As Integer

        For Each strColumn As String In {"LINE", "CD", "TYPE_NM", "ERR"}
            dt.Columns.Add(strColumn)
        Next
        For intI = 1 To gudtQRSV.Length - 1
            With gudtQRSV(intI)
                If .mintERR <> 0 Then
                    dt.Rows.Add(Format(intI, "#0"), Format(.mlngCD, "#0"), .mstrTypeNM, .mstrErr)
                End If
            End With
        Next
        rpt.DataSource = dt
        rpt.Run()

        Select Case gintPrintType
            Case 1
                Viewer1.LoadDocument(rpt)
            Case 2
                rpt.Document.Printer.PrinterName = gstrPrinterNm
                rpt.Document.Print()
                Me.Close()
            Case 3
                Dim pdf As New PdfExport
                pdf.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub
End Class
