Imports System.ComponentModel
Imports MIDETRA.DTM.GUI.Controls.StatusBar

Public Class CApplicationStatusStateTests

  <Fact>
  Public Sub StateIsKeptAndClonedAndUndefinedValuesAreRefused()
    Dim lState As New CApplicationStatusState()
    lState.State = ApplicationStatusStates.Connected

    Assert.Equal(ApplicationStatusStates.Connected, lState.StateByEnum)
    ' Clone must give a separate object that still holds Connected, so the copy is not the same
    ' reference as the original.
    Dim lClone As CApplicationStatusState = DirectCast(lState.Clone(), CApplicationStatusState)
    Assert.NotSame(lState, lClone)
    Assert.Equal(ApplicationStatusStates.Connected, lClone.StateByEnum)
    ' An integer outside the enumeration's defined values must be refused with
    ' InvalidEnumArgumentException when it is assigned.
    Assert.Throws(Of InvalidEnumArgumentException)(Sub() lState.State = 7)
  End Sub

End Class
