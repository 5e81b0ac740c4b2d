' Shows the content for the navigation node that is currently selected. On a NodeSelected event it
' builds up to two CApplPanel children: a panel holding an external view control and a panel
' holding a parameter grid. It adds a splitter only when both exist, and a mode label when
' requested. NodeClosing, ViewClosing and ViewClosed ask those panels to close, deregister from
' the mirror and dispose them. UpdateGUI is the single entry point: each event key is routed to a
' helper that either rebuilds the layout or loops over Controls to push one setting into every
' CApplPanel. Notifications from the grid and the external control are wrapped in event data and
' sent out through ChangedGUI.
Imports MIDETRA.DTM.GUI.[Interface]
Imports MIDETRA.DTM.GUI.[Interface].Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Pattern.Observer
Imports MIDETRA.DTM.[Global].Tracing
Imports MIDETRA.DTM.PrivateFunctions
Imports MIDETRA.DTM.Model.PrivateFunctions
Imports MIDETRA.DTM.Model.DataBinding
Imports MIDETRA.DTM.GUI.Controls.NavigationArea

Imports ICS.DTM.GUI.ParameterGrid

Namespace ApplicationArea
Public Class CApplicationArea
  Inherits CCommonGUIColleague
  Implements IParamViewNotification

#Region "Windows-Form-Designer"

  ''' <summary>
  ''' Runs the designer setup first, so that designer-created children such as pnlApplArea and
  ''' ToolTip1 exist before PostInitializeComponent runs; PostInitializeComponent has no body.
  ''' </summary>
  Sub New()
    MyBase.New()

    'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()

    'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    PostInitializeComponent()
  End Sub

  Private Sub PostInitializeComponent()
  End Sub

  ''' <summary>
  ''' Releases what this area holds beyond the designer controls. Icons in both tables are disposed
  ''' before the tables are cleared, and the image-list component is disposed. Each panel and the
  ''' splitter is disposed only if it still exists and is not already disposed. Disposing a panel
  ''' raises its Disposed handler, which itself nulls the field and reruns UpdateDockStyle and
  ''' TerminateSplitter.
  ''' </summary>
  Private Sub DisposeMyObjects()
    m_SelTreeNode = Nothing
    m_GUIDataServer = Nothing
    m_GUIMirror = Nothing
    If Not m_ValueImageList Is Nothing Then
      DisposeIcons(m_ValueImageList.Values)
      m_ValueImageList.Clear()
      m_ValueImageList = Nothing
    End If
    If Not m_ParameterImageList Is Nothing Then
      DisposeIcons(m_ParameterImageList.Values)
      m_ParameterImageList.Clear()
      m_ParameterImageList = Nothing
    End If
    If Not m_ConfigurationEntries Is Nothing Then
      m_ConfigurationEntries.Clear()
      m_ConfigurationEntries = Nothing
    End If
    If Not m_ImageListComps Is Nothing Then
      m_ImageListComps.Dispose()
      m_ImageListComps = Nothing
    End If
    ' The IsDisposed test matters because TerminatePanels may already have disposed the panel; its
    ' Disposed handler normally nulls the field too, so this branch only meets panels that are
    ' still alive.
    If (Not m_PanelParameterGrid Is Nothing) AndAlso (Not m_PanelParameterGrid.IsDisposed) Then
      m_PanelParameterGrid.Dispose()
    End If
    m_PanelParameterGrid = Nothing
    If (Not m_PanelExternControl Is Nothing) AndAlso (Not m_PanelExternControl.IsDisposed) Then
      m_PanelExternControl.Dispose()
    End If
    m_PanelExternControl = Nothing
    If (Not m_Splitter Is Nothing) AndAlso (Not m_Splitter.IsDisposed) Then
      m_Splitter.Dispose()
    End If
    m_Splitter = Nothing
  End Sub

#End Region

#Region "Members"

  ''' <summary>
  ''' Node whose items are displayed. It is Nothing between termination and the next NodeSelected,
  ''' and most update helpers return early while it is Nothing.
  ''' </summary>
  Private m_SelTreeNode As IGUINavigationNode
  ''' <summary>
  ''' Current user level; it is handed to every new panel and decides item visibility in
  ''' HasVisibleNodeItems.
  ''' </summary>
  Private m_UserLevel As Integer
  ''' <summary>
  ''' Lock and communication state are cached here so that panels created later start in the same
  ''' state as the ones already shown.
  ''' </summary>
  Private m_Locked As Boolean
  Private m_CommunicationSet As Boolean
  ''' <summary>
  ''' True once the mirror accepted the group registration for the current node. Both build paths
  ''' check it before registering, and a successful deregistration clears it.
  ''' </summary>
  Private m_ParametersControlRegistered As Boolean
  Private m_ExtCtlInParamsCtlRegistered As Boolean
  ''' <summary>
  ''' Value key to icon, filled by the Configuration event from file paths; an entry holds Nothing
  ''' when its file did not exist.
  ''' </summary>
  Private m_ValueImageList As Dictionary(Of String, Icon) = New Dictionary(Of String, Icon)
  ''' <summary>
  ''' Parameter key to icon, built in the same way as m_ValueImageList; this field is Nothing until
  ''' the first Configuration event.
  ''' </summary>
  Private m_ParameterImageList As Hashtable
  ''' <summary>
  ''' When True, every non-null item counts as visible regardless of the user level.
  ''' </summary>
  Private m_ShowInvisibleParameter As Boolean
  Private m_BorderStyle As BorderStyle
  ''' <summary>
  ''' Entry table from the last Configuration event that had at least one entry; it is handed to
  ''' each new grid view and parameter host.
  ''' </summary>
  Private m_ConfigurationEntries As Hashtable
  ''' <summary>
  ''' Set by IGNORE_DISABLING; while True, UpdateEnabled only acts during a parameter action.
  ''' </summary>
  Private m_IgnoreDisabling As Boolean
  ''' <summary>
  ''' True between ParameterActionStarting and ParameterActionDone.
  ''' </summary>
  Private m_ParameterActionActive As Boolean
  ''' <summary>
  ''' Online mode comes from Configuration data, and the show flag from SHOW_GUI_MODE; the mode
  ''' label appears only when both are True.
  ''' </summary>
  Private m_bOnlineMode As Boolean = False
  Private m_bShowGuiMode As Boolean = False

  ''' <summary>
  ''' Assigning a different value pushes it to every panel and to pnlApplArea through
  ''' UpdateBorderStyle; assigning the same value does nothing.
  ''' </summary>
  Public Property BorderStyle() As BorderStyle
    Get
      Return Me.m_BorderStyle
    End Get
    Set(ByVal Value As BorderStyle)
      If Me.m_BorderStyle <> Value Then
        Me.m_BorderStyle = Value
        Me.UpdateBorderStyle(Me.m_BorderStyle)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Back color of the mode label while communication is set; ONLINE_BACKCOLOR overrides it, and
  ''' without communication the label is transparent.
  ''' </summary>
  Private m_OnlineBackColor As Color = Color.Transparent
  Private m_SplitterBackcolor As Color
  ''' <summary>
  ''' The value is always stored so that InitializeSplitter can use it later, and it is also applied
  ''' at once to a splitter that already exists.
  ''' </summary>
  Public Property SplitterBackcolor() As Color
    Get
      Return Me.m_SplitterBackcolor
    End Get
    Set(ByVal Value As Color)
      If Not Me.m_SplitterBackcolor.Equals(Value) Then
        Me.m_SplitterBackcolor = Value
        If Not Me.m_Splitter Is Nothing Then
          Me.m_Splitter.BackColor = Me.m_SplitterBackcolor
        End If
      End If
    End Set
  End Property

  Private m_SplitterWidth As Integer
  ''' <summary>
  ''' Stored and written to the splitter's Height, which is the bar's thickness when the splitter is
  ''' docked at the top; InitializeSplitter does the same for new splitters.
  ''' </summary>
  Public Property SplitterWidth() As Integer
    Get
      Return Me.m_SplitterWidth
    End Get
    Set(ByVal Value As Integer)
      If Me.m_SplitterWidth <> Value Then
        Me.m_SplitterWidth = Value
        If Not Me.m_Splitter Is Nothing Then
          Me.m_Splitter.Height = Me.m_SplitterWidth
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Minimum pixel size on both sides of the splitter (its MinSize and MinExtra); UpdatePanelSize
  ''' also uses it as a floor and OnLayoutCompleted as a margin.
  ''' </summary>
  Private m_MinSplittedPanelHeight As Integer = 65

  Private m_GUIDataServer As IGUIDataServer
  Private m_GUIMirror As IGUIMirror
  ''' <summary>
  ''' Supplies the status and source image lists to new panels; the ICON_ configuration keys replace
  ''' single images in it.
  ''' </summary>
  Private m_ImageListComps As CComponents = New CComponents
  ''' <summary>
  ''' Side taken by the external control when both panels exist; Bottom by default. It is
  ''' overwritten only when a node's ViewOption names an AnchorStyles member, otherwise the previous
  ''' value stays.
  ''' </summary>
  Private m_ExtControlLayout As System.Windows.Forms.AnchorStyles = System.Windows.Forms.AnchorStyles.Bottom
  ''' <summary>
  ''' True when the grid panel belongs in the layout: some remaining item is visible and the node is
  ''' not ViewOnly.
  ''' </summary>
  Private m_ParametersControlExist As Boolean = False
  ''' <summary>
  ''' Split position from the last user drag; 0 means no drag yet. Only the Right layout reuses it.
  ''' </summary>
  Private m_LastSplitPosition As Integer = 0

  ''' <summary>
  ''' Queues OnLayoutCompleted onto this control from the Layout handler.
  ''' </summary>
  Private m_LayoutCompletedInvoker As CCombinableAsyncOperation = New CCombinableAsyncOperation
  ''' <summary>
  ''' New Date() equals DateTime.MinValue, which marks "layout not yet completed". OnLayoutCompleted
  ''' stamps the real time on its first run, and UpdateDockStyle resizes panels only after that.
  ''' </summary>
  Private m_LayoutCompletedTime As Date = New Date()
#End Region

#Region "Initialize/Terminate client contorls"

  ''' <summary>
  ''' Registers this area with the mirror, using the node key for both key arguments. Return Nothing
  ''' in a Boolean function yields False, so a missing mirror or node reads as not registered.
  ''' </summary>
  Private Function RegisterParametersControl(ByVal aGUIMirror As IGUIMirror, ByVal aSelTreeNode As IGUINavigationNode) As Boolean
    If aGUIMirror Is Nothing Then Return Nothing
    If aSelTreeNode Is Nothing Then Return Nothing
    Return aGUIMirror.RegisterGroup(aSelTreeNode.Key, aSelTreeNode.Key, Me, True)
  End Function

  ''' <summary>
  ''' Deregisters only when a registration is recorded. In every other case it falls through to
  ''' False, which leaves m_ParametersControlRegistered untouched in DeregisterClientControls.
  ''' </summary>
  Private Function DeregisterParametersControl(ByVal aGUIMirror As IGUIMirror, ByVal aSelTreeNode As IGUINavigationNode, ByVal aParametersControlRegistered As Boolean) As Boolean
    If aGUIMirror Is Nothing Then Return Nothing
    If aSelTreeNode Is Nothing Then Return Nothing
    If aParametersControlRegistered Then Return aGUIMirror.DeregisterGroup(aSelTreeNode.Key, aSelTreeNode.Key, Me, True)
  End Function

  ''' <summary>
  ''' The node and mirror references are dropped whether or not deregistration succeeded;
  ''' TerminateClientControls depends on this to make a second call return at once.
  ''' </summary>
  Private Sub DeregisterClientControls()
    If DeregisterParametersControl(Me.m_GUIMirror, Me.m_SelTreeNode, Me.m_ParametersControlRegistered) Then
      Me.m_ParametersControlRegistered = False
    End If
    Me.m_SelTreeNode = Nothing
    Me.m_GUIMirror = Nothing
  End Sub

  ''' <summary>
  ''' Returns at the first item that is visible at the current user level, or at the first non-null
  ''' item when invisible parameters are shown. An empty list gives False, and then no grid panel is
  ''' built.
  ''' </summary>
  Private Function HasVisibleNodeItems(ByVal aNodeItems As ArrayList) As Boolean
    Dim nodeItem As IGUINodeItem
    Dim i As Integer
    For i = 0 To aNodeItems.Count - 1
      nodeItem = DirectCast(aNodeItems(i), IGUINodeItem)
      If Not (nodeItem Is Nothing) AndAlso (nodeItem.IsVisible(Me.m_UserLevel) Or Me.m_ShowInvisibleParameter) Then
        Return True
      End If
    Next i
    Return False
  End Function

  ''' <summary>
  ''' Keeps, in their original order, the items whose Name is not among the ids bound by the
  ''' external host. Example: items A, B, C with bound ids {B} give A, C, and only those go to the
  ''' grid.
  ''' </summary>
  Private Function GetUnboundNodeItems(ByVal aNodeItems As ArrayList, ByVal aBoundParameterControlIds As ArrayList) As ArrayList
    Dim result As New ArrayList
    For Each nodeItem As IGUINodeItem In aNodeItems
      If Not aBoundParameterControlIds.Contains(nodeItem.Name) Then
        result.Add(nodeItem)
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' Builds the layout for a newly selected node. It reads ViewOption to pick the external
  ''' control's side or ViewOnly, and creates the external panel before the grid so the grid only
  ''' receives items the external control left unbound. It adds a splitter only between two panels,
  ''' then applies tab stop, border, color, font and docking. aGUIDataServer must not be Nothing,
  ''' because its Mirror is read before the node check. A Nothing node returns False, which
  ''' UpdateGUI reports as Error.
  ''' </summary>
  Private Function InitializeClientControls(ByVal aNewNode As IGUINavigationNode, ByVal aGUIDataServer As IGUIDataServer) As Boolean
    Me.m_SelTreeNode = aNewNode
    Me.m_GUIDataServer = aGUIDataServer
    Me.m_GUIMirror = aGUIDataServer.Mirror
    ' Server and mirror are kept even when no node is given.
    If Me.m_SelTreeNode Is Nothing Then Return Nothing
    Dim result, fViewCtrl, fViewOnlyInstead As Boolean

    'read nodes from current selected tree node
    Dim nNodeItems As ArrayList = Me.m_SelTreeNode.GetNodeItems

    fViewOnlyInstead = False
    'check wether node contains extern view control
    fViewCtrl = Me.m_SelTreeNode.IsControl("View")
    If fViewCtrl Then
      Dim ViewControlOption As String = Me.m_SelTreeNode.ControlViewOption("ViewOption")
      If (Not ViewControlOption Is Nothing) AndAlso ViewControlOption <> String.Empty Then
        Dim AnchorStylesType As Type = GetType(System.Windows.Forms.AnchorStyles)
        ' Only an exact, case-sensitive AnchorStyles member name such as Top or Left passes. "
        ' Top" or "Top, Left" are not in GetNames, so they fall through to the ViewOnly test and
        ' then to the error log.
        If Array.IndexOf(System.Enum.GetNames(AnchorStylesType), ViewControlOption) >= 0 Then
          'ExtControl will be displayed and separated from parametergrid
          Me.m_ExtControlLayout = DirectCast(System.Enum.Parse(AnchorStylesType, ViewControlOption), System.Windows.Forms.AnchorStyles)
        Else
          ' Trimmed here, unlike the AnchorStyles test above, so " ViewOnly " is still accepted.
          If ViewControlOption.Trim() = "ViewOnly" Then
            'ExtControl will be displayed and ParamterGrid will be hidden
            fViewOnlyInstead = True
          Else
            ' An unknown option is only logged, and m_ExtControlLayout keeps its previous value.
            Me.m_GUIMirror.Environment.LogErrorMessage("Unknown ViewOption in directory table of data model.")
          End If
        End If
      End If
    End If

    ' Drawing stays suspended while children are added, docked and styled; the Finally block
    ' resumes it even if a step throws.
    CGUIHelpers.SuspendDrawing(Me)

    Try
      ' The label requires both online mode and SHOW_GUI_MODE; otherwise a label left over from a
      ' previous node is removed.
      If Me.m_bOnlineMode AndAlso Me.m_bShowGuiMode Then
        Me.InitializeOnlineLabel()
      Else
        Me.TerminateOnlineLabel()
      End If

      ' Starts with all node items; the external path narrows this to the items its host did not
      ' bind.
      Dim remainingItems As ArrayList = nNodeItems
      If fViewCtrl Then
        Dim remainingBoundItems As ArrayList = Me.InitializeExternControl(Me.m_SelTreeNode, nNodeItems)

        If Not (remainingBoundItems Is Nothing) Then remainingItems = remainingBoundItems
      End If

      ' Example: when the external host binds every item, the remaining list is empty and no grid
      ' is created.
      Me.m_ParametersControlExist = Me.HasVisibleNodeItems(remainingItems) AndAlso Not fViewOnlyInstead
      If Me.m_ParametersControlExist Then
        Me.InitializeParametersControl(Me.m_SelTreeNode, remainingItems)
      End If
      ' The splitter is created only when both panels exist; the both-panels branch of
      ' UpdateDockStyle relies on m_Splitter being set in that case.
      If (Me.m_ParametersControlExist And fViewCtrl) Then Me.InitializeSplitter()

      ' Clears any error left on the base panel by an earlier node.
      If Not (Me.pnlApplArea.MessageLabel Is Nothing) Then Me.pnlApplArea.MessageLabel.DeleteErrorMessage()
      ' pnlApplArea is raised while the panels are set up and sent back to the bottom of the
      ' z-order afterwards, so the docked panels end up above it.
      Me.pnlApplArea.BringToFront()

      Me.UpdateTabStop()
      Me.UpdateBorderStyle(Me.m_BorderStyle)
      Me.UpdateBackColor(Me.BackColor)
      Me.UpdateFont(Me.Font)

      Me.UpdateDockStyle()

      Me.pnlApplArea.SendToBack()

      ' Reached only when every step ran without throwing.
      result = True
    Finally
      CGUIHelpers.ResumeDrawing(Me)
    End Try

    Return result

  End Function

  ''' <summary>
  ''' Asks listeners whether the current node may be left (post-edit) and the new node entered
  ''' (pre-edit); any answer other than Yes cancels. A cancel returns False, which UpdateGUI reports
  ''' as Error, and termination is then skipped. Otherwise the external data is written back when a
  ''' new node exists, and each panel is asked to close.
  ''' </summary>
  Private Function PreCloseClientControls(ByVal aNewSelectedNode As IGUINavigationNode) As Boolean
    Dim cancel As Boolean = False
    If Not Me.m_SelTreeNode Is Nothing Then
      cancel = Not Me.ChangedGUINodeDoPostEdit(Me.m_SelTreeNode)
    End If
    If Not cancel AndAlso Not aNewSelectedNode Is Nothing Then
      cancel = Not Me.ChangedGUINodeDoPreEdit(aNewSelectedNode)
    End If
    If cancel Then Return Nothing

    ' Only on a node change; ViewClosing passes Nothing and skips the write-back. The write-back
    ' result is not checked.
    If Not (aNewSelectedNode Is Nothing) Then Me.DoApplyToDataSource()

    ' A panel may refuse to close, and that refusal also cancels the node change.
    Return Me.ClosePanels()
  End Function

  ''' <summary>
  ''' Needs both mirror and node. A completed termination nulls both through
  ''' DeregisterClientControls, so a later call, such as ViewClosed after NodeClosing, returns at
  ''' once.
  ''' </summary>
  Private Sub TerminateClientControls()

    If Me.m_GUIMirror Is Nothing Then Return
    If Me.m_SelTreeNode Is Nothing Then Return

    CGUIHelpers.SuspendDrawing(Me)

    ' Layout is suspended so the dock changes triggered by each panel's Disposed handler are done
    ' in one pass at ResumeLayout.
    Me.SuspendLayout()

    Try
      ' Deregisters from the mirror before the panels are disposed.
      Me.DeregisterClientControls()
      Me.TerminatePanels()
    Finally
      Me.ResumeLayout()
      CGUIHelpers.ResumeDrawing(Me)
    End Try

  End Sub

  ''' <summary>
  ''' Builds the grid view with the current user level, image lists, value icons and configuration
  ''' entries, and wraps it in a CApplPanel with no parameter host. It copies the cached border,
  ''' lock and communication state, adds the panel to Controls, and registers with the mirror if the
  ''' external path has not done so.
  ''' </summary>
  Private Sub InitializeParametersControl(ByVal aSelTreeNode As IGUINavigationNode, ByVal aNodeItems As ArrayList)

    If aSelTreeNode Is Nothing Then Exit Sub

    Dim gridView As CSimpleParametersView = _
      New CSimpleParametersView(Me, aSelTreeNode, Me.m_UserLevel, Me.m_ImageListComps.GetStatusImageList(), Me.m_ImageListComps.GetSourceImageList(), Me.m_ValueImageList, Me.m_ConfigurationEntries)
    If gridView Is Nothing Then Exit Sub

    gridView.ShowInvisibleParameter = Me.m_ShowInvisibleParameter
    gridView.SetNodeItems(aNodeItems)
    Me.m_PanelParameterGrid = New CApplPanel(gridView, Nothing)
    Me.m_PanelParameterGrid.BorderStyle = Me.m_BorderStyle
    Me.m_PanelParameterGrid.Locked = Me.m_Locked
    Me.m_PanelParameterGrid.CommunicationSet = Me.m_CommunicationSet
    m_PanelParameterGrid.Name = "pnlParameterGrid"

    Me.Controls.Add(Me.m_PanelParameterGrid)

    ' InitializeExternControl runs first and may already have registered, so registration happens
    ' at most once per node.
    If Not Me.m_ParametersControlRegistered Then
      Me.m_ParametersControlRegistered = Me.RegisterParametersControl(Me.m_GUIMirror, aSelTreeNode)
    End If

  End Sub

  ''' <summary>
  ''' Creates the external control and subscribes to its read/write requests, then registers with
  ''' the mirror. It wraps the control with a CParameterControlHost over the same items so the host
  ''' can report which item names it binds. The panel is added even when the control or its form
  ''' control is Nothing, and its message label then shows the error. Returns the items the host did
  ''' not bind.
  ''' </summary>
  Private Function InitializeExternControl(ByVal aSelTreeNode As IGUINavigationNode, ByVal aNodeItems As ArrayList) As ArrayList
    Dim extGuiCtrl As IGUIDataControl
    Dim cpch As CParameterControlHost
    extGuiCtrl = Me.GetExternGUIControl(aSelTreeNode, Me.pnlApplArea.MessageLabel, "View")
    ' ExternControlAddHandler ignores Nothing and controls whose form control does not implement
    ' IExternGUIControl.
    ExternControlAddHandler(extGuiCtrl)
    If Not Me.m_ParametersControlRegistered Then
      Me.m_ParametersControlRegistered = Me.RegisterParametersControl(Me.m_GUIMirror, aSelTreeNode)
    End If
    cpch = New CParameterControlHost(Me, aSelTreeNode, Me.m_UserLevel, Me.m_ImageListComps.GetStatusImageList(), Me.m_ImageListComps.GetSourceImageList(), Me.m_ValueImageList, Me.m_ConfigurationEntries)
    cpch.SetNodeItems(aNodeItems)
    Me.m_PanelExternControl = New CApplPanel(extGuiCtrl, cpch)
    Me.m_PanelExternControl.BorderStyle = Me.m_BorderStyle
    Me.m_PanelExternControl.Locked = Me.m_Locked
    Me.m_PanelExternControl.CommunicationSet = Me.m_CommunicationSet
    Me.m_PanelExternControl.Name = "pnlExternControl"

    If Not Me.m_PanelExternControl.IGUIDataControl Is Nothing Then
      ' Raised before the panel is added to Controls, so subscribers get the external form control
      ' before it becomes part of this area.
      RaiseEvent ExternalControlBeforeAdd(Me.m_PanelExternControl.IGUIDataControl.FormControl, EventArgs.Empty)
    End If
    Me.Controls.Add(Me.m_PanelExternControl)

    ' Two distinct errors are shown: no data control at all, or a data control without a form
    ' control.
    If extGuiCtrl Is Nothing Then
      If (Not Me.m_PanelExternControl Is Nothing) AndAlso (Not Me.m_PanelExternControl.MessageLabel Is Nothing) Then
        Me.m_PanelExternControl.MessageLabel.ShowErrorMessage("Cannot access extern control !" & Environment.NewLine & "IGUIDataControl is Nothing !")
      End If
    Else
      If (extGuiCtrl.FormControl Is Nothing) AndAlso (Not Me.m_PanelExternControl Is Nothing) AndAlso (Not Me.m_PanelExternControl.MessageLabel Is Nothing) Then
        Me.m_PanelExternControl.MessageLabel.ShowErrorMessage("Cannot access extern control !" & Environment.NewLine & "IGUIDataControl.FormControl is Nothing !")
      End If
    End If

    Return GetUnboundNodeItems(aNodeItems, cpch.GetBoundParameterControlIds)
  End Function

  ''' <summary>
  ''' MinSize and MinExtra both use m_MinSplittedPanelHeight (65), so neither side can be dragged
  ''' below 65 pixels. Dock is left unset here because UpdateDockStyle chooses it.
  ''' </summary>
  Private Sub InitializeSplitter()
    Me.m_Splitter = New Splitter
    Me.m_Splitter.Height = Me.m_SplitterWidth
    Me.m_Splitter.BackColor = Me.m_SplitterBackcolor
    Me.m_Splitter.MinSize = Me.m_MinSplittedPanelHeight
    Me.m_Splitter.MinExtra = Me.m_MinSplittedPanelHeight
    Me.Controls.Add(Me.m_Splitter)
  End Sub

#End Region

#Region "Online Mode Label Operations"

  ''' <summary>
  ''' Creates the label only once. Its text is replaced by dictionary texts when a data server
  ''' exists, and it is colored at once for the current communication state.
  ''' </summary>
  Private Sub InitializeOnlineLabel()
    If m_OnlineLabel Is Nothing Then
      m_OnlineLabel = New System.Windows.Forms.Label()
      m_OnlineLabel.Text = "*Mode"
      m_OnlineLabel.TextAlign = ContentAlignment.MiddleLeft

      m_OnlineLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

      Me.Controls.Add(m_OnlineLabel)
      ' AutoSize is switched on to measure the bold text and off again so the measured size plus 5
      ' pixels of extra height stays fixed. Dock Top then stretches the width.
      m_OnlineLabel.AutoSize = True
      Dim labelSize As System.Drawing.Size = m_OnlineLabel.Size
      m_OnlineLabel.AutoSize = False
      m_OnlineLabel.Size = New System.Drawing.Size(labelSize.Width, labelSize.Height + 5)
      m_OnlineLabel.Dock = DockStyle.Top

      m_OnlineLabel.Visible = True
      UpdateOnlineLabelTexts()
      UpdateOnlineLabelColor(m_CommunicationSet)
    End If
  End Sub

  ''' <summary>
  ''' Removes the label from Controls before disposing it, and nulls the field so
  ''' InitializeOnlineLabel can create a new one.
  ''' </summary>
  Private Sub TerminateOnlineLabel()
    If Not m_OnlineLabel Is Nothing Then
      Me.Controls.Remove(m_OnlineLabel)
      Me.m_OnlineLabel.Dispose()
      Me.m_OnlineLabel = Nothing
    End If
  End Sub

#End Region

#Region "Update client controls"

  ''' <summary>
  ''' Walks Controls backwards because disposing a panel removes it from the collection. The i &lt;
  ''' Count test covers Disposed handlers removing more children, such as the splitter, so that
  ''' indices shift by more than one. The external panel's read/write handler is detached before
  ''' disposal.
  ''' </summary>
  Private Sub TerminatePanels()
    Dim i As Integer
    For i = Me.Controls.Count - 1 To 0 Step -1
      If i < Me.Controls.Count Then
        Dim toBeRemoved As Control = Me.Controls.Item(i)
        If Not toBeRemoved Is Nothing Then
          If Not toBeRemoved.Name = "pnlApplArea" Then
            ' An exact type match: pnlApplArea is excluded by name, and the splitter, the label
            ' and any type derived from CApplPanel are left alone.
            If toBeRemoved.GetType().Equals(GetType(CApplPanel)) Then
              Dim panel As CApplPanel = DirectCast(toBeRemoved, CApplPanel)
              If Not panel.IsDisposed Then
                If (Not Me.m_PanelExternControl Is Nothing) AndAlso toBeRemoved Is Me.m_PanelExternControl Then
                  Me.ExternControlRemoveHandler(Me.m_PanelExternControl.IGUIDataControl)
                End If
                panel.Dispose()
              End If
            End If
          End If
        End If
      End If
    Next i
  End Sub

  ''' <summary>
  ''' Keeps the splitter while both panels are alive. Once either is gone or disposed, it disposes
  ''' the splitter, whose Disposed handler then nulls m_Splitter.
  ''' </summary>
  Private Sub TerminateSplitter()
    If Me.m_Splitter Is Nothing Then Exit Sub
    If (Not Me.m_PanelParameterGrid Is Nothing) AndAlso (Not Me.m_PanelParameterGrid.IsDisposed) AndAlso (Not Me.m_PanelExternControl Is Nothing) AndAlso (Not Me.m_PanelExternControl.IsDisposed) Then Exit Sub
    Me.m_Splitter.Dispose()
  End Sub

  ''' <summary>
  ''' Asks each panel, back to front, to close; the first refusal stops the loop and returns False.
  ''' The external panel's handler is detached before asking and attached again on refusal, so a
  ''' panel that stays open keeps forwarding read/write requests. Panels that closed before a
  ''' refusal are not reopened.
  ''' </summary>
  Private Function ClosePanels() As Boolean
    Dim i As Integer
    For i = Me.Controls.Count - 1 To 0 Step -1
      If i < Me.Controls.Count Then
        Dim toBeRemoved As Control = Me.Controls.Item(i)
        If Not toBeRemoved Is Nothing Then
          If Not toBeRemoved.Name = "pnlApplArea" Then
            If toBeRemoved.GetType().Equals(GetType(CApplPanel)) Then
              Dim panel As CApplPanel = DirectCast(toBeRemoved, CApplPanel)
              If (Not Me.m_PanelExternControl Is Nothing) AndAlso toBeRemoved Is Me.m_PanelExternControl Then
                Me.ExternControlRemoveHandler(Me.m_PanelExternControl.IGUIDataControl)
              End If
              If Not panel.Close() Then
                If (Not Me.m_PanelExternControl Is Nothing) AndAlso toBeRemoved Is Me.m_PanelExternControl Then
                  Me.ExternControlAddHandler(Me.m_PanelExternControl.IGUIDataControl)
                End If
                Return False
              End If
            End If
          End If
        End If
      End If
    Next i

    Return True
  End Function

  ''' <summary>
  ''' Writes the external control's edits back to its data source. Returns False when there is no
  ''' external panel or data control, otherwise the UpdateData result.
  ''' </summary>
  Private Function DoApplyToDataSource() As Boolean
    'update extern control
    If Me.m_PanelExternControl Is Nothing Then Return Nothing
    Dim exCtrl As IGUIDataControl = Me.m_PanelExternControl.IGUIDataControl
    If exCtrl Is Nothing Then Return Nothing
    Return exCtrl.UpdateData(UpdateDataAction.UpdateToDataSource)
  End Function

  ''' <summary>
  ''' Calls UpdateNodeItems on every panel even after a failure. The result is True only if all
  ''' succeed, and also True when there are no panels; without a node it is False. Example: panel
  ''' results True, False, True give False.
  ''' </summary>
  Private Function UpdateParameters() As Boolean

    If Me.m_SelTreeNode Is Nothing Then Return Nothing

    Dim result As Boolean = True
    Dim success As Boolean = False
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        success = panel.UpdateNodeItems()
        If result Then
          result = success
        End If
      End If
    Next

    Return result

  End Function

  ''' <summary>
  ''' Same accumulation as UpdateParameters; the cyclic flag from NodeSendCycle is passed through to
  ''' every panel.
  ''' </summary>
  Private Function UpdateNodeItemStates(ByVal aCyclicUpdate As Boolean) As Boolean

    If Me.m_SelTreeNode Is Nothing Then Return Nothing

    Dim result As Boolean = True
    Dim success As Boolean = False
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        success = panel.UpdateNodeItemStates(aCyclicUpdate)
        If result Then
          result = success
        End If
      End If
    Next

    Return result

  End Function

  ''' <summary>
  ''' Same accumulation, but with no node check, so it runs over whatever panels are present.
  ''' </summary>
  Private Function ValidateParameters() As Boolean

    Dim result As Boolean = True
    Dim success As Boolean = False
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        success = panel.ValidateParameters()
        If result Then
          result = success
        End If
      End If
    Next

    Return result

  End Function

  ''' <summary>
  ''' Online color while communication is set, transparent otherwise; this does nothing when no
  ''' label exists.
  ''' </summary>
  Private Sub UpdateOnlineLabelColor(ByVal aCommunicationSet As Boolean)
    If Not Me.m_OnlineLabel Is Nothing Then
      If aCommunicationSet Then
        Me.m_OnlineLabel.BackColor = Me.m_OnlineBackColor
      Else
        Me.m_OnlineLabel.BackColor = Color.Transparent
      End If
    End If
  End Sub

  ''' <summary>
  ''' Fetches both texts in one call and depends on the result keeping key order: index 0 becomes
  ''' the label text with a leading space, and index 1 the tooltip.
  ''' </summary>
  Private Sub UpdateOnlineLabelTexts()
    If Not Me.m_OnlineLabel Is Nothing AndAlso Not Me.m_GUIDataServer Is Nothing Then
      Dim daKeys() As String = {"GuiOnlineDialog", "GuiSbDssDeviceToolTip"}
      Dim daTexts() As String = Me.m_GUIDataServer.GetDictionaryTexts("STRING", daKeys)
      Me.m_OnlineLabel.Text = " " & daTexts(0)
      ToolTip1.SetToolTip(m_OnlineLabel, daTexts(1))
    End If
  End Sub

  ''' <summary>
  ''' Passes the end of a parameter action on to every panel.
  ''' </summary>
  Private Sub UpdateParameterActionDone()
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.UpdateParameterActionDone()
      End If
    Next
  End Sub

  ''' <summary>
  ''' Passes the completion token and success flag of a read or write to every panel.
  ''' </summary>
  Private Sub UpdateReadWriteNodeDone(ByVal aToken As String, ByVal abSuccess As Boolean)
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.UpdateReadWriteNodeDone(aToken, abSuccess)
      End If
    Next
  End Sub

  ''' <summary>
  ''' The area is a tab stop if any panel is one; with no panel, or only panels without a tab stop,
  ''' it is skipped in the tab order.
  ''' </summary>
  Private Sub UpdateTabStop()
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        If panel.TabStop Then
          Me.TabStop = True
          Exit Sub
        End If
      End If
    Next
    Me.TabStop = False
  End Sub

  ''' <summary>
  ''' Runs from BackColorChanged and from node initialization, so panels follow the area's back
  ''' color.
  ''' </summary>
  Private Sub UpdateBackColor(ByVal aBackcolor As Color)
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.BackColor = aBackcolor
      End If
    Next
  End Sub

  Private Sub UpdateFont(ByVal aFont As Font)
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.Font = aFont
      End If
    Next
  End Sub

  ''' <summary>
  ''' pnlApplArea takes m_BorderStyle rather than the argument; every caller here passes that same
  ''' field.
  ''' </summary>
  Private Sub UpdateBorderStyle(ByVal aBorderStyle As BorderStyle)
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.BorderStyle = aBorderStyle
      End If
    Next
    Me.pnlApplArea.BorderStyle = Me.m_BorderStyle
  End Sub

  ''' <summary>
  ''' Caches the state for future panels, pushes it to the existing ones, then recolors the mode
  ''' label.
  ''' </summary>
  Private Sub UpdateCommunicationSet(ByVal aCommunicationSet As Boolean)
    Me.m_CommunicationSet = aCommunicationSet
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.CommunicationSet = aCommunicationSet
      End If
    Next
    Me.UpdateOnlineLabelColor(aCommunicationSet)
  End Sub

  ''' <summary>
  ''' The language itself is not stored here; the label texts are fetched again from the data
  ''' server.
  ''' </summary>
  Private Sub UpdateLanguage(ByVal aLanguage As Integer)
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.Language = aLanguage
      End If
    Next
    Me.UpdateOnlineLabelTexts()
  End Sub

  Private Sub UpdateLocked(ByVal aLocked As Boolean)
    Me.m_Locked = aLocked
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.Locked = aLocked
      End If
    Next
  End Sub

  ''' <summary>
  ''' With IGNORE_DISABLING set, requests are dropped unless a parameter action is running. Example:
  ''' ignore True with no action exits, and ignore True during an action proceeds. The enabled state
  ''' is not cached for later panels.
  ''' </summary>
  Private Sub UpdateEnabled(ByVal aEnabled As Boolean)
    If Me.m_IgnoreDisabling And Not Me.m_ParameterActionActive Then Exit Sub
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.Enabled = aEnabled
      End If
    Next
  End Sub

  ''' <summary>
  ''' Caches the level for new panels and HasVisibleNodeItems, then pushes it to the existing
  ''' panels.
  ''' </summary>
  Private Sub UpdateUserLevel(ByVal aUserLevel As Integer)
    Me.m_UserLevel = aUserLevel
    Dim ctrl As Control
    For Each ctrl In Me.Controls
      If ctrl.GetType().Equals(GetType(CApplPanel)) Then
        Dim panel As CApplPanel = DirectCast(ctrl, CApplPanel)
        panel.UserLevel = aUserLevel
      End If
    Next
  End Sub

  ''' <summary>
  ''' Sizes the panel docked against the splitter. Top starts from the preferred height, caps it so
  ''' the splitter and MinSize still fit, then floors it at MinSize. Example: preferred 300, client
  ''' 350, splitter 4, MinSize 65 gives 369 &gt; 350, so the height becomes 281. Left does the same
  ''' with widths, or reuses the last dragged position when asked to and one is known.
  ''' </summary>
  Private Sub UpdatePanelSize(ByVal aPanelControl As CApplPanel, ByVal aDockStyle As DockStyle, Optional ByVal useLastSplitPosition As Boolean = False)
    If Not aPanelControl Is Nothing Then
      ' Without a splitter the single panel fills the area, so there is nothing to size.
      If Me.m_Splitter Is Nothing Then Exit Sub
      Dim panelHeight As Integer
      Dim panelWidth As Integer
      Select Case aDockStyle
        Case DockStyle.Top
          panelHeight = aPanelControl.PreferredSize.Height
          panelWidth = panelHeight
          If (panelHeight + Me.m_Splitter.Height + Me.m_Splitter.MinSize) > Me.ClientSize.Height Then
            panelWidth = Me.ClientSize.Height - Me.m_Splitter.Height - Me.m_Splitter.MinSize
          End If
          If panelWidth < Me.m_Splitter.MinSize Then
            panelWidth = Me.m_Splitter.MinSize
          End If
          aPanelControl.Height = panelWidth
        Case DockStyle.Left
          ' Only the Right layout asks for the last split position, so a user's drag survives
          ' later layout passes.
          If (Me.m_LastSplitPosition > 0) AndAlso (useLastSplitPosition <> False) Then
            aPanelControl.Width = Me.m_LastSplitPosition
          Else
            panelWidth = aPanelControl.PreferredSize.Width
            panelHeight = panelWidth
            If (panelWidth + Me.m_Splitter.Width + Me.m_Splitter.MinSize) > Me.ClientSize.Width Then
              panelHeight = Me.ClientSize.Width - Me.m_Splitter.Width - Me.m_Splitter.MinSize
            End If
            If panelHeight < Me.m_Splitter.MinSize Then
              panelHeight = Me.m_Splitter.MinSize
            End If
            aPanelControl.Width = panelHeight
          End If
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Resizes only when both panels are shown. The panel sized is the one docked at the edge: the
  ''' external panel for Top and Left, the grid for Bottom, None and Right. Side-by-side layouts
  ''' then recompute the grid's column widths; the cast holds because InitializeParametersControl
  ''' always wraps a CSimpleParametersView.
  ''' </summary>
  Private Sub UpdatePanelSizes()
    Dim bParameterControlExists As Boolean = Not Me.m_PanelParameterGrid Is Nothing AndAlso Me.m_ParametersControlExist
    Dim bExternControlExists As Boolean = Not Me.m_PanelExternControl Is Nothing
    If bParameterControlExists And bExternControlExists Then
      Select Case Me.m_ExtControlLayout
        Case AnchorStyles.Top
          UpdatePanelSize(m_PanelExternControl, DockStyle.Top)
        Case AnchorStyles.None, AnchorStyles.Bottom
          UpdatePanelSize(m_PanelParameterGrid, DockStyle.Top)
        Case AnchorStyles.Left
          UpdatePanelSize(m_PanelExternControl, DockStyle.Left)
          DirectCast(Me.m_PanelParameterGrid.IGUIDataControl, ICS.DTM.GUI.ParameterGrid.CSimpleParametersView).AdjustColumnsWidth()
        Case AnchorStyles.Right
          UpdatePanelSize(m_PanelParameterGrid, DockStyle.Left, True)
          DirectCast(Me.m_PanelParameterGrid.IGUIDataControl, ICS.DTM.GUI.ParameterGrid.CSimpleParametersView).AdjustColumnsWidth()
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Windows Forms docks children from the back of the z-order towards the front. Each branch
  ''' therefore brings forward the edge panel, then the splitter, then the Fill panel, which leaves
  ''' the Fill panel frontmost so it takes the remaining space. Example for Top: the external panel
  ''' docks at the top, the splitter below it, and the grid fills the rest. It also runs from the
  ''' panels' Disposed handlers so a remaining panel refills the area.
  ''' </summary>
  Private Sub UpdateDockStyle()

    If Me.m_PanelParameterGrid Is Nothing And Me.m_PanelExternControl Is Nothing Then Exit Sub

    ' The both-panels branch uses m_Splitter without a check; InitializeClientControls creates it
    ' in exactly this case.
    If (Not Me.m_PanelParameterGrid Is Nothing AndAlso Me.m_ParametersControlExist) AndAlso Not Me.m_PanelExternControl Is Nothing Then
      Select Case Me.m_ExtControlLayout
        Case AnchorStyles.Top
          Me.m_PanelExternControl.BringToFront()
          Me.m_Splitter.BringToFront()
          Me.m_PanelParameterGrid.BringToFront()

          Me.m_PanelExternControl.Dock = DockStyle.Top
          Me.m_Splitter.Dock = DockStyle.Top
          Me.m_PanelParameterGrid.Dock = DockStyle.Fill

          ' Panel sizes are set only after the first layout completed, because before that the
          ' client size is not yet final.
          If m_LayoutCompletedTime.CompareTo(DateTime.MinValue) <> 0 Then
            UpdatePanelSizes()
          End If
        ' None is laid out like Bottom: grid on top, external control filling the rest.
        Case AnchorStyles.None, AnchorStyles.Bottom
          Me.m_PanelParameterGrid.BringToFront()
          Me.m_Splitter.BringToFront()
          Me.m_PanelExternControl.BringToFront()

          Me.m_PanelParameterGrid.Dock = DockStyle.Top
          Me.m_Splitter.Dock = DockStyle.Top
          Me.m_PanelExternControl.Dock = DockStyle.Fill

          If m_LayoutCompletedTime.CompareTo(DateTime.MinValue) <> 0 Then
            UpdatePanelSizes()
          End If
        Case AnchorStyles.Left
          Me.m_PanelExternControl.BringToFront()
          Me.m_Splitter.BringToFront()
          Me.m_PanelParameterGrid.BringToFront()

          Me.m_PanelExternControl.Dock = DockStyle.Left
          Me.m_Splitter.Dock = DockStyle.Left
          Me.m_PanelParameterGrid.Dock = DockStyle.Fill

          If m_LayoutCompletedTime.CompareTo(DateTime.MinValue) <> 0 Then
            UpdatePanelSizes()
          End If
        Case AnchorStyles.Right
          Me.m_PanelParameterGrid.BringToFront()
          Me.m_Splitter.BringToFront()
          Me.m_PanelExternControl.BringToFront()

          Me.m_PanelParameterGrid.Dock = DockStyle.Left
          Me.m_Splitter.Dock = DockStyle.Left
          Me.m_PanelExternControl.Dock = DockStyle.Fill

          If m_LayoutCompletedTime.CompareTo(DateTime.MinValue) <> 0 Then
            UpdatePanelSizes()
          End If
      End Select
    ElseIf Not (Me.m_PanelParameterGrid Is Nothing OrElse Not Me.m_ParametersControlExist) Then
      Me.m_PanelParameterGrid.BringToFront()
      Me.m_PanelParameterGrid.Dock = DockStyle.Fill
    ElseIf Not Me.m_PanelExternControl Is Nothing Then
      Me.m_PanelExternControl.BringToFront()
      Me.m_PanelExternControl.Dock = DockStyle.Fill
    End If

  End Sub

  ''' <summary>
  ''' Runs from the queued layout callback. The first call stamps the time, every call within 400 ms
  ''' of that stamp resizes the panels, and later calls keep user-dragged sizes. It then keeps the
  ''' splitter inside the client area. Example: width 500, MinSize 65, splitter right edge 470 gives
  ''' 535 &gt; 500, so the split position becomes 435. The None layout is clamped by neither branch.
  ''' </summary>
  Private Sub OnLayoutCompleted()
    If (Me.m_LayoutCompletedTime.CompareTo(DateTime.MinValue) = 0 OrElse (DateTime.Now - m_LayoutCompletedTime).TotalMilliseconds < 400.0R) Then
      If Me.m_LayoutCompletedTime.CompareTo(DateTime.MinValue) = 0 Then
        m_LayoutCompletedTime = DateTime.Now
      End If
      UpdatePanelSizes()
    End If
    If (Not Me.m_Splitter Is Nothing) AndAlso (Me.m_ExtControlLayout = AnchorStyles.Left OrElse Me.m_ExtControlLayout = AnchorStyles.Right) Then
      If (Me.m_Splitter.Right + Me.m_Splitter.MinSize) > Me.ClientSize.Width Then
        If Me.ClientSize.Width > 0 Then
          Me.m_Splitter.SplitPosition = Me.ClientSize.Width - Me.m_Splitter.MinSize
        End If
      End If
    ElseIf (Not Me.m_Splitter Is Nothing) AndAlso (Me.m_ExtControlLayout = AnchorStyles.Top OrElse Me.m_ExtControlLayout = AnchorStyles.Bottom) Then
      If (Me.m_Splitter.Top + Me.m_Splitter.MinSize) > Me.ClientSize.Height Then
        If Me.ClientSize.Height > 0 Then
          Me.m_Splitter.SplitPosition = Me.ClientSize.Height - Me.m_Splitter.MinSize
        End If
      End If
    End If
  End Sub

#End Region

#Region "Adjust configuration"

  ' Loads the specified image from directory
  Private Function GetTableIconByPath(ByVal aPath As String) As Icon
    ' A missing file yields Nothing, which the caller stores in its table as is.
    If Not System.IO.File.Exists(aPath) Then
      Return Nothing
    End If
    Return New Icon(aPath)
  End Function

  ''' <summary>
  ''' Releases the icons that GetTableIconByPath loaded into a table; a missing file left Nothing.
  ''' </summary>
  Private Sub DisposeIcons(ByVal aIcons As ICollection)
    ' Entries are cast to Icon one by one; the Nothing entries left by missing files are skipped.
    For Each lIcon As Icon In aIcons
      If Not lIcon Is Nothing Then lIcon.Dispose()
    Next
  End Sub

  ''' <summary>
  ''' Applies each configuration key, matched exactly and case-sensitively, to a trimmed value.
  ''' Colors must parse to a non-empty color, booleans must read True or False in any letter case,
  ''' and images must load. A known key with a rejected value produces an Error notification; an
  ''' unknown key produces a Warning. Grid keys such as the separator and column settings are
  ''' accepted here without action.
  ''' </summary>
  Private Sub SetConfiguration(ByVal aConfEntries As Hashtable, ByVal applPath As String)
    For Each aKey As String In aConfEntries.Keys
      Dim UnknownParameter As Boolean
      ' A Nothing value would fail at ToString.
      Dim ConfValue As String = aConfEntries(aKey).ToString.Trim()

      Dim bKeyUsed As Boolean = False

      UnknownParameter = False

      ' For each parameter the value is retrieved and the corresponding control attritube (e.g. background color) is changed.
      If aKey = "BACKCOLOR" Then
        ' Color of the applicationarea
        Dim tmpColor As Color = CGUIHelpers.ColorFromConfiguration(ConfValue)
        If Not tmpColor.IsEmpty Then
          Me.BackColor = tmpColor
          bKeyUsed = True
        End If
      ElseIf aKey = "SPLITTER_BACKCOLOR" Then
        ' Color of the optional splitter, see description of applarea
        Dim tmpColor As Color = CGUIHelpers.ColorFromConfiguration(ConfValue)
        If Not tmpColor.IsEmpty Then
          Me.SplitterBackcolor = tmpColor
          bKeyUsed = True
        End If
      ElseIf aKey = "3D_VIEW" Then
        ' Show control with border
        If String.Compare(ConfValue, False.ToString, True) = 0 Or String.Compare(ConfValue, True.ToString, True) = 0 Then
          If CType(ConfValue, Boolean) Then
            Me.BorderStyle = BorderStyle.Fixed3D
          Else
            Me.BorderStyle = BorderStyle.None
          End If
          bKeyUsed = True
        End If
      ElseIf aKey = "SEPARATOR_BACKCOLOR" OrElse _
          aKey = "SEPARATOR_FORECOLOR" OrElse _
          aKey = "SEPARATOR_FONT" OrElse _
          aKey = "COLUMN_ORDER" OrElse _
          aKey = "COLUMN_VISIBLE" OrElse _
          aKey = "GRIDHEADER_BACKCOLOR" OrElse _
          aKey = "GRIDHEADER_FORECOLOR" OrElse _
          aKey = "DISPLAY_CYCLIC_REFRESH_ICON" Then
        bKeyUsed = True
      ElseIf aKey = "IGNORE_DISABLING" Then
        If String.Compare(ConfValue, False.ToString, True) = 0 Or String.Compare(ConfValue, True.ToString, True) = 0 Then
          Me.m_IgnoreDisabling = CType(ConfValue, Boolean)
          bKeyUsed = True
        End If
      ElseIf aKey = "SHOW_GUI_MODE" Then
        If String.Compare(ConfValue, False.ToString, True) = 0 Or String.Compare(ConfValue, True.ToString, True) = 0 Then
          Me.m_bShowGuiMode = CType(ConfValue, Boolean)
          bKeyUsed = True
        End If
      ElseIf aKey = "ONLINE_BACKCOLOR" Then
        Dim tmpcolor As Color = CGUIHelpers.ColorFromConfiguration(ConfValue)
        If Not tmpcolor.IsEmpty Then
          Me.m_OnlineBackColor = tmpcolor
          bKeyUsed = True
        End If
      ElseIf aKey = "ICON_PARAMETERSOURCE_INITIAL" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then
          ' bKeyUsed takes ReplaceSourceImage's result, so a failed replacement is reported as an
          ' invalid value.
          bKeyUsed = Me.m_ImageListComps.ReplaceSourceImage(ParameterSource.Initial, tmpImage)
        End If
      ElseIf aKey = "ICON_PARAMETERSOURCE_DATASET" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then
          bKeyUsed = Me.m_ImageListComps.ReplaceSourceImage(ParameterSource.DataSet, tmpImage)
        End If
      ElseIf aKey = "ICON_PARAMETERSOURCE_DEVICE" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then
          bKeyUsed = Me.m_ImageListComps.ReplaceSourceImage(ParameterSource.Device, tmpImage)
        End If
      ElseIf aKey = "ICON_PARAMETERSTATUS_INSECURE" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then
          bKeyUsed = Me.m_ImageListComps.ReplaceStatusImage(ParameterState.Insecure, tmpImage)
        End If
      ElseIf aKey = "ICON_PARAMETERSTATUS_INVALID" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then
          bKeyUsed = Me.m_ImageListComps.ReplaceStatusImage(ParameterState.Invalid, tmpImage)
        End If
      ElseIf aKey = "ICON_PARAMETERSTATUS_MODIFIED" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then
          bKeyUsed = Me.m_ImageListComps.ReplaceStatusImage(ParameterState.Modified, tmpImage)
        End If
      ElseIf aKey = "ICON_PARAMETERSTATUS_UNCHANGED" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then
          bKeyUsed = Me.m_ImageListComps.ReplaceStatusImage(ParameterState.Unmodified, tmpImage)
        End If
      ElseIf aKey = "ICON_PARAMETERSTATUS_CYCLIC_REFRESH" Then
        Dim tmpImage As Image = CGUIHelpers.GetConfiguredImage(ConfValue, applPath)
        If Not tmpImage Is Nothing Then bKeyUsed = Me.m_ImageListComps.ReplaceStatusImage(ParameterState.CyclicRefresh, tmpImage)
      Else
        UnknownParameter = True
      End If

      ' The message names the configuration table through the TableNames enum name, together with
      ' the offending key.
      If Not bKeyUsed Then
        Dim sTableName As String = [Enum].GetName(GetType(TableNames), TableNames.Configuration)
        If UnknownParameter Then
          ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.DiscardedConfigurationParameterHasUnhandledName), sTableName, aKey), System.Reflection.MethodInfo.GetCurrentMethod(), ITracer.RTSeverity.Warning), Me)
        Else
          ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.DiscardedConfigurationParameterHasInvalidValue), sTableName, aKey), System.Reflection.MethodInfo.GetCurrentMethod(), ITracer.RTSeverity.Error), Me)
        End If
      End If
    Next
  End Sub

#End Region

#Region "Parameter communication"

  ''' <summary>
  ''' Maps each read/write mode one to one onto a communication request; any other mode becomes
  ''' None.
  ''' </summary>
  Private Function GetGuiCommunicationRequest(ByVal aReadWriteFlags As ReadWriteRequestedEventArgs.ReadWriteModes) As GuiCommunicationRequest
    Select Case aReadWriteFlags
      Case ReadWriteRequestedEventArgs.ReadWriteModes.ReadNodeOnly
        Return GuiCommunicationRequest.ReadNodeOnly

      Case ReadWriteRequestedEventArgs.ReadWriteModes.ReadNodeChilds
        Return GuiCommunicationRequest.ReadNodeChilds

      Case ReadWriteRequestedEventArgs.ReadWriteModes.ReadAll
        Return GuiCommunicationRequest.ReadAll

      Case ReadWriteRequestedEventArgs.ReadWriteModes.WriteNodeOnly
        Return GuiCommunicationRequest.WriteNodeOnly

      Case ReadWriteRequestedEventArgs.ReadWriteModes.WriteNodeChilds
        Return GuiCommunicationRequest.WriteNodeChilds

      Case ReadWriteRequestedEventArgs.ReadWriteModes.WriteAll
        Return GuiCommunicationRequest.WriteAll

    End Select
    Return GuiCommunicationRequest.None
  End Function

  ''' <summary>
  ''' AddressOf on the same method creates equal delegates, so each AddHandler here needs exactly
  ''' one matching RemoveHandler; an extra add would deliver every request twice.
  ''' </summary>
  Private Sub ExternControlAddHandler(ByVal iExternControl As IGUIDataControl)
    If iExternControl Is Nothing Then Exit Sub
    Dim iExternGUI As IExternGUIControl = TryCast(iExternControl.FormControl, IExternGUIControl)
    If Not iExternGUI Is Nothing Then
      AddHandler iExternGUI.ReadWriteRequestedEvent, AddressOf ReadWriteRequestedEvent
    End If
  End Sub

  ''' <summary>
  ''' Mirrors ExternControlAddHandler, with the same Nothing and interface checks.
  ''' </summary>
  Private Sub ExternControlRemoveHandler(ByVal iExternControl As IGUIDataControl)
    If iExternControl Is Nothing Then Exit Sub
    Dim iExternGUI As IExternGUIControl = TryCast(iExternControl.FormControl, IExternGUIControl)
    If Not iExternGUI Is Nothing Then
      RemoveHandler iExternGUI.ReadWriteRequestedEvent, AddressOf ReadWriteRequestedEvent
    End If
  End Sub

  ''' <summary>
  ''' Only an Error answer counts as failure here, so No is treated as success, unlike the pre-edit
  ''' and post-edit wrappers, which require Yes.
  ''' </summary>
  Private Function ChangedGUIParameterButtonClicked(ByVal aParameter As IGUIParameter) As Boolean
    Dim data As New CApplAreaEventData(CApplAreaEventData.Keys.ParameterCmdButtonClick, aParameter)
    If Me.ChangedGUI(data, Me) = CGUIEventData.eResult.Error Then Return Nothing
    Return True
  End Function

  ''' <summary>
  ''' True only when listeners answer Yes; No and Error both block the edit.
  ''' </summary>
  Private Function ChangedGUIParameterDoPreEdit(ByVal aParameter As IGUIParameter) As Boolean
    Dim data As New CApplAreaEventData(CApplAreaEventData.Keys.ParameterDoPreEdit, aParameter)
    Return Me.ChangedGUI(data, Me) = CGUIEventData.eResult.Yes
  End Function

  ''' <summary>
  ''' Pre-edit check for a node that is about to be entered; PreCloseClientControls cancels on
  ''' anything but Yes.
  ''' </summary>
  Private Function ChangedGUINodeDoPreEdit(ByVal aNode As IGUINavigationNode) As Boolean
    Dim data As New CApplAreaEventData(CApplAreaEventData.Keys.NodeDoPreEdit, aNode)
    Return Me.ChangedGUI(data, Me) = CGUIEventData.eResult.Yes
  End Function

  ''' <summary>
  ''' Post-edit check for the node being left; anything but Yes keeps the current node.
  ''' </summary>
  Private Function ChangedGUINodeDoPostEdit(ByVal aNode As IGUINavigationNode) As Boolean
    Dim data As New CApplAreaEventData(CApplAreaEventData.Keys.NodeDoPostEdit, aNode)
    Return Me.ChangedGUI(data, Me) = CGUIEventData.eResult.Yes
  End Function

  ''' <summary>
  ''' Sends the new value as text with the parameter; the caller ignores the answer.
  ''' </summary>
  Private Function ChangedGUIEditParameter(ByVal aParameter As IGUIParameter, ByVal aValue As String) As Boolean
    Dim data As New CApplAreaEventData(CApplAreaEventData.Keys.ParameterEdited, aParameter, aValue)
    Return Me.ChangedGUI(data, Me) = CGUIEventData.eResult.Yes
  End Function

  ''' <summary>
  ''' Sends the source image list, after configuration replaced its images, to the other colleagues.
  ''' </summary>
  Private Function ChangedGUIApplicationConfigured(ByVal aParameterSourceImageList As Dictionary(Of ParameterSource, Image)) As Boolean
    Dim data As New CApplAreaEventData(CApplAreaEventData.Keys.ApplicationConfigured, aParameterSourceImageList)
    Return Me.ChangedGUI(data, Me) = CGUIEventData.eResult.Yes
  End Function

  ''' <summary>
  ''' Sends action-area button-click data, as if that button had been pressed; only Error counts as
  ''' failure.
  ''' </summary>
  Private Function ChangedGUISimulateButtonClicked(ByVal aButtonID As ActionAreaButton) As Boolean
    Dim data As New MIDETRA.DTM.GUI.Controls.ActionArea.CActionAreaEventData(MIDETRA.DTM.GUI.Controls.ActionArea.CActionAreaEventData.Keys.ButtonClick, aButtonID)
    If Me.ChangedGUI(data, Me) = CGUIEventData.eResult.Error Then Return Nothing
    Return True
  End Function

  '------------------------------------------------------------------------------------------------
  Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult

    Dim result As CGUIEventData.eResult = CGUIEventData.eResult.Yes

    Select Case aEventData.EventId
      Case CGUIEventData.Keys.UserLevelChanged
        ' DirectCast throws for other types, so the Nothing test only catches a null event
        ' argument.
        Dim e As CGUIControlEventData = DirectCast(aEventData, CGUIControlEventData)
        If Not e Is Nothing Then Me.UpdateUserLevel(e.UserLevel)
      Case CGUIEventData.Keys.ComChanged
        Dim e As CGUIControlEventData = DirectCast(aEventData, CGUIControlEventData)
        If Not e Is Nothing Then Me.UpdateCommunicationSet(e.CommunicationIsSet)
      Case CGUIEventData.Keys.Configuration
        Dim data As CApplAreaEventData = DirectCast(aEventData, CApplAreaEventData)
        ' Stored for the next node selection, which decides whether the mode label is shown.
        Me.m_bOnlineMode = data.OnlineMode
        ' Old icons are disposed before the tables are rebuilt, so no icon handle outlives its
        ' table.
        If Not Me.m_ValueImageList Is Nothing Then
          Me.DisposeIcons(Me.m_ValueImageList.Values)
          Me.m_ValueImageList.Clear()
        End If
        If Not Me.m_ParameterImageList Is Nothing Then
          Me.DisposeIcons(Me.m_ParameterImageList.Values)
          Me.m_ParameterImageList.Clear()
        End If

        Me.m_ValueImageList = New Dictionary(Of String, Icon)
        Me.m_ParameterImageList = New Hashtable
        Dim szImagePath, szValueKey, szParameterKey As String
        For Each szValueKey In data.ValueImageList.Keys
          szImagePath = DirectCast(data.ValueImageList(szValueKey), String)
          ' A missing file stores Nothing under the key.
          Me.m_ValueImageList.Add(szValueKey, Me.GetTableIconByPath(szImagePath))
        Next
        For Each szParameterKey In data.ParameterImageList.Keys
          szImagePath = DirectCast(data.ParameterImageList(szParameterKey), String)
          Me.m_ParameterImageList.Add(szParameterKey, Me.GetTableIconByPath(szImagePath))
        Next

        Me.m_ShowInvisibleParameter = data.ShowInvisibleParameter

        ' An empty or missing entry table leaves the previous configuration and
        ' m_ConfigurationEntries in place.
        If Not data.ConfigurationEntries Is Nothing AndAlso data.ConfigurationEntries.Count > 0 Then
          Me.m_ConfigurationEntries = data.ConfigurationEntries
          Me.SetConfiguration(data.ConfigurationEntries, data.ApplicationPath)
          Me.ChangedGUIApplicationConfigured(Me.m_ImageListComps.GetSourceImageList())
        End If

      Case CGUIEventData.Keys.NodeSendCycle
        Dim data As CGUIControlEventData = DirectCast(aEventData, CGUIControlEventData)
        If Not data Is Nothing Then
          Me.UpdateNodeItemStates(data.CyclicUpdate)
        End If
      Case CGUIEventData.Keys.ParameterActionStarting
        ' The flag is set before disabling, so UpdateEnabled acts even when IGNORE_DISABLING is
        ' set.
        Me.m_ParameterActionActive = True
        Me.UpdateEnabled(False)
      Case CGUIEventData.Keys.ParameterActionDone
        ' Re-enables before clearing the flag, for the same reason; the panels then learn the
        ' action is done.
        Me.UpdateEnabled(True)
        Me.m_ParameterActionActive = False
        Me.UpdateParameterActionDone()

        'in case of a connect the communication provider fired a select node and than a connect event
        '---------------------------------------------------------------------------------------------
      Case CGUIEventData.Keys.NodeClosing
        ' Looks up the node about to be selected by key, so pre-edit can be asked for it. Without
        ' server or mirror it stays Nothing: only post-edit is asked and nothing is written back.
        Dim data As CNavigationAreaEventData = DirectCast(aEventData, CNavigationAreaEventData)
        If data Is Nothing Then Return CGUIEventData.eResult.Error
        Dim newSelectedNode As IGUINavigationNode = Nothing
        If Not data.GUIDataServer Is Nothing AndAlso Not data.GUIDataServer.Mirror Is Nothing Then
          newSelectedNode = data.GUIDataServer.Mirror.GetGroup(data.SelectedNodeKey)
        End If
        'close connection open connections and hide panels witch contains extern open\close logic
        If Not Me.PreCloseClientControls(newSelectedNode) Then Return CGUIEventData.eResult.Error
        ' Reached only after all panels agreed to close.
        Me.TerminateClientControls()

      Case CGUIEventData.Keys.NodeSelected
        Dim data As CNavigationAreaEventData = DirectCast(aEventData, CNavigationAreaEventData)
        ' Nothing data is skipped and still returns Yes, unlike NodeClosing.
        If data Is Nothing Then Exit Select
        If Not Me.InitializeClientControls(data.NavigationNode, data.GUIDataServer) Then Return CGUIEventData.eResult.Error

      Case CGUIEventData.Keys.LanguageChanged
        Dim data As CGUIControlEventData = DirectCast(aEventData, CGUIControlEventData)
        If Not data Is Nothing Then Me.UpdateLanguage(data.LanguageId)
      Case CGUIEventData.Keys.ReadWriteNodeDone
        ' TryCast gives Nothing for other event data types, and those are then ignored.
        Dim data As CApplAreaEventData = TryCast(aEventData, CApplAreaEventData)
        If Not data Is Nothing Then Me.UpdateReadWriteNodeDone(data.Token, data.Success)
        'apply control data to local data source
        '---------------------------------------------------------------------------------------------
      Case CGUIEventData.Keys.ApplyToDataSource
        Me.DoApplyToDataSource()
      Case CGUIEventData.Keys.UpdateParameters
        'first check edited data controls, and than their data source
        '---------------------------------------------------------------------------------------------
        Me.UpdateParameters()
        ' Tab stop is recomputed after the panels updated their items.
        Me.UpdateTabStop()
      Case CGUIEventData.Keys.ValidateParameters
        'simply check edited parameter
        '---------------------------------------------------------------------------------------------
        Me.ValidateParameters()

      Case CGUIEventData.Keys.ViewClosing
        'close connection open connections and hide panels witch contains extern open\close logic
        If Not Me.PreCloseClientControls(Nothing) Then Return CGUIEventData.eResult.Error
      Case CGUIEventData.Keys.ViewClosed
        'the same is don in system closing phase
        '---------------------------------------------------------------------------------------------
        Me.TerminateClientControls()

      Case CGUIEventData.Keys.ContainerIsLocked
        Me.UpdateLocked(True)
      Case CGUIEventData.Keys.ContainerIsUnlocked
        Me.UpdateLocked(False)
      Case CGUIEventData.Keys.ContainerIsDisabled
        Me.UpdateEnabled(False)
      Case CGUIEventData.Keys.ContainerIsEnabled
        Me.UpdateEnabled(True)
    End Select

    Return CGUIEventData.eResult.Yes

  End Function

  Protected Overrides Function CommonGUIRelease() As Integer
    ' Return Nothing in an Integer function yields 0.
    Return Nothing
  End Function

  Private Sub CApplicationArea_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
    Me.UpdateBackColor(Me.BackColor)
  End Sub

  Private Sub CApplicationArea_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
    Me.UpdateFont(Me.Font)
  End Sub

  Private Sub CApplicationArea_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    ' Notifies listeners with an empty message at severity None when this area is disposed.
    ChangedGUI(New CGUIControlEventData("", System.Reflection.MethodInfo.GetCurrentMethod(), ITracer.RTSeverity.None), Me)
  End Sub

  Private Sub CApplicationArea_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
    ' Queued only while a node is shown and the window handle exists.
    If Not Me.m_SelTreeNode Is Nothing AndAlso Me.IsHandleCreated Then
      Me.m_LayoutCompletedInvoker.AsyncInvokeOperation(Me, New MethodInvoker(AddressOf OnLayoutCompleted))
    End If
  End Sub

  Private Sub m_Splitter_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles m_Splitter.SplitterMoved
    ' Remembers the drag so the Right layout can restore it through UpdatePanelSize.
    Me.m_LastSplitPosition = Me.m_Splitter.SplitPosition
  End Sub

  Private Sub m_OnlineLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_OnlineLabel.Click
    ' Deactivating and reactivating the tooltip hides one that is currently shown for the label.
    ToolTip1.Active = False
    ToolTip1.Active = True
  End Sub

  Private Sub m_PanelParameterGrid_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PanelParameterGrid.Disposed
    ' The field is nulled first, so UpdateDockStyle lays out the remaining panel alone and
    ' TerminateSplitter sees a panel missing and disposes the splitter.
    Me.m_PanelParameterGrid = Nothing
    Me.UpdateDockStyle()
    Me.TerminateSplitter()
  End Sub

  Private Sub m_PanelExternControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PanelExternControl.Disposed
    Me.m_PanelExternControl = Nothing
    Me.UpdateDockStyle()
    Me.TerminateSplitter()
  End Sub

  Private Sub m_Splitter_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Splitter.Disposed
    ' Nulling lets layout code and TerminateSplitter see that no splitter exists.
    Me.m_Splitter = Nothing
  End Sub

  ''' <summary>
  ''' Handles read/write requests from the external control. Node-scoped modes need the node id to
  ''' resolve through the mirror, otherwise ReturnValue is False and nothing is sent. ReadAll and
  ''' WriteAll skip the lookup and send with a Nothing node. Modes without a mapping are still sent,
  ''' as None.
  ''' </summary>
  Public Sub ReadWriteRequestedEvent(ByVal sender As Object, ByVal a_args As ReadWriteRequestedEventArgs)

    Dim oSelectedNode As IGUINavigationNode = Nothing

    If ((a_args.ReadWriteMode <> ReadWriteRequestedEventArgs.ReadWriteModes.ReadAll) AndAlso (a_args.ReadWriteMode <> ReadWriteRequestedEventArgs.ReadWriteModes.WriteAll)) Then
      If Not Me.m_GUIMirror Is Nothing Then
        oSelectedNode = Me.m_GUIMirror.GetGroup(a_args.NodeId)
      End If
      If oSelectedNode Is Nothing Then
        a_args.ReturnValue = False
        Return
      End If
    End If

    Dim nCommunicationRequest As GuiCommunicationRequest = GetGuiCommunicationRequest(a_args.ReadWriteMode)
    a_args.ReturnValue = SendCommunicationRequest(nCommunicationRequest, oSelectedNode, a_args.Token)


  End Sub

