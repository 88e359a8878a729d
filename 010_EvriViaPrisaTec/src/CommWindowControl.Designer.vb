Option Strict On
Option Explicit On
Option Infer Off
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommWindowControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim MainTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Me.OutputWindow = New System.Windows.Forms.TextBox
        Me.OptionMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EchoMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BufferedLinesMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InputLine = New System.Windows.Forms.TextBox
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Led = New EvriVia.PrisaTec.LedControl
        MainTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        MainTableLayoutPanel.SuspendLayout()
        Me.OptionMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainTableLayoutPanel
        '
        MainTableLayoutPanel.ColumnCount = 2
        MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        MainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        MainTableLayoutPanel.Controls.Add(Me.OutputWindow, 0, 0)
        MainTableLayoutPanel.Controls.Add(Me.InputLine, 0, 1)
        MainTableLayoutPanel.Controls.Add(Me.Led, 1, 1)
        MainTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        MainTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        MainTableLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        MainTableLayoutPanel.Name = "MainTableLayoutPanel"
        MainTableLayoutPanel.RowCount = 2
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        MainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        MainTableLayoutPanel.Size = New System.Drawing.Size(685, 528)
        MainTableLayoutPanel.TabIndex = 0
        '
        'OutputWindow
        '
        Me.OutputWindow.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputWindow.BackColor = System.Drawing.Color.Black
        MainTableLayoutPanel.SetColumnSpan(Me.OutputWindow, 2)
        Me.OutputWindow.ContextMenuStrip = Me.OptionMenu
        Me.OutputWindow.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.OutputWindow.Font = New System.Drawing.Font("Lucida Console", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OutputWindow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.OutputWindow.Location = New System.Drawing.Point(3, 3)
        Me.OutputWindow.Multiline = True
        Me.OutputWindow.Name = "OutputWindow"
        Me.OutputWindow.ReadOnly = True
        Me.OutputWindow.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.OutputWindow.Size = New System.Drawing.Size(679, 489)
        Me.OutputWindow.TabIndex = 1
        Me.OutputWindow.TabStop = False
        Me.ToolTip.SetToolTip(Me.OutputWindow, "Output")
        Me.OutputWindow.WordWrap = False
        '
        'OptionMenu
        '
        Me.OptionMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EchoMenuItem, Me.BufferedLinesMenuItem})
        Me.OptionMenu.Name = "ContextMenuStrip1"
        Me.OptionMenu.Size = New System.Drawing.Size(155, 48)
        Me.OptionMenu.Text = "Options"
        '
        'EchoMenuItem
        '
        Me.EchoMenuItem.Name = "EchoMenuItem"
        Me.EchoMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.EchoMenuItem.Text = "Echo on"
        '
        'BufferedLinesMenuItem
        '
        Me.BufferedLinesMenuItem.Name = "BufferedLinesMenuItem"
        Me.BufferedLinesMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.BufferedLinesMenuItem.Text = "Buffered Lines"
        '
        'InputLine
        '
        Me.InputLine.AcceptsReturn = True
        Me.InputLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputLine.Font = New System.Drawing.Font("Lucida Console", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputLine.Location = New System.Drawing.Point(3, 501)
        Me.InputLine.Name = "InputLine"
        Me.InputLine.Size = New System.Drawing.Size(655, 20)
        Me.InputLine.TabIndex = 0
        Me.ToolTip.SetToolTip(Me.InputLine, "Input")
        '
        'Led
        '
        Me.Led.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Led.BackColor = System.Drawing.SystemColors.Control
        Me.Led.Location = New System.Drawing.Point(664, 498)
        Me.Led.Name = "Led"
        Me.Led.On = False
        Me.Led.Size = New System.Drawing.Size(18, 27)
        Me.Led.TabIndex = 2
        '
        'CommWindowControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(MainTableLayoutPanel)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "CommWindowControl"
        Me.Size = New System.Drawing.Size(685, 528)
        MainTableLayoutPanel.ResumeLayout(False)
        MainTableLayoutPanel.PerformLayout()
        Me.OptionMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InputLine As System.Windows.Forms.TextBox
    Friend WithEvents OutputWindow As System.Windows.Forms.TextBox
    Friend WithEvents Led As EvriVia.PrisaTec.LedControl
    Friend WithEvents OptionMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EchoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BufferedLinesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
