Imports System.Reflection

''' <summary>
''' 画面定義の確認・変更: the thirteen lines of the screen definition. Read-only (F9) it shows the
''' definition in force; otherwise (Shift+F9) the lines handed in can be edited, and F12 writes
''' them to the definition file and applies them to ImportForm. F1 leaves without saving.
''' </summary>
Public Class FrmH0518KC_変更
    Inherits Form

    ''' <summary>
    ''' The caller sets the lines to edit before showing the form. In read-only mode, the Load
    ''' handler replaces them with ImportForm's definition in force.
    ''' </summary>
    Public mXml画面定義 As ImportForm.XmlData
    Public gblnRead_only As Boolean
    ''' <summary>
    ''' True only after F12 has saved, so the caller can check it once the form closes.
    ''' </summary>
    Public gblnSetFlag As Boolean

    Friend WithEvents CntHP As New cntHaedPanel.cntHeadPanel
    Friend WithEvents CntFP As New cntFkeyPanel.cntFkeyPanel
    Friend txt定義(12) As TextBox
    ''' <summary>
    ''' The first thirteen public fields, in the order GetFields returns them, pair with txt定義(0) to
    ''' txt定義(12). Each must hold a String.
    ''' </summary>
    Private ReadOnly mfld定義() As FieldInfo = GetType(ImportForm.XmlData).GetFields()

    Public Sub New()
        Dim intI As Integer
        Call sub子画面_Layout(Me, CntHP, CntFP)
        For intI = 0 To 12
            ' Mid from position 4 drops the first three characters of the field name, so a name
            ' beginning with Xml is shown without it. Rows are 38 px apart, and the last one ends
            ' at y 586, above the key panel at 616.
            Controls.Add(New Label With {.Text = Mid(mfld定義(intI).Name, 4), .Location = New Point(8, 100 + intI * 38),
                                         .Size = New Size(132, 30), .TextAlign = ContentAlignment.MiddleRight,
                                         .BorderStyle = BorderStyle.Fixed3D, .Font = New Font("MS UI Gothic", 11.0!)})
            txt定義(intI) = New TextBox With {.Location = New Point(144, 100 + intI * 38), .Size = New Size(860, 30),
                                              .Font = New Font("MS UI Gothic", 11.0!)}
            Controls.Add(txt定義(intI))
        Next
        ' Pairs with the SuspendLayout in sub子画面_Layout.
        ResumeLayout(False)
    End Sub

    Private Sub FrmH0518KC_変更_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim intI As Integer

        ' F12 is enabled only when editing is allowed.
        Call sub子画面初期化(CntHP, CntFP, If(gblnRead_only, "画面定義確認", "画面定義変更"), Not gblnRead_only)
        If gblnRead_only Then
            mXml画面定義 = ImportForm.mXml画面定義
        End If
        For intI = 0 To 12
            txt定義(intI).Text = mfld定義(intI).GetValue(mXml画面定義)
            txt定義(intI).ReadOnly = gblnRead_only
        Next
        gblnSetFlag = False
    End Sub

    Private Sub FrmH0518KC_変更_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' F1 to F12 have consecutive key codes, so F5 becomes 5. The panel then applies its shift
        ' mapping and enabled check.
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            CntFP.cntFkey_Down_Chk(e.KeyCode - (Keys.F1 - 1))
        End If
    End Sub

    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
        Dim intI As Integer
        Dim objXml As ValueType

        Select Case e
            Case C_終了
                Me.Close()
            Case C_実行
                ' The structure is copied into a box so that FieldInfo.SetValue changes the boxed
                ' copy. Calling SetValue on the unboxed variable would change only a temporary
                ' copy. The edited box is unboxed back into mXml画面定義 afterwards.
                objXml = mXml画面定義
                For intI = 0 To 12
                    mfld定義(intI).SetValue(objXml, txt定義(intI).Text)
                Next
                mXml画面定義 = objXml
                With ImportForm
                    ' The definition file is overwritten in Shift_JIS. ImportForm's copy is
                    ' replaced only after the file is written, and subXml_to_項目Data then rebuilds
                    ' its items from it.
                    Using sw As New IO.StreamWriter(.mstrXml画面定義_File, False, .Shift_JIS)
                        .serializer.Serialize(sw, mXml画面定義)
                    End Using
                    .mXml画面定義 = mXml画面定義
                    .subXml_to_項目Data()
                End With
                ' Set just before closing, so it is True only when the file was written and
                ' applied.
                gblnSetFlag = True
                Me.Close()
        End Select
    End Sub
End Class
