' Plain stand-in for ActiveReports (GrapeCity.ActiveReports), a commercial report renderer that
' no registry here serves. Only what this program calls, under the published names: a section
' report lays its page header and one detail line per bound row out as lines of text; the viewer
' shows those lines; Print, having no printer device here, writes the page text to a file named
' after the printer in the temp folder; PdfExport writes a small PDF of the lines.
Imports System.IO
Imports System.Text

Namespace GrapeCity.ActiveReports.SectionReportModel
    Public MustInherit Class ARControl
        Public Property Name As String = ""
        Public Property Text As String = ""
        ''' <summary>Position and size in inches, as in the designer.</summary>
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single = 1.0!
        Public Property Height As Single = 0.2!
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
        Public Property DataField As String = ""
    End Class

    Public MustInherit Class Section
        Public Property Name As String = ""
        Public Property Height As Single
        Public ReadOnly Property Controls As New List(Of ARControl)

        ''' <summary>The section as lines, one for each Top: each control at its column (10 characters an inch).</summary>
        Friend Iterator Function Layout(ByVal row As DataRow) As IEnumerable(Of String)
            For Each line As IGrouping(Of Single, ARControl) In Controls.GroupBy(Function(x) x.Top).OrderBy(Function(g) g.Key)
                Dim sb As New StringBuilder
                For Each c As ARControl In line.OrderBy(Function(x) x.Left)
                    Dim strText As String = c.Text
                    If TypeOf c Is TextBox AndAlso row IsNot Nothing AndAlso DirectCast(c, TextBox).DataField <> "" Then
                        strText = row(DirectCast(c, TextBox).DataField).ToString()
                    End If
                    If sb.Length > 0 OrElse c.Left > 0 Then sb.Append(" "c, Math.Max(CInt(c.Left * 10) - sb.Length, 1))
                    sb.Append(strText)
                Next
                Yield sb.ToString().TrimEnd()
            Next
        End Function
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class
End Namespace

