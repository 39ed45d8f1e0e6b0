' Draws a custom window frame as a control placed on a form, and makes its picture boxes act as
' close, maximize, restore and minimize buttons. On load and on every paint the edge images,
' header and buttons are laid out against the current client size. SethWndRgn clips the host form
' to a rounded outline and starts a timer that polls the cursor, so that each button shows its
' hover or normal image. Pressing a button stops that timer and shows a pressed image; releasing
' it restarts the timer and acts on the form returned by FindForm. Maximize stores the form's
' bounds in shared fields and sets SetMaxRes, and restore reads them back.
Option Strict Off
Option Explicit On 

Public Class Theme

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

#Region "  共通  "

	''' <summary>
	''' Two 32-bit integers, in the layout GetCursorPos fills with the cursor's screen coordinates.
	''' </summary>
	Private Structure POINTAPI
		Dim x As Integer
		Dim y As Integer
	End Structure

	''' <summary>
	''' Both events are raised by the property setters after the flag and image change, even when
	''' the new value equals the old one.
	''' </summary>
	Public Event MaxButtonChange()
	Public Event MinButtonChange()
	Private Declare Function CreateRectRgn Lib "gdi32" (ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
	''' <summary>
	''' Below, nCombineMode is always 2 (RGN_OR), so each strip is added to the destination region.
	''' </summary>
	Private Declare Function CombineRgn Lib "gdi32" (ByVal hDestRgn As Integer, ByVal hSrcRgn1 As Integer, ByVal hSrcRgn2 As Integer, ByVal nCombineMode As Integer) As Integer
	Private Declare Function SetWindowRgn Lib "user32" (ByVal hWnd As Integer, ByVal hRgn As Integer, ByVal bRedraw As Boolean) As Integer
	Private Declare Function WindowFromPoint Lib "user32" (ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer
	Private Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
	Private Declare Function SetWindowPos Lib "user32" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByRef y As Object, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
	Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer
	''' <summary>
	''' Both buttons start enabled; when a flag is False, the press, release and hover handling for
	''' that button is skipped.
	''' </summary>
	Private m_MaxButton As Boolean = True, m_MinButton As Boolean = True
	''' <summary>
	''' The form bounds saved at maximize and put back by restore; they only hold meaning while
	''' SetMaxRes is True.
	''' </summary>
	Private hWidth As Integer
	Private hTop As Integer
	Private hLeft As Integer
	Private hHeight As Integer
	''' <summary>
	''' True from a maximize through the frame's button until the next restore, so a second maximize
	''' cannot overwrite the saved bounds.
	''' </summary>
	Private SetMaxRes As Boolean


#End Region

#Region "  描写  "

	''' <summary>
	''' Layout runs on every paint, so the frame follows size changes and the header picks up the
	''' current Me.Text.
	''' </summary>
	Private Sub Theme_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		SetFramePos()
	End Sub

	Private Sub Theme_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		SetFramePos()
	End Sub

	''' <summary>
	''' Corner pieces keep their size, and the pieces between them stretch to fill. For example,
	''' with W = 300 and bottom corners 10 wide, ImageBox5 sits at x 10 and is 280 wide. The buttons
	''' are pinned at fixed offsets from the right edge. Maximize and restore share x W - 51, and
	''' only one of the two is visible at a time.
	''' </summary>
	Private Sub SetFramePos()
		Dim W As Integer = Me.ClientRectangle.Width
		Dim H As Integer = Me.ClientRectangle.Height
		ImageBox0.Left = 0
		ImageBox0.Top = 0
		ImageBox2.Left = W - ImageBox2.Width
		ImageBox2.Top = 0
		ImageBox3.Left = 0
		ImageBox3.Top = ImageBox0.Height
		ImageBox3.Height = H - ImageBox4.Height - ImageBox0.Height
		ImageBox4.Left = 0
		ImageBox4.Top = H - ImageBox4.Height
		ImageBox5.Left = ImageBox4.Width
		ImageBox5.Top = H - ImageBox5.Height
		ImageBox5.Width = W - ImageBox4.Width - ImageBox6.Width
		ImageBox6.Left = W - ImageBox6.Width
		ImageBox6.Top = H - ImageBox6.Height
		ImageBox7.Left = W - ImageBox7.Width
		ImageBox7.Top = ImageBox2.Height
		ImageBox7.Height = H - ImageBox2.Height - ImageBox6.Height
		HeaderControl.Top = 0
		HeaderControl.Left = ImageBox0.Width
		HeaderControl.Width = W - ImageBox0.Width - ImageBox2.Width
		HeaderControl.HeadLabel.Width = HeaderControl.Width
		HeaderControl.HeadLabel.Text = Me.Text
		PictureBox0.Left = W - 32
		PictureBox0.Top = 6
		PictureBox1.Left = W - 51
		PictureBox1.Top = 6
		PictureBox2.Left = W - 51
		PictureBox2.Top = 6
		PictureBox3.Left = W - 71
		PictureBox3.Top = 6
	End Sub

	''' <summary>
	''' Builds the rounded outline one row at a time from the width and height of the form passed
	''' in, and sets it on that form's window. It also starts the hover timer.
	''' </summary>
	Public Sub SethWndRgn(ByRef hWnd As Form) '設定
		' The outline is built from one-pixel-high strips, each merged into hMyRgn and then
		' deleted. The first two rows cover only a stretch near the right edge; for a width of
		' 400, row 0 runs from x 324 to 395. Rows 2 to 8 move the left edge in from 6 to 0 to
		' round the top-left corner.
		Dim hWndW, hWndH As Integer
		Dim hMyRgn, hRgn As Integer
		hWndW = hWnd.Width
		hWndH = hWnd.Height

		hMyRgn = CreateRectRgn(hWndW - 76, 0, hWndW - 5, 1)
		hRgn = CreateRectRgn(hWndW - 78, 1, hWndW - 3, 2)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(6, 2, hWndW - 2, 3)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(4, 3, hWndW - 1, 4)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(3, 4, hWndW - 1, 5)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(2, 5, hWndW, 6)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(1, 6, hWndW, 7)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(1, 7, hWndW, 8)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(0, 8, hWndW, 9)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)

		' Each pass first frees the strip merged on the previous pass, starting with row 8's. For
		' a height of 200 the loop fills rows 9 to 185, and the bottom curve starts at row 186.
		' Under 24 pixels of height the loop does not run, and the delete after it frees row 8's
		' strip.
		For i As Integer = 9 To hWndH - 15
			DeleteObject(hRgn)
			hRgn = CreateRectRgn(0, i, hWndW, i + 1)
			CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		Next

		DeleteObject(hRgn)
		' Rows H-14 to H-1 step the left edge in from 1 to 11. The last five rows also pull the
		' right edge in from 1 to 4.
		hRgn = CreateRectRgn(1, hWndH - 14, hWndW, hWndH - 13)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(2, hWndH - 13, hWndW, hWndH - 12)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(3, hWndH - 12, hWndW, hWndH - 11)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(4, hWndH - 11, hWndW, hWndH - 10)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(5, hWndH - 10, hWndW, hWndH - 9)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(6, hWndH - 9, hWndW, hWndH - 8)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(6, hWndH - 8, hWndW, hWndH - 7)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(6, hWndH - 7, hWndW, hWndH - 6)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(6, hWndH - 6, hWndW, hWndH - 5)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(7, hWndH - 5, hWndW - 1, hWndH - 4)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(8, hWndH - 4, hWndW - 1, hWndH - 3)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(9, hWndH - 3, hWndW - 2, hWndH - 2)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(10, hWndH - 2, hWndW - 3, hWndH - 1)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		hRgn = CreateRectRgn(11, hWndH - 1, hWndW - 4, hWndH)
		CombineRgn(hMyRgn, hMyRgn, hRgn, 2)
		DeleteObject(hRgn)
		' Once set, the region belongs to the window; only a region that was not set is deleted.
		If SetWindowRgn(hWnd.Handle.ToInt32, hMyRgn, True) = 0 Then DeleteObject(hMyRgn)
		' Hover tracking starts only here or after a button release, and not when the control is
		' created.
		TimerTheme.Enabled = True
	End Sub

	''' <summary>
	''' The setter swaps the max button to its disabled or normal image. The mouse handlers and the
	''' tick skip a disabled button, so its disabled image stays.
	''' </summary>
	Public Property MaxButton() As Boolean
		Get
			Return m_MaxButton
		End Get
		Set(ByVal Value As Boolean)
			m_MaxButton = Value
			If Not (m_MaxButton) Then
				PictureBox1.Image = PictureBox54.Image
			Else
				PictureBox1.Image = PictureBox51.Image
			End If
			RaiseEvent MaxButtonChange()
		End Set
	End Property

	Public Property MinButton() As Boolean
		Get
			Return m_MinButton
		End Get
		Set(ByVal Value As Boolean)
			m_MinButton = Value
			If Not (m_MinButton) Then
				PictureBox3.Image = PictureBox74.Image
			Else
				PictureBox3.Image = PictureBox71.Image
			End If
			RaiseEvent MinButtonChange()
		End Set
	End Property

	''' <summary>
	''' The timer is stopped so the next tick does not overwrite the pressed image while the button
	''' is held.
	''' </summary>
	Private Sub PictureBox0_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox0.MouseDown
		TimerTheme.Enabled = False
		PictureBox0.Image = PictureBox42.Image
	End Sub

	Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
		If m_MaxButton Then
			TimerTheme.Enabled = False
			PictureBox1.Image = PictureBox52.Image
		End If
	End Sub

	Private Sub PictureBox2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseDown
		TimerTheme.Enabled = False
		PictureBox2.Image = PictureBox62.Image
	End Sub

	Private Sub PictureBox3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox3.MouseDown
		If m_MinButton Then
			TimerTheme.Enabled = False
			PictureBox3.Image = PictureBox72.Image
		End If
	End Sub

	Private Sub PictureBox0_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox0.MouseUp
		' Every release starts the hover timer again, which the press stopped.
		Timeout()
		TimerTheme.Enabled = True
		' Closes the form that contains this control, not the control itself.
		Me.FindForm.Close()
	End Sub

	''' <summary>
	''' Maximizing sets the bounds to the whole primary screen instead of changing WindowState. The
	''' form therefore stays Normal, and restore must put back the stored bounds itself.
	''' </summary>
	Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
		If m_MaxButton Then
			Timeout()
			TimerTheme.Enabled = True
			Dim thisfrm As Form = Me.FindForm
			If Not SetMaxRes Then
				SetMaxRes = True
				hTop = thisfrm.Top
				hLeft = thisfrm.Left
				hWidth = thisfrm.Width
				hHeight = thisfrm.Height
				PictureBox1.Visible = False
				PictureBox2.Visible = True
				thisfrm.SetBounds(0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
			End If
			thisfrm = Nothing
		End If
	End Sub


	''' <summary>
	''' Restores only if a maximize through this control came before. It then swaps the maximize
	''' button back into view.
	''' </summary>
	Private Sub PictureBox2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseUp
		Timeout()
		TimerTheme.Enabled = True
		Dim thisfrm As Form = Me.FindForm
		If SetMaxRes Then
			SetMaxRes = False
			PictureBox1.Visible = True
			PictureBox2.Visible = False
			thisfrm.SetBounds(hLeft, hTop, hWidth, hHeight)
		End If
		thisfrm = Nothing
	End Sub


	Private Sub PictureBox3_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox3.MouseUp
		If m_MinButton Then
			Timeout()
			TimerTheme.Enabled = True
			' Unlike maximize, minimize goes through WindowState, so the system restores the form
			' from the taskbar.
			Me.FindForm.WindowState = FormWindowState.Minimized
		End If
	End Sub

	''' <summary>
	''' Only stops the hover timer. The release handlers call it and then enable the timer again.
	''' </summary>
	Public Sub Timeout()
		TimerTheme.Enabled = False
	End Sub

	''' <summary>
	''' WindowFromPoint returns the topmost window under the cursor. Each button is highlighted only
	''' when that window is the button's own handle. Disabled max and min buttons are skipped, so
	''' their disabled image is never replaced.
	''' </summary>
	Private Sub TimerTheme_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerTheme.Tick
		Dim pta As POINTAPI
		GetCursorPos(pta)
		If (WindowFromPoint(pta.x, pta.y) = PictureBox0.Handle.ToInt32) Then
			PictureBox0.Image = PictureBox43.Image
		Else
			PictureBox0.Image = PictureBox41.Image
		End If
		If (m_MaxButton) Then
			If (WindowFromPoint(pta.x, pta.y) = PictureBox1.Handle.ToInt32) Then
				PictureBox1.Image = PictureBox53.Image
			Else
				PictureBox1.Image = PictureBox51.Image
			End If
		End If
		If (WindowFromPoint(pta.x, pta.y) = PictureBox2.Handle.ToInt32) Then
			PictureBox2.Image = PictureBox63.Image
		Else
			PictureBox2.Image = PictureBox61.Image
		End If
		If (m_MinButton) Then
			If (WindowFromPoint(pta.x, pta.y) = PictureBox3.Handle.ToInt32) Then
				PictureBox3.Image = PictureBox73.Image
			Else
				PictureBox3.Image = PictureBox71.Image
			End If
		End If
	End Sub

#End Region

#Region "  ツールチップ処理  "

	Private Sub PictureBox0_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox0.MouseEnter
		ToolTip.SetToolTip(PictureBox0, "閉じる")
	End Sub

	''' <summary>
	''' RemoveAll clears the tips of every control on this ToolTip, not just this button's. Each
	''' MouseEnter sets its own tip again.
	''' </summary>
	Private Sub PictureBox0_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox0.MouseLeave
		ToolTip.RemoveAll()
	End Sub

	Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
		ToolTip.SetToolTip(PictureBox1, "最大化")
	End Sub

	Private Sub PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseLeave
		ToolTip.RemoveAll()
	End Sub

	Private Sub PictureBox2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseEnter
		ToolTip.SetToolTip(PictureBox2, "元に戻す(縮小)")
	End Sub

	Private Sub PictureBox2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseLeave
		ToolTip.RemoveAll()
	End Sub

	Private Sub PictureBox3_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox3.MouseEnter
		ToolTip.SetToolTip(PictureBox3, "最小化")
	End Sub

	Private Sub PictureBox3_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox3.MouseLeave
		ToolTip.RemoveAll()
	End Sub

#End Region


End Class
