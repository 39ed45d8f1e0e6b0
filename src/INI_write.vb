' Checks a license key stored in an INI file in the application directory, then opens Kcodeget.
' Main reads the stored key through GetPassword and ReadINI. On a mismatch, frmDialogs asks for
' the key, saves it through WriteIni and sets the shared Run_SW flag. Main then uses Run_SW to
' show or hide Kcodeget's List_cmd.
Option Strict Off
Option Explicit On
Module INI_write
    Public Const INIfile As String = "knj.ini"
    Public Const PasswordKey As String = "YOUR-LICENSE-KEY"
    Public Run_SW As Integer

    Public Declare Function WritePrivateProfileString Lib "kernel32" _
     Alias "WritePrivateProfileStringA" _
     (ByVal lpApplicationName As String, _
     ByVal lpKeyName As String, _
     ByVal lpString As String, _
     ByVal lpFileName As String) As Integer

    Public Declare Function GetPrivateProfileString Lib "kernel32" _
        Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
         ByVal lpKeyName As String, _
         ByVal lpDefault As String, _
         ByVal lpReturnedString As String, _
         ByVal nSize As Integer, _
         ByVal lpFileName As String) As Integer

    Public Function ReadINI(ByRef section As String, ByRef key As String, ByRef fileNAME As String) As String
        Dim buff As String
        buff = ""
        ' Fills the buffer with 1024 null characters so the API has room to write, and the end of
        ' the value is the first null.
        buff = buff.PadLeft(1024, Chr(0))

        GetPrivateProfileString(section, key, "", buff, 1024, fileNAME)
        ' A stored value of abc leaves abc followed by nulls, so InStr returns 4 and Left keeps 3
        ' characters. A missing key yields an empty string.
        ReadINI = Left(buff, InStr(buff, Chr(0)) - 1)
    End Function

    Public Sub WriteIni(ByRef section As String, ByRef key As String, ByRef strng As String, ByRef fileNAME As String)

        WritePrivateProfileString(section, key, strng, fileNAME)
    End Sub
    Public Sub Main()
        ' PwdKey
        If GetPassword() = PasswordKey Then
            Run_SW = 0
        Else
            frmDialogs.ShowDialog()       ' パスワード
        End If

        ' Zero means the key matched, whether it was stored or typed in; frmDialogs sets 2 after a
        ' wrong entry.
        If Run_SW = 0 Then
            Kcodeget.List_cmd.Visible = True
        Else
            Kcodeget.List_cmd.Visible = False
        End If

        Kcodeget.ShowDialog()

    End Sub

    Public Function GetPassword() As String

        On Error GoTo Err_INI

        GetPassword = ReadINI("Passwd", "Prompt", My.Application.Info.DirectoryPath & "\" & INIfile)

        Exit Function
Err_INI:
        ' On error, the Boolean True is returned as its string form.
        GetPassword = True

    End Function
End Module
