' Stand-in for the outside assembly of the namespace MIDETRA.DTM.PrivateFunctions: an operation
' queued on a control's message loop, combined while it waits.
Namespace MIDETRA.DTM.PrivateFunctions

  Public Class CCombinableAsyncOperation

    Private m_Pending As Boolean
    Private m_Operation As MethodInvoker

    ''' <summary>
    ''' Queues the operation with BeginInvoke. Calls made before it has run add no second run;
    ''' the one run executes the operation of the latest call.
    ''' </summary>
    Public Sub AsyncInvokeOperation(ByVal aControl As Control, ByVal aOperation As MethodInvoker)
      SyncLock Me
        m_Operation = aOperation
        If m_Pending Then Return
        m_Pending = True
      End SyncLock
      aControl.BeginInvoke(New MethodInvoker(AddressOf RunOperation))
    End Sub

    Private Sub RunOperation()
      Dim lOperation As MethodInvoker
      SyncLock Me
        m_Pending = False
        lOperation = m_Operation
      End SyncLock
      lOperation.Invoke()
    End Sub

  End Class

End Namespace
