<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DiscoverDialog
    Inherits BaseForm

    'Form overrides Dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim ControllerCountLayout As System.Windows.Forms.TableLayoutPanel
        Dim RemoteDisplayGroup As System.Windows.Forms.ListViewGroup
        Dim DumbDisplayGroup As System.Windows.Forms.ListViewGroup
        Me.ControllerCountLabel = New System.Windows.Forms.Label
        Me.ControllerLabel = New System.Windows.Forms.Label
        Me.OkBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.DiscoverBtn = New System.Windows.Forms.Button
        Me.ControllerListView = New System.Windows.Forms.ListView
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.IPColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.SerialColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.OSVersionColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.ListViewContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SmallIconMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LargeIconMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ListMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DetailsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        ControllerCountLayout = New System.Windows.Forms.TableLayoutPanel
        ControllerCountLayout.SuspendLayout()
        Me.ListViewContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'ControllerCountTableLayoutPanel
        '
        ControllerCountLayout.ColumnCount = 2
        ControllerCountLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        ControllerCountLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ControllerCountLayout.Controls.Add(Me.ControllerCountLabel, 1, 0)
        ControllerCountLayout.Controls.Add(Me.ControllerLabel, 0, 0)
        ControllerCountLayout.Location = New System.Drawing.Point(12, 9)
        ControllerCountLayout.Margin = New System.Windows.Forms.Padding(0)
        ControllerCountLayout.Name = "ControllerCountTableLayoutPanel"
        ControllerCountLayout.RowCount = 1
        ControllerCountLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ControllerCountLayout.Size = New System.Drawing.Size(779, 21)
        ControllerCountLayout.TabIndex = 5
        '
        'ControllerCountLabel
        '
        Me.ControllerCountLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ControllerCountLabel.AutoSize = True
        Me.ControllerCountLabel.Location = New System.Drawing.Point(98, 4)
        Me.ControllerCountLabel.Name = "ControllerCountLabel"
        Me.ControllerCountLabel.Size = New System.Drawing.Size(0, 13)
        Me.ControllerCountLabel.TabIndex = 5
        Me.ControllerCountLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ControllerLabel
        '
        Me.ControllerLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ControllerLabel.AutoSize = True
        Me.ControllerLabel.Location = New System.Drawing.Point(3, 4)
        Me.ControllerLabel.Name = "ControllerLabel"
        Me.ControllerLabel.Size = New System.Drawing.Size(89, 13)
        Me.ControllerLabel.TabIndex = 4
        Me.ControllerLabel.Text = "Controllers found:"
        Me.ControllerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OkBtn
        '
        Me.OkBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkBtn.Location = New System.Drawing.Point(649, 510)
        Me.OkBtn.Name = "OkBtn"
        Me.OkBtn.Size = New System.Drawing.Size(68, 27)
        Me.OkBtn.TabIndex = 1
        Me.OkBtn.Text = "Ok"
        Me.OkBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(723, 510)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(68, 27)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'DiscoverBtn
        '
        Me.DiscoverBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DiscoverBtn.Location = New System.Drawing.Point(12, 510)
        Me.DiscoverBtn.Name = "DiscoverBtn"
        Me.DiscoverBtn.Size = New System.Drawing.Size(74, 27)
        Me.DiscoverBtn.TabIndex = 3
        Me.DiscoverBtn.Text = "Discover"
        Me.DiscoverBtn.UseVisualStyleBackColor = True
        '
        'ControllerListView
        '
        Me.ControllerListView.AllowColumnReorder = True
        Me.ControllerListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ControllerListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.IPColumnHeader, Me.SerialColumnHeader, Me.OSVersionColumnHeader})
        Me.ControllerListView.ContextMenuStrip = Me.ListViewContextMenu
        Me.ControllerListView.FullRowSelect = True
        RemoteDisplayGroup = New System.Windows.Forms.ListViewGroup("Controllers with remote display capability", System.Windows.Forms.HorizontalAlignment.Left)
        RemoteDisplayGroup.Header = "Controllers with remote display capability"
        RemoteDisplayGroup.Name = "RemoteDisplayGroup"
        DumbDisplayGroup = New System.Windows.Forms.ListViewGroup("Controllers without remote display capability", System.Windows.Forms.HorizontalAlignment.Left)
        DumbDisplayGroup.Header = "Controllers without remote display capability"
        DumbDisplayGroup.Name = "DumbDisplayGroup"
        Me.ControllerListView.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {RemoteDisplayGroup, DumbDisplayGroup})
        Me.ControllerListView.HideSelection = False
        Me.ControllerListView.Location = New System.Drawing.Point(12, 33)
        Me.ControllerListView.MultiSelect = False
        Me.ControllerListView.Name = "ControllerListView"
        Me.ControllerListView.ShowItemToolTips = True
        Me.ControllerListView.Size = New System.Drawing.Size(779, 471)
        Me.ControllerListView.TabIndex = 4
        Me.ControllerListView.TileSize = New System.Drawing.Size(220, 80)
        Me.ControllerListView.UseCompatibleStateImageBehavior = False
        Me.ControllerListView.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Tag = "0"
        Me.NameColumnHeader.Text = "Name"
        Me.NameColumnHeader.Width = 200
        '
        'IPColumnHeader
        '
        Me.IPColumnHeader.Tag = "0"
        Me.IPColumnHeader.Text = "IP address"
        Me.IPColumnHeader.Width = 120
        '
        'SerialColumnHeader
        '
        Me.SerialColumnHeader.Tag = "0"
        Me.SerialColumnHeader.Text = "Serial"
        Me.SerialColumnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.SerialColumnHeader.Width = 80
        '
        'OSVersionColumnHeader
        '
        Me.OSVersionColumnHeader.Tag = "0"
        Me.OSVersionColumnHeader.Text = "OS version"
        Me.OSVersionColumnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.OSVersionColumnHeader.Width = 150
        '
        'ListViewContextMenu
        '
        Me.ListViewContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SmallIconMenuItem, Me.TileMenuItem, Me.LargeIconMenuItem, Me.ListMenuItem, Me.DetailsMenuItem})
        Me.ListViewContextMenu.Name = "ListViewContextMenu"
        Me.ListViewContextMenu.ShowImageMargin = False
        Me.ListViewContextMenu.Size = New System.Drawing.Size(115, 114)
        Me.ListViewContextMenu.Text = "List Mode"
        '
        'SmallIconMenuItem
        '
        Me.SmallIconMenuItem.Name = "SmallIconMenuItem"
        Me.SmallIconMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.SmallIconMenuItem.Tag = "0"
        Me.SmallIconMenuItem.Text = "Small icons"
        '
        'TileMenuItem
        '
        Me.TileMenuItem.Name = "TileMenuItem"
        Me.TileMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.TileMenuItem.Tag = "1"
        Me.TileMenuItem.Text = "Tiles"
        '
        'LargeIconMenuItem
        '
        Me.LargeIconMenuItem.Name = "LargeIconMenuItem"
        Me.LargeIconMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.LargeIconMenuItem.Tag = "2"
        Me.LargeIconMenuItem.Text = "Large icons"
        '
        'ListMenuItem
        '
        Me.ListMenuItem.Name = "ListMenuItem"
        Me.ListMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.ListMenuItem.Tag = "3"
        Me.ListMenuItem.Text = "List"
        '
        'DetailsMenuItem
        '
        Me.DetailsMenuItem.Name = "DetailsMenuItem"
        Me.DetailsMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.DetailsMenuItem.Tag = "4"
        Me.DetailsMenuItem.Text = "Details"
        '
        'DiscoverDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(803, 549)
        Me.Controls.Add(ControllerCountLayout)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.DiscoverBtn)
        Me.Controls.Add(Me.ControllerListView)
        Me.MinimumSize = New System.Drawing.Size(400, 250)
        Me.Name = "DiscoverDialog"
        Me.Text = "Discover"
        ControllerCountLayout.ResumeLayout(False)
        ControllerCountLayout.PerformLayout()
        Me.ListViewContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents DiscoverBtn As System.Windows.Forms.Button
    Friend WithEvents ControllerLabel As System.Windows.Forms.Label
    Friend WithEvents ControllerListView As System.Windows.Forms.ListView
    Friend WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents IPColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents SerialColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents OSVersionColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SmallIconMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LargeIconMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetailsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ControllerCountLabel As System.Windows.Forms.Label
End Class
