Namespace StatusBar

  ''' <summary>
  ''' The modes of the application the status bar shows.
  ''' </summary>
  Public Enum ApplicationStatusStates
    Offline
    Online
    Connected
  End Enum

  ''' <summary>
  ''' A state of the status bar. A sub class holds the value and creates its copies.
  ''' </summary>
  Public MustInherit Class CState
    Implements ICloneable

    Public MustOverride Property State() As Integer

    ''' <summary>
    ''' Creates a new state like aState.
    ''' </summary>
    Protected MustOverride Function Create(ByVal aState As CState) As CState

    Public Function Clone() As Object Implements ICloneable.Clone
      Return Create(Me)
    End Function

  End Class

End Namespace
