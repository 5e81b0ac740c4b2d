Imports System.Reflection
Imports DataModel
Imports MIDETRA.DTM.GUI.Controls.ApplicationArea
Imports MIDETRA.DTM.GUI.Controls.NavigationArea
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator

''' <summary>
''' The host's part in the tests: records what an area reports and answers it.
''' </summary>
Public Class CRecordingMediator
  Implements IGUIMediator

  ''' <summary>
  ''' Holds every event an area passes to ChangedGUI, in order of arrival. Tests filter it with
  ''' Received and Messages and may clear it between steps.
  ''' </summary>
  Public ReadOnly Events As New List(Of CGUIEventData)
  ''' <summary>
  ''' Holds the answer for each event id, and ids without an entry are answered rOk. A test adds an
  ''' entry to make the host refuse and clears the entries to make it agree again.
  ''' </summary>
  Public Answers As New Dictionary(Of Integer, CGUIEventData.eResult)

  ''' <summary>
  ''' The event is recorded before it is answered, so refused events also appear in Events.
  ''' </summary>
  Public Function ChangedGUI(ByVal aEventData As CGUIEventData, ByVal aColleague As IGUIColleague) As CGUIEventData.eResult Implements IGUIMediator.ChangedGUI
    Events.Add(aEventData)
    If Answers.ContainsKey(aEventData.EventId) Then Return Answers(aEventData.EventId)
    Return CGUIEventData.eResult.rOk
  End Function

  Public Function Received(Of T As CGUIEventData)(ByVal aEventId As Integer) As List(Of T)
    ' Cast(Of T) throws InvalidCastException if an event with this id is not a T.
    Return Events.Where(Function(e) e.EventId = aEventId).Cast(Of T)().ToList()
  End Function

  Public Function Messages() As List(Of CGUIControlEventData)
    ' Messages are the events with the Message key, read as control event data that carry text and
    ' severity.
    Return Received(Of CGUIControlEventData)(CGUIEventData.Keys.Message)
  End Function
End Class

