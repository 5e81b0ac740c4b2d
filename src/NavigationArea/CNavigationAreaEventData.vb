Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace NavigationArea

  ''' <summary>
  ''' Data class to be used when global events are fired and the writer 
  ''' needs to send properties data to other subscribed gui control.
  ''' </summary>
  Public Class CNavigationAreaEventData
    Inherits CGUIEventServerData

#Region " Member Variables "
    ''' <summary>
    ''' False unless set, so the navigation area is not hidden by default.
    ''' </summary>
    Private m_Hidden As Boolean
    Private m_SelectedNodeIndex As Integer
    Private m_SelectedNodeKey As String
    Private m_NavigationNode As IGUINavigationNode
    Private m_bOnlineMode As Boolean
#End Region

#Region " Constructors "
    Public Sub New(ByVal aEventId As Integer)
      MyBase.New(aEventId)
    End Sub

    Public Sub New(ByVal aEventId As Integer, _
        ByVal aGUIDataServer As IGUIDataServer)
      MyBase.New(aEventId, aGUIDataServer)
    End Sub

    ''' <summary>
    ''' OnlineMode can be set only here. The other constructors leave it False.
    ''' </summary>
    Public Sub New(ByVal aEventId As Integer, _
        ByVal aGUIDataServer As IGUIDataServer, _
        ByVal abOnlineMode As Boolean)
      MyBase.New(aEventId, aGUIDataServer)
      m_bOnlineMode = abOnlineMode
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Set this property when the navigation area needs to be shown and 
    ''' property area to be hidden.
    ''' </summary>
    Public Property Hidden() As Boolean
      Get
        Return m_Hidden
      End Get
      Set(ByVal Value As Boolean)
        m_Hidden = Value
      End Set
    End Property

    ''' <summary>
    ''' Set this property when the navigation area change the selected node.
    ''' </summary>
    Public Property SelectedNodeIndex() As Integer
      Get
        Return m_SelectedNodeIndex
      End Get
      Set(ByVal Value As Integer)
        ' The value is stored only when it changes, so assigning the same index again has no
        ' effect.
        If m_SelectedNodeIndex <> Value Then
          m_SelectedNodeIndex = Value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Set this property when the navigation area change the selected node.
    ''' </summary>
    Public Property SelectedNodeKey() As String
      Get
        Return m_SelectedNodeKey
      End Get
      Set(ByVal Value As String)
        ' In VB, Nothing and an empty string compare equal, so switching between them keeps the
        ' old value.
        If m_SelectedNodeKey <> Value Then
          m_SelectedNodeKey = Value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Set this property when the navigation area change the selected node.
    ''' </summary>
    Public Property NavigationNode() As IGUINavigationNode
      Get
        Return m_NavigationNode
      End Get
      Set(ByVal Value As IGUINavigationNode)
        m_NavigationNode = Value
      End Set
    End Property

    ''' <summary>
    ''' Read only property which stores if the status of the application is online.
    ''' </summary>
    Public ReadOnly Property OnlineMode() As Boolean
      Get
        Return m_bOnlineMode
      End Get
    End Property
#End Region

  End Class

End Namespace
