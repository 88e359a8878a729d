<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class AboutDlg
    Inherits EvriVia.rd320.Forms.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents OKButton As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.ProgramTextBox = New System.Windows.Forms.TextBox()
        Me.InfoTextBox = New System.Windows.Forms.TextBox()
        Dim InfoGroupBox As System.Windows.Forms.GroupBox
        Dim LogoPictureBox As System.Windows.Forms.PictureBox
        Dim MainTableLayoutPanel As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        LogoPictureBox = New System.Windows.Forms.PictureBox()
        Dim ProgramGroupBox As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox()
        InfoGroupBox = New System.Windows.Forms.GroupBox()
        MainTableLayoutPanel.SuspendLayout()
        CType(LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        ProgramGroupBox.SuspendLayout()
        InfoGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainTableLayoutPanel
        '
        MainTableLayoutPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        MainTableLayoutPanel.ColumnCount = 2
        MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        MainTableLayoutPanel.Controls.Add(LogoPictureBox, 0, 0)
        MainTableLayoutPanel.Controls.Add(Me.OKButton, 1, 2)
        MainTableLayoutPanel.Controls.Add(ProgramGroupBox, 1, 0)
        MainTableLayoutPanel.Controls.Add(InfoGroupBox, 1, 1)
        MainTableLayoutPanel.Location = New System.Drawing.Point(12, 12)
        MainTableLayoutPanel.Name = "MainTableLayoutPanel"
        MainTableLayoutPanel.RowCount = 3
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        MainTableLayoutPanel.Size = New System.Drawing.Size(562, 289)
        MainTableLayoutPanel.TabIndex = 0
        '
        'LogoPictureBox
        '
        LogoPictureBox.Anchor = System.Windows.Forms.AnchorStyles.None
        LogoPictureBox.Image = Global.EvriVia.rd320.Forms.My.Resources.Resources.s320_display_64x64
        LogoPictureBox.Location = New System.Drawing.Point(3, 11)
        LogoPictureBox.Name = "LogoPictureBox"
        MainTableLayoutPanel.SetRowSpan(LogoPictureBox, 2)
        LogoPictureBox.Size = New System.Drawing.Size(95, 229)
        LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        LogoPictureBox.TabIndex = 0
        LogoPictureBox.TabStop = False
        '
        'OKButton
        '
        Me.OKButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OKButton.Location = New System.Drawing.Point(459, 255)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(100, 30)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "&OK"
        '
        'ProgramGroupBox
        '
        ProgramGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ProgramGroupBox.Controls.Add(Me.ProgramTextBox)
        ProgramGroupBox.Location = New System.Drawing.Point(104, 3)
        ProgramGroupBox.Name = "ProgramGroupBox"
        ProgramGroupBox.Size = New System.Drawing.Size(455, 120)
        ProgramGroupBox.TabIndex = 1
        ProgramGroupBox.TabStop = False
        ProgramGroupBox.Text = "Program"
        '
        'ProgramTextBox
        '
        Me.ProgramTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ProgramTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ProgramTextBox.Location = New System.Drawing.Point(7, 20)
        Me.ProgramTextBox.Multiline = True
        Me.ProgramTextBox.Name = "ProgramTextBox"
        Me.ProgramTextBox.ReadOnly = True
        Me.ProgramTextBox.Size = New System.Drawing.Size(442, 94)
        Me.ProgramTextBox.TabIndex = 0
        Me.ProgramTextBox.WordWrap = False
        '
        'InfoGroupBox
        '
        InfoGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        InfoGroupBox.Controls.Add(Me.InfoTextBox)
        InfoGroupBox.Location = New System.Drawing.Point(104, 129)
        InfoGroupBox.Name = "InfoGroupBox"
        InfoGroupBox.Size = New System.Drawing.Size(455, 120)
        InfoGroupBox.TabIndex = 2
        InfoGroupBox.TabStop = False
        InfoGroupBox.Text = "Information"
        '
        'InfoTextBox
        '
        Me.InfoTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.InfoTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InfoTextBox.Location = New System.Drawing.Point(6, 19)
        Me.InfoTextBox.Multiline = True
        Me.InfoTextBox.Name = "InfoTextBox"
        Me.InfoTextBox.ReadOnly = True
        Me.InfoTextBox.Size = New System.Drawing.Size(443, 95)
        Me.InfoTextBox.TabIndex = 0
        Me.InfoTextBox.WordWrap = False
        '
        'AboutDlg
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OKButton
        Me.ClientSize = New System.Drawing.Size(586, 313)
        Me.Controls.Add(MainTableLayoutPanel)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(480, 300)
        Me.Name = "AboutDlg"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "About rd320"
        MainTableLayoutPanel.ResumeLayout(False)
        CType(LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        ProgramGroupBox.ResumeLayout(False)
        ProgramGroupBox.PerformLayout()
        InfoGroupBox.ResumeLayout(False)
        InfoGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgramTextBox As System.Windows.Forms.TextBox
    Friend WithEvents InfoTextBox As System.Windows.Forms.TextBox

End Class