Public Module TestSupport

  Public Function SampleServer() As CDataServer
    ' DataSet.xml must sit in the application base directory, which is normally the test
    ' assembly's output folder.
    Return New CDataServer(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataSet.xml"))
  End Function

  ''' <summary>
  ''' A data set written to a new folder, for the cases the sample does not hold.
  ''' </summary>
  Public Function ServerOf(ByVal aXml As String) As CDataServer
    ' Each call writes to its own new folder, so servers built in one test never share a file.
    Dim lFile As String = IO.Path.Combine(NewFolder(), "DataSet.xml")
    IO.File.WriteAllText(lFile, aXml)
    Return New CDataServer(lFile)
  End Function

  Public Function NewFolder() As String
    ' A GUID name gives a separate folder under the temp path on every call.
    Dim lFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
    IO.Directory.CreateDirectory(lFolder)
    Return lFolder
  End Function

  ''' <summary>
  ''' A red 16 x 16 bitmap file.
  ''' </summary>
  Public Function RedBitmapFile(ByVal aFolder As String) As String
    Dim lFile As String = IO.Path.Combine(aFolder, "red.bmp")
    ' The Using blocks dispose of the graphics and the bitmap once the file is saved.
    Using lBitmap As New Bitmap(16, 16)
      Using lGraphics As Graphics = Graphics.FromImage(lBitmap)
        lGraphics.Clear(Color.Red)
      End Using
      lBitmap.Save(lFile, Imaging.ImageFormat.Bmp)
    End Using
    Return lFile
  End Function

  Public Function IconFile(ByVal aFolder As String) As String
    Dim lFile As String = IO.Path.Combine(aFolder, "value.ico")
    Using lBitmap As New Bitmap(16, 16), lStream As New IO.FileStream(lFile, IO.FileMode.Create)
      ' Makes an icon handle from a blank 16 x 16 bitmap and saves it as value.ico into the open
      ' file stream.
      Icon.FromHandle(lBitmap.GetHicon()).Save(lStream)
    End Using
    Return lFile
  End Function

  ''' <summary>
  ''' Builds a configuration table from key and value pairs, so Table("A", "1", "B", "2") maps A to
  ''' 1 and B to 2. A repeated key keeps the later value. With an odd count, the last key has no
  ''' value, and reading past the end throws IndexOutOfRangeException.
  ''' </summary>
  Public Function Table(ByVal ParamArray aEntries() As String) As Hashtable
    Dim lTable As New Hashtable
    For i As Integer = 0 To aEntries.Length - 1 Step 2
      lTable(aEntries(i)) = aEntries(i + 1)
    Next
    Return lTable
  End Function

  ''' <summary>
  ''' A shown form holding the control, so that it has handles, layout and a message loop.
  ''' </summary>
  Public Function Show(ByVal aControl As Control, Optional ByVal aDock As DockStyle = DockStyle.Fill) As Form
    Dim lForm As New Form With {.Size = New Size(800, 500)}
    aControl.Dock = aDock
    lForm.Controls.Add(aControl)
    lForm.Show()
    ' Pumping messages lets the form create handles and finish layout before the test reads
    ' bounds.
    Pump()
    Return lForm
  End Function

  Public Sub Pump()
    ' Twenty rounds of DoEvents with a 5 ms pause give queued window messages about 100 ms to be
    ' processed.
    For i As Integer = 1 To 20
      Application.DoEvents()
      Threading.Thread.Sleep(5)
    Next
  End Sub

  ''' <summary>
  ''' Calls a non-public method, as the framework does for user input.
  ''' </summary>
  Public Function CallHidden(ByVal aTarget As Object, ByVal aName As String, ByVal ParamArray aArgs() As Object) As Object
    Dim lType As Type = aTarget.GetType()
    Do
      ' Passing the argument types picks the overload that matches the arguments' runtime types,
      ' such as OnMouseDown(MouseEventArgs). No argument may be Nothing, because GetType is called
      ' on each one.
      Dim lMethod As MethodInfo = lType.GetMethod(aName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, aArgs.Select(Function(a) a.GetType()).ToArray(), Nothing)
      If lMethod IsNot Nothing Then Return lMethod.Invoke(aTarget, aArgs)
      ' Private methods of a base type are found only by searching that type itself, which is why
      ' the search climbs the chain. If no type in the chain has the method, lType becomes Nothing
      ' and the next loop throws NullReferenceException.
      lType = lType.BaseType
    Loop
  End Function

  Public Function NavigationArea(ByVal aMediator As IGUIMediator, ByVal aServer As CDataServer, Optional ByVal aConfiguration As Hashtable = Nothing) As CNavigationArea
    Dim lArea As New CNavigationArea()
    ' The mediator is set before the structure is sent, so messages raised while the tree is built
    ' reach the recorder.
    lArea.Mediator = aMediator
    SetStructure(lArea, aServer, aConfiguration)
    Return lArea
  End Function

  ''' <summary>
  ''' NavigationSetTreeViewStructure with the data model's root group, as the host sends it.
  ''' </summary>
  Public Sub SetStructure(ByVal aArea As CNavigationArea, ByVal aServer As CDataServer, Optional ByVal aConfiguration As Hashtable = Nothing)
    ' The event carries the server and its online mode. The root group comes from
    ' GetRootGroupOfFunction(Nothing), and the configuration table may stay Nothing.
    Dim lStructure As New CNavigationAreaEventData(RemoteFunctions.NavigationSetTreeViewStructure, aServer, aServer.OnlineMode)
    lStructure.NavigationNode = aServer.Mirror.GetRootGroupOfFunction(Nothing)
    lStructure.ConfigurationEntries = aConfiguration
    aArea.UpdateGUI(lStructure)
  End Sub

  Public Function ApplicationArea(ByVal aMediator As IGUIMediator, ByVal aServer As CDataServer, ByVal aConfiguration As Hashtable) As CApplicationArea
    Dim lArea As New CApplicationArea()
    lArea.Mediator = aMediator
    ' The area is set up through a Configuration event that carries the online mode, the table and
    ' the application path from the server's environment.
    Dim lConfiguration As New CApplAreaEventData(CGUIEventData.Keys.Configuration)
    lConfiguration.OnlineMode = aServer.OnlineMode
    lConfiguration.ConfigurationEntries = aConfiguration
    lConfiguration.ApplicationPath = aServer.Mirror.Environment.ApplicationPath
    lArea.UpdateGUI(lConfiguration)
    Return lArea
  End Function

  ''' <summary>
  ''' NodeSelected for a group, as the host sends it after a selection.
  ''' </summary>
  Public Function SelectGroup(ByVal aArea As CApplicationArea, ByVal aServer As CDataServer, ByVal aKey As String) As CGUIEventData.eResult
    Dim lSelected As New CNavigationAreaEventData(CGUIEventData.Keys.NodeSelected, aServer)
    ' The group is looked up by its key in the server's model.
    lSelected.NavigationNode = aServer.Mirror.GetGroup(aKey)
    Return aArea.UpdateGUI(lSelected)
  End Function

  Public Function CloseGroup(ByVal aArea As CApplicationArea, ByVal aServer As CDataServer, ByVal aNewKey As String) As CGUIEventData.eResult
    Dim lClosing As New CNavigationAreaEventData(CGUIEventData.Keys.NodeClosing, aServer)
    ' NodeClosing carries the key of the group to be shown next, and the area's answer is returned
    ' to the caller.
    lClosing.SelectedNodeKey = aNewKey
    Return aArea.UpdateGUI(lClosing)
  End Function

  Public Function Panel(ByVal aArea As Control, ByVal aName As String) As CApplPanel
    ' Finds a child control by name. DirectCast throws InvalidCastException if that control is not
    ' a CApplPanel.
    Return DirectCast(aArea.Controls(aName), CApplPanel)
  End Function

End Module
