''' <summary>Start, F1 close, Shift+F1 operator change.</summary>
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsHeaderKeysAndMasters_AndCreatesTheDefinition()
        Ui.Run(Sub()
                   ' Removing the definition lets the test prove that Start creates it again.
                   If File.Exists(DefinitionFile) Then File.Delete(DefinitionFile)
                   Dim form As ImportForm = Start()
                   Assert.Equal("担当者CSV取込 処理", form.CntHP.mcntHP_NAME(0))
                   Assert.Equal("1", form.CntHP.mcntHP_NAME(4))
                   ' Start's default operator is "00001".
                   Assert.Equal("山田 太郎", form.CntHP.mcntHP_NAME(9))
                   ' Keys above 12 are the Shift keys, as Press maps them, so 13 is Shift+F1.
                   Assert.Equal("1 3 9 11 13 17 21", Enabled(form))
                   Assert.True(form.chkNEW.Checked AndAlso form.chkUPDATE.Checked)
                   Assert.True(File.Exists(DefinitionFile))
                   Assert.Equal(3, gdtbTanto.Rows.Count)
                   Assert.Equal("本店", gdtbTenpo.Rows.Find(1)("NAME"))
                   form.Close()

                   ' A malformed definition raises an error box, and closing it leaves the form
                   ' disposed. Answer reads the box's text into Messages.
                   File.WriteAllText(DefinitionFile, "<broken")
                   Answers.Enqueue(CloseIt)
                   Try
                       Assert.True(Start().IsDisposed)
                       Assert.Equal("画面定義ファイルの読込みでエラーが発生しました。", Messages.Single())
                   Finally
                       File.Delete(DefinitionFile)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Start_WithAnUnknownOperator_AsksUntilAKnownOneIsPicked()
        Ui.Run(Sub()
                   ' Answers are used in order: first the message about the unknown code "00099",
                   ' then the lookup popup, where code 3 is picked.
                   Answers.Enqueue(CloseIt)
                   Answers.Enqueue(Pick(3))
                   Dim form As ImportForm = Start("00099")
                   Assert.Equal("佐藤 次郎", form.CntHP.mcntHP_NAME(9))
                   Assert.Equal(3L, glngIni担当者)
               End Sub)
    End Sub

    <Fact>
    Public Sub F1_Close_WritesTheOperatorBackToTheSettings()
        Ui.Run(Sub()
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(Pick(3))
                   ' Shift+F1 opens the lookup, then F1 closes the form. The settings file stores
                   ' the code zero-padded to five digits.
                   Press(form, 13)
                   Press(form, 1)
                   Assert.True(form.IsDisposed)
                   Assert.Contains("<Xml担当者>00003</Xml担当者>", File.ReadAllText(Path.Combine(AppDir, "INI", "NNS_MATE.xml")))
               End Sub)
    End Sub

    <Fact>
    Public Sub ShiftF1_OperatorWithAPassword_RefusesAWrongOneThenTakesTheRightOne()
        Ui.Run(Sub()
                   Dim form As ImportForm = Start()
                   ' The first pick fails because of the wrong password. The refusal box is
                   ' closed, the lookup comes back, and the second pick with "1234" is accepted.
                   Answers.Enqueue(Pick(2))
                   Answers.Enqueue(Password("1111"))
                   Answers.Enqueue(CloseIt)
                   Answers.Enqueue(Pick(2))
                   Answers.Enqueue(Password("1234"))
                   Press(form, 13)
                   Assert.Contains("パスワードが違います。担当者入力できません", Messages)
                   ' Index 8 holds the operator code and index 9 the name.
                   Assert.Equal("00002", form.CntHP.mcntHP_NAME(8))
                   Assert.Equal("鈴木 花子", form.CntHP.mcntHP_NAME(9))
               End Sub)
    End Sub
End Class
