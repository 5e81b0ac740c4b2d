Imports MIDETRA.DTM.GUI.Controls
Imports MIDETRA.DTM.GUI.Controls.ActionArea
Imports MIDETRA.DTM.GUI.Controls.ApplicationArea
Imports MIDETRA.DTM.GUI.Controls.NavigationArea
Imports MIDETRA.DTM.GUI.Controls.ToolBar
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports DataModel

''' <summary>
''' The example host: a navigation area and an application area on one data set, joined through
''' this form as their mediator. The device is the data model's stand-in.
''' </summary>
Public Class CExampleForm
  Inherits Form
  Implements IGUIMediator

  ''' <summary>
  ''' Built from the data set file in the constructor, the data server supplies the tables, the
  ''' mirror and the online mode that the events below are filled from.
  ''' </summary>
  Private m_DataServer As CDataServer
  ''' <summary>
  ''' Wraps the data server's mirror. Communication requests from the application area are executed
  ''' on it, and its Boolean result becomes the request's success.
  ''' </summary>
  Private m_Device As CDevice
  ''' <summary>
  ''' Both areas are created with the form and get this form as their mediator in the constructor,
  ''' so everything they report comes back through ChangedGUI.
  ''' </summary>
  Private m_NavigationArea As New CNavigationArea
  Private m_ApplicationArea As New CApplicationArea

  <STAThread()> _
  Public Shared Sub Main(ByVal aArgs() As String)
    ' The default is DataSet.xml beside the executable. A first command-line argument replaces it,
    ' and any further arguments are ignored.
    Dim lDataSetFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataSet.xml")
    If aArgs.Length > 0 Then lDataSetFile = aArgs(0)
    Application.Run(New CExampleForm(lDataSetFile))
  End Sub

  Public Sub New(ByVal aDataSetFile As String)
    m_DataServer = New CDataServer(aDataSetFile)
    m_Device = New CDevice(m_DataServer.Mirror)
    Text = "MIDETRA DTM GUI Controls example"
    Size = New Size(800, 560)
    m_ApplicationArea.Dock = DockStyle.Fill
    m_ApplicationArea.SplitterWidth = 4
    ' The mediator is set before any UpdateGUI call, so reports the area makes while being
    ' configured already reach ChangedGUI. Until a mediator is set, CCommonGUIColleague.ChangedGUI
    ' returns rError.
    m_ApplicationArea.Mediator = Me
    m_NavigationArea.Dock = DockStyle.Left
    m_NavigationArea.Width = 260
    m_NavigationArea.Mediator = Me
    ' Docked controls are laid out from the last added to the first. The menu therefore takes the
    ' top edge, the navigation area takes the left 260 pixels below it, and the application area
    ' fills the rest.
    Controls.Add(m_ApplicationArea)
    Controls.Add(m_NavigationArea)
    Controls.Add(CreateMenu())

    ' The navigation area is fed three events in this order: the tree structure from the root
    ' group and the NavigArea table, then the selected node (this event carries only the data
    ' server), then the language.
    Dim lStructure As New CNavigationAreaEventData(RemoteFunctions.NavigationSetTreeViewStructure, m_DataServer, m_DataServer.OnlineMode)
    lStructure.NavigationNode = m_DataServer.Mirror.GetRootGroupOfFunction(Nothing)
    lStructure.ConfigurationEntries = m_DataServer.GetTable(TableNames.NavigArea.ToString())
    m_NavigationArea.UpdateGUI(lStructure)
    m_NavigationArea.UpdateGUI(New CNavigationAreaEventData(RemoteFunctions.NavigationSetSelectedNode, m_DataServer))
    Dim lLanguage As New CGUIControlEventData(RemoteFunctions.SetLanguage)
    lLanguage.GUIDataServer = m_DataServer
    m_NavigationArea.UpdateGUI(lLanguage)

    ' The application area gets one Configuration event. It carries the online mode, the two icon
    ' tables, the Configuration table and the application path.
    Dim lConfiguration As New CApplAreaEventData(CGUIEventData.Keys.Configuration)
    lConfiguration.OnlineMode = m_DataServer.OnlineMode
    lConfiguration.ValueImageList = m_DataServer.GetTable("ValueIcons")
    lConfiguration.ParameterImageList = m_DataServer.GetTable("ParameterIcons")
    lConfiguration.ConfigurationEntries = m_DataServer.GetTable(TableNames.Configuration.ToString())
    lConfiguration.ApplicationPath = m_DataServer.Mirror.Environment.ApplicationPath
    m_ApplicationArea.UpdateGUI(lConfiguration)
  End Sub

