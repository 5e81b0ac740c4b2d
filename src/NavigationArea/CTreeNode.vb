' Extends the WinForms tree node with a key, a child index, a data-set state that picks the node's
' image, and a lock flag that greys the node and moves the tree's selection off it. Locking runs
' UpdateSelectedNode, which collapses the node and, if the selection is on the node or below it,
' searches siblings first and then the parent chain for the nearest unlocked node. The shadowed
' navigation properties cast base nodes to CTreeNode, so every node placed in the tree must be of
' this type. Image indexes are GroupTreeNodeStates values and rely on the owning CTreeView's image
' list being filled in that enum order.
Imports System.Windows.Forms

Namespace NavigationArea

  Public Class CTreeNode
    Inherits TreeNode

#Region " Constructors / Destructor "

    ''' <summary>
    ''' The key is held in the base Name property, which Key reads back, so GetTreeNode and
    ''' IsDescendantOf match nodes by Name.
    ''' </summary>
    Public Sub New(ByVal aKey As String, ByVal aChildIndex As Integer)
      MyBase.New()
      MyBase.Name = aKey
      m_ChildIndex = aChildIndex
    End Sub

    ''' <summary>
    ''' Private so that no node can be created without a key and a child index.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region " CTreeNode Properties "

    Public ReadOnly Property Key() As String
      Get
        Return Name
      End Get
    End Property

    Public ReadOnly Property ChildIndex() As Integer
      Get
        Return m_ChildIndex
      End Get
    End Property

    Public Property DataState() As NodeDataSetStates
      Get
        Return m_DataSetState
      End Get
      Set(ByVal Value As NodeDataSetStates)
        ' Only a real change redraws; the image is recomputed from the new state together with the
        ' node's current leaf and expansion status.
        If m_DataSetState <> Value Then
          m_DataSetState = Value
          UpdateTreeNodeImage()
        End If
      End Set
    End Property

    Public Property Locked() As Boolean
      Get
        Return m_Locked
      End Get
      Set(ByVal Value As Boolean)
        ' Order matters: the node is collapsed and the selection moved before the colour turns
        ' grey. Unlocking only restores the colour and leaves the selection where it is.
        If m_Locked <> Value Then
          m_Locked = Value
          UpdateSelectedNode()
          UpdateForeColor()
        End If
      End Set
    End Property

    Public Property ExpansionHandlingNeeded() As Boolean
      Get
        Return m_ExpansionHandlingNeeded
      End Get
      Set(ByVal Value As Boolean)
        m_ExpansionHandlingNeeded = Value
      End Set
    End Property

    ''' <summary>
    ''' Each shadowed navigation property casts the base result with CType, so a plain TreeNode
    ''' anywhere in the tree makes it throw InvalidCastException; a missing neighbour comes back as
    ''' Nothing.
    ''' </summary>
    Public Shadows ReadOnly Property FirstNode() As CTreeNode
      Get
        Return CType(MyBase.FirstNode, CTreeNode)
      End Get
    End Property

    Public Shadows ReadOnly Property LastNode() As CTreeNode
      Get
        Return CType(MyBase.LastNode, CTreeNode)
      End Get
    End Property

    Public Shadows ReadOnly Property NextNode() As CTreeNode
      Get
        Return CType(MyBase.NextNode, CTreeNode)
      End Get
    End Property

    Public Shadows ReadOnly Property NextVisibleNode() As CTreeNode
      Get
        Return CType(MyBase.NextVisibleNode, CTreeNode)
      End Get
    End Property

    Public Shadows ReadOnly Property PrevNode() As CTreeNode
      Get
        Return CType(MyBase.PrevNode, CTreeNode)
      End Get
    End Property

    Public Shadows ReadOnly Property PrevVisibleNode() As CTreeNode
      Get
        Return CType(MyBase.PrevVisibleNode, CTreeNode)
      End Get
    End Property

    Public Shadows ReadOnly Property Parent() As CTreeNode
      Get
        Return CType(MyBase.Parent, CTreeNode)
      End Get
    End Property

    Public Shadows ReadOnly Property TreeView() As CTreeView
      Get
        Return CType(MyBase.TreeView, CTreeView)
      End Get
    End Property

    Public Shadows Property ForeColor() As Color
      Get
        Return m_ForeColor
      End Get
      Set(ByVal Value As Color)
        ' The requested colour is kept in m_ForeColor and only reaches the base while the node is
        ' unlocked, so a colour set on a locked node shows once the node is unlocked.
        If Not m_ForeColor.Equals(Value) Then
          m_ForeColor = Value
          UpdateForeColor()
        End If
      End Set
    End Property

    Private Sub UpdateForeColor()
      If m_Locked Then
        MyBase.ForeColor = System.Drawing.SystemColors.GrayText
      Else
        ' Until ForeColor has been set, m_ForeColor is Color.Empty, which the base node treats as
        ' the tree's own colour.
        MyBase.ForeColor = ForeColor
      End If
    End Sub

#End Region

#Region " CTreeNode Methods "

    ''' <summary>
    ''' Reads TreeView.SelectedNode, so a node must be inside a CTreeView when it is locked.
    ''' Example: locking folder F while its grandchild G is selected finds that G descends from F
    ''' and moves the selection to F's nearest unlocked neighbour, or clears it when none exists.
    ''' </summary>
    Private Sub UpdateSelectedNode()
      If m_Locked Then
        If Me.IsExpanded Then
          Me.Collapse()
        End If

        Dim lSelectedNode As CTreeNode = TreeView.SelectedNode
        If lSelectedNode IsNot Nothing Then
          If (Key = lSelectedNode.Key) Or lSelectedNode.IsDescendantOf(Me) Then
            TreeView.SelectedNode = GetNearUnlockedNode(Me)
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Search order: previous sibling, earlier siblings nearest first, next sibling, later
    ''' siblings, then the parent; if the parent is locked the same search repeats from the parent.
    ''' Example: with siblings A, B (locked), C, locking C checks B, then finds A. Returns Nothing
    ''' when the search runs out at top level.
    ''' </summary>
    Private Function GetNearUnlockedNode(ByVal aTreeNode As CTreeNode) As CTreeNode
      If aTreeNode Is Nothing Then
        Throw New NullReferenceException
      End If

      If aTreeNode.PrevNode IsNot Nothing Then
        If Not aTreeNode.PrevNode.Locked Then
          Return aTreeNode.PrevNode
        End If
        Dim lNode As CTreeNode = GetPreviousUnlockedNode(aTreeNode.PrevNode)
        If Not lNode Is Nothing Then
          If Not lNode.Locked Then Return lNode
        End If
      End If

      If aTreeNode.NextNode IsNot Nothing Then
        If Not aTreeNode.NextNode.Locked Then
          Return aTreeNode.NextNode
        End If
        Dim lNode As CTreeNode = GetNextUnlockedNode(aTreeNode.NextNode)
        If Not lNode Is Nothing Then
          If Not lNode.Locked Then Return lNode
        End If
      End If

      If aTreeNode.Parent IsNot Nothing Then
        If Not aTreeNode.Parent.Locked Then
          Return aTreeNode.Parent
        End If
        Return GetNearUnlockedNode(aTreeNode.Parent)
      Else
        Return Nothing
      End If

    End Function

    ''' <summary>
    ''' Walks leftwards from aTreeNode, skipping locked siblings, and returns Nothing once the first
    ''' sibling is passed without a match.
    ''' </summary>
    Private Function GetPreviousUnlockedNode(ByVal aTreeNode As CTreeNode) As CTreeNode
      If aTreeNode Is Nothing Then
        Throw New NullReferenceException
      End If

      If aTreeNode.PrevNode IsNot Nothing Then
        If Not aTreeNode.PrevNode.Locked Then Return aTreeNode.PrevNode
        ' search previous
        Return GetPreviousUnlockedNode(aTreeNode.PrevNode)
      Else
        ' No more previous nodes
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Mirror of GetPreviousUnlockedNode, walking rightwards through later siblings.
    ''' </summary>
    Private Function GetNextUnlockedNode(ByVal aTreeNode As CTreeNode) As CTreeNode
      If aTreeNode Is Nothing Then
        Throw New NullReferenceException
      End If

      If aTreeNode.NextNode IsNot Nothing Then
        If Not aTreeNode.NextNode.Locked Then Return aTreeNode.NextNode
        'Search next
        Return GetNextUnlockedNode(aTreeNode.NextNode)
      Else
        'No more next nodes
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' The two indexes chosen here are positions in the tree's image list: one for the normal image
    ''' and a Selected variant shown while the node is selected. Leaf means no children at the time
    ''' of the call, so adding a first child needs another call to switch to a collapsed or expanded
    ''' image. Any state other than the two modified ones uses the Initial images.
    ''' </summary>
    Public Sub UpdateTreeNodeImage()
      Dim lImageDataIndex As Integer
      Dim lImageExpIndex As Integer

      Dim lSelected As Boolean = IsSelected
      Dim lIsLeaf As Boolean = Nodes.Count = 0
      lImageDataIndex = GroupTreeNodeStates.nsInitial
      lImageExpIndex = GroupTreeNodeStates.nsInitialSelected

      Select Case m_DataSetState
        Case NodeDataSetStates.ValidModified
          If lIsLeaf Then
            lImageDataIndex = GroupTreeNodeStates.nsLeafValidModified
            lImageExpIndex = GroupTreeNodeStates.nsLeafValidModifiedSelected
          Else
            If IsExpanded Then
              lImageDataIndex = GroupTreeNodeStates.nsExpandedValidModified
              lImageExpIndex = GroupTreeNodeStates.nsExpandedValidModifiedSelected
            Else
              lImageDataIndex = GroupTreeNodeStates.nsCollapsedValidModified
              lImageExpIndex = GroupTreeNodeStates.nsCollapsedValidModifiedSelected
            End If
          End If
        Case NodeDataSetStates.InvalidModified
          If lIsLeaf Then
            lImageDataIndex = GroupTreeNodeStates.nsLeafInvalidModified
            lImageExpIndex = GroupTreeNodeStates.nsLeafInvalidModifiedSelected
          Else
            If IsExpanded Then
              lImageDataIndex = GroupTreeNodeStates.nsExpandedInvalidModified
              lImageExpIndex = GroupTreeNodeStates.nsExpandedInvalidModifiedSelected
            Else
              lImageDataIndex = GroupTreeNodeStates.nsCollapsedInvalidModified
              lImageExpIndex = GroupTreeNodeStates.nsCollapsedInvalidModifiedSelected
            End If
          End If
        Case Else
          If lIsLeaf Then
            lImageDataIndex = GroupTreeNodeStates.nsLeafInitial
            lImageExpIndex = GroupTreeNodeStates.nsLeafInitialSelected
          Else
            If IsExpanded Then
              lImageDataIndex = GroupTreeNodeStates.nsExpandedInitial
              lImageExpIndex = GroupTreeNodeStates.nsExpandedInitialSelected
            Else
              lImageDataIndex = GroupTreeNodeStates.nsCollapsedInitial
              lImageExpIndex = GroupTreeNodeStates.nsCollapsedInitialSelected
            End If
          End If
      End Select

      ImageIndex = lImageDataIndex
      SelectedImageIndex = lImageExpIndex
    End Sub

    ''' <summary>
    ''' Refreshes this node first and then every descendant, depth first.
    ''' </summary>
    Public Sub UpdateTreeNodesImages()
      UpdateTreeNodeImage()

      For Each vNode As CTreeNode In Nodes
        vNode.UpdateTreeNodesImages()
      Next
    End Sub

    Public Function GetNearUnlockedNode() As CTreeNode
      Return GetNearUnlockedNode(Me)
    End Function

    ''' <summary>
    ''' Climbs the parent chain comparing keys, so a node is never its own descendant, and two nodes
    ''' sharing a key count as the same ancestor. Example: in A &gt; B &gt; C, C.IsDescendantOf(A)
    ''' checks B, then A, and returns True.
    ''' </summary>
    Public Function IsDescendantOf(ByVal aTreeNode As CTreeNode) As Boolean
      If aTreeNode Is Nothing Then
        Return False
      End If

      If Me.Parent Is Nothing Then
        Return False
      ElseIf Me.Parent.Key = aTreeNode.Key Then
        Return True
      Else
        Return Me.Parent.IsDescendantOf(aTreeNode)
      End If
    End Function

#End Region

#Region " CTreeNode Variables "
    Private m_ChildIndex As Integer
    Private m_DataSetState As NodeDataSetStates
    Private m_Locked As Boolean
    Private m_ExpansionHandlingNeeded As Boolean
    Private m_ForeColor As Color
#End Region

  End Class

End Namespace
