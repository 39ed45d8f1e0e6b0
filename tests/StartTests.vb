''' <summary>
''' Checks start-up around knj.ini. Main asks for a key through frmDialogs unless the file already
''' holds the accepted one, then opens Kcodeget, and the result lands in Run_SW. A timer on the UI
''' thread answers the forms that Main shows while it runs, and the constructor clears the stored
''' key before every test.
''' </summary>
Public Class StartTests

    ' Main reads and the dialog writes knj.ini beside the program.
    Private Shared ReadOnly IniPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Theme).Assembly.Location), "knj.ini")

    Public Sub New()
        ' xUnit builds a new instance for every test, so each one starts with no knj.ini.
        IO.File.Delete(IniPath)
    End Sub

    <Fact>
    Public Sub MainOpensTheDialogUnlessTheStoredKeyMatchesThenKcodeget()
        Dim seen As New List(Of String)
        ' Ticks every 100 ms on the UI thread while Main runs its message loop, answering
        ' whichever of the two forms is visible; Exit For handles one form per tick.
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms
                    If TypeOf form Is frmDialogs AndAlso form.Visible Then
                        seen.Add("dialog")
                        CType(form, frmDialogs).PwdKey.Text = "wrong key"
                        CType(form, frmDialogs).OK_cmd.PerformClick()
                        Exit For
                    ElseIf TypeOf form Is Kcodeget AndAlso form.Visible Then
                        ' Records whether the list button is offered, then closes the form so Main
                        ' can go on.
                        seen.Add("list " & CType(form, Kcodeget).List_cmd.Visible)
                        form.Close()
                        Exit For
                    End If
                Next
            End Sub
        answer.Start()
        INI_write.Main()
        ' With no stored key the dialog comes first and gets a wrong key; Kcodeget then opens with
        ' List_cmd hidden, and Run_SW is 2.
        Assert.Equal({"dialog", "list False"}, seen)
        Assert.Equal(2, INI_write.Run_SW)

        seen.Clear()
        ' Storing the accepted key under Passwd/Prompt lets the second Main skip the dialog, show
        ' the list button and leave Run_SW at 0.
        INI_write.WriteIni("Passwd", "Prompt", INI_write.PasswordKey, IniPath)
        INI_write.Main()
        answer.Stop()
        Assert.Equal({"list True"}, seen)
        Assert.Equal(0, INI_write.Run_SW)
    End Sub

    <Fact>
    Public Sub TheDialogStoresOnlyAnAcceptedKey()
        Dim dialog As New frmDialogs
        dialog.Show()
        dialog.PwdKey.Text = "wrong key"
        dialog.OK_cmd.PerformClick()
        Assert.Equal(2, INI_write.Run_SW)
        Assert.False(dialog.Visible)
        ' The constructor deleted knj.ini and a rejected key is not written, so nothing is read
        ' back.
        Assert.Equal("", INI_write.GetPassword())

        dialog = New frmDialogs
        dialog.Show()
        dialog.PwdKey.Text = INI_write.PasswordKey
        dialog.OK_cmd.PerformClick()
        Assert.Equal(0, INI_write.Run_SW)
        Assert.Equal(INI_write.PasswordKey, INI_write.GetPassword())
    End Sub

    <Fact>
    Public Sub WriteIniReplacesOrAddsKeysThatReadIniFinds()
        Dim path As String = IO.Path.GetTempFileName()
        INI_write.WriteIni("Passwd", "Prompt", "one", path)
        INI_write.WriteIni("Other", "Prompt", "two", path)
        ' Writing an existing section and key again replaces its value, while a new key or section
        ' is added beside the old ones; an absent key reads back as an empty string.
        INI_write.WriteIni("Passwd", "Prompt", "three", path)
        INI_write.WriteIni("Passwd", "Extra", "four", path)
        Assert.Equal("three", INI_write.ReadINI("Passwd", "Prompt", path))
        Assert.Equal("four", INI_write.ReadINI("Passwd", "Extra", path))
        Assert.Equal("two", INI_write.ReadINI("Other", "Prompt", path))
        Assert.Equal("", INI_write.ReadINI("Other", "Extra", path))
        IO.File.Delete(path)
    End Sub

End Class
