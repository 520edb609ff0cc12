Namespace Global.cntFkeyPanel
    ''' <summary>
    ''' ファンクションキーパネル: a message line, twelve key buttons showing keys 1-12 (or the
    ''' shifted keys 13-24) and a progress bar. A pressed or clicked key that is enabled raises
    ''' cntFkey_Down with its number.
    ''' </summary>
    Public Class cntFkeyPanel
        Inherits UserControl

        ''' <summary>
        ''' Carries the key number 1-24. With shift on, button n reports n+12.
        ''' </summary>
        Public Event cntFkey_Down(ByVal e As Integer)
        Public Event cntFkey_Mouse(ByVal e As Boolean, ByVal intI As Integer)

        ''' <summary>
        ''' These arrays have 25 slots, indexed by key number 1-24. Slot 0 is reset by mcntFP_Init
        ''' but is never displayed.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String = ""
        ''' <summary>
        ''' Slot 0 is the maximum and slot 1 is the current value. Both take effect only when
        ''' cntsubFP_Disp(6) is called.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer

        ''' <summary>
        ''' Thirteen slots, with buttons in slots 1-12 only. Slot 0 stays Nothing.
        ''' </summary>
        Private ReadOnly mbtnKey(12) As Button
        Private ReadOnly mlblMsg As New Label
        Private ReadOnly mpbrBar As New ProgressBar
        ''' <summary>
        ''' Set by cntsubFP_Disp modes 1 and 2. cntFkey_Down_Chk reads it to decide whether keys
        ''' 1-12 stand for 13-24.
        ''' </summary>
        Private mblnShift As Boolean

        Public Sub New()
            Size = New Size(1012, 100)
            mlblMsg.SetBounds(4, 2, 1000, 22)
            mlblMsg.Font = New Font("MS UI Gothic", 12.0!, FontStyle.Bold)
            mlblMsg.ForeColor = Color.Red
            Controls.Add(mlblMsg)
            For intI As Integer = 1 To 12
                mbtnKey(intI) = New Button With {.Tag = intI, .TabStop = False,
                    .Font = New Font("MS UI Gothic", 10.0!)}
                ' Buttons are 83 px apart, with an extra 4 px gap after every four. For example,
                ' button 5 sits at 4 + 4*83 + 1*4 = 340, and button 12 at 4 + 913 + 8 = 925,
                ' ending at 1005 within the 1012 px panel.
                mbtnKey(intI).SetBounds(4 + (intI - 1) * 83 + ((intI - 1) \ 4) * 4, 26, 80, 50)
                AddHandler mbtnKey(intI).Click, AddressOf subKey_Click
                Controls.Add(mbtnKey(intI))
            Next
            mpbrBar.SetBounds(4, 80, 1000, 16)
            Controls.Add(mpbrBar)
        End Sub

        ''' <summary>
        ''' Call this before setting individual keys, then call cntsubFP_Disp(1) again so the
        ''' buttons show the new values.
        ''' </summary>
        Public Sub mcntFP_Init()
            For intI As Integer = 0 To 24
                mcntFPintF_FUNC(intI) = False
                mcntFPstrL_NAME(intI) = ""
                mcntFPstrB_NAME(intI) = ""
                mcntFPcolBColor(intI) = SystemColors.Control
                mcntFPcolFColor(intI) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
            ' Only the buttons are refreshed. The message label and progress bar keep their old
            ' text and value until modes 5 and 6 are called.
            cntsubFP_Disp(1)
        End Sub

        ''' <summary>1: keys 1-12, 2: shifted keys 13-24, 5: the message, 6: the progress.</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Select Case intMode
                Case 1, 2
                    mblnShift = (intMode = 2)
                    For intI As Integer = 1 To 12
                        ' With shift on, button 3 shows key 15's text, state and colours.
                        Dim intKey As Integer = If(mblnShift, intI + 12, intI)
                        With mbtnKey(intI)
                            .Text = mcntFPstrL_NAME(intKey) & vbCrLf & mcntFPstrB_NAME(intKey)
                            ' A disabled button raises no Click, so unused keys cannot reach
                            ' cntFkey_Down_Chk by mouse.
                            .Enabled = mcntFPintF_FUNC(intKey)
                            .BackColor = mcntFPcolBColor(intKey)
                            .ForeColor = mcntFPcolFColor(intKey)
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    ' A negative maximum is clamped to 0. The value is then clamped into
                    ' 0..Maximum, because ProgressBar throws when Value is out of range. For
                    ' example, a maximum of 10 and a value of 15 shows 10.
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
            End Select
        End Sub

        ''' <summary>キー n が押された: 使用可なら n (シフト中は n+12) を通知。</summary>
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            ' With shift on, key 3 becomes 15. Numbers already above 12 pass through unchanged.
            If mblnShift AndAlso intKey <= 12 Then intKey += 12
            ' The range check keeps the array index valid. Keys that are out of range or not
            ' enabled are dropped with no event.
            If intKey >= 1 AndAlso intKey <= 24 AndAlso mcntFPintF_FUNC(intKey) Then
                RaiseEvent cntFkey_Down(intKey)
            End If
        End Sub

        Public Sub cntsubFP_Focus(ByVal intKey As Integer)
            ' Maps 1-24 onto buttons 1-12; for example, key 15 gives (14 Mod 12) + 1 = 3. Key 0
            ' would give slot 0, which holds no button, so intKey must be at least 1.
            mbtnKey((intKey - 1) Mod 12 + 1).Focus()
        End Sub

        Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Tag holds the button number 1-12, so a click goes through the same shift mapping and
            ' enabled check as a keyboard key.
            cntFkey_Down_Chk(CInt(CType(sender, Button).Tag))
        End Sub
    End Class
End Namespace
