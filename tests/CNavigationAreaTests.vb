Imports MIDETRA.DTM.GUI.Controls.NavigationArea
Imports MIDETRA.DTM.GUI.Controls.ToolBar
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.Global.Tracing

Public Class CNavigationAreaTests

  ''' <summary>
  ''' Each test reads from this recorder the events and messages the area sent to its host. xUnit
  ''' creates a new test class instance for each test, so the recordings start empty.
  ''' </summary>
  Private m_Mediator As New CRecordingMediator
  ''' <summary>
  ''' The sample data model is loaded from DataSet.xml next to the test assembly, and most tests
  ''' build their area from it.
  ''' </summary>
  Private m_Server As DataModel.CDataServer = SampleServer()

  ''' <summary>
  ''' Looks up a node by its key in the area's tree view.
  ''' </summary>
  Private Function Node(ByVal aArea As CNavigationArea, ByVal aKey As String) As CTreeNode
    Return aArea.TreeView.GetTreeNode(aKey)
  End Function

  ''' <summary>
  ''' Joins the keys of the given nodes in collection order, so children A then B give "A,B". One
  ''' assertion then checks both which nodes are shown and their order.
  ''' </summary>
  Private Function Keys(ByVal aNodes As TreeNodeCollection) As String
    Return String.Join(",", aNodes.Cast(Of CTreeNode)().Select(Function(n) n.Key))
  End Function

  ''' <summary>
  ''' The user level travels in a LanguageChanged control event. The area's answer is returned so a
  ''' caller may check it.
  ''' </summary>
  Private Function SetUserLevel(ByVal aArea As CNavigationArea, ByVal aLevel As Integer) As CGUIEventData.eResult
    Dim lLevel As New CGUIControlEventData(RemoteFunctions.LanguageChanged)
    lLevel.UserLevel = aLevel
    Return aArea.UpdateGUI(lLevel)
  End Function

  <Fact>
  Public Sub StructureBuildsTheVisibleGroupsWithTheirTextsLocksAndImages()
    ' The area is built from the sample model's root group as the tree structure, with no
    ' configuration table.
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server)

    Dim lRoot As CTreeNode = Node(lArea, "Device")
    Assert.Equal("Transmitter", lRoot.Text)
    Assert.Equal("The whole device", lRoot.ToolTipText)
    ' Only groups shown at the default level appear here. Service, which is seen at level 1 in
    ' another test, is left out.
    Assert.Equal("Identification,Measurement,Limits,Calibration,Display", Keys(lRoot.Nodes))
    Assert.True(Node(lArea, "Identification").IsExpanded)
    ' Calibration, a locked group, is drawn in the system's gray text colour.
    Assert.Equal(SystemColors.GrayText, DirectCast(Node(lArea, "Calibration"), TreeNode).ForeColor)
    ' Each node carries two image indices, one for the normal state and one for the selected
    ' state, and each group here is expected to get its own pair.
    Assert.Equal(New Integer() {15, 16}, {lRoot.ImageIndex, lRoot.SelectedImageIndex})
    Assert.Equal(New Integer() {3, 4}, {Node(lArea, "Measurement").ImageIndex, Node(lArea, "Measurement").SelectedImageIndex})
    Assert.Equal(New Integer() {5, 6}, {Node(lArea, "Firmware").ImageIndex, Node(lArea, "Firmware").SelectedImageIndex})
    Assert.Equal(New Integer() {7, 8}, {Node(lArea, "Limits").ImageIndex, Node(lArea, "Limits").SelectedImageIndex})
  End Sub

  <Fact>
  Public Sub ASecondStructureShowsNoSubgroupThatItsModelLacks()
    ' Raising the level to 1 and back to 0 shows and then hides Diagnosis while the first model
    ' still gives it a Trend child.
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, ServerOf("<DataSet><Group Key='Device'><Group Key='Diagnosis' VisibleFrom='1'><Group Key='Trend'/></Group></Group></DataSet>"))
    SetUserLevel(lArea, 1)
    SetUserLevel(lArea, 0)

    ' The second structure has no Trend. After the level is raised again, Diagnosis must come back
    ' without the child the new model lacks.
    SetStructure(lArea, ServerOf("<DataSet><Group Key='Device'><Group Key='Diagnosis' VisibleFrom='1'/></Group></DataSet>"))
    SetUserLevel(lArea, 1)

    Assert.Equal("Diagnosis", Keys(Node(lArea, "Device").Nodes))
    Assert.Equal(0, Node(lArea, "Diagnosis").Nodes.Count)
  End Sub

  <Fact>
  Public Sub StructureWithoutRootAnswersErrorWithAMessage()
    ' The area is built without the structure helper, so the event carries the server but no
    ' NavigationNode.
    Dim lArea As New CNavigationArea With {.Mediator = m_Mediator}
    Dim lResult As CGUIEventData.eResult = lArea.UpdateGUI(New CNavigationAreaEventData(RemoteFunctions.NavigationSetTreeViewStructure, m_Server))

    Assert.Equal(CGUIEventData.eResult.rError, lResult)
    ' Besides the rError answer, the host receives exactly one message, and it names the missing
    ' root.
    Assert.Contains("No root node", m_Mediator.Messages().Single().Message)
  End Sub

  <Fact>
  Public Sub ARootWithoutChildrenHidesTheAreaWhenConfigured()
    Dim lServer As DataModel.CDataServer = ServerOf("<DataSet><Group Key='Root' Text='Root'/></DataSet>")
    ' With HIDE_NAVIGATION_IF_NO_CHILD_NODES set, a root without children collapses the area to
    ' width 0 and tells the host it is hidden.
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, lServer, Table("HIDE_NAVIGATION_IF_NO_CHILD_NODES", "True"))

    Assert.Equal(0, lArea.Width)
    Assert.True(m_Mediator.Received(Of CNavigationAreaEventData)(RemoteFunctions.NavigationHiddenChanged).Last().Hidden)
  End Sub

  <Fact>
  Public Sub NavigAreaTableSetsTheTreeAndItsImages()
    Dim lFolder As String = NewFolder()
    RedBitmapFile(lFolder)
    Dim lServer As DataModel.CDataServer = ServerOf("<DataSet><Dictionary Name='STRING'/><Group Key='Root' Text='Root'><Group Key='Leaf' Text='Leaf' State='ValidModified'/></Group></DataSet>")
    ' TNI_LEAF_VALID_MODIFIED is given a relative path that climbs one level and then enters the
    ' new folder. The red bitmap read from it must replace the image for valid-modified leaves.
    Dim lImagePath As String = IO.Path.Combine("..", IO.Path.GetFileName(lFolder), "red.bmp")
    ' Every key here is known and every value parses, so no message may arrive. The lower-case
    ' "false" for SHOW_PLUS_MINUS shows that Boolean values are read without regard to case.
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, lServer, Table( _
      "BACKCOLOR", "Yellow", "FONT", "Arial, 12, Bold", "SHOW_ROOT_LINES", "False", "SHOW_PLUS_MINUS", "false", _
      "3D_VIEW", "False", "TNI_LEAF_VALID_MODIFIED", lImagePath, "NO_VISUAL_STYLES", "True", _
      "CONTEXT_MENU_AVAILABLE", "True", "IGNORE_DISABLING", "True"))

    Assert.Empty(m_Mediator.Messages())
    Assert.Equal(Color.Yellow.ToArgb(), lArea.TreeView.BackColor.ToArgb())
    Assert.Equal(12.0!, lArea.TreeView.Font.Size)
    Assert.True(lArea.TreeView.Font.Bold)
    Assert.False(lArea.TreeView.ShowRootLines)
    Assert.False(lArea.TreeView.ShowPlusMinus)
    ' 3D_VIEW set to False is expected to give a tree without a border.
    Assert.Equal(BorderStyle.None, lArea.TreeView.BorderStyle)
    Assert.True(lArea.TreeView.ContextMenuAvailable)
    ' The image list is indexed by the group state enumeration. The middle pixel of the 16 x 16
    ' image must be red, which proves the file replaced the image at that index.
    Dim lImage As New Bitmap(lArea.TreeView.ImageList.Images(GroupTreeNodeStates.nsLeafValidModified))
    Assert.Equal(Color.Red.ToArgb(), lImage.GetPixel(8, 8).ToArgb())
    ' With IGNORE_DISABLING set, DisableAll leaves the area enabled, unlike in the DisableAll test
    ' at the end.
    lArea.UpdateGUI(New CGUIEventData(RemoteFunctions.DisableAll))
    Assert.True(lArea.Enabled)
  End Sub

  <Fact>
  Public Sub NavigAreaTableReportsUnknownKeysAsWarningAndBadValuesAsError()
    ' COLOUR is not a known key, "yes" is not a Boolean and missing.bmp does not exist, which
    ' gives three messages.
    NavigationArea(m_Mediator, m_Server, Table("COLOUR", "Red", "SHOW_ROOT_LINES", "yes", "TNI_NONE", "missing.bmp"))

    Dim lMessages As List(Of CGUIControlEventData) = m_Mediator.Messages()
    Assert.Equal(3, lMessages.Count)
    Dim lUnknown As CGUIControlEventData = lMessages.Single(Function(m) m.Message.Contains("COLOUR"))
    ' An unknown key is only a warning, and its message names the NavigArea table. Each bad value
    ' is reported as an error.
    Assert.Equal(ITracer.RTSeverity.Warning, lUnknown.Severity)
    Assert.Contains("NavigArea", lUnknown.Message)
    Assert.All(lMessages.Where(Function(m) m IsNot lUnknown), Sub(m) Assert.Equal(ITracer.RTSeverity.Error, m.Severity))
  End Sub

  <Fact>
  Public Sub SelectingAGroupAsksTheHostBeforeAndTellsItAfter()
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server)
    Dim lSelect As New CNavigationAreaEventData(RemoteFunctions.NavigationSetDataSelectedNode)
    lSelect.NavigationNode = m_Server.Mirror.GetGroup("Limits")

    Assert.Equal(CGUIEventData.eResult.rOk, lArea.UpdateGUI(lSelect))
    ' Before the selection changes, the area asks the host with NavigationBeforeSelect and hands
    ' over the data server and the key of the group to come.
    Dim lBefore As CNavigationAreaEventData = m_Mediator.Received(Of CNavigationAreaEventData)(RemoteFunctions.NavigationBeforeSelect).Single()
    Assert.Same(m_Server, lBefore.GUIDataServer)
    Assert.Equal("Limits", lBefore.SelectedNodeKey)
    Dim lAfter As CNavigationAreaEventData = m_Mediator.Received(Of CNavigationAreaEventData)(RemoteFunctions.NavigationAfterSelect).Single()
    Assert.Equal("Limits", lAfter.SelectedNodeKey)
    ' The index 2 matches the position of Limits among the root's shown children: Identification
    ' 0, Measurement 1, Limits 2.
    Assert.Equal(2, lAfter.SelectedNodeIndex)

    ' A refusal of the host and a locked group keep the selection.
    m_Mediator.Answers(RemoteFunctions.NavigationBeforeSelect) = CGUIEventData.eResult.rError
    ' The recorder now answers rError to NavigationBeforeSelect, so the move to Measurement is
    ' refused.
    lSelect.NavigationNode = m_Server.Mirror.GetGroup("Measurement")
    lArea.UpdateGUI(lSelect)
    Assert.Equal("Limits", lArea.TreeView.SelectedNode.Key)
    m_Mediator.Answers.Clear()
    ' The host agrees again, but Calibration is locked, so the selection stays on Limits and the
    ' locked node will not expand either.
    lSelect.NavigationNode = m_Server.Mirror.GetGroup("Calibration")
    lArea.UpdateGUI(lSelect)
    Assert.Equal("Limits", lArea.TreeView.SelectedNode.Key)
    Node(lArea, "Calibration").Expand()
    Assert.False(Node(lArea, "Calibration").IsExpanded)
  End Sub

  <Fact>
  Public Sub UserLevelShowsGroupsInModelOrderAndMovesTheSelectionOffAHiddenGroup()
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server)

    SetUserLevel(lArea, 1)
    ' At level 1, Service appears between Calibration and Display, at its place in the model
    ' rather than appended at the end.
    Assert.Equal("Identification,Measurement,Limits,Calibration,Service,Display", Keys(Node(lArea, "Device").Nodes))

    ' Service is selected and then hidden by dropping back to level 0. The selection must move to
    ' a shown group, which here is Limits.
    lArea.TreeView.SelectedNode = Node(lArea, "Service")
    SetUserLevel(lArea, 0)
    Assert.Equal("Limits", lArea.TreeView.SelectedNode.Key)

    ' Level 2 lifts the lock on Calibration.
    SetUserLevel(lArea, 2)
    Assert.False(Node(lArea, "Calibration").Locked)
  End Sub

  <Fact>
  Public Sub SetLanguageSetsGroupAndMenuTexts()
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server)
    ' The text is changed first so that SetLanguage is seen to rewrite it from the server's texts.
    Node(lArea, "Limits").Text = "old"
    Dim lLanguage As New CGUIControlEventData(RemoteFunctions.SetLanguage)
    lLanguage.GUIDataServer = m_Server

    Assert.Equal(CGUIEventData.eResult.rOk, lArea.UpdateGUI(lLanguage))
    Assert.Equal("Limits", Node(lArea, "Limits").Text)
    ' The context menu gets its texts as well. The read and write entries are checked by their
    ' positions 3 and 8.
    Assert.Equal("Read group from device", lArea.TreeView.ContextMenu.MenuItems(3).Text)
    Assert.Equal("Write group and subgroups to device", lArea.TreeView.ContextMenu.MenuItems(8).Text)

    ' For a model that holds no language texts, SetLanguage reports exactly one message instead.
    lLanguage.GUIDataServer = ServerOf("<DataSet><Group Key='Root'/></DataSet>")
    lArea.UpdateGUI(lLanguage)
    Assert.Equal("No language text defined", m_Mediator.Messages().Single().Message)
  End Sub

  <Fact>
  Public Sub UpdateNodeStatesShowsTheModelsGroupStates()
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server)
    ' Parameter values are changed in the model, and NavigationUpdateNodeStates then makes the
    ' area read each group's state again.
    DirectCast(m_Server.Mirror.GetGroup("Identification").GetNodeItems()(1), DataModel.CParameter).Value = "T300"
    DirectCast(m_Server.Mirror.GetGroup("Limits").GetNodeItems()(0), DataModel.CParameter).Value = "-40"

    lArea.UpdateGUI(New CNavigationAreaEventData(RemoteFunctions.NavigationUpdateNodeStates))

    ' Identification gets a different image pair than before, and Limits takes the ValidModified
    ' data state.
    Assert.Equal(New Integer() {17, 18}, {Node(lArea, "Identification").ImageIndex, Node(lArea, "Identification").SelectedImageIndex})
    Assert.Equal(NodeDataSetStates.ValidModified, Node(lArea, "Limits").DataState)
  End Sub

  <Fact>
  Public Sub ContextMenuEnablesRequestsByAccessAndSendsThemForTheGroup()
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server, Table("CONTEXT_MENU_AVAILABLE", "True"))
    ' A shown form gives the tree view handles and layout, so node bounds are real for the
    ' simulated right click below.
    Dim lForm As Form = Show(lArea)
    lArea.UpdateGUI(New CNavigationAreaEventData(RemoteFunctions.NavigationSetSelectedNode, m_Server))
    Dim lCommunication As New CGUIControlEventData(RemoteFunctions.SetCommunicationState)
    ' With communication set, the area counts as online for the menu's enabling rules.
    lCommunication.CommunicationIsSet = True
    lArea.UpdateGUI(lCommunication)
    Dim lItems As Menu.MenuItemCollection = lArea.TreeView.ContextMenu.MenuItems
    ' Simulates a right click on the node and then the menu's popup. It returns the Enabled flags
    ' of items 0, 2, 3, 4, 6, 7 and 8, in that order.
    Dim lPopup As Func(Of String, Boolean()) = _
      Function(aKey)
        Dim lBounds As Rectangle = Node(lArea, aKey).Bounds
        ' The click lands two pixels inside the node's bounds, so the tree view takes it as a hit
        ' on that node.
        CallHidden(lArea.TreeView, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, lBounds.X + 2, lBounds.Y + 2, 0))
        CallHidden(lArea.TreeView.ContextMenu, "OnPopup", EventArgs.Empty)
        Return {lItems(0).Enabled, lItems(2).Enabled, lItems(3).Enabled, lItems(4).Enabled, lItems(6).Enabled, lItems(7).Enabled, lItems(8).Enabled}
      End Function

    ' Online: no request for the whole data set. Calibration is locked below level 2.
    Assert.Equal(New Boolean() {True, False, True, True, False, True, True}, lPopup("Identification"))
    ' Calibration, locked at this level, loses only items 7 and 8, and item 8 is the write entry.
    Assert.Equal(New Boolean() {True, False, True, True, False, False, False}, lPopup("Calibration"))
    ' Item 3 is the read entry. Clicking it sends one ReadNodeOnly request for the group that was
    ' right-clicked last, here Calibration.
    DirectCast(lItems(3), CMenuItem).PerformClick()
    Dim lRequest As CCommunicationRequestEventData = m_Mediator.Received(Of CCommunicationRequestEventData)(RemoteFunctions.CommunicationRequest).Single()
    Assert.Equal(GuiCommunicationRequest.ReadNodeOnly, lRequest.Request)
    Assert.Equal("Calibration", lRequest.Node.Key)

    lCommunication.CommunicationIsSet = False
    lArea.UpdateGUI(lCommunication)
    ' Offline, only the first item stays enabled.
    Assert.Equal(New Boolean() {True, False, False, False, False, False, False}, lPopup("Identification"))
    lForm.Dispose()
  End Sub

  <Fact>
  Public Sub ShowNavigationAreaButtonHidesAndRestoresTheArea()
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server)
    ' This width is set before the area is hidden, so the test can later check that it is
    ' restored.
    lArea.Width = 240
    Dim lForm As Form = Show(lArea, DockStyle.Left)
    ' Builds a tool bar event for the ShowNavigationArea button with the given event id and pushed
    ' state.
    Dim lButton As Func(Of Integer, Boolean, CToolBarEventData) = _
      Function(aId, aPushed) New CToolBarEventData(aId, New CToolBarButton(ToolBarButtons.ShowNavigationArea.ToString(), aPushed))

    ' Pushing the button hides the area: the width becomes 0 and a NavigationHiddenChanged report
    ' arrives with Hidden set.
    lArea.UpdateGUI(lButton(RemoteFunctions.ToolBarButtonPressed, True))
    Assert.Equal(0, lArea.Width)
    Assert.True(m_Mediator.Received(Of CNavigationAreaEventData)(RemoteFunctions.NavigationHiddenChanged).Last().Hidden)

    lArea.UpdateGUI(lButton(RemoteFunctions.ToolBarButtonPressed, False))
    ' Releasing the button restores the width of 240 that the area had before it was hidden.
    Assert.Equal(240, lArea.Width)
    Assert.False(m_Mediator.Received(Of CNavigationAreaEventData)(RemoteFunctions.NavigationHiddenChanged).Last().Hidden)

    ' Events are cleared so that the next check sees only what ToolBarButtonSetPushed causes.
    m_Mediator.Events.Clear()
    lArea.UpdateGUI(lButton(RemoteFunctions.ToolBarButtonSetPushed, False))
    ' ToolBarButtonSetPushed also leads to exactly one NavigationHiddenChanged report, here with
    ' Hidden false.
    Assert.False(m_Mediator.Received(Of CNavigationAreaEventData)(RemoteFunctions.NavigationHiddenChanged).Single().Hidden)
    lForm.Dispose()
  End Sub

  <Fact>
  Public Sub DisableAllAndEnableAllSwitchTheArea()
    Dim lArea As CNavigationArea = NavigationArea(m_Mediator, m_Server)

    ' Without IGNORE_DISABLING, DisableAll and EnableAll switch the Enabled flag.
    lArea.UpdateGUI(New CGUIEventData(RemoteFunctions.DisableAll))
    Assert.False(lArea.Enabled)
    lArea.UpdateGUI(New CGUIEventData(RemoteFunctions.EnableAll))
    Assert.True(lArea.Enabled)
  End Sub

End Class
