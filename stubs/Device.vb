' Stand-in for the device: reads copy its values into the parameters of the data model, writes
' copy the parameters' values back to it.
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace DataModel

  Public Class CDevice

    Private m_Mirror As IGUIMirror

    Public Sub New(ByVal aMirror As IGUIMirror)
      m_Mirror = aMirror
    End Sub

    ''' <summary>
    ''' NodeOnly acts on the group, NodeChilds on it and every group below, All on every group.
    ''' False for None or a missing group.
    ''' </summary>
    Public Function Execute(ByVal aRequest As GuiCommunicationRequest, ByVal aNode As IGUINavigationNode) As Boolean
      If aRequest = GuiCommunicationRequest.ReadAll OrElse aRequest = GuiCommunicationRequest.WriteAll Then
        aNode = m_Mirror.GetRootGroupOfFunction(Nothing)
      End If
      If aRequest = GuiCommunicationRequest.None OrElse aNode Is Nothing Then Return False
      Dim lWithChildren As Boolean = aRequest <> GuiCommunicationRequest.ReadNodeOnly AndAlso aRequest <> GuiCommunicationRequest.WriteNodeOnly
      Dim lRead As Boolean = aRequest = GuiCommunicationRequest.ReadNodeOnly OrElse aRequest = GuiCommunicationRequest.ReadNodeChilds OrElse aRequest = GuiCommunicationRequest.ReadAll
      For Each lGroup As CGroup In DirectCast(aNode, CGroup).GetGroups(lWithChildren)
        For Each lParameter As CParameter In lGroup.GetNodeItems()
          If lRead Then lParameter.ReadFromDevice() Else lParameter.WriteToDevice()
        Next
        lGroup.UpdateState()
      Next
      Return True
    End Function

  End Class

End Namespace
