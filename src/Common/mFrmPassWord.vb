Namespace Global.cls共通
    ''' <summary>
    ''' パスワード入力: mintPassWord holds the number typed this time (0 when nothing or no number
    ''' was typed, or the dialog was closed).
    ''' </summary>
    Public Class mFrmPassWord
        Inherits Form

        Public mintPassWord As Integer

        Friend WithEvents txtPassWord As New TextBox
        Friend WithEvents btnOK As New Button

        Public Sub New()
            Text = "パスワード"
            ClientSize = New Size(300, 96)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Font = New Font("MS UI Gothic", 12.0!)
            Dim lbl As New Label With {.Text = "パスワード :", .AutoSize = True, .Location = New Point(8, 16)}
            txtPassWord.SetBounds(110, 12, 180, 24)
            txtPassWord.PasswordChar = "*"c
            btnOK.SetBounds(194, 52, 96, 32)
            btnOK.Text = "決定"
            Controls.AddRange(New Control() {lbl, txtPassWord, btnOK})
            AcceptButton = btnOK
        End Sub

        Private Sub mFrmPassWord_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
            If Not Visible Then Exit Sub
            mintPassWord = 0
            txtPassWord.Text = ""
            txtPassWord.Focus()
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            mintPassWord = Val(txtPassWord.Text)
            Close()
        End Sub
    End Class

    ''' <summary>ＪＡＮ管理: nothing of it is called by this program.</summary>
    Public Class mClsＪＡＮ管理
    End Class
End Namespace

Namespace Global.cls画面
    ''' <summary>画面共通: nothing of it is called by this program.</summary>
    Public Class mcls画面
    End Class
End Namespace

Namespace Global.NnsTextBox
    ''' <summary>入力用テキストボックス</summary>
    Public Class NnsTextBox
        Inherits TextBox
    End Class
End Namespace
