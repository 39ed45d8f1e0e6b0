<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Kcodeget
#Region "Windows フォーム デザイナで生成されたコード "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub
    'フォームがコンポーネントの一覧をクリーンアップするのに使われる dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Public WithEvents Kanji As System.Windows.Forms.TextBox
    Public WithEvents Code As System.Windows.Forms.TextBox
    Public WithEvents List_cmd As System.Windows.Forms.Button
    Public WithEvents CodeList As System.Windows.Forms.ListBox
    Public WithEvents Theme1 As Project1.Theme
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Kanji = New System.Windows.Forms.TextBox
        Me.Code = New System.Windows.Forms.TextBox
        Me.List_cmd = New System.Windows.Forms.Button
        Me.CodeList = New System.Windows.Forms.ListBox
        Me.Theme1 = New Project1.Theme
        Me.SuspendLayout()
        '
        'Kanji
        '
        Me.Kanji.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Kanji.ImeMode = System.Windows.Forms.ImeMode.On
        Me.Kanji.Location = New System.Drawing.Point(24, 44)
        Me.Kanji.Name = "Kanji"
        Me.Kanji.Size = New System.Drawing.Size(160, 22)
        Me.Kanji.TabIndex = 0
        '
        'Code
        '
        Me.Code.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Code.Location = New System.Drawing.Point(196, 44)
        Me.Code.Name = "Code"
        Me.Code.ReadOnly = True
        Me.Code.Size = New System.Drawing.Size(70, 22)
        Me.Code.TabIndex = 1
        Me.Code.TabStop = False
        '
        'List_cmd
        '
        Me.List_cmd.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.List_cmd.Location = New System.Drawing.Point(278, 42)
        Me.List_cmd.Name = "List_cmd"
        Me.List_cmd.Size = New System.Drawing.Size(68, 26)
        Me.List_cmd.TabIndex = 2
        Me.List_cmd.Text = "一覧"
        '
        'CodeList
        '
        Me.CodeList.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CodeList.IntegralHeight = False
        Me.CodeList.Location = New System.Drawing.Point(24, 78)
        Me.CodeList.Name = "CodeList"
        Me.CodeList.Size = New System.Drawing.Size(322, 140)
        Me.CodeList.TabIndex = 3
        '
        'Theme1
        '
        Me.Theme1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Theme1.Name = "Theme1"
        Me.Theme1.TabIndex = 4
        Me.Theme1.Text = "漢字コード取得"
        '
        'Kcodeget
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(364, 236)
        Me.Controls.Add(Me.Kanji)
        Me.Controls.Add(Me.Code)
        Me.Controls.Add(Me.List_cmd)
        Me.Controls.Add(Me.CodeList)
        Me.Controls.Add(Me.Theme1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Kcodeget"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "漢字コード取得"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
