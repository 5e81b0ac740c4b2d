' Stand-in for the data model the host hands to the GUI (data server, mirror, environment, groups,
' parameters, external control descriptions), filled from a data set XML file.
Imports System.Xml
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Model.PrivateFunctions

Namespace DataModel

  ''' <summary>
  ''' The data set: a root group, dictionaries and tables (NavigArea, Configuration, ValueIcons,
  ''' ParameterIcons).
  ''' </summary>
  Public Class CDataServer
    Implements IGUIDataServer

    Private m_Mirror As CMirror
    Private m_Dictionaries As New Dictionary(Of String, Dictionary(Of String, String))
    Private m_Tables As New Dictionary(Of String, Hashtable)
    Private m_OnlineMode As Boolean

    Public Sub New(ByVal aDataSetFile As String)
      Dim lDocument As New XmlDocument()
      lDocument.Load(aDataSetFile)
      Dim lRoot As XmlElement = lDocument.DocumentElement
      m_OnlineMode = GetFlag(lRoot, "OnlineMode")
      For Each lDictionary As XmlElement In lRoot.SelectNodes("Dictionary")
        Dim lTexts As New Dictionary(Of String, String)
        For Each lText As XmlElement In lDictionary.SelectNodes("Text")
          lTexts(lText.GetAttribute("Key")) = lText.InnerText
        Next
        m_Dictionaries(lDictionary.GetAttribute("Name")) = lTexts
      Next
      For Each lTable As XmlElement In lRoot.SelectNodes("Table")
        Dim lEntries As New Hashtable
        For Each lEntry As XmlElement In lTable.SelectNodes("Entry")
          lEntries(lEntry.GetAttribute("Key")) = lEntry.GetAttribute("Value")
        Next
        m_Tables(lTable.GetAttribute("Name")) = lEntries
      Next
      Dim lApplicationPath As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(aDataSetFile))
      m_Mirror = New CMirror(New CGroup(DirectCast(lRoot.SelectSingleNode("Group"), XmlElement)), New CEnvironment(lApplicationPath))
    End Sub

    Friend Shared Function GetFlag(ByVal aElement As XmlElement, ByVal aName As String) As Boolean
      Return String.Compare(aElement.GetAttribute(aName), "true", True) = 0
    End Function

    Friend Shared Function GetLevel(ByVal aElement As XmlElement, ByVal aName As String) As Integer
      If aElement.GetAttribute(aName) = "" Then Return 0
      Return CInt(aElement.GetAttribute(aName))
    End Function

    Public ReadOnly Property Mirror() As IGUIMirror Implements IGUIDataServer.Mirror
      Get
        Return m_Mirror
      End Get
    End Property

    ''' <summary>
    ''' True when the data set is opened online with the device.
    ''' </summary>
    Public ReadOnly Property OnlineMode() As Boolean
      Get
        Return m_OnlineMode
      End Get
    End Property

    ''' <summary>
    ''' The entries of a table by key; empty for a table the data set lacks.
    ''' </summary>
    Public Function GetTable(ByVal aName As String) As Hashtable
      If m_Tables.ContainsKey(aName) Then Return m_Tables(aName)
      Return New Hashtable
    End Function

    ''' <summary>
    ''' A key the dictionary lacks answers with the key itself.
    ''' </summary>
    Public Function GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String() Implements IGUIDataServer.GetDictionaryTexts
      If Not m_Dictionaries.ContainsKey(aDictionary) Then Return Nothing
      Dim lTexts As Dictionary(Of String, String) = m_Dictionaries(aDictionary)
      Dim lResult(aKeys.Length - 1) As String
      For i As Integer = 0 To aKeys.Length - 1
        If lTexts.ContainsKey(aKeys(i)) Then lResult(i) = lTexts(aKeys(i)) Else lResult(i) = aKeys(i)
      Next
      Return lResult
    End Function

  End Class

  Public Class CMirror
    Implements IGUIMirror

    Private m_Root As CGroup
    Private m_Environment As IGUIEnvironment
    Private m_Registrations As New List(Of String)

    Public Sub New(ByVal aRoot As CGroup, ByVal aEnvironment As IGUIEnvironment)
      m_Root = aRoot
      m_Environment = aEnvironment
    End Sub

    Public ReadOnly Property Environment() As IGUIEnvironment Implements IGUIMirror.Environment
      Get
        Return m_Environment
      End Get
    End Property

    Public Function GetGroup(ByVal aKey As String) As IGUINavigationNode Implements IGUIMirror.GetGroup
      Return m_Root.Find(aKey)
    End Function

    Public Function GetRootGroupOfFunction(ByVal aFunction As String) As IGUINavigationNode Implements IGUIMirror.GetRootGroupOfFunction
      Return m_Root
    End Function

    Public Function RegisterGroup(ByVal aGroupKey As String, ByVal aClientKey As String, ByVal aClient As INotificationBinding, ByVal aWithChildren As Boolean) As Boolean Implements IGUIMirror.RegisterGroup
      If m_Root.Find(aGroupKey) Is Nothing Then Return False
      m_Registrations.Add(aGroupKey)
      Return True
    End Function

    Public Function DeregisterGroup(ByVal aGroupKey As String, ByVal aClientKey As String, ByVal aClient As INotificationBinding, ByVal aWithChildren As Boolean) As Boolean Implements IGUIMirror.DeregisterGroup
      Return m_Registrations.Remove(aGroupKey)
    End Function

    Public Function IsRegistered(ByVal aGroupKey As String) As Boolean
      Return m_Registrations.Contains(aGroupKey)
    End Function

  End Class

  Public Class CEnvironment
    Implements IGUIEnvironment

    Private m_ApplicationPath As String

    Public Sub New(ByVal aApplicationPath As String)
      m_ApplicationPath = aApplicationPath
    End Sub

    ''' <summary>
    ''' The folder of the data set file.
    ''' </summary>
    Public ReadOnly Property ApplicationPath() As String Implements IGUIEnvironment.ApplicationPath
      Get
        Return m_ApplicationPath
      End Get
    End Property

    Public Sub LogErrorMessage(ByVal aMessage As String) Implements IGUIEnvironment.LogErrorMessage
      Console.Error.WriteLine(aMessage)
    End Sub

    Public Function DisplayMessage(ByVal aMessage As String, ByVal aTitle As String, ByVal aButtons As MessageBoxButtons, _
                                   ByVal aIcon As MessageBoxIcon, ByVal aDefButton As MessageBoxDefaultButton, _
                                   ByVal aHelpFile As String, ByVal aHelpContext As String) As DialogResult Implements IGUIEnvironment.DisplayMessage
      Return MessageBox.Show(aMessage, aTitle, aButtons, aIcon, aDefButton)
    End Function

  End Class

  ''' <summary>
  ''' A group: visible from one user level, writable from another (locked below it).
  ''' </summary>
  Public Class CGroup
    Implements IGUINavigationNode

    Private m_Element As XmlElement
    Private m_Children As New List(Of CGroup)
    Private m_Parameters As New ArrayList
    Private m_State As ParameterState

    Public Sub New(ByVal aElement As XmlElement)
      m_Element = aElement
      If aElement.GetAttribute("State") <> "" Then
        m_State = DirectCast([Enum].Parse(GetType(ParameterState), aElement.GetAttribute("State")), ParameterState)
      End If
      For Each lParameter As XmlElement In aElement.SelectNodes("Parameter")
        m_Parameters.Add(New CParameter(lParameter, Me))
      Next
      For Each lGroup As XmlElement In aElement.SelectNodes("Group")
        m_Children.Add(New CGroup(lGroup))
      Next
    End Sub

    Friend Function Find(ByVal aKey As String) As CGroup
      If Key = aKey Then Return Me
      For Each lChild As CGroup In m_Children
        Dim lFound As CGroup = lChild.Find(aKey)
        If lFound IsNot Nothing Then Return lFound
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' This group and every group below it.
    ''' </summary>
    Friend Function GetGroups(ByVal aWithChildren As Boolean) As List(Of CGroup)
      Dim lGroups As New List(Of CGroup)
      lGroups.Add(Me)
      If aWithChildren Then
        For Each lChild As CGroup In m_Children
          lGroups.AddRange(lChild.GetGroups(True))
        Next
      End If
      Return lGroups
    End Function

    ''' <summary>
    ''' InvalidModified while a parameter is invalid, ValidModified while one is modified, else
    ''' Initial.
    ''' </summary>
    Friend Sub UpdateState()
      m_State = ParameterState.Initial
      For Each lParameter As CParameter In m_Parameters
        If lParameter.State = ParameterState.Invalid Then
          m_State = ParameterState.InvalidModified
          Return
        ElseIf lParameter.State = ParameterState.Modified Then
          m_State = ParameterState.ValidModified
        End If
      Next
    End Sub

    Public ReadOnly Property Key() As String Implements IGUINavigationNode.Key
      Get
        Return m_Element.GetAttribute("Key")
      End Get
    End Property

    Public ReadOnly Property Text() As String Implements IGUINavigationNode.Text
      Get
        Return m_Element.GetAttribute("Text")
      End Get
    End Property

    Public ReadOnly Property UiLabel() As String Implements IGUINavigationNode.UiLabel
      Get
        If m_Element.HasAttribute("UiLabel") Then Return m_Element.GetAttribute("UiLabel")
        Return Text
      End Get
    End Property

    Public ReadOnly Property ToolTipText() As String Implements IGUINavigationNode.ToolTipText
      Get
        Return m_Element.GetAttribute("ToolTip")
      End Get
    End Property

    Public ReadOnly Property ChildNodeCount() As Integer Implements IGUINavigationNode.ChildNodeCount
      Get
        Return m_Children.Count
      End Get
    End Property

    Public ReadOnly Property State() As ParameterState Implements IGUINavigationNode.State
      Get
        Return m_State
      End Get
    End Property

    Public ReadOnly Property IsDirectMode() As Boolean Implements IGUINavigationNode.IsDirectMode
      Get
        Return CDataServer.GetFlag(m_Element, "DirectMode")
      End Get
    End Property

    Public Function ChildNode(ByVal aIndex As Integer) As IGUINavigationNode Implements IGUINavigationNode.ChildNode
      Return m_Children(aIndex)
    End Function

    Public Function GetNodeItems() As ArrayList Implements IGUINavigationNode.GetNodeItems
      Return New ArrayList(m_Parameters)
    End Function

    Public Function IsVisible(ByVal aUserLevel As Integer) As Boolean Implements IGUINavigationNode.IsVisible
      Return aUserLevel >= CDataServer.GetLevel(m_Element, "VisibleFrom")
    End Function

    Public Function IsLocked(ByVal aUserLevel As Integer) As Boolean Implements IGUINavigationNode.IsLocked
      Return aUserLevel < CDataServer.GetLevel(m_Element, "WritableFrom")
    End Function

    Public Function IsExpanded(ByVal aUserLevel As Integer) As Boolean Implements IGUINavigationNode.IsExpanded
      Return CDataServer.GetFlag(m_Element, "Expanded")
    End Function

    ''' <summary>
    ''' A group has a "View" control when the data set names its ProgId.
    ''' </summary>
    Public Function IsControl(ByVal aControlType As String) As Boolean Implements IGUINavigationNode.IsControl
      Return m_Element.GetAttribute(aControlType) <> ""
    End Function

    Public Function GetControl(ByVal aControlType As String) As IGUIExternalControl Implements IGUINavigationNode.GetControl
      If Not IsControl(aControlType) Then Return Nothing
      Return New CExternalControl(m_Element.GetAttribute(aControlType), Me)
    End Function

    Public Function ControlViewOption(ByVal aOptionName As String) As String Implements IGUINavigationNode.ControlViewOption
      Return m_Element.GetAttribute(aOptionName)
    End Function

  End Class

  ''' <summary>
  ''' A parameter with the value of the data set and the value the device holds.
  ''' </summary>
  Public Class CParameter
    Implements IGUIParameter

    Private m_Element As XmlElement
    Private m_Group As CGroup
    Private m_Value As String
    Private m_DeviceValue As String
    Private m_State As ParameterState = ParameterState.Unmodified
    Private m_Source As ParameterSource = ParameterSource.DataSet

    Public Sub New(ByVal aElement As XmlElement, ByVal aGroup As CGroup)
      m_Element = aElement
      m_Group = aGroup
      m_Value = aElement.GetAttribute("Value")
      m_DeviceValue = aElement.GetAttribute("DeviceValue")
      If aElement.GetAttribute("State") <> "" Then
        m_State = DirectCast([Enum].Parse(GetType(ParameterState), aElement.GetAttribute("State")), ParameterState)
      End If
    End Sub

    Public ReadOnly Property Name() As String Implements IGUINodeItem.Name
      Get
        Return m_Element.GetAttribute("Name")
      End Get
    End Property

    Public Function IsVisible(ByVal aUserLevel As Integer) As Boolean Implements IGUINodeItem.IsVisible
      Return aUserLevel >= CDataServer.GetLevel(m_Element, "VisibleFrom")
    End Function

    ''' <summary>
    ''' An edited value is Modified until the device is read or written.
    ''' </summary>
    Public Property Value() As String Implements IGUIParameter.Value
      Get
        Return m_Value
      End Get
      Set(ByVal Value As String)
        m_Value = Value
        m_State = ParameterState.Modified
        m_Group.UpdateState()
      End Set
    End Property

    Public ReadOnly Property State() As ParameterState Implements IGUIParameter.State
      Get
        Return m_State
      End Get
    End Property

    Public ReadOnly Property Source() As ParameterSource Implements IGUIParameter.Source
      Get
        Return m_Source
      End Get
    End Property

    Public ReadOnly Property IsAction() As Boolean Implements IGUIParameter.IsAction
      Get
        Return CDataServer.GetFlag(m_Element, "Action")
      End Get
    End Property

    Friend Sub ReadFromDevice()
      m_Value = m_DeviceValue
      m_Source = ParameterSource.Device
      m_State = ParameterState.Unmodified
    End Sub

    Friend Sub WriteToDevice()
      m_DeviceValue = m_Value
      m_State = ParameterState.Unmodified
    End Sub

  End Class

  Public Class CExternalControl
    Implements IGUIExternalControl

    Private m_ProgId As String
    Private m_Node As IGUINavigationNode

    Public Sub New(ByVal aProgId As String, ByVal aNode As IGUINavigationNode)
      m_ProgId = aProgId
      m_Node = aNode
    End Sub

    Public ReadOnly Property ProgId() As String Implements IGUIExternalControl.ProgId
      Get
        Return m_ProgId
      End Get
    End Property

    Public ReadOnly Property Node() As IGUINavigationNode Implements IGUIExternalControl.Node
      Get
        Return m_Node
      End Get
    End Property

  End Class

End Namespace
