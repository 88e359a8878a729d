' Finds controllers on the network and lets the user pick one that has a remote display. When the
' dialog is shown, StartDiscovery creates a Discoverer and hooks its events. The events are first
' passed to the UI thread, then ControllerFound adds one list item per reply and DiscoveryDone
' unhooks them, sorts the list and groups it by display capability. While discovery runs, the
' Discover, OK and Cancel buttons are disabled and the form cannot close. On load and close,
' window placement, view mode and column widths are restored from and saved to My.Settings.
Imports EvriVia.S320.Controller
Imports System.Windows.Forms.ColumnClickEventArgs
Imports System.Net


Public Class DiscoverDialog
    Inherits BaseForm

    ''' <summary>
    ''' A list item built from one DiscoveryData reply. Its Text is the host name, or the address if
    ''' the name cannot be resolved, and its subitems follow the Columns order.
    ''' </summary>
    Public Class DiscoveredController
        Inherits ListViewItem

        Private mData As DiscoveryData

        Public ReadOnly Property IPAddress() As IPAddress  'dotted quad when shown as string 
            Get
                Return mData.LanAddr
            End Get
        End Property

        Public ReadOnly Property HasRemoteDisplay() As Boolean
            Get
                Return mData.HasRemoteDisplay
            End Get
        End Property

        ''' <summary>
        ''' The ordinals match the item's column positions: Name is the item Text at 0, then
        ''' subitems Address 1, Serial 2 and OSVersion 3, as added in the constructor.
        ''' </summary>
        Public Enum Columns
            Name
            Address
            Serial
            OSVersion
        End Enum

        Public Sub New(ByVal Data As DiscoveryData, ByVal ControllerListView As ListView)
            mData = Data
            ' GetHostEntry does a synchronous reverse lookup. Any failure falls back to the dotted
            ' address, so Text is never left empty by a lookup error.
            Try
                Me.Text = Dns.GetHostEntry(Data.LanAddr).HostName
            Catch ex As Exception
                Me.Text = Data.LanAddr.ToString
            End Try
            Me.SubItems.Add(Data.LanAddr.ToString)
            Me.SubItems.Add(Data.Serial)
            Me.SubItems.Add(Data.OSVersion)
            ' Image index 0 or 1 selects the display or no-display icon, in the order both image
            ' lists are filled in the dialog constructor. Controllers without a display are also
            ' drawn gray on every subitem.
            If Data.HasRemoteDisplay Then
                Me.ImageIndex = 0
            Else
                Me.ImageIndex = 1
                Me.ForeColor = Color.Gray
                Dim Subitem As ListViewItem.ListViewSubItem
                For Each Subitem In Me.SubItems
                    Subitem.ForeColor = Me.ForeColor
                Next
            End If
            ' The division is floating-point, so a RamSize of 1536 shows as "1.5 KB" and 65536
            ' shows as "64 KB".
            Me.ToolTipText = "RAM:" & vbTab & Data.RamSize / 1024 & " KB" & vbNewLine & _
                             "ROM:" & vbTab & Data.RomSize / 1024 & " KB" & vbNewLine & _
                             "MAC:" & vbTab & Data.MacAddress.ToString & vbNewLine & _
                             "Link:" & vbTab
            ' "unknown" wins whenever the controller does not report link state, whatever
            ' LinkConnected holds.
            If Not Data.SupportsLinkConnected Then
                Me.ToolTipText &= "unknown"
            ElseIf Data.LinkConnected Then
                Me.ToolTipText &= "connected"
            Else
                Me.ToolTipText &= "disconnected"
            End If
            If Data.SPXRunning Then
                Me.ToolTipText &= vbNewLine & "SPX:" & vbTab & "running"
            Else
                Me.ToolTipText &= vbNewLine & "SPX:" & vbTab & "stopped"
            End If
        End Sub
    End Class

    ''' <summary>
    ''' These signatures match the event handlers, so BeginInvoke can call the same handler again on
    ''' the UI thread.
    ''' </summary>
    Private Delegate Sub ControllerFoundDelegate(ByVal Source As Discoverer, ByVal Data As DiscoveryData, ByVal S As System.Net.IPEndPoint)
    Private Delegate Sub DiscoveryDoneDelegate(ByVal Source As Discoverer)
    ''' <summary>
    ''' Set only between StartDiscovery and DiscoveryDone, and Nothing otherwise.
    ''' </summary>
    Private mDiscoverer As Discoverer

    ''' <summary>
    ''' Takes every item out of its group and empties the groups, then sorts with
    ''' ListViewItemSorter. It then adds items back in sorted order: group 0 for controllers with a
    ''' remote display, group 1 for the rest. The designer must provide at least two groups, and
    ''' every item must be a DiscoveredController.
    ''' </summary>
    Private Sub SortControllers()
        Dim Controller As DiscoveredController
        For Each Controller In ControllerListView.Items
            Controller.Group = Nothing
        Next

        Dim Group As ListViewGroup
        For Each Group In ControllerListView.Groups
            Group.Items.Clear()
        Next

        ControllerListView.Sort()

        Dim GroupIndex As Integer
        Dim IC As DiscoveredController
        For Each IC In ControllerListView.Items
            If IC.HasRemoteDisplay Then GroupIndex = 0 Else GroupIndex = 1
            ControllerListView.Groups(GroupIndex).Items.Add(IC)
        Next
    End Sub

    ''' <summary>
    ''' If called off the UI thread, it queues itself with BeginInvoke and returns at once without
    ''' waiting. Sorting waits until DiscoveryDone, and items stay unpainted until that method's
    ''' EndUpdate.
    ''' </summary>
    Private Sub ControllerFound(ByVal Source As Discoverer, ByVal Data As DiscoveryData, ByVal S As System.Net.IPEndPoint)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New ControllerFoundDelegate(AddressOf ControllerFound), _
                           New Object() {Source, Data, S})
            Exit Sub
        End If

        Dim Controller As New DiscoveredController(Data, ControllerListView)
        ControllerListView.Items.Add(Controller)
        Me.ControllerCountLabel.Text = ControllerListView.Items.Count.ToString
    End Sub

    ''' <summary>
    ''' Unhooks and drops the Discoverer, so a later discovery starts from a fresh instance.
    ''' Re-enabling Cancel also allows the form to close again. EndUpdate pairs with the BeginUpdate
    ''' in StartDiscovery.
    ''' </summary>
    Private Sub DiscoveryDone(ByVal Source As EvriVia.S320.Controller.Discoverer)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New DiscoveryDoneDelegate(AddressOf DiscoveryDone), _
                           New Object() {Source})
            Exit Sub
        End If

        RemoveHandler mDiscoverer.ControllerFound, AddressOf Me.ControllerFound
        RemoveHandler mDiscoverer.DiscoveryDone, AddressOf Me.DiscoveryDone
        mDiscoverer = Nothing

        Me.DiscoverBtn.Enabled = True
        Me.CancelBtn.Enabled = True

        Me.SortControllers()
        ControllerListView.EndUpdate()
    End Sub

    ''' <summary>
    ''' Clears earlier results and disables the buttons before discovery begins. The disabled
    ''' Discover button keeps a second discovery from starting while this one runs.
    ''' </summary>
    Private Sub StartDiscovery()
        ControllerListView.BeginUpdate()
        ControllerListView.Items.Clear()
        Me.ControllerCountLabel.Text = "0"

        Me.DiscoverBtn.Enabled = False
        Me.OkBtn.Enabled = False
        Me.CancelBtn.Enabled = False

        mDiscoverer = New Discoverer
        AddHandler mDiscoverer.ControllerFound, AddressOf Me.ControllerFound
        AddHandler mDiscoverer.DiscoveryDone, AddressOf Me.DiscoveryDone
        mDiscoverer.BeginDiscovery()
    End Sub

    ''' <summary>
    ''' Clicking the current sort column reverses the order. Clicking another column makes it the
    ''' sort key. The cast relies on the comparer set in the constructor.
    ''' </summary>
    Private Sub ControllerListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ControllerListView.ColumnClick
        Dim Sorter As DiscoveredControllerComparer
        Sorter = CType(ControllerListView.ListViewItemSorter, DiscoveredControllerComparer)
        If Sorter.Column = e.Column Then
            Sorter.ReverseOrder()
        Else
            Sorter.Column = e.Column
        End If
        Me.ControllerListView.BeginUpdate()
        Me.SortControllers()
        Me.ControllerListView.EndUpdate()
    End Sub

    Private Sub ControllerListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerListView.DoubleClick
        ' Double-click acts as OK only when OK is enabled, which means the selected controller has
        ' a remote display.
        If Me.OkBtn.Enabled And (ControllerListView.SelectedIndices.Count > 0) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub ControllerListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerListView.SelectedIndexChanged
        If ControllerListView.SelectedIndices.Count > 0 Then
            Dim IC As DiscoveredController
            IC = CType(ControllerListView.SelectedItems.Item(0), DiscoveredController)
            ' Only the first selected item decides whether OK is enabled.
            Me.OkBtn.Enabled = IC.HasRemoteDisplay
        Else
            Me.OkBtn.Enabled = False
        End If
    End Sub

    Private Sub DiscoverBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiscoverBtn.Click
        StartDiscovery()
    End Sub

    Private Sub DiscoverDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A saved Point or Size that is empty means nothing was stored, so the designer defaults
        ' stay.
        If Not My.Settings.DiscoverDialogPos.IsEmpty Then Me.Location = My.Settings.DiscoverDialogPos
        If Not My.Settings.DiscoverDialogSize.IsEmpty Then Me.Size = My.Settings.DiscoverDialogSize

        Me.ControllerListView.View = My.Settings.DiscoverDialogViewMode

        If Not (My.Settings.DiscoverDialogHeaderWidths Is Nothing) Then
            Dim Header As ColumnHeader
            Dim HeaderWidth As Integer
            For Each Header In Me.ControllerListView.Columns
                If Header.Index < My.Settings.DiscoverDialogHeaderWidths.Count Then
                    HeaderWidth = CInt(My.Settings.DiscoverDialogHeaderWidths.Item(Header.Index))

                    ' Stored widths outside 4 to 999 are ignored, as are indices past the stored
                    ' count.
                    If (HeaderWidth > 3) And (HeaderWidth < 1000) Then
                        Header.Width = HeaderWidth
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub DiscoverDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        StartDiscovery()
    End Sub

    Private Sub DiscoverDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while discovery runs, so the form stays open until DiscoveryDone has
        ' unhooked the handlers.
        e.Cancel = Not Me.CancelBtn.Enabled
    End Sub

    Private Sub DiscoverDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        My.Settings.DiscoverDialogPos = Me.Location
        My.Settings.DiscoverDialogSize = Me.Size

        My.Settings.DiscoverDialogViewMode = Me.ControllerListView.View

        If My.Settings.DiscoverDialogHeaderWidths Is Nothing Then
            My.Settings.DiscoverDialogHeaderWidths = New Collections.ArrayList
        End If
        ' Raising Capacity only reserves room. Columns are visited in index order, so Insert at
        ' Count appends: with 2 stored widths and 4 columns, indices 0 and 1 are overwritten and 2
        ' and 3 are appended.
        If My.Settings.DiscoverDialogHeaderWidths.Capacity < Me.ControllerListView.Columns.Count Then
            My.Settings.DiscoverDialogHeaderWidths.Capacity = Me.ControllerListView.Columns.Count
        End If
        Dim Header As ColumnHeader
        For Each Header In Me.ControllerListView.Columns
            If Header.Index < My.Settings.DiscoverDialogHeaderWidths.Count Then
                My.Settings.DiscoverDialogHeaderWidths.Item(Header.Index) = Header.Width
            Else
                My.Settings.DiscoverDialogHeaderWidths.Insert(Header.Index, Header.Width)
            End If
        Next
    End Sub

    Private Sub ListViewContextMenu_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ListViewContextMenu.ItemClicked
        ' Each menu item's Tag is an integer from 0 to 4 naming a view. Any other value leaves the
        ' view unchanged.
        Select Case CInt(e.ClickedItem.Tag)
            Case 0 'SmallIcon
                ControllerListView.View = System.Windows.Forms.View.SmallIcon
            Case 1 'Tile
                ControllerListView.View = System.Windows.Forms.View.Tile
            Case 2 'LargeIcon
                ControllerListView.View = System.Windows.Forms.View.LargeIcon
            Case 3 'List
                ControllerListView.View = System.Windows.Forms.View.List
            Case 4 'Details
                ControllerListView.View = System.Windows.Forms.View.Details
        End Select
    End Sub

    ''' <summary>
    ''' Returns the first selected item's Text, which is a host name or dotted address. With nothing
    ''' selected, reading item 0 throws, so callers use it only after an OK result.
    ''' </summary>
    Public Function GetController() As String
        Return ControllerListView.SelectedItems.Item(0).Text
    End Function

    Sub New()
        MyBase.New()

        InitializeComponent()

        ' Both lists add the display icon first and the no-display icon second, so ImageIndex 0
        ' and 1 mean the same thing in every view.
        Dim SmallImages As New ImageList
        SmallImages.ImageSize = New System.Drawing.Size(16, 16)
        SmallImages.Images.Add(My.Resources.s320_display_16x16)
        SmallImages.Images.Add(My.Resources.s320_no_display_16x16)

        ControllerListView.SmallImageList = SmallImages

        Dim LargeImages As New ImageList
        LargeImages.ImageSize = New System.Drawing.Size(64, 64)
        LargeImages.Images.Add(My.Resources.s320_display_64x64)
        LargeImages.Images.Add(My.Resources.s320_no_display_64x64)

        ControllerListView.LargeImageList = LargeImages

        ' The list starts sorted by Name in ascending order. ColumnClick casts the sorter back to
        ' this type.
        ControllerListView.ListViewItemSorter = New DiscoveredControllerComparer(DiscoveredController.Columns.Name, SortOrder.Ascending)
    End Sub

End Class
