' Mirrors a hierarchy of navigation nodes in a tree view inside a collapsible panel, applies
' configuration entries to its look, and reports selection and hidden-state changes back through
' ChangedGUI. UpdateGUI is the single entry point: NavigationSetTreeViewStructure stores the root
' node, data server and online mode, applies configuration, and builds the tree with BuildTreeView
' and the recursive SetTreeViewNodes. Later NavigationUpdateNodeStates and user-level changes
' rerun SetTreeViewNodes against the existing tree, which moves nodes between the tree view and
' m_InvisibleNodes instead of rebuilding. SetLanguage and NavigationUpdateNodeStates need the
' structure event first, or they report "No root node" and return rError. Context menu handlers
' depend on the mirror stored by NavigationSetSelectedNode.
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.Model.DataBinding

Namespace NavigationArea
''' <summary>
''' The panel counts as hidden exactly when its Width is 0; collapsing and restoring are done by
''' changing Width, and m_Hidden and m_LastExpandedWidth track that across the handlers below.
''' </summary>
Public Class CNavigationArea

#Region " Component initialization code "
    ''' <summary>
    ''' PostInitializeComponent must run after InitializeComponent, because the tree view it
    ''' configures is created there.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        PostInitializeComponent()
    End Sub

    ''' <summary>
    ''' Gives outside code the inner tree view; code in this class reaches the same control both
    ''' through this property and directly through TreeView1.
    ''' </summary>
    Public ReadOnly Property TreeView() As CTreeView
        Get
            Return TreeView1
        End Get
    End Property

    Private Sub PostInitializeComponent()
        ' The default images fill the tree view's image list before any configuration arrives;
        ' TNI_* entries in SetConfiguration later replace single slots of that list.
        TreeView.InitializeDefaultTreeViewImages()
    End Sub
#End Region

#Region " other initialization "
    ''' <summary>
    ''' Set to the current width each time a hidden-state notification is accepted in
    ''' ChangedGUIHiddenChanged.
    ''' </summary>
    Private m_LastWidth As Integer
    ''' <summary>
    ''' Field initializers run right after MyBase.New and before InitializeComponent, so this and
    ''' the next field read the width the control has at that moment; CNavigationArea_Load and
    ''' ChangedGUIHiddenChanged bring them in line with the real width.
    ''' </summary>
    Private m_Hidden As Boolean = (Me.Width = 0)
    ''' <summary>
    ''' Only positive widths are stored here, so collapsing keeps the last open width: at 200 px, a
    ''' collapse to 0 leaves this at 200, and releasing the toolbar button restores 200.
    ''' </summary>
    Private m_LastExpandedWidth As Integer = Me.Width
    ''' <summary>
    ''' Level passed to IsVisible, IsLocked and IsExpanded on every node; it starts at 0 and changes
    ''' only through the LanguageChanged event.
    ''' </summary>
    Private m_UserLevel As Integer

    ''' <summary>
    ''' Stays Nothing until NavigationSetTreeViewStructure arrives; every tree update path checks it
    ''' first.
    ''' </summary>
    Private m_NavigationRootNode As IGUINavigationNode

    ' Map all navigation nodes which are invisible to acces on it by key.
    Private m_InvisibleNodes As New Hashtable()
#End Region

