' Compares the typed key with PasswordKey. A match is saved to the INI file and sets Run_SW to 0;
' otherwise Run_SW becomes 2.
Option Strict Off
Option Explicit On
Friend Class frmDialogs
	Inherits System.Windows.Forms.Form
	
	Private Sub OK_cmd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_cmd.Click
		
		If PwdKey.Text = INI_write.PasswordKey Then
            Call WriteIni("Passwd", "Prompt", INI_write.PasswordKey, My.Application.Info.DirectoryPath & "\" & INIfile)
			Run_SW = 0
		Else
			Run_SW = 2
		End If
		Me.Close()
		
	End Sub
	
End Class
