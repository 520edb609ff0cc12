Imports GrapeCity.ActiveReports.SectionReportModel

''' <summary>
''' エラーリスト: the title, the column titles of the definition's report header and one line per
''' error row (row number, code, type name, error text), bound to the DataTable mFrmRptPrint gives.
''' </summary>
Public Class rptH0518KC
    Inherits GrapeCity.ActiveReports.SectionReport

    Private ReadOnly PageHeader As New PageHeader With {.Name = "PageHeader", .Height = 0.6!}
    Private ReadOnly Detail As New Detail With {.Name = "Detail", .Height = 0.2!}

    Public Sub New()
        Dim sngLeft() As Single = {0.0!, 0.6!, 1.4!, 3.4!}
        Dim strField() As String = {"LINE", "CD", "TYPE_NM", "ERR"}
        With gudt帳票ヘッダー項目Data(0)
            Dim strTitle() As String = {.mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4}
            PageHeader.Controls.Add(New Label With {.Name = "lblTitle", .Text = gHeaderTitle, .Width = 6.0!})
            For intI As Integer = 0 To 3
                PageHeader.Controls.Add(New Label With {.Name = "lblHeader" & intI + 1, .Text = strTitle(intI), .Left = sngLeft(intI), .Top = 0.3!})
                Detail.Controls.Add(New TextBox With {.Name = "txt" & strField(intI), .DataField = strField(intI), .Left = sngLeft(intI)})
            Next
        End With
        Sections.Add(PageHeader)
        Sections.Add(Detail)
    End Sub
End Class
