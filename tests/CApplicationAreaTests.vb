Imports DataModel
Imports ICS.DTM.GUI.ParameterGrid
Imports MIDETRA.DTM.Example
Imports MIDETRA.DTM.GUI.Controls.ActionArea
Imports MIDETRA.DTM.GUI.Controls.ApplicationArea
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.PrivateFunctions

Public Class CApplicationAreaTests

  ''' <summary>
  ''' xUnit makes a new instance of this class for every test, so each test starts with an empty
  ''' mediator record and an unchanged sample server; a value set through Parameter in one test
  ''' never reaches another.
  ''' </summary>
  Private m_Mediator As New CRecordingMediator
  Private m_Server As CDataServer = SampleServer()

  Private Function SampleArea() As CApplicationArea
    Return ApplicationArea(m_Mediator, m_Server, m_Server.GetTable("Configuration"))
  End Function

  Private Function Grid(ByVal aArea As CApplicationArea) As CSimpleParametersView
    Return DirectCast(Panel(aArea, "pnlParameterGrid").IGUIDataControl, CSimpleParametersView)
  End Function

  Private Function View(ByVal aArea As CApplicationArea) As CExampleView
    Return DirectCast(Panel(aArea, "pnlExternControl").IGUIDataControl, CExampleView)
  End Function

  ''' <summary>
  ''' Renders the grid as comma-joined Name=Value pairs in row order, so one string comparison
  ''' checks which parameters are shown, their order and their values; a grid showing Model and
  ''' SerialNumber gives "Model=T100,SerialNumber=4711".
  ''' </summary>
  Private Function Rows(ByVal aArea As CApplicationArea) As String
    Return String.Join(",", Grid(aArea).Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Name").Value) & "=" & CStr(r.Cells("Value").Value)))
  End Function

  ''' <summary>
  ''' Single throws unless the view holds exactly one TextBox among its direct controls, so a change
  ''' to the view's layout fails here rather than in a later assertion.
  ''' </summary>
  Private Function ViewText(ByVal aArea As CApplicationArea) As TextBox
    Return View(aArea).Controls.OfType(Of TextBox)().Single()
  End Function

  Private Function OnlineLabel(ByVal aArea As CApplicationArea) As Label
    Return aArea.Controls.OfType(Of Label)().Single()
  End Function

  ''' <summary>
  ''' Reads the model object straight from the mirror, bypassing the area, so a test can change a
  ''' value behind the GUI and then check which event brings it into the grid.
  ''' </summary>
  Private Function Parameter(ByVal aGroup As String, ByVal aName As String) As CParameter
    Return m_Server.Mirror.GetGroup(aGroup).GetNodeItems().Cast(Of CParameter)().Single(Function(p) p.Name = aName)
  End Function

  ''' <summary>
  ''' One group G with parameters A=1 and B=2, whose view prog id and view option come from the
  ''' arguments; they are pasted into the attribute text, so they must not contain a single quote.
  ''' </summary>
  Private Function ViewServer(ByVal aViewOption As String, ByVal aProgId As String) As CDataServer
    Return ServerOf("<DataSet><Group Key='G' View='" & aProgId & "' ViewOption='" & aViewOption & "'>" & _
                    "<Parameter Name='A' Value='1'/><Parameter Name='B' Value='2'/></Group></DataSet>")
  End Function

  <Fact>
  Public Sub ConfigurationLoadsIconsAndAppliesTheConfigurationTable()
    Dim lFolder As String = NewFolder()
    RedBitmapFile(lFolder)
    Dim lArea As New CApplicationArea With {.Mediator = m_Mediator}
    Dim lConfiguration As New CApplAreaEventData(CGUIEventData.Keys.Configuration)
    ' "T100" maps to a real icon file and "150" to a file that does not exist, so one value gets
    ' an icon while the other must get none without stopping the configuration.
    lConfiguration.ValueImageList = Table("T100", IconFile(lFolder), "150", IO.Path.Combine(lFolder, "missing.ico"))
    lConfiguration.ApplicationPath = lFolder
    ' Mixes entries the area accepts with ones it must report; BACKCOLOR "255, 255, 0" gives
    ' yellow, 3D_VIEW False gives no border, and the relative name red.bmp only resolves against
    ' ApplicationPath.
    lConfiguration.ConfigurationEntries = Table("BACKCOLOR", "255, 255, 0", "3D_VIEW", "False", "ICON_PARAMETERSOURCE_DATASET", "red.bmp", _
                                                "COLUMN_ORDER", "any", "COLOUR", "Red", "SHOW_GUI_MODE", "maybe", "ICON_PARAMETERSTATUS_INVALID", "none.bmp")
    lArea.UpdateGUI(lConfiguration)

    ' Colors are compared through ToArgb because Color equality also compares the name, and a
    ' color built from RGB numbers is not equal to the named Color.Yellow.
    Assert.Equal(Color.Yellow.ToArgb(), lArea.BackColor.ToArgb())
    Assert.Equal(BorderStyle.None, lArea.BorderStyle)
    Dim lMessages As List(Of CGUIControlEventData) = m_Mediator.Messages()
    ' Seven entries give exactly three messages, and the severity differs by key: a warning for
    ' COLOUR but an error for SHOW_GUI_MODE.
    Assert.Equal(3, lMessages.Count)
    Assert.Equal(ITracer.RTSeverity.Warning, lMessages.Single(Function(m) m.Message.Contains("COLOUR")).Severity)
    Assert.Contains("Configuration", lMessages(0).Message)
    Assert.Equal(ITracer.RTSeverity.Error, lMessages.Single(Function(m) m.Message.Contains("SHOW_GUI_MODE")).Severity)
    Dim lConfigured As CApplAreaEventData = m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ApplicationConfigured).Single()
    ' A red pixel shows that the DataSet source image was loaded from red.bmp in the folder given
    ' as ApplicationPath.
    Assert.Equal(Color.Red.ToArgb(), New Bitmap(lConfigured.SourceImageList(ParameterSource.DataSet)).GetPixel(1, 1).ToArgb())

    SelectGroup(lArea, m_Server, "Identification")
    Assert.NotNull(Grid(lArea).Rows(0).Cells("ValueIcon").Value)
    ' The close is sent with the group about to be selected, so the area leaves Identification
    ' before Limits is shown.
    CloseGroup(lArea, m_Server, "Limits")
    SelectGroup(lArea, m_Server, "Limits")
    Assert.Null(Grid(lArea).Rows(1).Cells("ValueIcon").Value)

    ' Without configuration entries nothing is reported as configured.
    lArea.UpdateGUI(New CApplAreaEventData(CGUIEventData.Keys.Configuration))
    Assert.Single(m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ApplicationConfigured))
  End Sub

  <Fact>
  Public Sub NodeSelectedShowsTheGridBesideTheViewAndRegistersTheGroup()
    Dim lArea As CApplicationArea = SampleArea()

    Assert.Equal(CGUIEventData.eResult.Yes, SelectGroup(lArea, m_Server, "Identification"))

    ' Only Model is listed because Manufacturer is bound to the view's text box of that name, and
    ' a parameter the view binds drops out of the grid; with the unknown view below nothing is
    ' bound and both A and B stay in the grid.
    Assert.Equal("Model=T100", Rows(lArea))
    Assert.Equal("Manufacturer", ViewText(lArea).Name)
    Assert.Equal("Midetra", ViewText(lArea).Text)
    ' Without a view option the grid is docked Top above a view that fills the rest, with one
    ' splitter between them.
    Assert.Equal(DockStyle.Top, Panel(lArea, "pnlParameterGrid").Dock)
    Assert.Equal(DockStyle.Fill, Panel(lArea, "pnlExternControl").Dock)
    Assert.Single(lArea.Controls.OfType(Of Splitter)())
    ' The label shows the dictionary text "Online" for the key GuiOnlineDialog, as the
    ' notification test reads it, with a leading space.
    Assert.Equal(" Online", OnlineLabel(lArea).Text)
    ' Selecting a group registers it with the mirror; closing the group or the view unregisters it
    ' again, as the tests below check.
    Assert.True(DirectCast(m_Server.Mirror, CMirror).IsRegistered("Identification"))
  End Sub

  ''' <summary>
  ''' The view option places the view panel: Top and Left dock the view and let the grid fill, while
  ''' Right keeps the view at Fill and docks the grid Left, which puts the view to the right of the
  ''' grid.
  ''' </summary>
  <Theory>
  <InlineData("Top", DockStyle.Top, DockStyle.Fill)>
  <InlineData("Left", DockStyle.Left, DockStyle.Fill)>
  <InlineData("Right", DockStyle.Fill, DockStyle.Left)>
  Public Sub ViewOptionLaysOutViewAndGrid(ByVal aViewOption As String, ByVal aViewDock As DockStyle, ByVal aGridDock As DockStyle)
    Dim lServer As CDataServer = ViewServer(aViewOption, "MIDETRA.Example.View")
    Dim lArea As CApplicationArea = ApplicationArea(m_Mediator, lServer, Nothing)

    SelectGroup(lArea, lServer, "G")

    Assert.Equal(aViewDock, Panel(lArea, "pnlExternControl").Dock)
    Assert.Equal(aGridDock, Panel(lArea, "pnlParameterGrid").Dock)
    ' A is absent from the grid while the example view is shown; with a view that cannot be
    ' created both rows come back.
    Assert.Equal("B=2", Rows(lArea))
  End Sub

  <Fact>
  Public Sub ViewOnlyHidesTheGridAndAViewThatCannotBeMadeShowsWhy()
    Dim lServer As CDataServer = ViewServer("ViewOnly", "MIDETRA.Example.View")
    Dim lArea As CApplicationArea = ApplicationArea(m_Mediator, lServer, Nothing)
    SelectGroup(lArea, lServer, "G")
    ' ViewOnly leaves the area without a grid panel at all, and the view takes the whole area.
    Assert.Null(Panel(lArea, "pnlParameterGrid"))
    Assert.Equal(DockStyle.Fill, Panel(lArea, "pnlExternControl").Dock)

    lServer = ViewServer("Bottom", "No.Such.View")
    lArea = ApplicationArea(m_Mediator, lServer, Nothing)
    SelectGroup(lArea, lServer, "G")
    ' A prog id that cannot be created still gives a view panel, which shows the reason in its
    ' message label; since no control was bound, the grid lists both parameters.
    Dim lLabel As CMessageLabel = Panel(lArea, "pnlExternControl").MessageLabel
    Assert.True(lLabel.Visible)
    Assert.Contains("Cannot access extern control", lLabel.Text)
    Assert.Equal("A=1,B=2", Rows(lArea))
  End Sub

  <Fact>
  Public Sub NodeClosingNeedsYesAppliesTheViewAndClosesThePanels()
    Dim lArea As CApplicationArea = SampleArea()
    Dim lForm As Form = Show(lArea)
    SelectGroup(lArea, m_Server, "Identification")
    ViewText(lArea).Text = "ACME"

    ' An Error answer to NodeDoPostEdit vetoes the close: the area returns Error and keeps the
    ' view panel, so the user stays on the group.
    m_Mediator.Answers(CApplAreaEventData.Keys.NodeDoPostEdit) = CGUIEventData.eResult.Error
    Assert.Equal(CGUIEventData.eResult.Error, CloseGroup(lArea, m_Server, "Limits"))
    Assert.NotNull(Panel(lArea, "pnlExternControl"))

    m_Mediator.Answers.Clear()
    ' Once the close goes through, the text typed into the view is reported as one ParameterEdited
    ' before the panels close, and NodeDoPreEdit is asked for the group being selected, Limits.
    Assert.Equal(CGUIEventData.eResult.Yes, CloseGroup(lArea, m_Server, "Limits"))
    Dim lEdited As CApplAreaEventData = m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ParameterEdited).Single()
    Assert.Equal("Manufacturer", lEdited.Parameter.Name)
    Assert.Equal("ACME", lEdited.Value)
    Assert.Equal("Limits", m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.NodeDoPreEdit).Single().Node.Key)
    Assert.Single(lArea.Controls.OfType(Of CApplPanel)())
    Assert.False(DirectCast(m_Server.Mirror, CMirror).IsRegistered("Identification"))
    lForm.Dispose()
  End Sub

  <Fact>
  Public Sub ViewClosingAndViewClosedEndTheGroup()
    Dim lArea As CApplicationArea = SampleArea()
    SelectGroup(lArea, m_Server, "Identification")

    ' Closing the whole view answers Yes without asking NodeDoPreEdit, unlike a close made to
    ' switch to another group.
    Assert.Equal(CGUIEventData.eResult.Yes, lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ViewClosing)))
    Assert.Empty(m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.NodeDoPreEdit))
    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ViewClosed))

    Assert.Single(lArea.Controls.OfType(Of CApplPanel)())
    Assert.False(DirectCast(m_Server.Mirror, CMirror).IsRegistered("Identification"))
  End Sub

  <Fact>
  Public Sub EditingInTheGridAsksPreEditThenReportsTheValueAndActionsReportTheirClick()
    Dim lArea As CApplicationArea = SampleArea()
    Dim lForm As Form = Show(lArea)
    SelectGroup(lArea, m_Server, "Device")
    Dim lGrid As CSimpleParametersView = Grid(lArea)

    ' Row 0 of Device is the editable Tag; BeginEdit asks the owner through ParameterDoPreEdit
    ' before the editor opens, and EndEdit with a changed text reports the new value once.
    lGrid.CurrentCell = lGrid.Rows(0).Cells("Value")
    Assert.True(lGrid.BeginEdit(False))
    lGrid.EditingControl.Text = "TT-200"
    lGrid.EndEdit()
    Assert.Equal("Tag", m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ParameterDoPreEdit).Single().Parameter.Name)
    Dim lEdited As CApplAreaEventData = m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ParameterEdited).Single()
    Assert.Equal("Tag", lEdited.Parameter.Name)
    Assert.Equal("TT-200", lEdited.Value)

    m_Mediator.Answers(CApplAreaEventData.Keys.ParameterDoPreEdit) = CGUIEventData.eResult.Error
    ' Once the mediator answers Error, the pre-edit check cancels the edit and BeginEdit returns
    ' False.
    Assert.False(lGrid.BeginEdit(False))

    ' OnCellContentClick is protected on DataGridView, so it is called by reflection to simulate a
    ' click on the button cell of row 1, the action parameter Reset.
    CallHidden(lGrid, "OnCellContentClick", New DataGridViewCellEventArgs(lGrid.Columns("Value").Index, 1))
    Assert.Equal("Reset", m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ParameterCmdButtonClick).Single().Parameter.Name)
    lForm.Dispose()
  End Sub

  <Fact>
  Public Sub UpdatesReachTheGridAndTheView()
    Dim lArea As CApplicationArea = SampleArea()
    Dim lForm As Form = Show(lArea)
    SelectGroup(lArea, m_Server, "Identification")
    Dim lDevice As New CDevice(m_Server.Mirror)

    ' The device read changes the model; UpdateParameters is the event that brings T200 and
    ' Midetra GmbH into the grid and the view.
    lDevice.Execute(GuiCommunicationRequest.ReadNodeOnly, m_Server.Mirror.GetGroup("Identification"))
    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.UpdateParameters))
    Assert.Equal("Model=T200", Rows(lArea))
    Assert.Equal("Midetra GmbH", ViewText(lArea).Text)

    Parameter("Identification", "Model").Value = "T300"
    Dim lDone As New CApplAreaEventData(CGUIEventData.Keys.ReadWriteNodeDone)
    lDone.Token = "1"
    ' A finished read or write refreshes the grid from the model, so the value set directly on the
    ' parameter appears.
    lArea.UpdateGUI(lDone)
    Assert.Equal("Model=T300", Rows(lArea))

    Dim lStatus As Object = Grid(lArea).Rows(0).Cells("Status").Value
    Dim lCycle As New CGUIControlEventData(CGUIEventData.Keys.NodeSendCycle)
    lCycle.CyclicUpdate = True
    ' A cyclic update puts the status image for a cyclic refresh into each row, so the cell no
    ' longer holds the object read before.
    lArea.UpdateGUI(lCycle)
    Assert.NotSame(lStatus, Grid(lArea).Rows(0).Cells("Status").Value)

    ViewText(lArea).Text = "ACME"
    ' ApplyToDataSource commits the view's pending text as a ParameterEdited event without closing
    ' the group.
    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ApplyToDataSource))
    Assert.Equal("ACME", m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ParameterEdited).Single().Value)
    lForm.Dispose()
  End Sub

  <Fact>
  Public Sub HostSettingsReachThePanelsAndStayForLaterGroups()
    Dim lArea As CApplicationArea = SampleArea()
    SelectGroup(lArea, m_Server, "Identification")

    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsLocked))
    Dim lLevel As New CGUIControlEventData(CGUIEventData.Keys.UserLevelChanged)
    lLevel.UserLevel = 1
    lArea.UpdateGUI(lLevel)
    Dim lCommunication As New CGUIControlEventData(CGUIEventData.Keys.ComChanged)
    lCommunication.CommunicationIsSet = True
    lArea.UpdateGUI(lCommunication)
    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsDisabled))

    Assert.True(Grid(lArea).Locked)
    ' At user level 1 SerialNumber joins Model, so the new level reached the grid and it rebuilt
    ' its rows.
    Assert.Equal("Model=T100,SerialNumber=4711", Rows(lArea))
    Assert.Equal(Color.FromArgb(&H90, &HEE, &H90).ToArgb(), OnlineLabel(lArea).BackColor.ToArgb())
    Assert.False(Panel(lArea, "pnlParameterGrid").Enabled)
    OnlineLabel(lArea).Text = ""
    ' LanguageChanged fetches the label text again, which restores the text emptied above.
    lArea.UpdateGUI(New CGUIControlEventData(CGUIEventData.Keys.LanguageChanged))
    Assert.Equal(" Online", OnlineLabel(lArea).Text)

    ' Lock and communication state are kept by the area and applied to the grid of the group shown
    ' next.
    CloseGroup(lArea, m_Server, "Service")
    SelectGroup(lArea, m_Server, "Service")
    Assert.True(Grid(lArea).Locked)
    Assert.True(Grid(lArea).CommunicationSet)
    Assert.Equal("OperatingHours=1200", Rows(lArea))
    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsEnabled))
    Assert.True(Panel(lArea, "pnlParameterGrid").Enabled)
  End Sub

  <Fact>
  Public Sub IgnoreDisablingDropsDisablingExceptDuringAParameterAction()
    ' With IGNORE_DISABLING True the area drops ContainerIsDisabled, but a starting parameter
    ' action still disables the grid panel until ParameterActionDone enables it again.
    Dim lArea As CApplicationArea = ApplicationArea(m_Mediator, m_Server, Table("IGNORE_DISABLING", "True"))
    SelectGroup(lArea, m_Server, "Device")

    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ContainerIsDisabled))
    Assert.True(Panel(lArea, "pnlParameterGrid").Enabled)
    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ParameterActionStarting))
    Assert.False(Panel(lArea, "pnlParameterGrid").Enabled)
    lArea.UpdateGUI(New CGUIEventData(CGUIEventData.Keys.ParameterActionDone))
    Assert.True(Panel(lArea, "pnlParameterGrid").Enabled)
  End Sub

  <Fact>
  Public Sub ViewRequestsBecomeCommunicationRequestsForKnownGroups()
    Dim lArea As CApplicationArea = SampleArea()
    Dim lForm As Form = Show(lArea)
    SelectGroup(lArea, m_Server, "Identification")

    ' The view's Read button asks for a read of its own group; the area turns it into one
    ' CommunicationRequest for Identification with a non-empty token.
    View(lArea).Controls.OfType(Of Button)().First(Function(b) b.Text = "Read").PerformClick()
    Dim lRequest As CCommunicationRequestEventData = m_Mediator.Received(Of CCommunicationRequestEventData)(RemoteFunctions.CommunicationRequest).Single()
    Assert.Equal(GuiCommunicationRequest.ReadNodeOnly, lRequest.Request)
    Assert.Equal("Identification", lRequest.Node.Key)
    Assert.False(String.IsNullOrEmpty(lRequest.Token))

    Dim lUnknown As New ReadWriteRequestedEventArgs(ReadWriteRequestedEventArgs.ReadWriteModes.WriteNodeOnly, "Unknown", "2")
    ' A request naming a group the area does not know is refused with ReturnValue False and sends
    ' nothing, which the count of two below confirms.
    lArea.ReadWriteRequestedEvent(Me, lUnknown)
    Assert.False(lUnknown.ReturnValue)
    ' WriteAll needs no group: it is accepted and sent with Node Nothing.
    Dim lAll As New ReadWriteRequestedEventArgs(ReadWriteRequestedEventArgs.ReadWriteModes.WriteAll, Nothing, "3")
    lArea.ReadWriteRequestedEvent(Me, lAll)
    Assert.True(lAll.ReturnValue)
    lRequest = m_Mediator.Received(Of CCommunicationRequestEventData)(RemoteFunctions.CommunicationRequest).Last()
    Assert.Equal(GuiCommunicationRequest.WriteAll, lRequest.Request)
    Assert.Null(lRequest.Node)
    Assert.Equal(2, m_Mediator.Received(Of CCommunicationRequestEventData)(RemoteFunctions.CommunicationRequest).Count)
    lForm.Dispose()
  End Sub

  <Fact>
  Public Sub NotificationBindingReachesTheHost()
    Dim lArea As CApplicationArea = SampleArea()
    SelectGroup(lArea, m_Server, "Measurement")
    ' The area is itself the notification binding handed to the data controls.
    Dim lNotification As INotificationBinding = lArea
    Dim lUnit As New CParameterBinding(Parameter("Measurement", "Unit"))

    ' Exception and Trace both end up as mediator messages in call order, and TSeverity.Warning
    ' arrives as RTSeverity.Warning.
    lNotification.Exception(New InvalidOperationException("failed"), Nothing)
    lNotification.Trace("traced", Nothing, TSeverity.Warning)
    Assert.Equal("failed", m_Mediator.Messages()(0).Exception.Message)
    Assert.Equal(ITracer.RTSeverity.Warning, m_Mediator.Messages()(1).Severity)
    Assert.Equal(New String() {"Online"}, lNotification.GetDictionaryTexts("STRING", {"GuiOnlineDialog"}))

    ' In direct mode an edit is followed by a Refresh click.
    lNotification.EditParameterValue(lUnit, "K")
    Assert.Equal("K", m_Mediator.Received(Of CApplAreaEventData)(CApplAreaEventData.Keys.ParameterEdited).Single().Value)
    Assert.Equal(ActionAreaButton.Refresh, m_Mediator.Received(Of CActionAreaEventData)(CActionAreaEventData.Keys.ButtonClick).Single().Button)

    ' DoPreEdit and DoParameterAction give True unless the mediator answers Error to
    ' ParameterDoPreEdit or ParameterCmdButtonClick.
    Assert.True(lNotification.DoPreEdit(lUnit))
    Assert.True(lNotification.DoParameterAction(lUnit))
    m_Mediator.Answers(CApplAreaEventData.Keys.ParameterDoPreEdit) = CGUIEventData.eResult.Error
    m_Mediator.Answers(CApplAreaEventData.Keys.ParameterCmdButtonClick) = CGUIEventData.eResult.Error
    Assert.False(lNotification.DoPreEdit(lUnit))
    Assert.False(lNotification.DoParameterAction(lUnit))
  End Sub

  <Fact>
  Public Sub CompletedLayoutSizesThePanelBesideTheFilledOneToItsContent()
    Dim lArea As CApplicationArea = SampleArea()
    Dim lForm As Form = Show(lArea)
    ' Sizes are read only after Pump, since the layout is completed after the selection returns;
    ' 400 by 120 leaves too little height for both grid and view.
    lForm.ClientSize = New Size(400, 120)
    Pump()
    SelectGroup(lArea, m_Server, "Identification")
    Pump()

    ' The grid's preferred height does not leave the view its minimum size, and the rest is below
    ' the minimum, so the grid gets the splitter's minimum size.
    Assert.Equal(65, Panel(lArea, "pnlParameterGrid").Height)
    lForm.Dispose()

    ' A view laid out Left gets its preferred width, one laid out Top its preferred height.
    For Each lViewOption As String In {"Left", "Top"}
      Dim lServer As CDataServer = ViewServer(lViewOption, "MIDETRA.Example.View")
      lArea = ApplicationArea(m_Mediator, lServer, Nothing)
      lForm = Show(lArea)
      SelectGroup(lArea, lServer, "G")
      Pump()

      Dim lPanel As CApplPanel = Panel(lArea, "pnlExternControl")
      Dim lPreferred As Integer = If(lViewOption = "Left", View(lArea).PreferredSize.Width, View(lArea).PreferredSize.Height)
      ' The preferred size must exceed 65 so that matching it proves the panel got the view's
      ' preferred size and not the splitter's minimum.
      Assert.True(lPreferred > 65)
      Assert.Equal(lPreferred, If(lViewOption = "Left", lPanel.Width, lPanel.Height))
      lForm.Dispose()
    Next
  End Sub

End Class
