' Holds one application status value for the status bar as a CState, exposing it both as a raw
' Integer through the overridden State property and as the ApplicationStatusStates enum through
' StateByEnum.
Imports System.ComponentModel

Namespace StatusBar

  ''' <summary>
  ''' State capable of supporting different states of the application modes.
  ''' </summary>
  Public Class CApplicationStatusState
    Inherits CState

#Region " Constructor "
    Public Sub New()
      MyBase.New()
    End Sub
#End Region

#Region " State Public Methods "

    Public Overrides Property State() As Integer
      Get
        Return CInt(StateByEnum)
      End Get
      Set(ByVal Value As Integer)
        ' Only defined enum values are accepted; any other integer throws
        ' InvalidEnumArgumentException before the stored value changes.
        If Not [Enum].IsDefined(GetType(ApplicationStatusStates), Value) Then
          Throw New InvalidEnumArgumentException("Value", Value, GetType(ApplicationStatusStates))
        End If
        StateByEnum = CType(Value, ApplicationStatusStates)
      End Set
    End Property

    Public Property StateByEnum() As ApplicationStatusStates
      Get
        Return m_State
      End Get
      Set(ByVal Value As ApplicationStatusStates)
        If m_State <> Value Then
          m_State = Value
        End If

      End Set
    End Property

    ''' <summary>
    ''' Sub class method which creates a new state.
    ''' </summary>
    ''' <param name="aState">State to copy</param>
    Protected Overrides Function Create(ByVal aState As CState) As CState
      ' Copies by going through State, so the new object receives the same validated value, and a
      ' source whose State is not a defined value throws here.
      Dim lApplicationStatusState As New CApplicationStatusState
      lApplicationStatusState.State = aState.State
      Return lApplicationStatusState
    End Function
#End Region

#Region " Member Variables "
    Private m_State As ApplicationStatusStates
#End Region

  End Class

End Namespace
