Imports MIDETRA.DTM.GUI.Pattern.Mediator

Namespace ActionArea

  ''' <summary>
  ''' A click of an action area button.
  ''' </summary>
  Public Class CActionAreaEventData
    Inherits CGUIEventData

    ''' <summary>
    ''' Event ids of the action area; they overlap no other event id.
    ''' </summary>
    Public Shadows Enum Keys
      ButtonClick = 400
    End Enum

    Private m_Button As ActionAreaButton

    Public Sub New(ByVal aKey As Keys, ByVal aButton As ActionAreaButton)
      MyBase.New(aKey)
      m_Button = aButton
    End Sub

    Public ReadOnly Property Button() As ActionAreaButton
      Get
        Return m_Button
      End Get
    End Property

  End Class

End Namespace
