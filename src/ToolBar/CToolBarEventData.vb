Imports MIDETRA.DTM.GUI.Pattern.Mediator

Namespace ToolBar

  ''' <summary>
  ''' The keys of the tool bar buttons.
  ''' </summary>
  Public Enum ToolBarButtons
    ShowNavigationArea
  End Enum

  ''' <summary>
  ''' A tool bar button, by key, and whether it is pushed.
  ''' </summary>
  Public Class CToolBarButton

    Private m_Key As String
    Private m_Pushed As Boolean

    Public Sub New(ByVal aKey As String, ByVal aPushed As Boolean)
      m_Key = aKey
      m_Pushed = aPushed
    End Sub

    Public ReadOnly Property Key() As String
      Get
        Return m_Key
      End Get
    End Property

    Public ReadOnly Property Pushed() As Boolean
      Get
        Return m_Pushed
      End Get
    End Property

  End Class

  ''' <summary>
  ''' A tool bar button pressed, or to be shown pushed.
  ''' </summary>
  Public Class CToolBarEventData
    Inherits CGUIEventData

    Private m_Button As CToolBarButton

    Public Sub New(ByVal aEventId As Integer, ByVal aButton As CToolBarButton)
      MyBase.New(aEventId)
      m_Button = aButton
    End Sub

    Public ReadOnly Property Button() As CToolBarButton
      Get
        Return m_Button
      End Get
    End Property

  End Class

End Namespace
