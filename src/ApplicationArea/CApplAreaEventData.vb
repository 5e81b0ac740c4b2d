Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator

Namespace ApplicationArea

  ''' <summary>
  ''' Event data between the application area and its host: what the area reports of parameters
  ''' and groups, and what the host sends for configuration and finished reads and writes.
  ''' </summary>
  Public Class CApplAreaEventData
    Inherits CGUIEventData

    ''' <summary>
    ''' Event ids of the application area; they overlap no other event id.
    ''' </summary>
    Public Shadows Enum Keys
      ''' <summary>
      ''' The values follow declaration order: ParameterCmdButtonClick 300, ParameterDoPreEdit 301,
      ''' NodeDoPreEdit 302, NodeDoPostEdit 303, ParameterEdited 304, ApplicationConfigured 305.
      ''' Inserting a member shifts every later value.
      ''' </summary>
      ParameterCmdButtonClick = 300
      ParameterDoPreEdit
      NodeDoPreEdit
      NodeDoPostEdit
      ParameterEdited
      ApplicationConfigured
    End Enum

#Region " Member Variables "
    ''' <summary>
    ''' Which fields are filled depends on the constructor used; the rest stay Nothing or False. For
    ''' example, Value is Nothing unless the three-argument constructor ran.
    ''' </summary>
    Private m_Parameter As IGUIParameter
    Private m_Node As IGUINavigationNode
    Private m_Value As String
    Private m_SourceImageList As Dictionary(Of ParameterSource, Image)
    Private m_OnlineMode As Boolean
    ''' <summary>
    ''' The two icon tables start empty, so a reader gets an empty Hashtable, not Nothing, when the
    ''' host sets no icons. Their setters can still store Nothing.
    ''' </summary>
    Private m_ValueImageList As New Hashtable
    Private m_ParameterImageList As New Hashtable
    Private m_ShowInvisibleParameter As Boolean
    ''' <summary>
    ''' Unlike the icon tables, the configuration entries start as Nothing until the host sets them.
    ''' </summary>
    Private m_ConfigurationEntries As Hashtable
    Private m_ApplicationPath As String
    ''' <summary>
    ''' For ReadWriteNodeDone, the example form copies the token from the communication request and
    ''' the Boolean from the device's Execute.
    ''' </summary>
    Private m_Token As String
    Private m_Success As Boolean
#End Region

#Region " Constructors "
    ''' <summary>
    ''' For the host's events, Configuration and ReadWriteNodeDone.
    ''' </summary>
    Public Sub New(ByVal aEventId As Integer)
      ' Takes a plain Integer rather than this class's Keys, so ids from the base class's Keys,
      ' which the Shadows enum hides, can also be passed.
      MyBase.New(aEventId)
    End Sub

    ''' <summary>
    ''' Leaves Value and Node as Nothing, for a report that names a parameter only.
    ''' </summary>
    Public Sub New(ByVal aKey As Keys, ByVal aParameter As IGUIParameter)
      MyBase.New(aKey)
      m_Parameter = aParameter
    End Sub

    ''' <summary>
    ''' Carries the edited value apart from the parameter. On ParameterEdited, the example form
    ''' copies Value into Parameter.Value.
    ''' </summary>
    Public Sub New(ByVal aKey As Keys, ByVal aParameter As IGUIParameter, ByVal aValue As String)
      MyBase.New(aKey)
      m_Parameter = aParameter
      m_Value = aValue
    End Sub

    ''' <summary>
    ''' Parameter and Value stay Nothing for a node report.
    ''' </summary>
    Public Sub New(ByVal aKey As Keys, ByVal aNode As IGUINavigationNode)
      MyBase.New(aKey)
      m_Node = aNode
    End Sub

    ''' <summary>
    ''' The dictionary is kept by reference, not copied, so later changes to it remain visible
    ''' through SourceImageList.
    ''' </summary>
    Public Sub New(ByVal aKey As Keys, ByVal aSourceImageList As Dictionary(Of ParameterSource, Image))
      MyBase.New(aKey)
      m_SourceImageList = aSourceImageList
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property Parameter() As IGUIParameter
      Get
        Return m_Parameter
      End Get
    End Property

    Public ReadOnly Property Node() As IGUINavigationNode
      Get
        Return m_Node
      End Get
    End Property

    Public ReadOnly Property Value() As String
      Get
        Return m_Value
      End Get
    End Property

    Public ReadOnly Property SourceImageList() As Dictionary(Of ParameterSource, Image)
      Get
        Return m_SourceImageList
      End Get
    End Property

    Public Property OnlineMode() As Boolean
      Get
        Return m_OnlineMode
      End Get
      Set(ByVal Value As Boolean)
        m_OnlineMode = Value
      End Set
    End Property

    ''' <summary>
    ''' Icon file paths by parameter value.
    ''' </summary>
    Public Property ValueImageList() As Hashtable
      Get
        Return m_ValueImageList
      End Get
      Set(ByVal Value As Hashtable)
        m_ValueImageList = Value
      End Set
    End Property

    ''' <summary>
    ''' Icon file paths by parameter key.
    ''' </summary>
    Public Property ParameterImageList() As Hashtable
      Get
        Return m_ParameterImageList
      End Get
      Set(ByVal Value As Hashtable)
        m_ParameterImageList = Value
      End Set
    End Property

    Public Property ShowInvisibleParameter() As Boolean
      Get
        Return m_ShowInvisibleParameter
      End Get
      Set(ByVal Value As Boolean)
        m_ShowInvisibleParameter = Value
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

    Public Property ApplicationPath() As String
      Get
        Return m_ApplicationPath
      End Get
      Set(ByVal Value As String)
        m_ApplicationPath = Value
      End Set
    End Property

    Public Property Token() As String
      Get
        Return m_Token
      End Get
      Set(ByVal Value As String)
        m_Token = Value
      End Set
    End Property

    Public Property Success() As Boolean
      Get
        Return m_Success
      End Get
      Set(ByVal Value As Boolean)
        m_Success = Value
      End Set
    End Property
#End Region

  End Class

End Namespace