#Region " private functions "
    ''' <summary>
    ''' Translates a data-side parameter state into the state the tree node uses for its icon; any
    ''' value not listed, including future ones, is shown as Initial.
    ''' </summary>
    Private Function ParameterStateToNodeState(ByVal aParameterState As ParameterState) As NodeDataSetStates
        Select Case aParameterState
            Case ParameterState.Initial
                Return NodeDataSetStates.Initial
            Case ParameterState.ValidModified
                Return NodeDataSetStates.ValidModified
            Case ParameterState.InvalidModified
                Return NodeDataSetStates.InvalidModified
            Case Else ' otherwise
                Return NodeDataSetStates.Initial
        End Select
    End Function

    ''' <summary>
    ''' Returns "" for an empty or Nothing path, keeps a rooted path, and resolves a relative one
    ''' against the application path. For example, "img\node.bmp" with "C:\App" becomes
    ''' "C:\App\img\node.bmp", and "..\img\a.bmp" becomes "C:\img\a.bmp" once GetFullPath normalizes
    ''' it.
    ''' </summary>
    Private Function GetAbsolutePath(ByVal aConfigPath As String, _
                                     ByVal aApplPath As String) As String
        'Checks if incoming parameter is not empty
        If aConfigPath = "" Or aConfigPath Is Nothing Then
            ' The empty result makes SetTreeViewImageList return False, so the entry is reported
            ' as having an invalid value.
            Return ""
        End If
        Dim absolutePath As String

        'Gets root info
        Dim root As String = System.IO.Path.GetPathRoot(aConfigPath)

        'Is the incoming argument relative?
        If root = "" Then
            ' A path such as "\img\a.bmp" has the root "\" and so is not combined here;
            ' GetFullPath then resolves it against the current drive.
            absolutePath = System.IO.Path.Combine(aApplPath, aConfigPath)
        Else
            absolutePath = aConfigPath
        End If

        ' Invalid path characters make GetPathRoot or GetFullPath throw, and nothing in this
        ' method catches that.
        absolutePath = System.IO.Path.GetFullPath(absolutePath)
        Return absolutePath
    End Function

    ''' <summary>
    ''' Loads one bitmap from disk into the image list slot chosen by the node state, and returns
    ''' False for an empty path or a missing file. SetConfiguration turns that False into an
    ''' invalid-value message.
    ''' </summary>
    Private Function SetTreeViewImageList(ByVal aTreeImageList As ImageList, _
                                          ByVal aTreeNodeState As GroupTreeNodeStates, _
                                          ByVal aImgPath As String) As Boolean

        'Check if incoming argument is empty comes from XML file
        If aImgPath = "" Or aImgPath Is Nothing Then
            Return False
        End If

        'Check if file exists for loading
        If Not IO.File.Exists(aImgPath) Then
            Return False
        End If

        'Load image from provided path 
        Dim nodeImage As System.Drawing.Bitmap = New Bitmap(aImgPath)
        If nodeImage Is Nothing Then
            Return False
        End If

        ' Setting Images by index replaces an existing slot, with the enum value used as the
        ' index, so the list must already hold an image at that position.
        aTreeImageList.Images(aTreeNodeState) = nodeImage

        Return True

    End Function

    ''' <summary>
    ''' Set only by the HIDE_NAVIGATION_IF_NO_CHILD_NODES configuration entry.
    ''' </summary>
    Private m_ConfigHiddenIfNoChilds As Boolean = False
    ''' <summary>
    ''' Collapses the panel only when all of these hold: it is open, the tree has exactly one
    ''' top-level node, a root is known, that root has no visible child nodes, and the configuration
    ''' asks for it. The panel is never reopened here.
    ''' </summary>
    Private Sub SetNavigationHiddenIfNoChilds()
        If Me.Width = 0 Then Exit Sub
        ' Only if only treeview 
        If TreeView.Nodes.Count() <> 1 Then Exit Sub

        ' Only if navigation root node is set
        If m_NavigationRootNode Is Nothing Then Exit Sub

        ' Looks up the root tree node by the key of the data root, which BuildTreeView uses for
        ' the single top-level node.
        Dim rootNode As CTreeNode = TreeView1.Nodes(m_NavigationRootNode.Key)
        If rootNode.Nodes.Count() <> 0 Then Exit Sub
        If m_ConfigHiddenIfNoChilds Then
            ' The width change is followed by an explicit notification, so listeners learn of the
            ' collapse even though nothing else reports it here.
            Me.Width = 0
            ChangedGUIHiddenChanged(Me.Width = 0)
        End If
    End Sub

    ''' <summary>
    ''' Asks the tree view to load its localized texts from the data server; a Nothing server is
    ''' silently ignored.
    ''' </summary>
    Private Sub GetDictionaryText(ByVal aGUIDataServer As IGUIDataServer)
        'Application mirror check
        If aGUIDataServer Is Nothing Then
            Exit Sub
        End If

        ' When the tree view finds no text, a plain message event goes out and the current texts
        ' stay in place.
        Dim found As Boolean = TreeView.GetDictionaryText(aGUIDataServer)
        If found = False Then
            ChangedGUI(New CGUIControlEventData("No language text defined", _
                                                Reflection.MethodBase.GetCurrentMethod()), _
                                                Me)
        End If
    End Sub

    ''' <summary>
    ''' Applies each configuration entry once and reports any entry it could not apply. bDone turns
    ''' True only when the value was parsed and applied; an unknown key is sent as a Warning, and a
    ''' known key with a rejected value as an Error. Boolean entries accept only "True" or "False"
    ''' in any letter case, after trimming: " false " is accepted, while "1" or "yes" is reported as
    ''' invalid.
    ''' </summary>
    Private Sub SetConfiguration(ByVal aConfEntries As Hashtable, ByVal applPath As String)
        For Each parKey As String In aConfEntries.Keys()
            ' Leading and trailing blanks are removed so that padded values still match the
            ' Boolean and path checks.
            Dim parVal As String = aConfEntries.Item(parKey).ToString().Trim()
            Dim bDone, bUnknownParameter As Boolean
            ' VB keeps the value of a variable declared inside a loop from one pass to the next,
            ' so both flags are reset here; otherwise a success on one key would hide a failure on
            ' the next.
            bDone = False : bUnknownParameter = False

            Select Case (parKey)
                Case "BACKCOLOR"
                    ' An empty color means the value could not be read, which leaves bDone False
                    ' and leads to an invalid-value message.
                    Dim clr As Color = CGUIHelpers.ColorFromConfiguration(parVal)
                    If Not clr.IsEmpty() Then
                        BackColor = clr
                        bDone = True
                    End If
                Case "FONT"
                    Dim cfgFont As Font = CGUIHelpers.FontFromConfiguration(parVal)
                    If cfgFont IsNot Nothing Then
                        TreeView.Font = cfgFont
                        bDone = True
                    End If
                Case "SHOW_ROOT_LINES"
                    If String.Compare(parVal, Boolean.FalseString, True) = 0 _
                        Or String.Compare(parVal, Boolean.TrueString, True) = 0 Then
                        ' The conversion is safe here because the string has just been checked to
                        ' be exactly True or False.
                        TreeView.ShowRootLines = CType(parVal, Boolean)
                        bDone = True
                    End If
                Case "SHOW_PLUS_MINUS"
                    If String.Compare(parVal, Boolean.FalseString, True) = 0 Or _
                       String.Compare(parVal, Boolean.TrueString, True) = 0 Then
                        TreeView.ShowPlusMinus = CType(parVal, Boolean)
                        bDone = True
                    End If
                ' True gives the tree a sunken 3D border and False removes the border completely.
                Case "3D_VIEW"
                    If String.Compare(parVal, Boolean.FalseString, True) = 0 Or _
                       String.Compare(parVal, Boolean.TrueString, True) = 0 Then
                        If CType(parVal, Boolean) Then
                            TreeView1.BorderStyle = BorderStyle.Fixed3D
                        Else
                            TreeView1.BorderStyle = BorderStyle.None
                        End If
                        bDone = True
                    End If

                Case "TNI_NONE"
                    ' For every TNI_* entry, bDone is the load result, so an empty path or a
                    ' missing image file is reported as invalid and the default image stays.
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsNone, GetAbsolutePath(parVal, applPath))

                Case "TNI_INITIAL"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsInitial, GetAbsolutePath(parVal, applPath))

                Case "TNI_INITIAL_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsInitialSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_LEAF_INITIAL"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsLeafInitial, GetAbsolutePath(parVal, applPath))

                Case "TNI_LEAF_INITIAL_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsLeafInitialSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_LEAF_VALID_MODIFIED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsLeafValidModified, GetAbsolutePath(parVal, applPath))

                Case "TNI_LEAF_VALID_MODIFIED_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsLeafValidModifiedSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_LEAF_INVALID_MODIFIED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsLeafInvalidModified, GetAbsolutePath(parVal, applPath))

                Case "TNI_LEAF_INVALID_MODIFIED_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsLeafInvalidModifiedSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_COLLAPSED_INITIAL"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsCollapsedInitial, GetAbsolutePath(parVal, applPath))

                Case "TNI_COLLAPSED_INITIAL_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsCollapsedInitialSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_COLLAPSED_VALID_MODIFIED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsCollapsedValidModified, GetAbsolutePath(parVal, applPath))

                Case "TNI_COLLAPSED_VALID_MODIFIED_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsCollapsedValidModifiedSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_COLLAPSED_INVALID_MODIFIED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsCollapsedInvalidModified, GetAbsolutePath(parVal, applPath))

                Case "TNI_COLLAPSED_INVALID_MODIFIED_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsCollapsedInvalidModifiedSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_EXPANDED_INITIAL"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsExpandedInitial, GetAbsolutePath(parVal, applPath))

                Case "TNI_EXPANDED_INITIAL_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsExpandedInitialSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_EXPANDED_VALID_MODIFIED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsExpandedValidModified, GetAbsolutePath(parVal, applPath))

                Case "TNI_EXPANDED_VALID_MODIFIED_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsExpandedValidModifiedSelected, GetAbsolutePath(parVal, applPath))

                Case "TNI_EXPANDED_INVALID_MODIFIED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsExpandedInvalidModified, GetAbsolutePath(parVal, applPath))

                Case "TNI_EXPANDED_INVALID_MODIFIED_SELECTED"
                    bDone = SetTreeViewImageList(TreeView.ImageList, GroupTreeNodeStates.nsExpandedInvalidModifiedSelected, GetAbsolutePath(parVal, applPath))

                Case "NO_VISUAL_STYLES"
                    If String.Compare(parVal, Boolean.FalseString, True) = 0 Or _
                       String.Compare(parVal, Boolean.TrueString, True) = 0 Then
                        ' Only True changes anything. False is accepted but leaves the current
                        ' theme in place, because nothing here turns visual styles back on.
                        ' Reading Handle creates the tree view's window if it does not exist yet.
                        If CType(parVal, Boolean) Then
                            CGUIHelpers.SetNoWindowTheme(TreeView1.Handle)
                        End If
                        bDone = True
                    End If

                Case "HIDE_NAVIGATION_IF_NO_CHILD_NODES"
                    If String.Compare(parVal, Boolean.FalseString, True) = 0 Or _
                       String.Compare(parVal, Boolean.TrueString, True) = 0 Then
                        m_ConfigHiddenIfNoChilds = CType(parVal, Boolean)
                        ' Applied at once against the tree as it is now;
                        ' NavigationSetTreeViewStructure calls this check again after the tree has
                        ' been rebuilt.
                        SetNavigationHiddenIfNoChilds()
                        bDone = True
                    End If

                Case "CONTEXT_MENU_AVAILABLE"
                    If String.Compare(parVal, Boolean.FalseString, True) = 0 Or _
                       String.Compare(parVal, Boolean.TrueString, True) = 0 Then
                        TreeView.ContextMenuAvailable = CType(parVal, Boolean)
                        bDone = True
                    End If

                Case "IGNORE_DISABLING"
                    If String.Compare(parVal, Boolean.FalseString, True) = 0 Or _
                       String.Compare(parVal, Boolean.TrueString, True) = 0 Then
                        ' Once True, DisableAll and EnableAll no longer change Enabled.
                        m_IgnoreDisabling = CType(parVal, Boolean)
                        bDone = True
                    End If

                Case Else
                    ' Marks the key as unknown, so the report below is a warning and not an error.
                    bUnknownParameter = True
            End Select

            If Not bDone Then
                ' The enum member name is used as the table name in the message text.
                Dim tableName As String = [Enum].GetName(GetType(TableNames), TableNames.NavigArea)
                If bUnknownParameter Then
                    ' Configuration parameter is unknown!
                    ChangedGUI(New CGUIControlEventData( _
                                String.Format(CGUIMessages(CGUIMessages.Keys.UnknownConfigurationParameter), tableName, parKey), _
                                Reflection.MethodBase.GetCurrentMethod(), _
                                MIDETRA.DTM.[Global].Tracing.ITracer.RTSeverity.Warning), _
                                Me)
                Else
                    ' Configuration parameter has an invalid value!
                    ChangedGUI(New CGUIControlEventData( _
                                String.Format(CGUIMessages(CGUIMessages.Keys.InvalidConfigurationParameters), tableName, parKey), _
                                Reflection.MethodBase.GetCurrentMethod(), _
                                MIDETRA.DTM.[Global].Tracing.ITracer.RTSeverity.Error), _
                                Me)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from nothing: clearing m_InvisibleNodes together with the tree drops any
    ''' node hidden earlier, so every node is created again. The root is always added, whatever its
    ''' own visibility, and its children are then placed by SetTreeViewNodes.
    ''' </summary>
    Private Function BuildTreeView(ByVal aNodeData As IGUINavigationNode) As Boolean
        'Clear objects and collection
        TreeView1.Nodes.Clear()
        m_InvisibleNodes.Clear()

        'Creates root node
        Dim rootTreeNode As CTreeNode = New CTreeNode(aNodeData.Key, 0)
        ' The root is the only top-level node, which SetNavigationHiddenIfNoChilds relies on when
        ' it counts top-level nodes.
        TreeView1.Nodes.Add(rootTreeNode)

        'Initializes for traversal of tree
        Dim bSuccess As Boolean = SetTreeViewNodes(aNodeData, rootTreeNode)
        ' The root icon is refreshed after the recursion, so it reflects the children that ended
        ' up visible.
        rootTreeNode.UpdateTreeNodeImage()
        Return bSuccess
    End Function
    ''' <summary>
    ''' Copies the label and tooltip from the data node and records whether any label differs from
    ''' its plain text. m_FormattedUILabelExists is only ever ORed here, so once True it stays True
    ''' for the life of the control, which hides the help menu items and turns off F1 help.
    ''' </summary>
    Private Sub SetNodeTexts(ByVal aNodeData As IGUINavigationNode, _
                             ByVal aTreeNode As CTreeNode)
        ' Set flag if there is at least one node with format node label
        m_FormattedUILabelExists = m_FormattedUILabelExists Or _
                                   (aNodeData.UiLabel <> aNodeData.Text)
        ' Set new text
        Dim newText As String = aNodeData.UiLabel
        ' Text is assigned only when it changed, which avoids a needless repaint of the node.
        If aTreeNode.Text <> newText Then
            aTreeNode.Text = newText
        End If

        If (aTreeNode.ToolTipText <> aNodeData.ToolTipText) Then
            aTreeNode.ToolTipText = aNodeData.ToolTipText
        End If
    End Sub
    ''' <summary>
    ''' Refreshes texts only, following visible data children to the tree nodes with the same key.
    ''' It never adds or removes nodes, and a visible child with no tree node yet hits the Nothing
    ''' guard and is skipped.
    ''' </summary>
    Private Function SetTreeViewNodesLanguage(ByVal aNodeData As IGUINavigationNode, _
                                              ByVal aTreeNode As CTreeNode) As Boolean
        If aTreeNode Is Nothing Or aNodeData Is Nothing Then
            ' Treating a missing node as success lets the recursion carry on past children that
            ' are not in the tree.
            Return True
        End If

        SetNodeTexts(aNodeData, aTreeNode)
        If aNodeData.ChildNodeCount > 0 Then
            For i As Integer = 0 To aNodeData.ChildNodeCount - 1
                Dim innerCNode As IGUINavigationNode = aNodeData.ChildNode(i)
                If innerCNode.IsVisible(m_UserLevel) Then
                    Dim childtreeNode As CTreeNode = aTreeNode.Nodes(innerCNode.Key)
                    If Not SetTreeViewNodesLanguage(innerCNode, childtreeNode) Then
                        Return False
                    End If
                End If
            Next i
        End If
        Return True
    End Function

    ''' <summary>
    ''' Places a node among its siblings in ChildIndex order: it goes before the first sibling with
    ''' a larger ChildIndex, or at the end. With siblings 0, 2 and 5, a node with 3 lands before 5;
    ''' an equal value goes after the existing one. This keeps data order when hidden nodes come
    ''' back.
    ''' </summary>
    Private Sub Insert(ByVal aTreeNode As CTreeNode, ByVal aTreeNodesCollection As TreeNodeCollection)
        For Each childNode As CTreeNode In aTreeNodesCollection
            If childNode.ChildIndex > aTreeNode.ChildIndex Then
                ' Returning right after the insert means the For Each never continues over a
                ' collection that has just changed.
                aTreeNodesCollection.Insert(childNode.Index, aTreeNode)
                Return
            End If
        Next
        ' No solution has been found by loop then simply add
        aTreeNodesCollection.Add(aTreeNode)
    End Sub

    ''' <summary>
    ''' Brings an existing tree in line with the data: it updates state, texts and lock flag, and
    ''' for each child it adds, restores or hides tree nodes according to IsVisible at the current
    ''' user level, recursing into visible children. Hidden subtrees are kept whole in
    ''' m_InvisibleNodes under their key, so a later pass can restore them with their children.
    ''' </summary>
    Private Function SetTreeViewNodes(ByVal aNodeData As IGUINavigationNode, _
                                      ByVal aTreeNode As CTreeNode) As Boolean

        'Checks if incoming objects are not empty
        If aTreeNode Is Nothing Or aNodeData Is Nothing Then
            Return True
        End If

        ' The state is mapped again on every pass so the icons follow the current parameter state.
        aTreeNode.DataState = ParameterStateToNodeState(aNodeData.State)
        SetNodeTexts(aNodeData, aTreeNode)
        ' Get locked flag for change of font style only! Used in 
        ' SetContextMenuItemsEnableState to prevent setting abandoning with no 
        ' enabled menu item!
        aTreeNode.Locked = aNodeData.IsLocked(m_UserLevel)

        'Loops for all child nodes
        Dim i As Integer = 0
        ' The index i is also the data position given to a newly created node, which Insert uses
        ' to keep sibling order.
        Do While i <= aNodeData.ChildNodeCount - 1

            'Initializes innerCNode with values from aNodeData
            Dim innerCNode As IGUINavigationNode = aNodeData.ChildNode(i)

            ' VB6 equivalent to aTreeNode.Nodes.Item(innerCNode.key)
            Dim childtreeNode As CTreeNode = aTreeNode.Nodes(innerCNode.Key)
            ' Visibility is judged by the current user level, so a change of level shows or hides
            ' whole subtrees.
            If innerCNode.IsVisible(m_UserLevel) Then
                If childtreeNode Is Nothing Then
                    'If key does not exist in treeview nodes collection then search in invisible nodes hashtable. 
                    childtreeNode = CType(m_InvisibleNodes(innerCNode.Key), CTreeNode)
                    If Not childtreeNode Is Nothing Then
                        '  - Key if found in hashtable then make it visible and insert node
                        Insert(childtreeNode, aTreeNode.Nodes)
                        'Remove from hashtable
                        m_InvisibleNodes.Remove(innerCNode.Key)
                    Else
                        '  - Create a new node and insert that node if key is not found in hashtable
                        childtreeNode = New CTreeNode(innerCNode.Key, i)
                        ' A new node starts without children; the recursive call below fills it.
                        Insert(childtreeNode, aTreeNode.Nodes)
                    End If
                    ' check if something needs to be done after visible state is changed 
                    If (aTreeNode.Nodes.Count = 1) Then
                        ' When the first visible child appears, the expanded state from the data
                        ' has to be applied again after the loop, since a node without children
                        ' could not hold it.
                        aTreeNode.ExpansionHandlingNeeded = True
                    End If

                End If
                ' The parent icon is refreshed after each child, because showing a child can
                ' change which image it needs.
                aTreeNode.UpdateTreeNodeImage()
                'Error handling for set treeview
                If Not SetTreeViewNodes(innerCNode, childtreeNode) Then Return False
            Else
                'If key exist in treeview nodes collection then copy node from tree view 
                '  collection to hashtable
                If childtreeNode IsNot Nothing Then
                    ' A node that holds the selection, or has the selected node inside its
                    ' subtree, is not hidden in this pass; the selection moves to the node
                    ' returned by GetNearUnlockedNode first.
                    Dim selectedNode As CTreeNode = aTreeNode.TreeView.SelectedNode
                    If selectedNode IsNot Nothing AndAlso _
                            (selectedNode.Key = childtreeNode.Key Or selectedNode.IsDescendantOf(childtreeNode)) Then

                        'If a locked node is not allowed to get invisible the property we have here can be used. 
                        'Just designate here TreeView1.SelectedNode.GetNearUnlockedNode() instead of 
                        'TreeView1.SelectedNode.Parent. 
                        'Caution: The parent node may not be visible as well.
                        TreeView1.SelectedNode = childtreeNode.GetNearUnlockedNode()
                        ' The early return leaves this child visible and skips the remaining
                        ' siblings and the expansion handling for this pass; a later pass can hide
                        ' it once the selection is elsewhere.
                        Return True
                    End If

                    ' The tree node is moved, not destroyed, so its subtree and state survive
                    ' until it becomes visible again.
                    aTreeNode.Nodes.Remove(childtreeNode)
                    m_InvisibleNodes.Add(childtreeNode.Key, childtreeNode)

                    ' The parent icon changes because it has just lost a visible child.
                    aTreeNode.UpdateTreeNodeImage()
                End If


            End If

            i = i + 1
        Loop

        ' handle expansion if something has to be done to achieve the right status for "Expanded"
        If (aTreeNode.ExpansionHandlingNeeded) Then
            ' Expansion is only ever applied here, never taken back, so a node the user expanded
            ' is not collapsed by an update.
            If (aNodeData.IsExpanded(m_UserLevel)) Then
                aTreeNode.Expand()
            End If
            ' The flag is cleared so the next pass applies expansion only after another
            ' first-child change.
            aTreeNode.ExpansionHandlingNeeded = False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Shows or hides the help items and enables the read and write items for the node that was
    ''' right-clicked. aSelectedTreeNode must not be Nothing, since its tooltip is read directly.
    ''' Whether a read or write item is enabled is decided entirely by IsNodeReadable and
    ''' IsNodeWriteable with the given lock, disable, communication and user-level values.
    ''' </summary>
    Private Sub SetContextMenuItemsEnableState(ByVal aDataSetRootNode As IGUINavigationNode, _
                                               ByVal aSelectedTreeNode As IGUINavigationNode, _
                                               ByVal aLocked As Boolean, _
                                               ByVal aDisabled As Boolean, _
                                               ByVal aCommunicationIsSet As Boolean, _
                                               ByVal aUserLevel As Integer, _
                                               ByVal abOnlineMode As Boolean)
        Dim items As Menu.MenuItemCollection = TreeView1.ContextMenu.MenuItems
        ' Help is offered only while no formatted labels exist, matching the F1 rule in
        ' ProcessCmdKey.
        items(CTreeView.MenuItemsId.NodeHelp).Visible = Not m_FormattedUILabelExists
        items(CTreeView.MenuItemsId.SeparatorHelp).Visible = Not m_FormattedUILabelExists

        ' Node help is enabled only when the node has tooltip text to show.
        items(CTreeView.MenuItemsId.NodeHelp).Enabled = Not String.IsNullOrEmpty(aSelectedTreeNode.ToolTipText)
        ' Communication requests are disabled in offline mode
        items(CTreeView.MenuItemsId.ReadAll).Enabled = (Not abOnlineMode AndAlso _
                                           IsNodeReadable(aDataSetRootNode, _
                                           NodeChildOption.CurrentAndSiblings, _
                                           aLocked, _
                                           aDisabled, _
                                           aCommunicationIsSet, _
                                           aUserLevel))
        items(CTreeView.MenuItemsId.ReadNodeAndChilds).Enabled = (IsNodeReadable(aSelectedTreeNode, _
                                           NodeChildOption.CurrentAndSiblings, _
                                           aLocked, _
                                           aDisabled, _
                                           aCommunicationIsSet, _
                                           aUserLevel))
        items(CTreeView.MenuItemsId.ReadNodeOnly).Enabled = (IsNodeReadable(aSelectedTreeNode, _
                                           NodeChildOption.OnlyCurrent, _
                                           aLocked, _
                                           aDisabled, _
                                           aCommunicationIsSet, _
                                           aUserLevel))

        ' ReadAll and WriteAll act on the data set from aDataSetRootNode and are enabled only while
        ' abOnlineMode is False. The NodeOnly items use OnlyCurrent, and the NodeAndChilds items use
        ' CurrentAndSiblings, on the selected group.
        items(CTreeView.MenuItemsId.WriteAll).Enabled = (Not abOnlineMode AndAlso _
                                            IsNodeWriteable(aDataSetRootNode, _
                                            NodeChildOption.CurrentAndSiblings, _
                                            aLocked, _
                                            aDisabled, _
                                            aCommunicationIsSet, _
                                            aUserLevel))
        items(CTreeView.MenuItemsId.WriteNodeAndChilds).Enabled = (IsNodeWriteable(aSelectedTreeNode, _
                                            NodeChildOption.CurrentAndSiblings, _
                                            aLocked, _
                                            aDisabled, _
                                            aCommunicationIsSet, _
                                            aUserLevel))
        items(CTreeView.MenuItemsId.WriteNodeOnly).Enabled = (IsNodeWriteable(aSelectedTreeNode, _
                                            NodeChildOption.OnlyCurrent, _
                                            aLocked, _
                                            aDisabled, _
                                            aCommunicationIsSet, _
                                            aUserLevel))

    End Sub

    ''' <summary>
    ''' Shows the node's tooltip as a popup at the mouse's X position and 1.5 node heights below the
    ''' node's top edge. For a node at Y 40 and 16 px high, Y is 40 + 16*3\2 = 64, which is 8 px
    ''' below its bottom edge; the integer division keeps the result whole.
    ''' </summary>
    Private Sub ShowPopupHelp(ByVal aTreeView As CTreeView, _
                              ByVal aSelectedTreeNode As TreeNode)
        Dim screenPoint As Point = Control.MousePosition
        Dim posTreeview As Point = TreeView1.PointToClient(screenPoint)
        Dim nodeLocation As Point = aSelectedTreeNode.Bounds.Location
        Dim nodeSize As Size = aSelectedTreeNode.Bounds.Size
        Dim posNode As New Point(posTreeview.X, nodeLocation.Y + nodeSize.Height * 3 \ 2)
        Dim posScreen As Point = TreeView1.PointToScreen(posNode)
        Help.ShowPopup(Me, aSelectedTreeNode.ToolTipText, posScreen)
    End Sub

