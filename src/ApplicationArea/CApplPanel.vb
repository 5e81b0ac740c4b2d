Imports MIDETRA.DTM.GUI.Interface
Imports ICS.DTM.GUI.ParameterGrid

Namespace ApplicationArea

  ''' <summary>
  ''' A panel of the application area: the data control of the grid or of an external view, and a
  ''' message label. Settings and updates are passed on to the data control.
  ''' </summary>
  Public Class CApplPanel
    Inherits Panel

#Region " Constructors "
    ''' <summary>
    ''' The area's own panel, without a data control.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      m_MessageLabel = New CMessageLabel()
      m_MessageLabel.Visible = False
      Controls.Add(m_MessageLabel)
    End Sub

    ''' <summary>
    ''' The data control's form control fills the panel; a control host binds its controls.
    ''' </summary>
    Public Sub New(ByVal aDataControl As IGUIDataControl, ByVal aControlHost As CParameterControlHost)
      MyClass.New()
      m_DataControl = aDataControl
      If m_DataControl Is Nothing OrElse m_DataControl.FormControl Is Nothing Then Return
      m_DataControl.FormControl.Dock = DockStyle.Fill
      Controls.Add(m_DataControl.FormControl)
      If aControlHost IsNot Nothing Then aControlHost.BindControls(m_DataControl.FormControl)
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property MessageLabel() As CMessageLabel
      Get
        Return m_MessageLabel
      End Get
    End Property

    Public ReadOnly Property IGUIDataControl() As IGUIDataControl
      Get
        Return m_DataControl
      End Get
    End Property

    Public Property Locked() As Boolean
      Get
        Return m_Locked
      End Get
      Set(ByVal Value As Boolean)
        m_Locked = Value
        If m_DataControl IsNot Nothing Then m_DataControl.Locked = Value
      End Set
    End Property

    Public Property CommunicationSet() As Boolean
      Get
        Return m_CommunicationSet
      End Get
      Set(ByVal Value As Boolean)
        m_CommunicationSet = Value
        If m_DataControl IsNot Nothing Then m_DataControl.CommunicationSet = Value
      End Set
    End Property

    Public Property Language() As Integer
      Get
        Return m_Language
      End Get
      Set(ByVal Value As Integer)
        m_Language = Value
        If m_DataControl IsNot Nothing Then m_DataControl.Language = Value
      End Set
    End Property

    Public Property UserLevel() As Integer
      Get
        Return m_UserLevel
      End Get
      Set(ByVal Value As Integer)
        m_UserLevel = Value
        If m_DataControl IsNot Nothing Then m_DataControl.UserLevel = Value
      End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' The size of the content: the data control's form control's preferred size.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal aProposedSize As Size) As Size
      If m_DataControl Is Nothing OrElse m_DataControl.FormControl Is Nothing Then Return MyBase.GetPreferredSize(aProposedSize)
      Return m_DataControl.FormControl.PreferredSize
    End Function

    ''' <summary>
    ''' False when the data control refuses to close.
    ''' </summary>
    Public Function Close() As Boolean
      If m_DataControl Is Nothing Then Return True
      Return m_DataControl.Close()
    End Function

    Public Function UpdateNodeItems() As Boolean
      If m_DataControl Is Nothing Then Return True
      Return m_DataControl.UpdateNodeItems()
    End Function

    Public Function UpdateNodeItemStates(ByVal aCyclicUpdate As Boolean) As Boolean
      If m_DataControl Is Nothing Then Return True
      Return m_DataControl.UpdateNodeItemStates(aCyclicUpdate)
    End Function

    Public Function ValidateParameters() As Boolean
      If m_DataControl Is Nothing Then Return True
      Return m_DataControl.ValidateParameters()
    End Function

    Public Sub UpdateParameterActionDone()
      If m_DataControl IsNot Nothing Then m_DataControl.UpdateParameterActionDone()
    End Sub

    Public Sub UpdateReadWriteNodeDone(ByVal aToken As String, ByVal abSuccess As Boolean)
      If m_DataControl IsNot Nothing Then m_DataControl.UpdateReadWriteNodeDone(aToken, abSuccess)
    End Sub
#End Region

#Region " Member Variables "
    Private m_MessageLabel As CMessageLabel
    Private m_DataControl As IGUIDataControl
    Private m_Locked As Boolean
    Private m_CommunicationSet As Boolean
    Private m_Language As Integer
    Private m_UserLevel As Integer
#End Region

  End Class

End Namespace