Namespace GrapeCity.ActiveReports
    Public Class SectionReport
        Public ReadOnly Property Sections As New List(Of SectionReportModel.Section)
        ''' <summary>A DataTable: the detail section is laid out once for each of its rows.</summary>
        Public Property DataSource As Object
        Public ReadOnly Property Document As New Document.SectionDocument

        Public Sub Run()
            Document.Lines.Clear()
            For Each s As SectionReportModel.Section In Sections.OfType(Of SectionReportModel.PageHeader)
                Document.Lines.AddRange(s.Layout(Nothing))
            Next
            Dim rows As IEnumerable(Of DataRow) = If(TryCast(DataSource, DataTable)?.Rows.Cast(Of DataRow), {})
            For Each row As DataRow In rows
                For Each s As SectionReportModel.Section In Sections.OfType(Of SectionReportModel.Detail)
                    Document.Lines.AddRange(s.Layout(row))
                Next
            Next
        End Sub
    End Class

    Public Class Printer
        Public Property PrinterName As String = ""
    End Class
End Namespace

Namespace GrapeCity.ActiveReports.Document
    Public Class SectionDocument
        ''' <summary>The report's text, one entry a line.</summary>
        Public ReadOnly Property Lines As New List(Of String)
        Public ReadOnly Property Printer As New Printer

        ''' <summary>Writes the page text to (temp folder)/(printer name).txt.</summary>
        Public Sub Print()
            Dim strName As String = If(Printer.PrinterName = "", "DefaultPrinter", Printer.PrinterName)
            File.WriteAllLines(Path.Combine(Path.GetTempPath(), strName & ".txt"), Lines)
        End Sub
    End Class
End Namespace

Namespace GrapeCity.ActiveReports.Viewer.Win
    Public Class Viewer
        Inherits UserControl

        Private ReadOnly mtxtPage As New System.Windows.Forms.TextBox With {
            .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
            .Dock = DockStyle.Fill, .BackColor = Color.White, .Font = New Font(FontFamily.GenericMonospace, 11.0!)}

        Public Sub New()
            Controls.Add(mtxtPage)
        End Sub

        Public Sub LoadDocument(ByVal report As SectionReport)
            mtxtPage.Text = String.Join(vbCrLf, report.Document.Lines)
        End Sub
    End Class
End Namespace

Namespace GrapeCity.ActiveReports.Export.Pdf.Section
    ''' <summary>
    ''' Writes the lines on A4 pages in a Japanese CID font (Adobe-Japan1, UniJIS-UCS2-HW-H, not
    ''' embedded), with a ToUnicode map so that the text can be read back.
    ''' </summary>
    Public Class PdfExport
        Private Const LinesPerPage As Integer = 52

        Public Sub Export(ByVal document As Document.SectionDocument, ByVal filePath As String)
            Dim pages As New List(Of List(Of String))
            For intI As Integer = 0 To Math.Max(document.Lines.Count - 1, 0) Step LinesPerPage
                pages.Add(document.Lines.Skip(intI).Take(LinesPerPage).ToList())
            Next
            Dim objs As New List(Of String) From {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" & String.Join(" ", pages.Select(Function(p, i) (7 + i * 2) & " 0 R")) & "] /Count " & pages.Count & " >>",
                "<< /Type /Font /Subtype /Type0 /BaseFont /KozMinPr6N-Regular /Encoding /UniJIS-UCS2-HW-H /DescendantFonts [4 0 R] /ToUnicode 6 0 R >>",
                "<< /Type /Font /Subtype /CIDFontType0 /BaseFont /KozMinPr6N-Regular /CIDSystemInfo << /Registry (Adobe) /Ordering (Japan1) /Supplement 6 >> /FontDescriptor 5 0 R /DW 1000 /W [231 325 500] >>",
                "<< /Type /FontDescriptor /FontName /KozMinPr6N-Regular /Flags 6 /FontBBox [-437 -340 1147 1317] /ItalicAngle 0 /Ascent 1317 /Descent -349 /CapHeight 742 /StemV 80 >>",
                Stream(ToUnicodeMap())}
            For Each page As List(Of String) In pages
                Dim sb As New StringBuilder("BT /F1 10 Tf 14 TL 40 800 Td" & vbLf)
                For Each strLine As String In page
                    sb.Append("<" & String.Concat(strLine.Select(Function(ch) AscW(ch).ToString("X4"))) & "> Tj T*" & vbLf)
                Next
                sb.Append("ET")
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (objs.Count + 2) & " 0 R >>")
                objs.Add(Stream(sb.ToString()))
            Next
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For intI As Integer = 0 To objs.Count - 1
                offsets.Add(pdf.Length)
                pdf.Append((intI + 1) & " 0 obj" & vbLf & objs(intI) & vbLf & "endobj" & vbLf)
            Next
            Dim intXref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & (objs.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each intOffset As Integer In offsets
                pdf.Append(intOffset.ToString("D10") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size " & (objs.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & intXref & vbLf & "%%EOF" & vbLf)
            File.WriteAllText(filePath, pdf.ToString(), Encoding.ASCII)
        End Sub

        Private Shared Function Stream(ByVal strData As String) As String
            Return "<< /Length " & strData.Length & " >>" & vbLf & "stream" & vbLf & strData & vbLf & "endstream"
        End Function

        ''' <summary>Each two-byte code is its own UTF-16 unit.</summary>
        Private Shared Function ToUnicodeMap() As String
            Dim sb As New StringBuilder("/CIDInit /ProcSet findresource begin 12 dict begin begincmap" & vbLf &
                "/CIDSystemInfo << /Registry (Adobe) /Ordering (UCS) /Supplement 0 >> def /CMapName /Adobe-Identity-UCS def /CMapType 2 def" & vbLf &
                "1 begincodespacerange <0000> <FFFF> endcodespacerange" & vbLf)
            For intBlock As Integer = 0 To 255 Step 100
                Dim intEnd As Integer = Math.Min(intBlock + 99, 255)
                sb.Append((intEnd - intBlock + 1) & " beginbfrange" & vbLf)
                For intHi As Integer = intBlock To intEnd
                    sb.Append(String.Format("<{0:X2}00> <{0:X2}FF> <{0:X2}00>", intHi) & vbLf)
                Next
                sb.Append("endbfrange" & vbLf)
            Next
            sb.Append("endcmap CMapName currentdict /CMap defineresource pop end end")
            Return sb.ToString()
        End Function
    End Class
End Namespace
