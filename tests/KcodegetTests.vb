''' <summary>
''' Drives Kcodeget through its own controls. Setting the text box fires the change handler, which
''' fills Code with the first character's Shift-JIS code in hex. Clicking the button lists each
''' character with its code, and empty text leaves both empty.
''' </summary>
Public Class KcodegetTests

    <Fact>
    Public Sub CodeShowsTheShiftJisCodeOfTheFirstCharacter()
        Using form As New Kcodeget
            form.Show()
            form.Kanji.Text = "漢字"
            Assert.Equal("8ABF", form.Code.Text)
            form.Kanji.Text = ""
            Assert.Equal("", form.Code.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ListCmdListsEveryCharacterWithItsCode()
        Using form As New Kcodeget
            form.Show()
            form.Kanji.Text = "漢字あ"
            form.List_cmd.PerformClick()
            Assert.Equal({"漢 8ABF", "字 8E9A", "あ 82A0"}, form.CodeList.Items.Cast(Of String)())
            form.Kanji.Text = ""
            form.List_cmd.PerformClick()
            Assert.Empty(form.CodeList.Items)
        End Using
    End Sub

End Class
