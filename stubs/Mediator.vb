' Stand-in for the outside assembly of the namespace MIDETRA.DTM.GUI.Pattern.Mediator: the
' colleague and mediator contracts and the event data every GUI control exchanges with its host.
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Global.Tracing

Namespace MIDETRA.DTM.GUI.Pattern.Mediator

  ''' <summary>
  ''' A control driven by a host through a mediator.
  ''' </summary>
  Public Interface IGUIColleague
    Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
  End Interface

  ''' <summary>
  ''' Implemented by the host: receives what a colleague reports and answers it.
  ''' </summary>
  Public Interface IGUIMediator
    Function ChangedGUI(ByVal aEventData As CGUIEventData, ByVal aColleague As IGUIColleague) As CGUIEventData.eResult
  End Interface

  ''' <summary>
  ''' Base of all event data. Event ids of Keys, RemoteFunctions and the areas' own Keys do not
  ''' overlap, so an id means one event wherever it arrives.
  ''' </summary>
  Public Class CGUIEventData

    Public Enum eResult
      rOk
      rError
      Yes = rOk
      [Error] = rError
    End Enum

    Public Enum Keys
      Message = 100
      UserLevelChanged
      ComChanged
      Configuration
      NodeSendCycle
      ParameterActionStarting
      ParameterActionDone
      NodeClosing
      NodeSelected
      LanguageChanged
      ReadWriteNodeDone
      ApplyToDataSource
      UpdateParameters
      ValidateParameters
      ViewClosing
      ViewClosed
      ContainerIsLocked
      ContainerIsUnlocked
      ContainerIsDisabled
      ContainerIsEnabled
    End Enum

    Private m_EventId As Integer

    Public Sub New(ByVal aEventId As Integer)
      m_EventId = aEventId
    End Sub

    Public ReadOnly Property EventId() As Integer
      Get
        Return m_EventId
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Messages, traces and the host's control settings (user level, communication, language).
  ''' </summary>
  Public Class CGUIControlEventData
    Inherits CGUIEventServerData

    Private m_Message As String
    Private m_Method As System.Reflection.MethodBase
    Private m_Severity As ITracer.RTSeverity = ITracer.RTSeverity.Error
    Private m_Exception As Exception
    Private m_UserLevel As Integer
    Private m_CommunicationIsSet As Boolean
    Private m_CyclicUpdate As Boolean
    Private m_LanguageId As Integer

    Public Sub New(ByVal aEventId As Integer)
      MyBase.New(aEventId)
    End Sub

    Public Sub New(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, _
                   Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.Error)
      MyBase.New(CGUIEventData.Keys.Message)
      m_Message = aMessage
      m_Method = aMethod
      m_Severity = aSeverity
    End Sub

    Public Sub New(ByVal aException As Exception, ByVal aMethod As System.Reflection.MethodBase)
      MyBase.New(CGUIEventData.Keys.Message)
      m_Exception = aException
      m_Message = aException.Message
      m_Method = aMethod
    End Sub

    Public ReadOnly Property Message() As String
      Get
        Return m_Message
      End Get
    End Property

    Public ReadOnly Property Method() As System.Reflection.MethodBase
      Get
        Return m_Method
      End Get
    End Property

    Public ReadOnly Property Severity() As ITracer.RTSeverity
      Get
        Return m_Severity
      End Get
    End Property

    Public ReadOnly Property Exception() As Exception
      Get
        Return m_Exception
      End Get
    End Property

    Public Property UserLevel() As Integer
      Get
        Return m_UserLevel
      End Get
      Set(ByVal Value As Integer)
        m_UserLevel = Value
      End Set
    End Property

    Public Property CommunicationIsSet() As Boolean
      Get
        Return m_CommunicationIsSet
      End Get
      Set(ByVal Value As Boolean)
        m_CommunicationIsSet = Value
      End Set
    End Property

    Public Property CyclicUpdate() As Boolean
      Get
        Return m_CyclicUpdate
      End Get
      Set(ByVal Value As Boolean)
        m_CyclicUpdate = Value
      End Set
    End Property

    Public Property LanguageId() As Integer
      Get
        Return m_LanguageId
      End Get
      Set(ByVal Value As Integer)
        m_LanguageId = Value
      End Set
    End Property

  End Class

End Namespace
