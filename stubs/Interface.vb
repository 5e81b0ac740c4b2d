' Stand-in for the outside assembly of the namespace MIDETRA.DTM.GUI.Interface: the mirror,
' environment, node item, parameter and data control contracts and their enums.
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Model.PrivateFunctions

Namespace MIDETRA.DTM.GUI.Interface

  Public Enum ParameterState
    Initial
    ValidModified
    InvalidModified
    Insecure
    Invalid
    Modified
    Unmodified
    CyclicRefresh
  End Enum

  Public Enum ParameterSource
    Initial
    DataSet
    Device
  End Enum

  Public Enum TableNames
    Configuration
    NavigArea
  End Enum

  Public Enum UpdateDataAction
    UpdateToDataSource
  End Enum

  ''' <summary>
  ''' The data model's view of its groups for the GUI.
  ''' </summary>
  Public Interface IGUIMirror
    ReadOnly Property Environment() As IGUIEnvironment
    Function GetGroup(ByVal aKey As String) As IGUINavigationNode
    Function GetRootGroupOfFunction(ByVal aFunction As String) As IGUINavigationNode
    Function RegisterGroup(ByVal aGroupKey As String, ByVal aClientKey As String, ByVal aClient As INotificationBinding, ByVal aWithChildren As Boolean) As Boolean
    Function DeregisterGroup(ByVal aGroupKey As String, ByVal aClientKey As String, ByVal aClient As INotificationBinding, ByVal aWithChildren As Boolean) As Boolean
  End Interface

  Public Interface IGUIEnvironment
    ReadOnly Property ApplicationPath() As String
    Sub LogErrorMessage(ByVal aMessage As String)
    Function DisplayMessage(ByVal aMessage As String, ByVal aTitle As String, ByVal aButtons As MessageBoxButtons, _
                            ByVal aIcon As MessageBoxIcon, ByVal aDefButton As MessageBoxDefaultButton, _
                            ByVal aHelpFile As String, ByVal aHelpContext As String) As DialogResult
  End Interface

  Public Interface IGUINodeItem
    ReadOnly Property Name() As String
    Function IsVisible(ByVal aUserLevel As Integer) As Boolean
  End Interface

  Public Interface IGUIParameter
    Inherits IGUINodeItem
    Property Value() As String
    ReadOnly Property State() As ParameterState
    ReadOnly Property Source() As ParameterSource
    ReadOnly Property IsAction() As Boolean
  End Interface

  ''' <summary>
  ''' The description of an external control of a group: the class to create and its group.
  ''' </summary>
  Public Interface IGUIExternalControl
    ReadOnly Property ProgId() As String
    ReadOnly Property Node() As IGUINavigationNode
  End Interface

  ''' <summary>
  ''' A control that shows a group's data in the application area.
  ''' </summary>
  Public Interface IGUIDataControl
    ReadOnly Property FormControl() As Control
    Property Locked() As Boolean
    Property CommunicationSet() As Boolean
    Property Language() As Integer
    Property UserLevel() As Integer
    Sub Initialize(ByVal aExternalControl As IGUIExternalControl)
    Function UpdateData(ByVal aAction As UpdateDataAction) As Boolean
    Function Close() As Boolean
    Function UpdateNodeItems() As Boolean
    Function UpdateNodeItemStates(ByVal aCyclicUpdate As Boolean) As Boolean
    Function ValidateParameters() As Boolean
    Sub UpdateParameterActionDone()
    Sub UpdateReadWriteNodeDone(ByVal aToken As String, ByVal abSuccess As Boolean)
  End Interface

  ''' <summary>
  ''' An external control that asks for reads and writes of the device.
  ''' </summary>
  Public Interface IExternGUIControl
    Event ReadWriteRequestedEvent(ByVal sender As Object, ByVal e As ReadWriteRequestedEventArgs)
  End Interface

  Public Class ReadWriteRequestedEventArgs
    Inherits EventArgs

    Public Enum ReadWriteModes
      ReadNodeOnly
      ReadNodeChilds
      ReadAll
      WriteNodeOnly
      WriteNodeChilds
      WriteAll
    End Enum

    Private m_ReadWriteMode As ReadWriteModes
    Private m_NodeId As String
    Private m_Token As String
    Private m_ReturnValue As Boolean

    Public Sub New(ByVal aReadWriteMode As ReadWriteModes, ByVal aNodeId As String, ByVal aToken As String)
      m_ReadWriteMode = aReadWriteMode
      m_NodeId = aNodeId
      m_Token = aToken
    End Sub

    Public ReadOnly Property ReadWriteMode() As ReadWriteModes
      Get
        Return m_ReadWriteMode
      End Get
    End Property

    Public ReadOnly Property NodeId() As String
      Get
        Return m_NodeId
      End Get
    End Property

    Public ReadOnly Property Token() As String
      Get
        Return m_Token
      End Get
    End Property

    Public Property ReturnValue() As Boolean
      Get
        Return m_ReturnValue
      End Get
      Set(ByVal Value As Boolean)
        m_ReturnValue = Value
      End Set
    End Property

  End Class

End Namespace
