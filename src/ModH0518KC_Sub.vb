''' <summary>
''' 子画面共通: the definition and settings screens keep ImportForm's look, with its header panel
''' (their own title, the rest as the main screen shows it) and its key panel (F1 終了, F12 登録).
''' </summary>
Module ModH0518KC_Sub
    ''' <summary>The frame and the two panels, laid out as ImportForm's designer lays them out.</summary>
    Public Sub sub子画面_Layout(ByVal frm As Form, ByVal CntHP As cntHaedPanel.cntHeadPanel, ByVal CntFP As cntFkeyPanel.cntFkeyPanel)
        frm.SuspendLayout()
        frm.AutoScaleDimensions = New SizeF(6.0!, 12.0!)
        frm.AutoScaleMode = AutoScaleMode.Font
        frm.ClientSize = New Size(1013, 713)
        frm.ControlBox = False
        frm.KeyPreview = True
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.BackColor = Color.FromArgb(224, 224, 224)
        CntHP.Location = New Point(0, -4)
        CntFP.Location = New Point(0, 616)
        frm.Controls.Add(CntHP)
        frm.Controls.Add(CntFP)
    End Sub

    ''' <summary>The header with this screen's title, and the keys F1 終了 and (when blnSave) F12 登録.</summary>
    Public Sub sub子画面初期化(ByVal CntHP As cntHaedPanel.cntHeadPanel, ByVal CntFP As cntFkeyPanel.cntFkeyPanel, ByVal strTitle As String, ByVal blnSave As Boolean)
        Dim intI As Integer

        CntHP.mcntHP_Init()
        For intI = 1 To 9
            CntHP.mcntHP_NAME(intI) = ImportForm.CntHP.mcntHP_NAME(intI)
        Next
        CntHP.mcntHP_NAME(0) = strTitle
        CntHP.mcntHP_Disp()

        CntFP.mcntFP_Init()
        CntFP.mcntFPintF_FUNC(1) = True
        CntFP.mcntFPstrL_NAME(1) = "F1"
        CntFP.mcntFPstrB_NAME(1) = "終了"
        CntFP.mcntFPcolBColor(1) = Color.LightCoral
        CntFP.mcntFPcolFColor(1) = Color.Black
        CntFP.mcntFPintF_FUNC(12) = blnSave
        CntFP.mcntFPstrL_NAME(12) = "F12"
        CntFP.mcntFPstrB_NAME(12) = "登録"
        CntFP.mcntFPcolBColor(12) = Color.WhiteSmoke
        CntFP.mcntFPcolFColor(12) = Color.DarkGreen
        CntFP.cntsubFP_Disp(1)
    End Sub
End Module
