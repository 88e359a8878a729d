' Main window of a display client: it hosts the S320Display control, sizes itself around it, and
' connects a shared DisplayConnection to an address taken from the command line or an address
' dialog. The two properties persist their values in My.Settings and then call SetSize, which
' rebuilds the menu check states and the client size. OnLoad replays the stored settings through
' those setters, and the Shown event then starts the first connection. Closing disconnects and
' saves the window position.
Imports EvriVia.S320.Controller
Imports EvriVia.S320.Controller.Link
Imports EvriVia.PrisaTec
Imports EvriVia.Application

Public Class MainForm
  Inherits BaseForm

  ''' <summary>
  ''' Single connection object, handed to the display control in New so the control and this form
  ''' work on the same instance.
  ''' </summary>
  Private WithEvents mConnection As New DisplayConnection
  ''' <summary>
  ''' Target address, set from the command line or the dialog just before Connect; it is also used
  ''' in the title and the error text.
  ''' </summary>
  Private mS320Addr As String

#Region "Properties"

  Protected Property DisplayStyle() As S320DisplayStyle
    Get
      Return My.Settings.DisplayStyle
    End Get
    Set(ByVal value As S320DisplayStyle)
      My.Settings.DisplayStyle = value
      ' The control must get the new style before SetSize, because SetSize reads S320Display.Size.
      S320Display.DisplayStyle = value
      SetSize()
    End Set
  End Property

  Protected Property ShowButtons() As Boolean
    Get
      Return My.Settings.ShowButtons
    End Get
    Set(ByVal value As Boolean)
      My.Settings.ShowButtons = value
      SetSize()
    End Set
  End Property

#End Region

#Region "Event Handlers"

  Private Sub SmallSizeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SmallSizeMenuItem.Click
    DisplayStyle = S320DisplayStyle.Small
  End Sub

  Private Sub LargeSizeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LargeSizeMenuItem.Click
    DisplayStyle = S320DisplayStyle.Large
  End Sub

  Private Sub ShowButtonsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowButtonsMenuItem.Click
    ShowButtons = Not (ShowButtons)
  End Sub

  Private Sub AboutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutMenuItem.Click
    Dim dlg As New Forms.AboutDlg
    dlg.ShowDialog()
    dlg.Dispose()
  End Sub

  ''' <summary>
  ''' Example: a 300x200 display with 3-pixel margins and a 24-pixel menu gives a client size of
  ''' 306x230, and visible 23-pixel buttons with 6 pixels of vertical margin give 306x259.
  ''' </summary>
  Private Sub SetSize()
    SuspendLayout()

    Dim lClientSize As Size
    Dim displayMargin As Padding
    Dim lShowButtons As Boolean = False

    ' Buttons exist only in Large style. In Small style the ShowButtons setting is kept, but
    ' its menu item is disabled and shown unchecked.
    If DisplayStyle = S320DisplayStyle.Large Then
      If ShowButtons = True Then
        ConnectButton.Show()
        DisconnectButton.Show()
        CloseButton.Show()
        lShowButtons = True
      End If
      ShowButtonsMenuItem.Enabled = True
      ShowButtonsMenuItem.Checked = ShowButtons
    Else
      ConnectButton.Hide()
      DisconnectButton.Hide()
      CloseButton.Hide()
      ShowButtonsMenuItem.Enabled = False
      ShowButtonsMenuItem.Checked = False
    End If

    If DisplayStyle = S320DisplayStyle.Small Then
      SmallSizeMenuItem.Checked = True
      LargeSizeMenuItem.Checked = False
    Else
      SmallSizeMenuItem.Checked = False
      LargeSizeMenuItem.Checked = True
    End If

    lClientSize = S320Display.Size
    displayMargin = S320Display.Margin

    lClientSize.Width += displayMargin.Horizontal
    lClientSize.Height += displayMargin.Vertical + MainMenu.Height

    If lShowButtons = True Then
      lClientSize.Height += (CloseButton.Height + CloseButton.Margin.Vertical)
    End If

    ClientSize = lClientSize
    ' True makes the pending layout run now with the new client size.
    ResumeLayout(True)
  End Sub

  Private Sub Connect()
    Try
      ' The port is fixed. On failure the method returns early, so the Disconnect controls and the
      ' window title keep their old state.
      mConnection.Connect(mS320Addr, 54490)
    Catch ex As Exception
      ErrorMsgBox("Fehler beim Herstellen der Verbindung zu " & mS320Addr & ": " & ex.Message, Nothing)
      Exit Sub
    End Try
    DisconnectButton.Enabled = True
    DisconnectMenuItem.Enabled = True
    Text = "rd320 - " & mS320Addr
  End Sub

  Private Sub Disconnect()
    mConnection.Disconnect()
    DisconnectButton.Enabled = False
    DisconnectMenuItem.Enabled = False
  End Sub

  Private Sub ConnectDialog()
    Dim AddrDlg As New Forms.AddressDialog
    Dim result As DialogResult = AddrDlg.ShowDialog()

    If result = Windows.Forms.DialogResult.OK Then
      ' The name is read before Dispose, while the dialog's controls still exist.
      mS320Addr = AddrDlg.NameComboBox.Text
      AddrDlg.Dispose()
      Connect()
    Else
      AddrDlg.Dispose()
    End If
  End Sub

  Private Sub ConnectButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles ConnectButton.Click, ConnectMenuItem.Click
    ConnectDialog()
  End Sub

  Private Sub DisconnectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectButton.Click, DisconnectMenuItem.Click
    Disconnect()
  End Sub

  Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click, QuitMenuItem.Click
    Close()
  End Sub

  Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    ' Only the first command-line argument is used as the address, and any further arguments are
    ' ignored.
    If Application.CommandLine.Count < 1 Then
      ConnectDialog()
    Else
      mS320Addr = Application.CommandLine.Item(0)
      Connect()
    End If

  End Sub

#End Region

  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)

    ' A stored position is applied only when it is non-empty and both coordinates are
    ' non-negative, otherwise the default location stays.
    If My.Settings.WindowPos.IsEmpty = False Then
      If My.Settings.WindowPos.X >= 0 And My.Settings.WindowPos.Y >= 0 Then
        Me.Location = My.Settings.WindowPos
      End If
    End If

    ' Assigning the stored values through the setters syncs the control and the menus and runs
    ' SetSize.
    DisplayStyle = My.Settings.DisplayStyle
    ShowButtons = My.Settings.ShowButtons

  End Sub

  Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    ' Runs on every close, whether or not a connection was made.
    Disconnect()
    My.Settings.WindowPos = Me.Location
  End Sub

  Public Sub New()
    InitializeComponent()

    ' This comes after InitializeComponent, because S320Display is created there.
    S320Display.Connection = mConnection
  End Sub

End Class
