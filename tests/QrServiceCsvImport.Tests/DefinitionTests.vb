''' <summary>Definition shown (F9) and changed (Shift+F9), settings (Shift+F5).</summary>
Public Class DefinitionTests

    <Fact>
    Public Sub F9_ShowsTheDefinitionInForce_AndLetsNothingChange()
        Ui.Run(Sub()
                   Dim form As ImportForm = Start()
                   ' Captured so the flag can be checked after the dialog has closed and the
                   ' queued answer has run.
                   Dim editor As FrmH0518KC_変更 = Nothing
                   Answers.Enqueue(Sub(f)
                                       editor = f
                                       ' Box 5 carries the type name and box 12 the printer, both
                                       ' taken from the definition the main form loaded.
                                       Assert.Equal(form.mXml画面定義.Xmlタイプ名称, editor.txt定義(5).Text)
                                       Assert.Equal(form.mXml画面定義.Xmlプリンター, editor.txt定義(12).Text)
                                       Assert.All(editor.txt定義, Sub(t) Assert.True(t.ReadOnly))
                                       ' Key 12 is pressed while every box is read-only, and the
                                       ' editor stays open. Key 1 then leaves it, and gblnSetFlag
                                       ' stays False.
                                       editor.CntFP.cntFkey_Down_Chk(12)
                                       Assert.True(editor.Visible)
                                       editor.CntFP.cntFkey_Down_Chk(1)
                                   End Sub)
                   Press(form, 9)
                   Assert.False(editor.gblnSetFlag)
               End Sub)
    End Sub

    <Fact>
    Public Sub ShiftF9_SavedChangeRulesTheNextRead_ALeaveWithoutSavingKeepsIt()
        Ui.Run(Sub()
                   ' Deleted first, so that the first save in this test writes a new file.
                   If File.Exists(DefinitionFile) Then File.Delete(DefinitionFile)
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(Sub(f)
                                       Dim editor As FrmH0518KC_変更 = f
                                       ' ",0020," becomes ",0004,", which shrinks one field's byte
                                       ' width to 4. Key 12 saves it to the Shift_JIS definition
                                       ' file.
                                       editor.txt定義(5).Text = editor.txt定義(5).Text.Replace(",0020,", ",0004,")
                                       editor.CntFP.cntFkey_Down_Chk(12)
                                   End Sub)
                   ' 21 is Shift+F9, that is 12 plus 9.
                   Press(form, 21)
                   Assert.Contains(",0004,", File.ReadAllText(DefinitionFile, Text.Encoding.GetEncoding("Shift_JIS")))
                   Answers.Enqueue(Sub(f)
                                       Dim editor As FrmH0518KC_変更 = f
                                       ' This edit is left with key 1 and not saved, so the width
                                       ' that was read back stays 4.
                                       editor.txt定義(5).Text = editor.txt定義(5).Text.Replace(",0004,", ",0030,")
                                       editor.CntFP.cntFkey_Down_Chk(1)
                                   End Sub)
                   Press(form, 21)
                   Assert.Equal(4, gudt項目Data(3).intByte)
                   ' With a width of 4, "ABCD" passes and "ABCDE" (5 bytes) fails as 名前(B), so
                   ' exactly one row is OK.
                   Answers.Enqueue(FileName(Csv("shiftf9.csv", "1,ABCD,1", "2,ABCDE,1")))
                   Press(form, 11)
                   Press(form, 10)
                   Assert.Equal("1", form.lblOK_Co.Text)
                   Assert.Equal(" ,名前(B)", gudtQRSV(2).mstrErr)
               End Sub)
        File.Delete(DefinitionFile)
    End Sub

    <Fact>
    Public Sub ShiftF5_ChangedReadFolderOpensTheNextF11_AndIsSavedAtClose()
        Ui.Run(Sub()
                   Csv("shiftf5.csv", "1,良い,1")
                   Dim form As ImportForm = Start()
                   Answers.Enqueue(Sub(f)
                                       Dim settings As FrmH0518KC_設定 = f
                                       ' The read folder starts as /tmp and is pointed at the test
                                       ' folder before saving with key 12. 17 is Shift+F5.
                                       Assert.Equal("/tmp", settings.txtCSV_READ_PATH.Text)
                                       settings.txtCSV_READ_PATH.Text = Folder
                                       settings.CntFP.cntFkey_Down_Chk(12)
                                   End Sub)
                   Press(form, 17)
                   Answers.Enqueue(FileName("shiftf5.csv"))
                   Press(form, 11)
                   Assert.Equal(Path.Combine(Folder, "shiftf5.csv"), form.txtCSV_File.Text)
                   Press(form, 1)
                   ' Closing with key 1 writes the changed read folder into INI/NNS_MATE.xml.
                   Assert.Contains("<XmlCSV_READ_PATH>" & Folder & "</XmlCSV_READ_PATH>", File.ReadAllText(Path.Combine(AppDir, "INI", "NNS_MATE.xml")))
               End Sub)
    End Sub
End Class
