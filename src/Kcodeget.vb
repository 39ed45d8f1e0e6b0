Option Strict Off
Option Explicit On
Friend Class Kcodeget
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Resize can be raised while the form is still being built, before its window exists, so the
	''' handle check holds the shaping back until the window is there.
	''' </summary>
	Private Sub Kcodeget_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load, MyBase.Resize
		
		' 外枠の形: 表示後と、最大化・元に戻すで大きさが変わるたびに作り直します。
		If Me.IsHandleCreated Then
			Theme1.SethWndRgn(Me)
		End If
		
	End Sub
	
	Private Sub Kanji_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Kanji.TextChanged
		
		' 先頭の文字のコード
		If Kanji.Text = "" Then
			Code.Text = ""
		Else
			Code.Text = KanjiCode(Kanji.Text.Substring(0, 1))
		End If
		
	End Sub
	
	Private Sub List_cmd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List_cmd.Click
		
		' 一文字ずつ、文字とコードを一行に
		CodeList.Items.Clear()
		For Each Moji As Char In Kanji.Text
			CodeList.Items.Add(Moji & " " & KanjiCode(Moji))
		Next
		
	End Sub
	
	' Shift-JIS (コードページ 932) のコードを 16 進 4 桁で返します。
	Private Function KanjiCode(ByVal Moji As String) As String
		Dim Bytes() As Byte = System.Text.Encoding.GetEncoding(932).GetBytes(Moji)
		Dim Value As Integer = 0
		For Each B As Byte In Bytes
			' Bytes are folded in order into one number, so 漢, encoded as 8A BF, gives 0x8A × 256
			' + 0xBF = 0x8ABF.
			Value = Value * 256 + B
		Next
		' X4 pads to at least four digits, so a one-byte character such as A (0x41) shows as 0041.
		KanjiCode = Value.ToString("X4")
	End Function
	
End Class
