' Stand-in for the outside assembly of the namespace MIDETRA.DTM.GUI.Interface.Remoting: the data
' server and navigation node contracts, the host's remote function ids and communication requests.
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Pattern.Mediator

Namespace MIDETRA.DTM.GUI.Interface.Remoting

  ''' <summary>
  ''' Event ids of the navigation area and the host; they overlap no other event id.
  ''' </summary>
  Public Enum RemoteFunctions
    LanguageChanged = 200
    ToolBarButtonPressed
    ToolBarButtonSetPushed
    NavigationSetDataSelectedNode
    NavigationSetSelectedNode
    NavigationSetTreeViewStructure
    SetLanguage
    NavigationUpdateNodeStates
    SetCommunicationState
    LockReadOnly
    LockAll
    DisableAll
    EnableAll
    NavigationHiddenChanged
    NavigationBeforeSelect
    NavigationAfterSelect
    CommunicationRequest
  End Enum

  Public Enum GuiCommunicationRequest
    None
    ReadNodeOnly
    ReadNodeChilds
    ReadAll
    WriteNodeOnly
    WriteNodeChilds
    WriteAll
  End Enum

  Public Enum NodeChildOption
    OnlyCurrent
    CurrentAndSiblings
  End Enum

  ''' <summary>
  ''' Event data that carries the data server and a configuration table.
  ''' </summary>
  Public Class CGUIEventServerData
    Inherits CGUIEventData

    Private m_GUIDataServer As IGUIDataServer
    Private m_ConfigurationEntries As Hashtable

    Public Sub New(ByVal aEventId As Integer)
      MyBase.New(aEventId)
    End Sub

    Public Sub New(ByVal aEventId As Integer, ByVal aGUIDataServer As IGUIDataServer)
      MyBase.New(aEventId)
      m_GUIDataServer = aGUIDataServer
    End Sub

    Public Property GUIDataServer() As IGUIDataServer
      Get
        Return m_GUIDataServer
      End Get
      Set(ByVal Value As IGUIDataServer)
        m_GUIDataServer = Value
      End Set
    End Property

    Public Property ConfigurationEntries() As Hashtable
      Get
        Return m_ConfigurationEntries
      End Get
      Set(ByVal Value As Hashtable)
        m_ConfigurationEntries = Value
      End Set
    End Property

  End Class

  ''' <summary>
  ''' A control asks the host to read or write a group from or to the device.
  ''' </summary>
  Public Class CCommunicationRequestEventData
    Inherits CGUIEventData

    Private m_Request As GuiCommunicationRequest
    Private m_Node As IGUINavigationNode
    Private m_Token As String

    Public Sub New(ByVal aRequest As GuiCommunicationRequest, ByVal aNode As IGUINavigationNode, ByVal aToken As String)
      MyBase.New(RemoteFunctions.CommunicationRequest)
      m_Request = aRequest
      m_Node = aNode
      m_Token = aToken
    End Sub

    Public ReadOnly Property Request() As GuiCommunicationRequest
      Get
        Return m_Request
      End Get
    End Property

    Public ReadOnly Property Node() As IGUINavigationNode
      Get
        Return m_Node
      End Get
    End Property

    Public ReadOnly Property Token() As String
      Get
        Return m_Token
      End Get
    End Property

  End Class

  Public Interface IGUIDataServer
    ReadOnly Property Mirror() As IGUIMirror
    ''' <summary>
    ''' The texts of the keys in key order, Nothing when the dictionary does not exist.
    ''' </summary>
    Function GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String()
  End Interface

  ''' <summary>
  ''' A group of the data model as the navigation tree and the application area see it.
  ''' </summary>
  Public Interface IGUINavigationNode
    ReadOnly Property Key() As String
    ReadOnly Property UiLabel() As String
    ReadOnly Property Text() As String
    ReadOnly Property ToolTipText() As String
    ReadOnly Property ChildNodeCount() As Integer
    ReadOnly Property State() As ParameterState
    ReadOnly Property IsDirectMode() As Boolean
    Function ChildNode(ByVal aIndex As Integer) As IGUINavigationNode
    Function GetNodeItems() As ArrayList
    Function IsVisible(ByVal aUserLevel As Integer) As Boolean
    Function IsLocked(ByVal aUserLevel As Integer) As Boolean
    Function IsExpanded(ByVal aUserLevel As Integer) As Boolean
    Function IsControl(ByVal aControlType As String) As Boolean
    Function GetControl(ByVal aControlType As String) As IGUIExternalControl
    Function ControlViewOption(ByVal aOptionName As String) As String
  End Interface

End Namespace