#Region " Menu: the host's other events "
  ''' <summary>
  ''' A single Host menu raises the events a real host would send. Its items cover hiding the
  ''' navigation area, user levels 0 to 2, the connection, the lock and the disabled state.
  ''' </summary>
  Private Function CreateMenu() As MenuStrip
    Dim lMenu As New MenuStrip
    Dim lHost As New ToolStripMenuItem("Host")
    lHost.DropDownItems.Add(NewToggle("Navigation hidden", AddressOf NavigationHidden_Click))
    For lLevel As Integer = 0 To 2
      ' The level is stored in Tag so that one handler serves all three items. These items are not
      ' toggles, so none of them keeps a check mark.
      lHost.DropDownItems.Add(New ToolStripMenuItem("User level " & lLevel, Nothing, AddressOf UserLevel_Click) With {.Tag = lLevel})
    Next
    lHost.DropDownItems.Add(NewToggle("Connected", AddressOf Connected_Click))
    lHost.DropDownItems.Add(NewToggle("Locked", AddressOf Locked_Click))
    lHost.DropDownItems.Add(NewToggle("Disabled", AddressOf Disabled_Click))
    lMenu.Items.Add(lHost)
    Return lMenu
  End Function

  ''' <summary>
  ''' With CheckOnClick, the item's Checked value has already flipped when the Click handler runs,
  ''' so each toggle handler reads the new state.
  ''' </summary>
  Private Function NewToggle(ByVal aText As String, ByVal aHandler As EventHandler) As ToolStripMenuItem
    Dim lItem As New ToolStripMenuItem(aText, Nothing, aHandler)
    lItem.CheckOnClick = True
    Return lItem
  End Function

  Private Sub NavigationHidden_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' The menu item stands in for a tool bar button. The button keyed by ShowNavigationArea is
    ' sent with the item's Checked value as its second argument.
    Dim lButton As New CToolBarButton(ToolBarButtons.ShowNavigationArea.ToString(), DirectCast(sender, ToolStripMenuItem).Checked)
    m_NavigationArea.UpdateGUI(New CToolBarEventData(RemoteFunctions.ToolBarButtonPressed, lButton))
  End Sub

  ''' <summary>
  ''' The node states are updated after the level change, which hides a group that held the
  ''' selection once the selection has moved off it.
  ''' </summary>
  Private Sub UserLevel_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim lLevel As Integer = CInt(DirectCast(sender, ToolStripMenuItem).Tag)
    ' Each area receives the level in its own event, the navigation area first; the node-state
    ' update is sent last.
    Dim lNavigation As New CGUIControlEventData(RemoteFunctions.LanguageChanged)
    lNavigation.UserLevel = lLevel
    m_NavigationArea.UpdateGUI(lNavigation)
    Dim lApplication As New CGUIControlEventData(CGUIEventData.Keys.UserLevelChanged)
    lApplication.UserLevel = lLevel
    m_ApplicationArea.UpdateGUI(lApplication)
    m_NavigationArea.UpdateGUI(New CNavigationAreaEventData(RemoteFunctions.NavigationUpdateNodeStates))
  End Sub

  Private Sub Connected_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Both areas get the same connection flag, the navigation area first.
    Dim lConnected As Boolean = DirectCast(sender, ToolStripMenuItem).Checked
    Dim lNavigation As New CGUIControlEventData(RemoteFunctions.SetCommunicationState)
    lNavigation.CommunicationIsSet = lConnected
    m_NavigationArea.UpdateGUI(lNavigation)
    Dim lApplication As New CGUIControlEventData(CGUIEventData.Keys.ComChanged)
    lApplication.CommunicationIsSet = lConnected
    m_ApplicationArea.UpdateGUI(lApplication)
  End Sub

  Private Sub Locked_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Lock and unlock reach only the application area; the navigation area is not told.
    If DirectCast(sender, ToolStripMenuItem).Checked Then
      m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsLocked))
    Else
      m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsUnlocked))
    End If
  End Sub

  Private Sub Disabled_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Disabling reaches both areas, each through its own event id.
    If DirectCast(sender, ToolStripMenuItem).Checked Then
      m_NavigationArea.UpdateGUI(New CGUIEventData(RemoteFunctions.DisableAll))
      m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsDisabled))
    Else
      m_NavigationArea.UpdateGUI(New CGUIEventData(RemoteFunctions.EnableAll))
      m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsEnabled))
    End If
  End Sub
#End Region

