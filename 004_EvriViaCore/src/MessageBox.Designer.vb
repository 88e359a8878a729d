<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageBox
  Inherits System.Windows.Forms.Form

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
      If disposing AndAlso PictureBox.Image IsNot Nothing Then
        PictureBox.Image.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.TextBox = New System.Windows.Forms.TextBox()
    Me.PictureBox = New System.Windows.Forms.PictureBox()
    Me.MainTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
    Me.ButtonTableLayout = New System.Windows.Forms.TableLayoutPanel()
    CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.MainTableLayoutPanel.SuspendLayout()
    Me.SuspendLayout()
    '
    'TextBox
    '
    Me.TextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBox.Location = New System.Drawing.Point(74, 3)
    Me.TextBox.Multiline = True
    Me.TextBox.Name = "TextBox"
    Me.TextBox.ReadOnly = True
    Me.TextBox.Size = New System.Drawing.Size(333, 115)
    Me.TextBox.TabIndex = 3
    '
    'PictureBox
    '
    Me.PictureBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.PictureBox.Location = New System.Drawing.Point(3, 3)
    Me.PictureBox.Name = "PictureBox"
    Me.PictureBox.Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)
    Me.PictureBox.Size = New System.Drawing.Size(65, 115)
    Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
    Me.PictureBox.TabIndex = 0
    Me.PictureBox.TabStop = False
    '
    'MainTableLayoutPanel
    '
    Me.MainTableLayoutPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MainTableLayoutPanel.ColumnCount = 2
    Me.MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.MainTableLayoutPanel.Controls.Add(Me.PictureBox, 0, 0)
    Me.MainTableLayoutPanel.Controls.Add(Me.TextBox, 1, 0)
    Me.MainTableLayoutPanel.Controls.Add(Me.ButtonTableLayout, 0, 1)
    Me.MainTableLayoutPanel.Location = New System.Drawing.Point(13, 13)
    Me.MainTableLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
    Me.MainTableLayoutPanel.Name = "MainTableLayoutPanel"
    Me.MainTableLayoutPanel.RowCount = 2
    Me.MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.MainTableLayoutPanel.Size = New System.Drawing.Size(410, 151)
    Me.MainTableLayoutPanel.TabIndex = 4
    '
    'ButtonTableLayout
    '
    Me.ButtonTableLayout.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ButtonTableLayout.ColumnCount = 2
    Me.MainTableLayoutPanel.SetColumnSpan(Me.ButtonTableLayout, 2)
    Me.ButtonTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.ButtonTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.ButtonTableLayout.Location = New System.Drawing.Point(0, 121)
    Me.ButtonTableLayout.Margin = New System.Windows.Forms.Padding(0)
    Me.ButtonTableLayout.Name = "ButtonTableLayout"
    Me.ButtonTableLayout.RowCount = 1
    Me.ButtonTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.ButtonTableLayout.Size = New System.Drawing.Size(410, 30)
    Me.ButtonTableLayout.TabIndex = 4
    '
    'MessageBox
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(432, 173)
    Me.Controls.Add(Me.MainTableLayoutPanel)
    Me.MaximizeBox = False
    Me.MinimumSize = New System.Drawing.Size(350, 150)
    Me.Name = "MessageBox"
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "MessageBox"
    CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
    Me.MainTableLayoutPanel.ResumeLayout(False)
    Me.MainTableLayoutPanel.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
  Friend WithEvents TextBox As System.Windows.Forms.TextBox
  Friend WithEvents MainTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents ButtonTableLayout As System.Windows.Forms.TableLayoutPanel
End Class