#End Region

#Region " interface functions "
    ''' <summary>
    ''' Handles every GUI event sent to this control. The result starts as rOk, and only the
    ''' branches with an explicit Return give rError.
    ''' </summary>
    Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
        Dim eResult As CGUIEventData.eResult = CGUIEventData.eResult.rOk

        Select Case aEventData.EventId
            Case RemoteFunctions.LanguageChanged
                ' Remember user level for (re)building the tree view
                Dim colGUIEventData As CGUIControlEventData = _
                            DirectCast(aEventData, CGUIControlEventData)
                ' Since m_UserLevel starts at 0, a first LanguageChanged event with level 0 counts
                ' as no change, and the tree is left as it is.
                Dim userLevelChanged As Boolean = Not (m_UserLevel = colGUIEventData.UserLevel)
                m_UserLevel = colGUIEventData.UserLevel

                If Not m_NavigationRootNode Is Nothing Then
                    If userLevelChanged Then
                        ' Don't display any nodes of a higher user level as the current user level.
                        If Not SetTreeViewNodes(m_NavigationRootNode, TreeView1.Nodes(m_NavigationRootNode.Key)) Then
                            Return CGUIEventData.eResult.rError
                        End If
                    End If
                End If

            Case RemoteFunctions.ToolBarButtonPressed
                Dim toolbarData As MIDETRA.DTM.GUI.Controls.ToolBar.CToolBarEventData = DirectCast(aEventData, MIDETRA.DTM.GUI.Controls.ToolBar.CToolBarEventData)
                Select Case toolbarData.Button.Key
                    Case MIDETRA.DTM.GUI.Controls.ToolBar.ToolBarButtons.ShowNavigationArea.ToString()
                        If toolbarData.Button.Pushed Then
                            ' A pushed button collapses the panel and a released one restores the
                            ' last open width; no hidden-state notification is sent from this
                            ' branch.
                            Me.Width = 0
                        Else
                            Me.Width = m_LastExpandedWidth
                        End If
                End Select
            Case RemoteFunctions.ToolBarButtonSetPushed
                Dim toolbarData As MIDETRA.DTM.GUI.Controls.ToolBar.CToolBarEventData = DirectCast(aEventData, MIDETRA.DTM.GUI.Controls.ToolBar.CToolBarEventData)

                Select Case toolbarData.Button.Key
                    Case MIDETRA.DTM.GUI.Controls.ToolBar.ToolBarButtons.ShowNavigationArea.ToString()
                        ' Reports the current hidden state so the sender can set the button's
                        ' pushed state to match.
                        ChangedGUIHiddenChanged(Me.Width = 0)
                End Select


                ' Only fired in offline mode and shows valid parameter group trees
            Case RemoteFunctions.NavigationSetDataSelectedNode
                Dim colGUIEventData As CNavigationAreaEventData = _
                DirectCast(aEventData, CNavigationAreaEventData)

                ' DirectCast throws on event data of the wrong type; this check covers only
                ' Nothing data or a missing node.
                If colGUIEventData Is Nothing OrElse colGUIEventData.NavigationNode Is Nothing Then
                    Return CGUIEventData.eResult.rError
                End If

                ' Assigning SelectedNode raises BeforeSelect and AfterSelect right away, and
                ' AfterSelect sets m_SuccessAfterSelected before it is checked below. If the node
                ' is already selected, no events fire and the flag keeps its last value.
                TreeView1.SelectedNode = TreeView1.GetTreeNode(colGUIEventData.NavigationNode.Key)
                If TreeView1.SelectedNode Is Nothing Then
                    Return CGUIEventData.eResult.rError
                End If

                'Although the selectedNode is found, the processing of next events are stopped.
                ' This can happen, if the currently selected node (as a result of an user click)
                'leads to the opening of a dialog which prevents the changing to another node (SelectedNode)
                If Not m_SuccessAfterSelected Then
                    Return CGUIEventData.eResult.rError
                End If

            Case RemoteFunctions.NavigationSetSelectedNode
                Dim colGUIEventData As CNavigationAreaEventData = _
                DirectCast(aEventData, CNavigationAreaEventData)

                If colGUIEventData IsNot Nothing Then
                    ' The mirror stored here is required by both context menu handlers; until it
                    ' is set, the popup handler returns early.
                    m_SelTreeNode = colGUIEventData.NavigationNode
                    If colGUIEventData.GUIDataServer IsNot Nothing Then
                        m_GUIMirror = colGUIEventData.GUIDataServer.Mirror
                    End If
                End If

            Case RemoteFunctions.NavigationSetTreeViewStructure
                Dim colGUIEventData As CNavigationAreaEventData = _
                    DirectCast(aEventData, CNavigationAreaEventData)

                ' The order matters: store, validate the root, apply configuration, build the
                ' tree, then the hide check and the texts, which both need the new tree.
                m_NavigationRootNode = colGUIEventData.NavigationNode
                m_GUIDataServer = colGUIEventData.GUIDataServer
                m_bOnlineMode = colGUIEventData.OnlineMode

                If m_NavigationRootNode Is Nothing Then
                    ' This is an error!
                    ChangedGUI(New CGUIControlEventData( _
                                "ChangeEvents.NavigationSetTreeViewStructure: No root node.", _
                                Reflection.MethodBase.GetCurrentMethod()), _
                                Me)
                    Return CGUIEventData.eResult.rError
                End If

                'Set configuration for navigation control
                If Not colGUIEventData.ConfigurationEntries Is Nothing Then
                    If colGUIEventData.ConfigurationEntries.Count > 0 Then
                        ' When configuration entries are present, the event must also carry a data
                        ' server, since its mirror supplies the application path for image files.
                        Dim miasmirror As IGUIMirror = colGUIEventData.GUIDataServer.Mirror
                        SetConfiguration(colGUIEventData.ConfigurationEntries, miasmirror.Environment.ApplicationPath)
                    End If
                End If
                ' Updates nodes of visibility changes
                If Not BuildTreeView(m_NavigationRootNode) Then Return CGUIEventData.eResult.rError

                ' Avoid empty navigation component on modal dialogs
                SetNavigationHiddenIfNoChilds()
                GetDictionaryText(colGUIEventData.GUIDataServer)

            Case RemoteFunctions.SetLanguage
                Dim colGUIEventData As CGUIControlEventData = DirectCast(aEventData, CGUIControlEventData)
                If colGUIEventData Is Nothing Then Return CGUIEventData.eResult.rError

                ' Texts are loaded before the root check, so the dictionary is updated even when
                ' no tree exists yet.
                GetDictionaryText(colGUIEventData.GUIDataServer)

                If m_NavigationRootNode Is Nothing Then
                    ' This is an error!
                    ChangedGUI(New CGUIControlEventData( _
                                "ChangeEvents.SetLanguage: No root node.", _
                                Reflection.MethodBase.GetCurrentMethod()), _
                                Me)
                    Return CGUIEventData.eResult.rError
                End If
                ' Updates nodes of language changes and visibility changes
                If Not SetTreeViewNodesLanguage(m_NavigationRootNode, TreeView1.Nodes(m_NavigationRootNode.Key)) Then Return CGUIEventData.eResult.rError
            Case RemoteFunctions.NavigationUpdateNodeStates
                If m_NavigationRootNode Is Nothing Then
                    ' This is an error!
                    ChangedGUI(New CGUIControlEventData( _
                                "ChangeEvents.NavigationUpdateNodeStates: No root node.", _
                                Reflection.MethodBase.GetCurrentMethod()), _
                                Me)
                    Return CGUIEventData.eResult.rError
                End If

                ' Updates group state changes visibility changes
                Try
                    ' Drawing stays suspended while many nodes may move; the Finally resumes it
                    ' even when the Return below leaves with rError.
                    CGUIHelpers.SuspendDrawing(Me)
                    If Not SetTreeViewNodes(m_NavigationRootNode, TreeView1.Nodes(m_NavigationRootNode.Key)) Then Return CGUIEventData.eResult.rError
                Finally
                    CGUIHelpers.ResumeDrawing(Me)
                End Try

            Case RemoteFunctions.SetCommunicationState
                Dim colGUIEventData As CGUIControlEventData = _
                             DirectCast(aEventData, CGUIControlEventData)
                If Not colGUIEventData Is Nothing Then
                    ' Stored for the next context menu popup, where it feeds the read and write
                    ' checks.
                    m_CommunicationIsSet = colGUIEventData.CommunicationIsSet
                End If
            ' VB Case blocks do not fall through, so LockReadOnly and LockAll are accepted and do
            ' nothing; only DisableAll below disables the control.
            Case RemoteFunctions.LockReadOnly
            Case RemoteFunctions.LockAll
            Case RemoteFunctions.DisableAll
                If Not m_IgnoreDisabling Then
                    Enabled = False
                End If
            Case RemoteFunctions.EnableAll
                If Not m_IgnoreDisabling Then
                    Enabled = True
                End If
        End Select
        Return eResult
    End Function


    ''' <summary>
    ''' Tells listeners the panel is now hidden or shown, and updates the local state only if they
    ''' answer rOk. When they do not, m_Hidden stays as it was, so the next size change that keeps
    ''' the mismatch sends the notification again.
    ''' </summary>
    Private Sub ChangedGUIHiddenChanged(ByVal aHidden As Boolean)
        Dim colNavEventData As CNavigationAreaEventData = New CNavigationAreaEventData(RemoteFunctions.NavigationHiddenChanged)
        colNavEventData.Hidden = aHidden
        Dim eResult As CGUIEventData.eResult = ChangedGUI(colNavEventData, Me)
        If eResult = CGUIEventData.eResult.rOk Then
            m_LastWidth = Me.Width
            m_Hidden = colNavEventData.Hidden
            If Me.Width > 0 Then
                ' Only a positive width is remembered, which is what lets the toolbar restore the
                ' panel after a collapse.
                m_LastExpandedWidth = Me.Width
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks listeners before a node is selected; any answer other than rOk makes BeforeSelect
    ''' cancel the selection. Unlike the after-select event, this one carries the data server.
    ''' </summary>
    Private Function BeforeGUITreeViewSelected(ByVal aSelectedNode As CTreeNode) As Boolean
        Dim colNavEventData As CNavigationAreaEventData = New CNavigationAreaEventData(RemoteFunctions.NavigationBeforeSelect, m_GUIDataServer)

        If Not aSelectedNode Is Nothing Then
            colNavEventData.SelectedNodeIndex = aSelectedNode.Index
            colNavEventData.SelectedNodeKey = aSelectedNode.Key
        End If

        Dim eResult As CGUIEventData.eResult = ChangedGUI(colNavEventData, Me)
        If eResult = CGUIEventData.eResult.rOk Then
            Return True
        End If
        ' not ok
        Return False
    End Function

    ''' <summary>
    ''' Informs listeners after a selection; its result decides m_SuccessAfterSelected in the
    ''' AfterSelect handler.
    ''' </summary>
    Private Function AfterGUITreeViewSelected(ByVal aSelectedNode As CTreeNode) As Boolean
        Dim colNavEventData As CNavigationAreaEventData = New CNavigationAreaEventData(RemoteFunctions.NavigationAfterSelect)

        If Not aSelectedNode Is Nothing Then
            colNavEventData.SelectedNodeIndex = aSelectedNode.Index
            colNavEventData.SelectedNodeKey = aSelectedNode.Key
        End If

        Dim eResult As CGUIEventData.eResult = ChangedGUI(colNavEventData, Me)
        If eResult = CGUIEventData.eResult.rOk Then
            Return True
        End If
        ' not ok
        Return False
    End Function

#End Region

#Region " events "
    Private Sub CNavigationArea_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Windows forms does not care about visible status of a tree view control?
        TreeView.Refresh()

        ' Reports the hidden state once at load, so listeners start from the real width and not
        ' from the value the fields were given at construction.
        ChangedGUIHiddenChanged((Me.Width = 0))
    End Sub

    Private Sub CNavigationArea_ShowToolTipsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ShowToolTipsChanged
        ' The tooltip component and the tree view's own tooltips are switched together from the
        ' control's ShowToolTips setting.
        ToolTip1.Active = ShowToolTips
        TreeView1.SetTreeViewToolTip(ToolTip1.Active)
    End Sub

    Private Sub CNavigationArea_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
        ' The BackColor, Font and ForeColor handlers pass the panel's settings on to the tree
        ' view, so a BACKCOLOR entry reaches the tree through the BackColorChanged handler here.
        TreeView.BackColor = BackColor
    End Sub

    Private Sub CNavigationArea_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        TreeView.Font = Font
    End Sub

    Private Sub CNavigationArea_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ForeColorChanged
        TreeView.ForeColor = ForeColor
    End Sub

    Private Sub CNavigationArea_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Sends an empty message with severity None when the control is disposed.
        ChangedGUI(New CGUIControlEventData("", Reflection.MethodBase.GetCurrentMethod(), MIDETRA.DTM.[Global].Tracing.ITracer.RTSeverity.None), Me)
    End Sub


    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' The cursor in use before the selection is restored in the Finally, even if the
        ' notification throws.
        Dim tvCursor As Windows.Forms.Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.WaitCursor

            ' The flag is set to True on every selection and cleared only when listeners reject
            ' it; NavigationSetDataSelectedNode reads it right after it assigns SelectedNode.
            m_SuccessAfterSelected = True ' Reset flag

            If Not AfterGUITreeViewSelected(TreeView.SelectedNode) Then
                m_SuccessAfterSelected = False
            End If
        Finally
            Me.Cursor = tvCursor
        End Try
    End Sub

    Private Sub TreeView1_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeSelect
        'Verify if incoming argument has already been cancelled
        If e.Cancel Then
            Exit Sub
        End If

        If Not BeforeGUITreeViewSelected(e.Node) Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub TreeView1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.SizeChanged
        ' Listeners are told only when the width moves between zero and non-zero: going from 200
        ' to 150 sends nothing, while going from 150 to 0 sends Hidden = True.
        If m_Hidden <> (Me.Width = 0) Then
            ChangedGUIHiddenChanged((Me.Width = 0))
        End If
    End Sub

    Private Sub TreeView1_ContextMenuPopup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.ContextMenuPopup
        ' A right-click on empty space gives no node, and the menu state is then left as it was.
        If e.Node Is Nothing Then Exit Sub

        Dim popupTreeNode As CTreeNode = DirectCast(e.Node, CTreeNode)
        If m_GUIMirror Is Nothing Then Exit Sub

        Dim dataSetRootNode As IGUINavigationNode
        Dim selectedTreeNode As IGUINavigationNode
        ' The data group is looked up by the tree node key, which BuildTreeView and
        ' SetTreeViewNodes set from the data keys.
        selectedTreeNode = m_GUIMirror.GetGroup(popupTreeNode.Key)

        ' Getting the root node from the tree view seems to be the wrong way. The tree view root node is always a subnode of the 
        ' navigation tree, but many other components are independend. So environment variables as more important as variables in component
        ' menu structure!
        dataSetRootNode = m_GUIMirror.GetRootGroupOfFunction(Nothing)

        SetContextMenuItemsEnableState(dataSetRootNode, selectedTreeNode, m_Locked, m_Disabled, m_CommunicationIsSet, m_UserLevel, m_bOnlineMode)
    End Sub

    ''' <summary>
    ''' Handles clicks on the tree's own context menu items: help opens the popup, and the six read
    ''' and write items send the matching communication request for the clicked node.
    ''' </summary>
    Private Sub TreeView1_ContextMenuClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.ContextMenuClick
        ' Check if CMenuItem was selected by user
        If (Not sender.GetType().Equals(GetType(CMenuItem))) Then Exit Sub

        Dim clickedMenuItem As CMenuItem = CType(sender, CMenuItem)
        Dim selectedCTreeNode As CTreeNode = DirectCast(e.Node, CTreeNode)
        Dim selectedTreeNode As IGUINavigationNode
        selectedTreeNode = Nothing
        ' Without a mirror the request is sent with Nothing as the node.
        If Not m_GUIMirror Is Nothing Then selectedTreeNode = m_GUIMirror.GetGroup(selectedCTreeNode.Key)

        ' The item's position in its menu is compared with the MenuItemsId values, so that order
        ' has to match the one the tree view builds.
        Select Case (clickedMenuItem.Index())
            Case CTreeView.MenuItemsId.NodeHelp
                ShowPopupHelp(TreeView1, e.Node)
            Case CTreeView.MenuItemsId.ReadAll, CTreeView.MenuItemsId.ReadNodeOnly, CTreeView.MenuItemsId.ReadNodeAndChilds, _
                 CTreeView.MenuItemsId.WriteAll, CTreeView.MenuItemsId.WriteNodeOnly, CTreeView.MenuItemsId.WriteNodeAndChilds
                Dim communicationRequest As GuiCommunicationRequest = TreeView1.GetGuiCommunicationRequestByMenuItem(clickedMenuItem)
                SendCommunicationRequest(communicationRequest, selectedTreeNode, Nothing)
            Case Else  ' call from any other submenu item, no processing required, was handled already by the context menu
        End Select
    End Sub

    ''' <summary>
    ''' F1 shows help for the node under the mouse, not for the selected node, and is always
    ''' consumed: it returns True even when there is no node there or help is suppressed because
    ''' formatted labels exist.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, _
                                               ByVal keyData As Keys) As Boolean
        'Checks which key was pressed
        If keyData = Keys.F1 Then
            Dim screenPoint As Point = Control.MousePosition
            Dim clientPoint As Point = TreeView1.PointToClient(screenPoint)
            'Set point to node, where the F1 key was pressed

            Dim selTVNode As TreeNode = TreeView1.GetNodeAt(clientPoint)
            If Not selTVNode Is Nothing Then
                ' Displays the helptext in a popupwindow
                If (Not m_FormattedUILabelExists) Then
                    ShowPopupHelp(TreeView1, selTVNode)
                End If

            End If
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


#End Region

#Region " delegates - public function FindNavigationNode "
    ''' <summary>
    ''' Depth-first search, in data order, for the first node whose key equals aNodeId under
    ''' String.Compare, which is case-sensitive and culture-aware. It looks at every child whatever
    ''' its visibility, skips Nothing children, and returns Nothing when no node matches; aNodeData
    ''' itself must not be Nothing.
    ''' </summary>
    Friend Shared Function FindNavigationNode(ByVal aNodeId As String, ByVal aNodeData As IGUINavigationNode) As IGUINavigationNode
        ' Search in current node
        If String.Compare(aNodeData.Key(), aNodeId) = 0 Then
            Return aNodeData
        End If

        Dim i As Integer = 0
        Do While (i <= aNodeData.ChildNodeCount() - 1)
            ' Children are read from the data model, not the tree view, so nodes hidden for the
            ' current user level are found as well.
            Dim navNode As IGUINavigationNode = aNodeData.ChildNode(i)
            If Not navNode Is Nothing Then
                Dim foundNode As IGUINavigationNode = FindNavigationNode(aNodeId, navNode)
                If Not foundNode Is Nothing Then
                    Return foundNode
                End If
            End If
            i = i + 1
        Loop
        Return Nothing
    End Function
#End Region

#Region " Properties & Variables "
    ''' <summary>
    ''' Updated by the SetCommunicationState event and passed to the read and write checks of the
    ''' context menu.
    ''' </summary>
    Private m_CommunicationIsSet As Boolean
    Private m_Locked As Boolean
    Private m_Disabled As Boolean
    ''' <summary>
    ''' Holds the data node from the last NavigationSetSelectedNode event.
    ''' </summary>
    Private m_SelTreeNode As IGUINavigationNode
    ''' <summary>
    ''' Starts as True so that NavigationSetDataSelectedNode can succeed before any AfterSelect has
    ''' run.
    ''' </summary>
    Private m_SuccessAfterSelected As Boolean = True
    ''' <summary>
    ''' Set only through NavigationSetSelectedNode, and needed by both context menu handlers to map
    ''' tree keys to data groups.
    ''' </summary>
    Private m_GUIMirror As IGUIMirror
    ''' <summary>
    ''' Set by NavigationSetTreeViewStructure and attached to every before-select notification.
    ''' </summary>
    Private m_GUIDataServer As IGUIDataServer

    ' Configuration entry to avoid disabling of the control.
    Private m_IgnoreDisabling As Boolean

    ''' <summary>
    ''' Set by NavigationSetTreeViewStructure; while True, ReadAll and WriteAll stay disabled in the
    ''' context menu.
    ''' </summary>
    Private m_bOnlineMode As Boolean

    ''' <summary>
    ''' Set by SetNodeTexts and read by SetContextMenuItemsEnableState and ProcessCmdKey.
    ''' </summary>
    Private m_FormattedUILabelExists As Boolean = False

#End Region
End Class
End Namespace