#End Region

#Region " Implementation of ... "

#Region " INotificationBinding "

  ''' <summary>
  ''' Forwards the exception and the method where it occurred as GUI event data.
  ''' </summary>
  Private Sub INotificationBinding_Exception(ByVal aException As System.Exception, ByVal aMethod As System.Reflection.MethodBase) Implements Model.PrivateFunctions.INotificationBinding.Exception
    ChangedGUI(New CGUIControlEventData(aException, aMethod), Me)
  End Sub

  Private Function INotificationBinding_Message(ByVal aMethod As System.Reflection.MethodBase, _
                   ByVal aMessage As String, _
                   Optional ByVal aTitle As String = Nothing, _
                   Optional ByVal aButtons As System.Windows.Forms.MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.OK, _
                   Optional ByVal aIcon As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.Exclamation, _
                   Optional ByVal aDefButton As System.Windows.Forms.MessageBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                   Optional ByVal aHelpFile As String = Nothing, _
                   Optional ByVal aHelpContext As String = Nothing) As System.Windows.Forms.DialogResult Implements Model.PrivateFunctions.INotificationBinding.Message
    ' Needs m_GUIMirror, which is Nothing before the first node selection and after termination;
    ' aMethod is not passed on.
    Return Me.m_GUIMirror.Environment.DisplayMessage(aMessage, aTitle, aButtons, aIcon, aDefButton, aHelpFile, aHelpContext)
  End Function

  ''' <summary>
  ''' Severities map one to one; any other value falls back to Information.
  ''' </summary>
  Private Sub INotificationBinding_Trace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, Optional ByVal aSeverity As TSeverity = TSeverity.Information) Implements Model.PrivateFunctions.INotificationBinding.Trace
    Dim severity As ITracer.RTSeverity = ITracer.RTSeverity.Information
    Select Case aSeverity
      Case TSeverity.Information
        severity = ITracer.RTSeverity.Information
      Case TSeverity.Warning
        severity = ITracer.RTSeverity.Warning
      Case TSeverity.Error
        severity = ITracer.RTSeverity.Error
      Case TSeverity.Debug
        severity = ITracer.RTSeverity.Debug
      Case TSeverity.None
        severity = ITracer.RTSeverity.None
      Case Else
        severity = ITracer.RTSeverity.Information
    End Select
    Me.IParamViewNotification_Trace(aMessage, aMethod, severity)
  End Sub

  Private Function INotificationBinding_GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String() Implements Model.PrivateFunctions.INotificationBinding.GetDictionaryTexts
    ' Returns Nothing when no data server is known yet.
    If Me.m_GUIDataServer Is Nothing Then Return Nothing
    Return Me.m_GUIDataServer.GetDictionaryTexts(aDictionary, aKeys)
  End Function

  Private Sub INotificationBinding_EditParameterValue(ByVal aParameter As Model.PrivateFunctions.IParameterBinding, ByVal aValue As String) Implements Model.PrivateFunctions.INotificationBinding.EditParameterValue
    ' The binding must be a CParameterBinding, or DirectCast throws; it is unwrapped to its
    ' parameter and follows the grid's edit path.
    Me.IParamViewNotification_EditParameterValue(DirectCast(aParameter, CParameterBinding).Parameter, aValue)
  End Sub

  Private Function INotificationBinding_DoParameterAction(ByVal aParameter As Model.PrivateFunctions.IParameterBinding) As Boolean Implements Model.PrivateFunctions.INotificationBinding.DoParameterAction
    Return Me.IParamViewNotification_DoParameterAction(DirectCast(aParameter, CParameterBinding).Parameter)
  End Function

  Private Function INotificationBinding_DoPreEdit(ByVal aParameter As Model.PrivateFunctions.IParameterBinding) As Boolean Implements Model.PrivateFunctions.INotificationBinding.DoPreEdit
    Return Me.IParamViewNotification_DoPreEdit(DirectCast(aParameter, CParameterBinding).Parameter)
  End Function

