' A tree view for the navigation area that works only with CTreeNode items, blocks selection and
' expansion of locked nodes, keeps node images in step with expansion, and offers a right-click
' menu of help, read and write commands. A right mouse press records the node under the cursor;
' the menu's popup and item clicks are then re-raised as ContextMenuPopup and ContextMenuClick
' carrying that node, and GetGuiCommunicationRequestByMenuItem turns the clicked item's menu
' position into a request. GetDictionaryText replaces the menu texts from a data server. Images go
' into the image list in GroupTreeNodeStates order, which the nodes' image indexes rely on.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Model.DataBinding

Namespace NavigationArea

  Public Class CTreeView

    Public Sub New()
      MyBase.New()

      ' This call is required by the Windows.Forms Form Designer.
      InitializeComponent()
      ' Builds the context menu after the designer setup; the item positions it creates must match
      ' MenuItemsId.
      PostInitializeComponent()
      ' Add any initialization after the InitializeComponent()
    End Sub

#Region " API Declarations "

    ''' <summary>
    ''' 64-bit entry points; the wrappers further down choose between these and the 32-bit ones by
    ''' pointer size.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowLongPtr")> _
    Private Shared Function GetWindowLongPtr64(ByVal hWnd As HandleRef, ByVal nIndex As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowLongPtr")> _
    Private Shared Function SetWindowLongPtr64(ByVal hWnd As HandleRef, ByVal nIndex As Integer, ByVal dwStyle As IntPtr) As IntPtr
    End Function

#Region " Private Declarations "

    <DllImport("user32.dll", EntryPoint:="GetWindowLong")> _
    Private Shared Function GetWindowLong32(ByVal hWnd As HandleRef, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowLong")> _
    Private Shared Function SetWindowLong32(ByVal hWnd As HandleRef, ByVal nIndex As Integer, ByVal dwStyle As Integer) As Integer
    End Function
#End Region

#End Region

#Region " API Constants "
    ''' <summary>
    ''' GWL_STYLE selects the window style word; TVS_NOTOOLTIPS is the tree style bit that turns
    ''' node tooltips off.
    ''' </summary>
    Private Const GWL_STYLE As Integer = -16
    Private Const TVS_NOTOOLTIPS As Integer = &H80
#End Region

#Region " CTreeView Methods "

    ''' <summary>
    ''' Kept in a field so MouseDown can detach and reattach it without losing its items.
    ''' </summary>
    Private WithEvents m_ContextMenu As System.Windows.Forms.ContextMenu = New System.Windows.Forms.ContextMenu
    Public Event ContextMenuPopup(ByVal sender As Object, ByVal e As TreeViewEventArgs)
    Public Event ContextMenuClick(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    Private Sub PostInitializeComponent()
      Dim lMenuItem As CMenuItem
      Dim lText As String = vbTab
      Dim clickEventHandler As New System.EventHandler(AddressOf MenuItem_Click)

      SetStyle(ControlStyles.SupportsTransparentBackColor, True)
      ' commom data
      ContextMenu = m_ContextMenu

      '- Open help file
      lMenuItem = New CMenuItem(lText + "Help", clickEventHandler)
      lMenuItem.Shortcut = Shortcut.F1
      ' Help and its separator are inserted at positions 0 and 1; the remaining items are
      ' appended, landing at 2 to 8 as ReadAll, ReadNodeOnly, ReadNodeAndChilds, Separator,
      ' WriteAll, WriteNodeOnly, WriteNodeAndChilds, matching MenuItemsId. Adding, removing or
      ' reordering an item shifts these positions and breaks both GetDictionaryText and
      ' GetGuiCommunicationRequestByMenuItem.
      ContextMenu.MenuItems.Add(MenuItemsId.NodeHelp, lMenuItem)
      '- Separator
      lMenuItem = New CMenuItem("-", clickEventHandler)
      ContextMenu.MenuItems.Add(MenuItemsId.SeparatorHelp, lMenuItem)
      '- Complete Upload
      lMenuItem = New CMenuItem(lText + "Complete Upload from device", clickEventHandler)
      ContextMenu.MenuItems.Add(lMenuItem)
      '- Incomplete Upload
      lMenuItem = New CMenuItem(lText + "Read current directory from device", clickEventHandler)
      ContextMenu.MenuItems.Add(lMenuItem)
      '- Incomplete Upload
      lMenuItem = New CMenuItem(lText + "Read current directory (sub) from device", clickEventHandler)
      ContextMenu.MenuItems.Add(lMenuItem)
      '- Separator
      lMenuItem = New CMenuItem("-", clickEventHandler)
      ContextMenu.MenuItems.Add(lMenuItem)
      '- Complete Download
      lMenuItem = New CMenuItem(lText + "Complete Download to device", clickEventHandler)
      ContextMenu.MenuItems.Add(lMenuItem)
      '- Incomplete Download
      lMenuItem = New CMenuItem(lText + "Write current directory to device", clickEventHandler)
      ContextMenu.MenuItems.Add(lMenuItem)
      '- Incomplete Download
      lMenuItem = New CMenuItem(lText + "Write current directory (sub) to device", clickEventHandler)
      ContextMenu.MenuItems.Add(lMenuItem)
    End Sub

    ''' <summary>
    ''' Handles every item, separators included. Does nothing unless a node was right-clicked, and
    ''' clears the node after raising, so each right-click yields at most one ContextMenuClick.
    ''' </summary>
    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
      If m_RightClickedNode Is Nothing Then Return
      RaiseEvent ContextMenuClick(sender, New TreeViewEventArgs(m_RightClickedNode))
      m_RightClickedNode = Nothing
    End Sub

    ''' <summary>
    ''' Popup leaves the node in place because the item click that follows still needs it.
    ''' </summary>
    Private Sub m_ContextMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles m_ContextMenu.Popup
      If m_RightClickedNode Is Nothing Then Return
      RaiseEvent ContextMenuPopup(sender, New TreeViewEventArgs(m_RightClickedNode))
    End Sub

    ''' <summary>
    ''' Runs on every mouse press: a left press, or a right press on empty space, leaves the node as
    ''' Nothing, which detaches the menu so no popup appears. The menu is also detached while
    ''' ContextMenuAvailable is False, its default value.
    ''' </summary>
    Private Sub CTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
      m_RightClickedNode = Nothing

      If e.Button = MouseButtons.Right Then
        m_RightClickedNode = Me.GetNodeAt(e.X, e.Y)
      End If

      If m_RightClickedNode Is Nothing Or Not m_ContextMenuAvailable Then
        ContextMenu = Nothing
      Else
        ContextMenu = m_ContextMenu
      End If
    End Sub

    ''' <summary>
    ''' Depth-first search that starts with aTreeNode itself and returns the first node whose key
    ''' String.Compare finds equal (case-sensitive, culture-aware); duplicate keys resolve to the
    ''' earliest one in pre-order. aTreeNode must not be Nothing.
    ''' </summary>
    Private Function GetTreeNode(ByVal aNodeId As String, ByVal aTreeNode As CTreeNode) As CTreeNode

      If String.Compare(aTreeNode.Key, aNodeId) = 0 Then
        Return aTreeNode
      End If

      Dim lFound As CTreeNode = Nothing

      For Each lTreeNode As CTreeNode In aTreeNode.Nodes
        lFound = GetTreeNode(aNodeId, lTreeNode)
        If Not lFound Is Nothing Then
          Return lFound
        End If
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Fetches all translated menu texts in one call and writes them onto the items by MenuItemsId
    ''' position. Returns False and leaves the texts unchanged when there is no server or no result;
    ''' both separators keep their text.
    ''' </summary>
    Public Function GetDictionaryText(ByVal aGUIDataServer As IGUIDataServer) As Boolean

      If aGUIDataServer Is Nothing Then Return False
      Dim lKeys() As String = _
        New String() {"GuiTbOpenHelpToolTip", _
        "GuiNaContMenReadAll", _
        "GuiNaContMenReadNodeChilds", _
        "GuiNaContMenReadNodeOnly", _
        "GuiNaContMenWriteAll", _
        "GuiNaContMenWriteNodeChilds", _
        "GuiNaContMenWriteNodeOnly"}
      Dim lValues() As String = aGUIDataServer.GetDictionaryTexts("STRING", lKeys)

      If lValues Is Nothing Then Return False

      ' The keys are not in menu order, so each text is located with Array.IndexOf. The returned
      ' array is assumed to be ordered like lKeys.
      With m_ContextMenu.MenuItems
        .Item(MenuItemsId.NodeHelp).Text = lValues(Array.IndexOf(lKeys, "GuiTbOpenHelpToolTip"))
        .Item(MenuItemsId.ReadAll).Text = lValues(Array.IndexOf(lKeys, "GuiNaContMenReadAll"))
        .Item(MenuItemsId.ReadNodeAndChilds).Text = lValues(Array.IndexOf(lKeys, "GuiNaContMenReadNodeChilds"))
        .Item(MenuItemsId.ReadNodeOnly).Text = lValues(Array.IndexOf(lKeys, "GuiNaContMenReadNodeOnly"))
        .Item(MenuItemsId.WriteAll).Text = lValues(Array.IndexOf(lKeys, "GuiNaContMenWriteAll"))
        .Item(MenuItemsId.WriteNodeAndChilds).Text = lValues(Array.IndexOf(lKeys, "GuiNaContMenWriteNodeChilds"))
        .Item(MenuItemsId.WriteNodeOnly).Text = lValues(Array.IndexOf(lKeys, "GuiNaContMenWriteNodeOnly"))
      End With

      ' The menu is reassigned only while it is attached, so a menu detached by MouseDown stays
      ' detached.
      If Not Me.ContextMenu Is Nothing Then Me.ContextMenu = m_ContextMenu
      Return True
    End Function

    ''' <summary>
    ''' Searches each top-level node's subtree in turn; Nothing when no key matches.
    ''' </summary>
    Public Function GetTreeNode(ByVal aNodeId As String) As CTreeNode
      Dim lFound As CTreeNode = Nothing

      For Each lTreeNode As CTreeNode In Me.Nodes
        lFound = GetTreeNode(aNodeId, lTreeNode)
        If Not lFound Is Nothing Then
          Return lFound
        End If
      Next

      Return Nothing

    End Function

#End Region

#Region " CTreeView Properties "

    Public Property ContextMenuAvailable() As Boolean
      Get
        Return m_ContextMenuAvailable
      End Get
      Set(ByVal Value As Boolean)
        m_ContextMenuAvailable = Value
      End Set
    End Property

    Public Shadows Property SelectedNode() As CTreeNode
      Get
        Return CType(MyBase.SelectedNode, CTreeNode)
      End Get

      Set(ByVal Value As CTreeNode)
        ' Clearing the selection also raises AfterSelect by hand, with a Nothing node, so handlers
        ' learn the tree has no selection. Assigning the node that is already selected does
        ' nothing.
        If Value Is Nothing And MyBase.SelectedNode IsNot Nothing Then
          MyBase.SelectedNode = Nothing
          OnAfterSelect(New TreeViewEventArgs(MyBase.SelectedNode))
        ElseIf Value IsNot MyBase.SelectedNode Then
          MyBase.SelectedNode = Value
        End If
      End Set

    End Property

#End Region

    Private Overloads Shared Function GetWindowLongPtr(ByVal hWnd As HandleRef, ByVal nIndex As Integer) As IntPtr
      ' Check for 64-bit processes
      If (IntPtr.Size = 8) Then
        Return GetWindowLongPtr64(hWnd, nIndex)
      Else
        Return New IntPtr(GetWindowLong32(hWnd, nIndex))
      End If
    End Function

    Private Overloads Shared Function SetWindowLongPtr(ByVal hWnd As HandleRef, ByVal nIndex As Integer, ByVal dwStyle As System.IntPtr) As System.IntPtr
      ' Check for 64-bit processes
      If (IntPtr.Size = 8) Then
        Return SetWindowLongPtr64(hWnd, nIndex, dwStyle)
      Else
        ' ToInt32 narrows the style to the 32 bits the 32-bit entry point takes.
        Return New IntPtr(SetWindowLong32(hWnd, nIndex, dwStyle.ToInt32))
      End If
    End Function

    ''' <summary>
    ''' Tooltips count as visible when the TVS_NOTOOLTIPS bit is clear. Example: a style with bit
    ''' &amp;H80 set reads as hidden; passing True clears that bit and writes the style back,
    ''' passing False sets it. When the style already matches, nothing is written.
    ''' </summary>
    Public Sub SetTreeViewToolTip(ByVal aToolTipsVisible As Boolean)
      Dim lToolTipsVisible As Boolean
      Dim lWinLong As IntPtr
      Dim lhWnd As New HandleRef(Me, Handle)

      lWinLong = GetWindowLongPtr(lhWnd, GWL_STYLE)
      lToolTipsVisible = ((lWinLong.ToInt32 And TVS_NOTOOLTIPS) = 0)

      ' If current status is that what the user requested do nothing
      If lToolTipsVisible = aToolTipsVisible Then Return
      ' else change the status
      If aToolTipsVisible Then
        lWinLong = New IntPtr(lWinLong.ToInt32 And Not TVS_NOTOOLTIPS)
      Else
        lWinLong = New IntPtr(lWinLong.ToInt32 Or TVS_NOTOOLTIPS)
      End If
      SetWindowLongPtr(lhWnd, GWL_STYLE, lWinLong)
      Return
    End Sub

    ''' <summary>
    ''' Replaces each image in place at the position equal to its enum value, so the list must
    ''' already hold an entry for every value; with no list yet it builds one instead.
    ''' </summary>
    Public Sub RestoreDefaultTreeViewImages()
      Using lcComponents As New CComponents()
        If ImageList Is Nothing Then
          InitializeDefaultTreeViewImages()
          Return
        End If
        For Each vGroupTreeNodeStates As GroupTreeNodeStates In [Enum].GetValues(GetType(GroupTreeNodeStates))
          ImageList.Images.Item(vGroupTreeNodeStates) = _
            lcComponents.GetTreeNodeImage(vGroupTreeNodeStates)
        Next vGroupTreeNodeStates
      End Using
    End Sub

    ''' <summary>
    ''' Images are appended in the order Enum.GetValues returns, ascending by value, so position and
    ''' enum value agree only while the values run 0, 1, 2 and so on without gaps; node ImageIndex
    ''' values depend on that.
    ''' </summary>
    Public Sub InitializeDefaultTreeViewImages()
      Using lcComponents As New CComponents()
        If ImageList Is Nothing Then
          ImageList = New System.Windows.Forms.ImageList()
        Else
          ImageList.Images.Clear()
        End If
        For Each vGroupTreeNodeStates As GroupTreeNodeStates In [Enum].GetValues(GetType(GroupTreeNodeStates))
          ImageList.Images.Add(lcComponents.GetTreeNodeImage(vGroupTreeNodeStates))
        Next vGroupTreeNodeStates
      End Using
    End Sub

    ''' <summary>
    ''' Walks every top-level node, and through it every descendant, recomputing images from current
    ''' states.
    ''' </summary>
    Public Sub UpdateTreeViewImages()

      For Each vTreeNode As CTreeNode In Nodes
        vTreeNode.UpdateTreeNodesImages()
      Next
    End Sub

    ''' <summary>
    ''' Each value is the position of its item in the context menu as built in
    ''' PostInitializeComponent.
    ''' </summary>
    Friend Enum MenuItemsId
      NodeHelp
      SeparatorHelp
      ReadAll
      ReadNodeOnly
      ReadNodeAndChilds
      Separator
      WriteAll
      WriteNodeOnly
      WriteNodeAndChilds

    End Enum

    ''' <summary>
    ''' Maps by the item's Index, its position within the menu; help, both separators and any
    ''' unmapped position give None.
    ''' </summary>
    Public Function GetGuiCommunicationRequestByMenuItem(ByVal aMenuItem As CMenuItem) As GuiCommunicationRequest

      If aMenuItem Is Nothing Then Return GuiCommunicationRequest.None
      Select Case aMenuItem.Index

        Case MenuItemsId.ReadAll
          Return GuiCommunicationRequest.ReadAll

        Case MenuItemsId.ReadNodeAndChilds
          Return GuiCommunicationRequest.ReadNodeChilds

        Case MenuItemsId.ReadNodeOnly
          Return GuiCommunicationRequest.ReadNodeOnly

        Case MenuItemsId.WriteAll
          Return GuiCommunicationRequest.WriteAll

        Case MenuItemsId.WriteNodeAndChilds
          Return GuiCommunicationRequest.WriteNodeChilds

        Case MenuItemsId.WriteNodeOnly
          Return GuiCommunicationRequest.WriteNodeOnly
      End Select

      Return GuiCommunicationRequest.None
    End Function

#Region " Member Variables "
    Private m_RightClickedNode As TreeNode
    Private m_ContextMenuAvailable As Boolean
#End Region

#Region " Protected Overrides Methods "

    ''' <summary>
    ''' Message &amp;H14 is answered with a zero result and not passed on, so its default handling
    ''' never runs; every other message goes to the base.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
      Select Case m.Msg
        Case &H14
          m.Result = IntPtr.Zero
        Case Else
          MyBase.WndProc(m)
      End Select
    End Sub

#End Region

#Region " Private Methods "

    Private Sub CTreeView_AfterExpand(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterExpand

      ' The cast throws InvalidCastException if a plain TreeNode is ever added to this tree.
      Dim lTreeNode As CTreeNode = CType(e.Node, CTreeNode)
      lTreeNode.UpdateTreeNodeImage()
      ' There are bugs when the expanded node has more than one level below
      ' update the images of the child nodes
      For Each vNode As CTreeNode In lTreeNode.Nodes
        vNode.UpdateTreeNodeImage()
      Next vNode

    End Sub

    Private Sub CTreeView_AfterCollapse(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterCollapse

      Dim lTreeNode As CTreeNode = CType(e.Node, CTreeNode)
      ' Collapsing swaps the node's image from the expanded set to the collapsed set.
      lTreeNode.UpdateTreeNodeImage()

    End Sub

    Private Sub CTreeView_BeforeSelect(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Me.BeforeSelect

      Dim lTreeNode As CTreeNode = CType(e.Node, CTreeNode)
      ' Cancelling here keeps a locked node from ever being selected; BeforeExpand below does the
      ' same for expansion, so a node collapsed when locked stays closed.
      If lTreeNode.Locked Then
        e.Cancel = True
      End If

    End Sub

    Private Sub CTreeView_BeforeExpand(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Me.BeforeExpand

      Dim lTreeNode As CTreeNode = CType(e.Node, CTreeNode)
      If lTreeNode.Locked Then
        e.Cancel = True
      End If

    End Sub

#End Region

  End Class

End Namespace
