<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddressDialog
    Inherits EvriVia.rd320.Forms.BaseForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.OkBtn = New System.Windows.Forms.Button
		Me.CancelBtn = New System.Windows.Forms.Button
		Me.Label1 = New System.Windows.Forms.Label
		Me.NameComboBox = New System.Windows.Forms.ComboBox
		Me.DiscoverButton = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'OkBtn
		'
		Me.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.OkBtn.Enabled = False
		Me.OkBtn.Location = New System.Drawing.Point(201, 53)
		Me.OkBtn.Name = "OkBtn"
		Me.OkBtn.Size = New System.Drawing.Size(74, 27)
		Me.OkBtn.TabIndex = 1
		Me.OkBtn.Text = "Ok"
		Me.OkBtn.UseVisualStyleBackColor = True
		'
		'CancelBtn
		'
		Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CancelBtn.Location = New System.Drawing.Point(281, 53)
		Me.CancelBtn.Name = "CancelBtn"
		Me.CancelBtn.Size = New System.Drawing.Size(74, 27)
		Me.CancelBtn.TabIndex = 2
		Me.CancelBtn.Text = "Cancel"
		Me.CancelBtn.UseVisualStyleBackColor = True
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(12, 9)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(84, 13)
		Me.Label1.TabIndex = 3
		Me.Label1.Text = "IP or host name:"
		'
		'NameComboBox
		'
		Me.NameComboBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
		Me.NameComboBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
		Me.NameComboBox.FormattingEnabled = True
		Me.NameComboBox.Location = New System.Drawing.Point(12, 25)
		Me.NameComboBox.Name = "NameComboBox"
		Me.NameComboBox.Size = New System.Drawing.Size(342, 21)
		Me.NameComboBox.TabIndex = 0
		'
		'DiscoverButton
		'
		Me.DiscoverButton.Location = New System.Drawing.Point(12, 53)
		Me.DiscoverButton.Name = "DiscoverButton"
		Me.DiscoverButton.Size = New System.Drawing.Size(74, 27)
		Me.DiscoverButton.TabIndex = 4
		Me.DiscoverButton.Text = "Discover"
		Me.DiscoverButton.UseVisualStyleBackColor = True
		'
		'AddressDialog
		'
		Me.AcceptButton = Me.OkBtn
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.CancelBtn
		Me.ClientSize = New System.Drawing.Size(367, 92)
		Me.Controls.Add(Me.DiscoverButton)
		Me.Controls.Add(Me.NameComboBox)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.CancelBtn)
		Me.Controls.Add(Me.OkBtn)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "AddressDialog"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "S320 Address"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents OkBtn As System.Windows.Forms.Button
	Friend WithEvents CancelBtn As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents NameComboBox As System.Windows.Forms.ComboBox
	Friend WithEvents DiscoverButton As Windows.Forms.Button
End Class