#End Region

#Region " IParamViewNotification "

  Private Sub IParamViewNotification_EditParameterValue(ByVal aParameter As IGUIParameter, ByVal aValue As String) Implements ICS.DTM.GUI.ParameterGrid.IParamViewNotification.EditParameterValue
    ' Mirror and node are set together in InitializeClientControls and cleared together in
    ' DeregisterClientControls, so the mirror check also guards the node access below. In direct
    ' mode a Refresh click is simulated after every edit, whatever the edit answer was.
    If Me.m_GUIMirror Is Nothing Then Exit Sub
    Dim result As Boolean = Me.ChangedGUIEditParameter(aParameter, aValue)
    If Me.m_SelTreeNode.IsDirectMode Then
      Me.ChangedGUISimulateButtonClicked(ActionAreaButton.Refresh)
    End If
  End Sub

  Private Function IParamViewNotification_DoParameterAction(ByVal aParameter As IGUIParameter) As Boolean Implements ICS.DTM.GUI.ParameterGrid.IParamViewNotification.DoParameterAction
    ' Forwards a parameter's command button click; False only on an Error answer.
    Return Me.ChangedGUIParameterButtonClicked(aParameter)
  End Function

  Private Function IParamViewNotification_DoPreEdit(ByVal aParameter As IGUIParameter) As Boolean Implements ICS.DTM.GUI.ParameterGrid.IParamViewNotification.DoPreEdit
    Return Me.ChangedGUIParameterDoPreEdit(aParameter)
  End Function

  Private Sub IParamViewNotification_Trace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.Information) Implements ICS.DTM.GUI.ParameterGrid.IParamViewNotification.Trace
    ' Passes through to the colleague's own Trace.
    Me.Trace(aMessage, aMethod, aSeverity)
  End Sub

  Private Function IParamViewNotification_CreateExternalControl(ByVal aIExternalControl As IGUIExternalControl) As IGUIDataControl Implements ICS.DTM.GUI.ParameterGrid.IParamViewNotification.CreateExternalControl
    ' Forwards to CreateExternalControl so the grid can create its external controls.
    Return Me.CreateExternalControl(aIExternalControl)
  End Function

#End Region


#End Region

  Public Event ExternalControlFontChanged(ByVal externalControl As System.Windows.Forms.Control, ByVal e As EventArgs)
  Public Event ExternalControlBeforeAdd(ByVal externalControl As System.Windows.Forms.Control, ByVal e As EventArgs)

  Private Sub m_PanelExternControl_FontChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_PanelExternControl.FontChanged
    ' Passes the external form control as the event sender, not the panel, and only when a data
    ' control exists.
    If Not Me.m_PanelExternControl.IGUIDataControl Is Nothing Then
      RaiseEvent ExternalControlFontChanged(Me.m_PanelExternControl.IGUIDataControl.FormControl, e)
    End If
  End Sub

End Class
End Namespace
