<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
  Inherits EvriVia.rd320.Forms.BaseForm

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then components.Dispose()
    MyBase.Dispose(disposing)
  End Sub

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.CloseButton = New System.Windows.Forms.Button
    Me.ConnectButton = New System.Windows.Forms.Button
    Me.DisconnectButton = New System.Windows.Forms.Button
    Me.S320Display = New EvriVia.PrisaTec.S320DisplayControl
    Me.MainMenu = New System.Windows.Forms.MenuStrip
    Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.QuitMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.SizeMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.SmallSizeMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.LargeSizeMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ShowButtonsMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ConnectionMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ConnectMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.DisconnectMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.AboutMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel
    Me.MainMenu.SuspendLayout()
    Me.MainLayoutPanel.SuspendLayout()
    Me.SuspendLayout()
    '
    'CloseButton
    '
    Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.CloseButton.Location = New System.Drawing.Point(337, 390)
    Me.CloseButton.Name = "CloseButton"
    Me.CloseButton.Size = New System.Drawing.Size(87, 31)
    Me.CloseButton.TabIndex = 1
    Me.CloseButton.Text = "Close"
    Me.CloseButton.UseVisualStyleBackColor = True
    '
    'ConnectButton
    '
    Me.ConnectButton.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.ConnectButton.Location = New System.Drawing.Point(3, 390)
    Me.ConnectButton.Name = "ConnectButton"
    Me.ConnectButton.Size = New System.Drawing.Size(87, 31)
    Me.ConnectButton.TabIndex = 2
    Me.ConnectButton.Text = "Connect"
    Me.ConnectButton.UseVisualStyleBackColor = True
    '
    'DisconnectButton
    '
    Me.DisconnectButton.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.DisconnectButton.Enabled = False
    Me.DisconnectButton.Location = New System.Drawing.Point(96, 390)
    Me.DisconnectButton.Name = "DisconnectButton"
    Me.DisconnectButton.Size = New System.Drawing.Size(87, 31)
    Me.DisconnectButton.TabIndex = 3
    Me.DisconnectButton.Text = "Disconnect"
    Me.DisconnectButton.UseVisualStyleBackColor = True
    '
    'S320Display
    '
    Me.MainLayoutPanel.SetColumnSpan(Me.S320Display, 3)
    Me.S320Display.Location = New System.Drawing.Point(3, 3)
    Me.S320Display.MaximumSize = New System.Drawing.Size(420, 380)
    Me.S320Display.MinimumSize = New System.Drawing.Size(420, 380)
    Me.S320Display.Name = "S320Display"
    Me.S320Display.Size = New System.Drawing.Size(420, 380)
    Me.S320Display.TabIndex = 4
    '
    'MainMenu
    '
    Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuItem, Me.ViewMenuItem, Me.ConnectionMenuItem, Me.HelpMenuItem})
    Me.MainMenu.Location = New System.Drawing.Point(0, 0)
    Me.MainMenu.Name = "MainMenu"
    Me.MainMenu.Size = New System.Drawing.Size(427, 24)
    Me.MainMenu.TabIndex = 5
    Me.MainMenu.Text = "MenuStrip1"
    '
    'FileMenuItem
    '
    Me.FileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuitMenuItem})
    Me.FileMenuItem.Name = "FileMenuItem"
    Me.FileMenuItem.Size = New System.Drawing.Size(35, 20)
    Me.FileMenuItem.Text = "File"
    '
    'QuitMenuItem
    '
    Me.QuitMenuItem.Name = "QuitMenuItem"
    Me.QuitMenuItem.Size = New System.Drawing.Size(105, 22)
    Me.QuitMenuItem.Text = "Quit"
    '
    'ViewMenuItem
    '
    Me.ViewMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SizeMenuItem, Me.ShowButtonsMenuItem})
    Me.ViewMenuItem.Name = "ViewMenuItem"
    Me.ViewMenuItem.Size = New System.Drawing.Size(41, 20)
    Me.ViewMenuItem.Text = "View"
    '
    'SizeMenuItem
    '
    Me.SizeMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SmallSizeMenuItem, Me.LargeSizeMenuItem})
    Me.SizeMenuItem.Name = "SizeMenuItem"
    Me.SizeMenuItem.Size = New System.Drawing.Size(151, 22)
    Me.SizeMenuItem.Text = "Size"
    '
    'SmallSizeMenuItem
    '
    Me.SmallSizeMenuItem.Name = "SmallSizeMenuItem"
    Me.SmallSizeMenuItem.Size = New System.Drawing.Size(112, 22)
    Me.SmallSizeMenuItem.Text = "Small"
    '
    'LargeSizeMenuItem
    '
    Me.LargeSizeMenuItem.Name = "LargeSizeMenuItem"
    Me.LargeSizeMenuItem.Size = New System.Drawing.Size(112, 22)
    Me.LargeSizeMenuItem.Text = "Large"
    '
    'ShowButtonsMenuItem
    '
    Me.ShowButtonsMenuItem.Name = "ShowButtonsMenuItem"
    Me.ShowButtonsMenuItem.Size = New System.Drawing.Size(151, 22)
    Me.ShowButtonsMenuItem.Text = "Show Buttons"
    '
    'ConnectionMenuItem
    '
    Me.ConnectionMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectMenuItem, Me.DisconnectMenuItem})
    Me.ConnectionMenuItem.Name = "ConnectionMenuItem"
    Me.ConnectionMenuItem.Size = New System.Drawing.Size(73, 20)
    Me.ConnectionMenuItem.Text = "Connection"
    '
    'ConnectMenuItem
    '
    Me.ConnectMenuItem.Name = "ConnectMenuItem"
    Me.ConnectMenuItem.Size = New System.Drawing.Size(137, 22)
    Me.ConnectMenuItem.Text = "Connect"
    '
    'DisconnectMenuItem
    '
    Me.DisconnectMenuItem.Name = "DisconnectMenuItem"
    Me.DisconnectMenuItem.Size = New System.Drawing.Size(137, 22)
    Me.DisconnectMenuItem.Text = "Disconnect"
    '
    'HelpMenuItem
    '
    Me.HelpMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutMenuItem})
    Me.HelpMenuItem.Name = "HelpMenuItem"
    Me.HelpMenuItem.Size = New System.Drawing.Size(40, 20)
    Me.HelpMenuItem.Text = "Help"
    '
    'AboutMenuItem
    '
    Me.AboutMenuItem.Name = "AboutMenuItem"
    Me.AboutMenuItem.Size = New System.Drawing.Size(145, 22)
    Me.AboutMenuItem.Text = "About rd320"
    '
    'MainLayoutPanel
    '
    Me.MainLayoutPanel.ColumnCount = 3
    Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
    Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
    Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.MainLayoutPanel.Controls.Add(Me.S320Display, 0, 0)
    Me.MainLayoutPanel.Controls.Add(Me.CloseButton, 2, 1)
    Me.MainLayoutPanel.Controls.Add(Me.DisconnectButton, 1, 1)
    Me.MainLayoutPanel.Controls.Add(Me.ConnectButton, 0, 1)
    Me.MainLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.MainLayoutPanel.Location = New System.Drawing.Point(0, 24)
    Me.MainLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
    Me.MainLayoutPanel.Name = "MainLayoutPanel"
    Me.MainLayoutPanel.RowCount = 2
    Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
    Me.MainLayoutPanel.Size = New System.Drawing.Size(427, 424)
    Me.MainLayoutPanel.TabIndex = 6
    '
    'MainForm
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(427, 448)
    Me.Controls.Add(Me.MainLayoutPanel)
    Me.Controls.Add(Me.MainMenu)
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.Name = "MainForm"
    Me.Text = "rd320"
    Me.MainMenu.ResumeLayout(False)
    Me.MainMenu.PerformLayout()
    Me.MainLayoutPanel.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents CloseButton As System.Windows.Forms.Button
  Friend WithEvents ConnectButton As System.Windows.Forms.Button
  Friend WithEvents DisconnectButton As System.Windows.Forms.Button
  Friend WithEvents S320Display As EvriVia.PrisaTec.S320DisplayControl
  Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
  Friend WithEvents FileMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents QuitMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ConnectionMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ConnectMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents DisconnectMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents AboutMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MainLayoutPanel As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents ViewMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SizeMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SmallSizeMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents LargeSizeMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ShowButtonsMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
