Partial Class WZ2RTF
    Inherits System.Windows.Forms.Form
    Friend WithEvents mainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents strongFontMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents defaultFontMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FileViewRichTextbox As System.Windows.Forms.RichTextBox
    Friend WithEvents fileMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents fileOpenMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents fontMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents fileSaveMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents appEndMenuItem As System.Windows.Forms.MenuItem

    'フォームがコンポーネントのクリーンアップを実行するために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows Form デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム・デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.FileViewRichTextbox = New System.Windows.Forms.RichTextBox
        Me.mainMenu = New System.Windows.Forms.MainMenu
        Me.fileMenuItem = New System.Windows.Forms.MenuItem
        Me.fileOpenMenuItem = New System.Windows.Forms.MenuItem
        Me.fileSaveMenuItem = New System.Windows.Forms.MenuItem
        Me.appEndMenuItem = New System.Windows.Forms.MenuItem
        Me.fontMenuItem = New System.Windows.Forms.MenuItem
        Me.defaultFontMenuItem = New System.Windows.Forms.MenuItem
        Me.strongFontMenuItem = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'FileViewRichTextbox
        '
        Me.FileViewRichTextbox.AcceptsTab = True
        Me.FileViewRichTextbox.AutoSize = True
        Me.FileViewRichTextbox.AutoWordSelection = True
        Me.FileViewRichTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileViewRichTextbox.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FileViewRichTextbox.Name = "FileViewRichTextbox"
        Me.FileViewRichTextbox.Size = New System.Drawing.Size(488, 398)
        Me.FileViewRichTextbox.TabIndex = 2
        Me.FileViewRichTextbox.Text = ""
        '
        'mainMenu
        '
        Me.mainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.fileMenuItem, Me.fontMenuItem})
        '
        'fileMenuItem
        '
        Me.fileMenuItem.Index = 0
        Me.fileMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.fileOpenMenuItem, Me.fileSaveMenuItem, Me.appEndMenuItem})
        Me.fileMenuItem.Text = "ファイル(&F)"
        '
        'fileOpenMenuItem
        '
        Me.fileOpenMenuItem.Index = 0
        Me.fileOpenMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.fileOpenMenuItem.Text = "開く"
        '
        'fileSaveMenuItem
        '
        Me.fileSaveMenuItem.Index = 1
        Me.fileSaveMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.fileSaveMenuItem.Text = "保存"
        '
        'appEndMenuItem
        '
        Me.appEndMenuItem.Index = 2
        Me.appEndMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlF4
        Me.appEndMenuItem.Text = "終了"
        '
        'fontMenuItem
        '
        Me.fontMenuItem.Index = 1
        Me.fontMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.defaultFontMenuItem, Me.strongFontMenuItem})
        Me.fontMenuItem.Text = "フォント(&E)"
        '
        'defaultFontMenuItem
        '
        Me.defaultFontMenuItem.Index = 0
        Me.defaultFontMenuItem.Text = "地の文のフォント"
        '
        'strongFontMenuItem
        '
        Me.strongFontMenuItem.Index = 1
        Me.strongFontMenuItem.Text = "章立て文字のフォント"
        '
        'WZ2RTF
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(488, 398)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.FileViewRichTextbox})
        Me.Menu = Me.mainMenu
        Me.Name = "WZ2RTF"
        Me.Text = "WZ2RTF-1.1"
        Me.ResumeLayout(False)

    End Sub

End Class
