Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

''' <summary>
''' The example's external view of a group: its label, a text box named after its first parameter
''' (bound by the control host) and buttons that ask to read or write the group.
''' </summary>
<System.Runtime.InteropServices.ProgId("MIDETRA.Example.View")> _
Public Class CExampleView
  Inherits UserControl
  Implements IGUIDataControl, IExternGUIControl

  ''' <summary>
  ''' Raised by the Read and Write buttons with the node key and a new token for each request.
  ''' </summary>
  Public Event ReadWriteRequestedEvent(ByVal sender As Object, ByVal e As ReadWriteRequestedEventArgs) Implements IExternGUIControl.ReadWriteRequestedEvent

  ''' <summary>
  ''' Set by Initialize. The buttons read its key, so a click before Initialize has run fails on
  ''' Nothing.
  ''' </summary>
  Private m_Node As IGUINavigationNode
  ''' <summary>
  ''' Holds the group's first item that is not an action, or Nothing when every item is an action.
  ''' Value display and validation use only this parameter.
  ''' </summary>
  Private m_Parameter As IGUIParameter
  Private m_Label As New Label
  Private m_TextBox As New TextBox
  Private WithEvents m_ReadButton As New Button
  Private WithEvents m_WriteButton As New Button
  ''' <summary>
  ''' These values are stored only to answer the property getters; of them, only Locked also changes
  ''' the text box.
  ''' </summary>
  Private m_Locked, m_CommunicationSet As Boolean
  Private m_Language, m_UserLevel As Integer

  Public Sub New()
    m_Label.SetBounds(8, 8, 300, 20)
    m_TextBox.SetBounds(8, 32, 150, 20)
    m_ReadButton.SetBounds(8, 60, 70, 24)
    m_ReadButton.Text = "Read"
    m_WriteButton.SetBounds(88, 60, 70, 24)
    m_WriteButton.Text = "Write"
    Controls.AddRange(New Control() {m_Label, m_TextBox, m_ReadButton, m_WriteButton})
  End Sub

  ''' <summary>
  ''' CreateExternalControl calls Initialize before CApplPanel hands the view to BindControls, so
  ''' the text box already carries the parameter's name when binding happens.
  ''' </summary>
  Public Sub Initialize(ByVal aExternalControl As IGUIExternalControl) Implements IGUIDataControl.Initialize
    m_Node = aExternalControl.Node
    m_Label.Text = m_Node.UiLabel
    For Each lParameter As IGUIParameter In m_Node.GetNodeItems()
      If Not lParameter.IsAction Then
        m_Parameter = lParameter
        m_TextBox.Name = lParameter.Name
        Exit For
      End If
    Next
  End Sub

  Private Sub RequestReadWrite(ByVal aMode As ReadWriteRequestedEventArgs.ReadWriteModes)
    ' Each request carries a new GUID string as its token, so two clicks produce two distinct
    ' tokens.
    RaiseEvent ReadWriteRequestedEvent(Me, New ReadWriteRequestedEventArgs(aMode, m_Node.Key, Guid.NewGuid().ToString()))
  End Sub

  Private Sub m_ReadButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ReadButton.Click
    RequestReadWrite(ReadWriteRequestedEventArgs.ReadWriteModes.ReadNodeOnly)
  End Sub

  Private Sub m_WriteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_WriteButton.Click
    RequestReadWrite(ReadWriteRequestedEventArgs.ReadWriteModes.WriteNodeOnly)
  End Sub

  Public ReadOnly Property FormControl() As Control Implements IGUIDataControl.FormControl
    Get
      Return Me
    End Get
  End Property

  Public Property Locked() As Boolean Implements IGUIDataControl.Locked
    Get
      Return m_Locked
    End Get
    Set(ByVal Value As Boolean)
      m_Locked = Value
      ' Locking makes only the text box read-only; the Read and Write buttons stay enabled.
      m_TextBox.ReadOnly = Value
    End Set
  End Property

  Public Property CommunicationSet() As Boolean Implements IGUIDataControl.CommunicationSet
    Get
      Return m_CommunicationSet
    End Get
    Set(ByVal Value As Boolean)
      m_CommunicationSet = Value
    End Set
  End Property

  Public Property Language() As Integer Implements IGUIDataControl.Language
    Get
      Return m_Language
    End Get
    Set(ByVal Value As Integer)
      m_Language = Value
    End Set
  End Property

  Public Property UserLevel() As Integer Implements IGUIDataControl.UserLevel
    Get
      Return m_UserLevel
    End Get
    Set(ByVal Value As Integer)
      m_UserLevel = Value
    End Set
  End Property

  ''' <summary>
  ''' Validating the text box hands a changed value to the control host.
  ''' </summary>
  Public Function UpdateData(ByVal aAction As UpdateDataAction) As Boolean Implements IGUIDataControl.UpdateData
    ' ValidateChildren returns False when validation of any child control fails. The action
    ' argument is not used.
    Return ValidateChildren()
  End Function

  Public Function Close() As Boolean Implements IGUIDataControl.Close
    Return True
  End Function

  Public Function UpdateNodeItems() As Boolean Implements IGUIDataControl.UpdateNodeItems
    ' With no parameter, the text box keeps whatever it held.
    If m_Parameter IsNot Nothing Then m_TextBox.Text = m_Parameter.Value
    Return True
  End Function

  Public Function UpdateNodeItemStates(ByVal aCyclicUpdate As Boolean) As Boolean Implements IGUIDataControl.UpdateNodeItemStates
    ' Cyclic and one-off updates both reload the value the same way.
    Return UpdateNodeItems()
  End Function

  Public Function ValidateParameters() As Boolean Implements IGUIDataControl.ValidateParameters
    ' Without a parameter the view counts as valid; otherwise only the Invalid state fails.
    Return m_Parameter Is Nothing OrElse m_Parameter.State <> ParameterState.Invalid
  End Function

  Public Sub UpdateParameterActionDone() Implements IGUIDataControl.UpdateParameterActionDone
    UpdateNodeItems()
  End Sub

  ''' <summary>
  ''' The token and the success flag are ignored; the value is reloaded whether the read or write
  ''' succeeded.
  ''' </summary>
  Public Sub UpdateReadWriteNodeDone(ByVal aToken As String, ByVal abSuccess As Boolean) Implements IGUIDataControl.UpdateReadWriteNodeDone
    UpdateNodeItems()
  End Sub

End Class