#Region " IGUIMediator: what the areas report "
  ''' <summary>
  ''' Every report from either area arrives here. The returned eResult goes back to the reporting
  ''' area, so CCommonGUIColleague.SendCommunicationRequest treats anything but rOk as a request
  ''' that was not accepted.
  ''' </summary>
  Public Function ChangedGUI(ByVal aEventData As CGUIEventData, ByVal aColleague As IGUIColleague) As CGUIEventData.eResult Implements IGUIMediator.ChangedGUI
    Select Case aEventData.EventId
      Case RemoteFunctions.NavigationBeforeSelect
        ' Before the selection moves, the application area receives NodeClosing with the key of
        ' the node about to be selected. Its result is returned to the navigation area unchanged.
        Dim lClosing As New CNavigationAreaEventData(CGUIEventData.Keys.NodeClosing, m_DataServer)
        lClosing.SelectedNodeKey = DirectCast(aEventData, CNavigationAreaEventData).SelectedNodeKey
        Return m_ApplicationArea.UpdateGUI(lClosing)
      Case RemoteFunctions.NavigationAfterSelect
        ' The key is looked up in the mirror once, and the same group goes to both areas. The
        ' navigation area gets it first, so its selection is set before the application area shows
        ' the group.
        Dim lGroup As IGUINavigationNode = m_DataServer.Mirror.GetGroup(DirectCast(aEventData, CNavigationAreaEventData).SelectedNodeKey)
        Dim lSelected As New CNavigationAreaEventData(RemoteFunctions.NavigationSetSelectedNode, m_DataServer)
        lSelected.NavigationNode = lGroup
        m_NavigationArea.UpdateGUI(lSelected)
        Dim lNodeSelected As New CNavigationAreaEventData(CGUIEventData.Keys.NodeSelected, m_DataServer)
        lNodeSelected.NavigationNode = lGroup
        Return m_ApplicationArea.UpdateGUI(lNodeSelected)
      Case CApplAreaEventData.Keys.ParameterEdited
        ' The edited value is written straight into the parameter without any check here. Both
        ' areas then refresh.
        Dim lEdited As CApplAreaEventData = DirectCast(aEventData, CApplAreaEventData)
        lEdited.Parameter.Value = lEdited.Value
        UpdateAreas()
      Case CApplAreaEventData.Keys.ParameterCmdButtonClick
        ' The action's only effect is a console line. It is framed by ParameterActionStarting and
        ' ParameterActionDone, so the application area receives both events.
        m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ParameterActionStarting))
        Console.WriteLine("Information: action " & DirectCast(aEventData, CApplAreaEventData).Parameter.Name & " done")
        m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ParameterActionDone))
      Case CActionAreaEventData.Keys.ButtonClick
        ' Only Refresh has an effect: it asks the application area to update its parameters.
        If DirectCast(aEventData, CActionAreaEventData).Button = ActionAreaButton.Refresh Then
          m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.UpdateParameters))
        End If
      Case RemoteFunctions.CommunicationRequest
        ' The request runs synchronously on the device. The result goes to the application area
        ' with the request's token so it can be matched to the caller, both areas then refresh,
        ' and a failure is also returned as rError.
        Dim lRequest As CCommunicationRequestEventData = DirectCast(aEventData, CCommunicationRequestEventData)
        Dim lDone As New CApplAreaEventData(CGUIEventData.Keys.ReadWriteNodeDone)
        lDone.Token = lRequest.Token
        lDone.Success = m_Device.Execute(lRequest.Request, lRequest.Node)
        m_ApplicationArea.UpdateGUI(lDone)
        UpdateAreas()
        If Not lDone.Success Then Return CGUIEventData.eResult.rError
      Case CGUIEventData.Keys.Message
        Dim lMessage As CGUIControlEventData = DirectCast(aEventData, CGUIControlEventData)
        ' Messages, including those sent through CCommonGUIColleague.Trace, are written to the
        ' console as severity followed by text.
        Console.WriteLine(lMessage.Severity.ToString() & ": " & lMessage.Message)
    End Select
    ' Pre- and post-edit, the hidden state and the configured notice are accepted as they are.
    Return CGUIEventData.eResult.rOk
  End Function

  ''' <summary>
  ''' Refreshes navigation node states, then application parameters; it runs after each change to
  ''' parameter values.
  ''' </summary>
  Private Sub UpdateAreas()
    m_NavigationArea.UpdateGUI(New CNavigationAreaEventData(RemoteFunctions.NavigationUpdateNodeStates))
    m_ApplicationArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.UpdateParameters))
  End Sub
#End Region

End Class
