''' <summary>
''' 設定: the CSV read folder and its last-folder flag, the CSV write folder and its flag, the PDF
''' folder and the printer. F12 applies them at once and to the settings kept in gobjCommDB, which
''' are written to the settings file at close; F1 leaves without saving.
''' </summary>
Public Class FrmH0518KC_設定
    Inherits Form

    Friend WithEvents CntHP As New cntHaedPanel.cntHeadPanel
    Friend WithEvents CntFP As New cntFkeyPanel.cntFkeyPanel
    Friend txtCSV_READ_PATH As New TextBox
    ''' <summary>
    ''' A checked box is stored as 1 and an unchecked box as 0 in the matching _Last setting.
    ''' </summary>
    Friend chkCSV_READ_Last As New CheckBox With {.Text = "前回のフォルダー"}
    Friend txtCSV_WRITE_PATH As New TextBox
    Friend chkCSV_WRITE_Last As New CheckBox With {.Text = "前回のフォルダー"}
    Friend txtPDF_PATH As New TextBox
    Friend txtプリンター As New TextBox

    Public Sub New()
        Dim strName() As String = {"CSV読込フォルダー", "CSV書出フォルダー", "PDFフォルダー", "プリンター"}
        Dim txtItem() As TextBox = {txtCSV_READ_PATH, txtCSV_WRITE_PATH, txtPDF_PATH, txtプリンター}
        Dim chkItem() As CheckBox = {chkCSV_READ_Last, chkCSV_WRITE_Last}
        Dim intI As Integer

        Call sub子画面_Layout(Me, CntHP, CntFP)
        For intI = 0 To 3
            ' Rows are 60 px apart, starting at y 140.
            Controls.Add(New Label With {.Text = strName(intI), .Location = New Point(40, 140 + intI * 60), .Size = New Size(180, 30),
                                         .TextAlign = ContentAlignment.MiddleRight, .BorderStyle = BorderStyle.Fixed3D, .Font = New Font("MS UI Gothic", 12.0!)})
            txtItem(intI).SetBounds(224, 140 + intI * 60, 560, 30)
            txtItem(intI).Font = New Font("MS UI Gothic", 12.0!)
            Controls.Add(txtItem(intI))
            ' Only rows 0 and 1, the read and write folders, have a checkbox, and chkItem's index
            ' matches the row.
            If intI < 2 Then
                chkItem(intI).SetBounds(800, 140 + intI * 60, 180, 30)
                chkItem(intI).Font = New Font("MS UI Gothic", 12.0!)
                Controls.Add(chkItem(intI))
            End If
        Next
        ' Pairs with the SuspendLayout in sub子画面_Layout.
        ResumeLayout(False)
    End Sub

    Private Sub FrmH0518KC_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' F12 is always enabled on this screen.
        Call sub子画面初期化(CntHP, CntFP, "設定", True)
        txtCSV_READ_PATH.Text = gstrIniCSV_READ_PATH
        ' Checked only when the value is exactly 1. Any other value shows unchecked and is saved
        ' back as 0 by F12.
        chkCSV_READ_Last.Checked = (gintIniCSV_READ_Last = 1)
        txtCSV_WRITE_PATH.Text = gstrIniCSV_WRITE_PATH
        chkCSV_WRITE_Last.Checked = (gintIniCSV_WRITE_Last = 1)
        txtPDF_PATH.Text = gstrIniPDF_PATH
        txtプリンター.Text = gstrIniプリンター
    End Sub

    Private Sub FrmH0518KC_設定_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Same mapping as on the definition screen: F1 to F12 become 1 to 12 before the panel's
        ' enabled check.
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            CntFP.cntFkey_Down_Chk(e.KeyCode - (Keys.F1 - 1))
        End If
    End Sub

    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
        Select Case e
            Case C_終了
                Me.Close()
            Case C_実行
                ' The globals are updated first, so later reads in this run see the new values
                ' before the settings file is written.
                gstrIniCSV_READ_PATH = txtCSV_READ_PATH.Text
                gintIniCSV_READ_Last = If(chkCSV_READ_Last.Checked, 1, 0)
                gstrIniCSV_WRITE_PATH = txtCSV_WRITE_PATH.Text
                gintIniCSV_WRITE_Last = If(chkCSV_WRITE_Last.Checked, 1, 0)
                gstrIniPDF_PATH = txtPDF_PATH.Text
                gstrIniプリンター = txtプリンター.Text
                With gobjCommDB.Xml初期設定
                    .XmlCSV_READ_PATH = gstrIniCSV_READ_PATH
                    ' The Integer 1 or 0 is converted implicitly to the text "1" or "0" for the
                    ' string field.
                    .XmlCSV_READ_Last = gintIniCSV_READ_Last
                    .XmlCSV_WRITE_PATH = gstrIniCSV_WRITE_PATH
                    .XmlCSV_WRITE_Last = gintIniCSV_WRITE_Last
                    .XmlPDF_PATH = gstrIniPDF_PATH
                    .Xmlプリンター = gstrIniプリンター
                End With
                ' Closing after F12 is the only path that changes anything. F1 closes with all
                ' values left as they were.
                Me.Close()
        End Select
    End Sub
End Class
