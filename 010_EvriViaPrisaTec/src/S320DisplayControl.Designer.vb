<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class S320DisplayControl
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
        Me.SevenSegmentDisplay2 = New EvriVia.PrisaTec.SevenSegmentDisplay
        Me.SevenSegmentDisplay1 = New EvriVia.PrisaTec.SevenSegmentDisplay
        Me.SevenSegmentDisplay0 = New EvriVia.PrisaTec.SevenSegmentDisplay
        Me.AlphaNumericDisplay2 = New EvriVia.PrisaTec.AlphaNumericDisplay
        Me.AlphaNumericDisplay1 = New EvriVia.PrisaTec.AlphaNumericDisplay
        Me.AlphaNumericDisplay0 = New EvriVia.PrisaTec.AlphaNumericDisplay
        Me.RightButton = New EvriVia.PrisaTec.S320Button
        Me.LeftButton = New EvriVia.PrisaTec.S320Button
        Me.Logo = New EvriVia.PrisaTec.S320Button
        Me.F3Button = New EvriVia.PrisaTec.S320Button
        Me.F1Button = New EvriVia.PrisaTec.S320Button
        Me.F2Button = New EvriVia.PrisaTec.S320Button
        Me.SuspendLayout()
        '
        'SevenSegmentDisplay2
        '
        Me.SevenSegmentDisplay2.Location = New System.Drawing.Point(10, 220)
        Me.SevenSegmentDisplay2.Name = "SevenSegmentDisplay2"
        Me.SevenSegmentDisplay2.Size = New System.Drawing.Size(264, 60)
        Me.SevenSegmentDisplay2.TabIndex = 81
        '
        'SevenSegmentDisplay1
        '
        Me.SevenSegmentDisplay1.Location = New System.Drawing.Point(10, 115)
        Me.SevenSegmentDisplay1.Name = "SevenSegmentDisplay1"
        Me.SevenSegmentDisplay1.Size = New System.Drawing.Size(264, 60)
        Me.SevenSegmentDisplay1.TabIndex = 80
        '
        'SevenSegmentDisplay0
        '
        Me.SevenSegmentDisplay0.Location = New System.Drawing.Point(10, 10)
        Me.SevenSegmentDisplay0.Name = "SevenSegmentDisplay0"
        Me.SevenSegmentDisplay0.Size = New System.Drawing.Size(264, 60)
        Me.SevenSegmentDisplay0.TabIndex = 79
        '
        'AlphaNumericDisplay2
        '
        Me.AlphaNumericDisplay2.Location = New System.Drawing.Point(280, 220)
        Me.AlphaNumericDisplay2.Name = "AlphaNumericDisplay2"
        Me.AlphaNumericDisplay2.Size = New System.Drawing.Size(132, 45)
        Me.AlphaNumericDisplay2.TabIndex = 78
        '
        'AlphaNumericDisplay1
        '
        Me.AlphaNumericDisplay1.Location = New System.Drawing.Point(280, 115)
        Me.AlphaNumericDisplay1.Name = "AlphaNumericDisplay1"
        Me.AlphaNumericDisplay1.Size = New System.Drawing.Size(132, 45)
        Me.AlphaNumericDisplay1.TabIndex = 77
        '
        'AlphaNumericDisplay0
        '
        Me.AlphaNumericDisplay0.Location = New System.Drawing.Point(280, 10)
        Me.AlphaNumericDisplay0.Name = "AlphaNumericDisplay0"
        Me.AlphaNumericDisplay0.Size = New System.Drawing.Size(132, 45)
        Me.AlphaNumericDisplay0.TabIndex = 76
        '
        'RightButton
        '
        Me.RightButton.LargeImages = New System.Drawing.Bitmap() {My.Resources.Resources.large_btn_r_normal, My.Resources.Resources.large_btn_r_pressed}
        Me.RightButton.Location = New System.Drawing.Point(70, 290)
        Me.RightButton.Name = "RightButton"
        Me.RightButton.SmallImages = New System.Drawing.Bitmap() {My.Resources.Resources.small_btn_r_normal, My.Resources.Resources.small_btn_r_pressed}
        Me.RightButton.TabIndex = 45
        Me.RightButton.TabStop = False
        '
        'LeftButton
        '
        Me.LeftButton.LargeImages = New System.Drawing.Bitmap() {My.Resources.Resources.large_btn_l_normal, My.Resources.Resources.large_btn_l_pressed}
        Me.LeftButton.Location = New System.Drawing.Point(10, 290)
        Me.LeftButton.Name = "LeftButton"
        Me.LeftButton.SmallImages = New System.Drawing.Bitmap() {My.Resources.Resources.small_btn_l_normal, My.Resources.Resources.small_btn_l_pressed}
        Me.LeftButton.TabIndex = 44
        Me.LeftButton.TabStop = False
        '
        'Logo
        '
        Me.Logo.LargeImages = New System.Drawing.Bitmap() {My.Resources.Resources.large_sydania, My.Resources.Resources.large_sydania}
        Me.Logo.Location = New System.Drawing.Point(129, 320)
        Me.Logo.Name = "Logo"
        Me.Logo.SmallImages = New System.Drawing.Bitmap() {My.Resources.Resources.small_sydania, My.Resources.Resources.small_sydania}
        Me.Logo.TabIndex = 40
        Me.Logo.TabStop = False
        '
        'F3Button
        '
        Me.F3Button.LargeImages = New System.Drawing.Bitmap() {My.Resources.Resources.large_btn_f3_normal, My.Resources.Resources.large_btn_f3_pressed}
        Me.F3Button.Location = New System.Drawing.Point(319, 267)
        Me.F3Button.Name = "F3Button"
        Me.F3Button.SmallImages = New System.Drawing.Bitmap() {My.Resources.Resources.small_btn_f3_normal, My.Resources.Resources.small_btn_f3_pressed}
        Me.F3Button.TabIndex = 43
        Me.F3Button.TabStop = False
        '
        'F1Button
        '
        Me.F1Button.LargeImages = New System.Drawing.Bitmap() {My.Resources.Resources.large_btn_f1_normal, My.Resources.Resources.large_btn_f1_pressed}
        Me.F1Button.Location = New System.Drawing.Point(319, 57)
        Me.F1Button.Name = "F1Button"
        Me.F1Button.SmallImages = New System.Drawing.Bitmap() {My.Resources.Resources.small_btn_f1_normal, My.Resources.Resources.small_btn_f1_pressed}
        Me.F1Button.TabIndex = 41
        Me.F1Button.TabStop = False
        '
        'F2Button
        '
        Me.F2Button.LargeImages = New System.Drawing.Bitmap() {My.Resources.Resources.large_btn_f2_normal, My.Resources.Resources.large_btn_f2_pressed}
        Me.F2Button.Location = New System.Drawing.Point(319, 162)
        Me.F2Button.Name = "F2Button"
        Me.F2Button.SmallImages = New System.Drawing.Bitmap() {My.Resources.Resources.small_btn_f2_normal, My.Resources.Resources.small_btn_f2_pressed}
        Me.F2Button.TabIndex = 42
        Me.F2Button.TabStop = False
        '
        'S320DisplayControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.SevenSegmentDisplay2)
        Me.Controls.Add(Me.SevenSegmentDisplay1)
        Me.Controls.Add(Me.SevenSegmentDisplay0)
        Me.Controls.Add(Me.AlphaNumericDisplay2)
        Me.Controls.Add(Me.AlphaNumericDisplay1)
        Me.Controls.Add(Me.AlphaNumericDisplay0)
        Me.Controls.Add(Me.RightButton)
        Me.Controls.Add(Me.LeftButton)
        Me.Controls.Add(Me.Logo)
        Me.Controls.Add(Me.F3Button)
        Me.Controls.Add(Me.F1Button)
        Me.Controls.Add(Me.F2Button)
        Me.Name = "S320DisplayControl"
        Me.Size = New System.Drawing.Size(420, 380)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Logo As EvriVia.PrisaTec.S320Button
    Friend WithEvents RightButton As EvriVia.PrisaTec.S320Button
    Friend WithEvents LeftButton As EvriVia.PrisaTec.S320Button
    Friend WithEvents F3Button As EvriVia.PrisaTec.S320Button
    Friend WithEvents F1Button As EvriVia.PrisaTec.S320Button
    Friend WithEvents F2Button As EvriVia.PrisaTec.S320Button
    Friend WithEvents AlphaNumericDisplay0 As EvriVia.PrisaTec.AlphaNumericDisplay
    Friend WithEvents AlphaNumericDisplay1 As EvriVia.PrisaTec.AlphaNumericDisplay
    Friend WithEvents AlphaNumericDisplay2 As EvriVia.PrisaTec.AlphaNumericDisplay
    Friend WithEvents SevenSegmentDisplay0 As EvriVia.PrisaTec.SevenSegmentDisplay
    Friend WithEvents SevenSegmentDisplay1 As EvriVia.PrisaTec.SevenSegmentDisplay
    Friend WithEvents SevenSegmentDisplay2 As EvriVia.PrisaTec.SevenSegmentDisplay

End Class
