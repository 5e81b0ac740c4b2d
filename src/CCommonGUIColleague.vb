Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.GUI.Controls.ApplicationArea

''' <summary>
''' Base of the GUI areas: a user control joined to its host through the mediator the host sets.
''' </summary>
Public MustInherit Class CCommonGUIColleague
  Inherits UserControl
  Implements IGUIColleague

#Region " Member Variables "
  Private m_Mediator As IGUIMediator
  Private m_ShowToolTips As Boolean = True
  Private Shared ReadOnly m_CGUIMessages As New CGUIMessages
#End Region

#Region " Properties and Events "
  Public Event ShowToolTipsChanged As EventHandler

  ''' <summary>
  ''' Set by the host; every change of the control is reported to it.
  ''' </summary>
  Public Property Mediator() As IGUIMediator
    Get
      Return m_Mediator
    End Get
    Set(ByVal Value As IGUIMediator)
      m_Mediator = Value
    End Set
  End Property

  Public Property ShowToolTips() As Boolean
    Get
      Return m_ShowToolTips
    End Get
    Set(ByVal Value As Boolean)
      If m_ShowToolTips <> Value Then
        m_ShowToolTips = Value
        RaiseEvent ShowToolTipsChanged(Me, EventArgs.Empty)
      End If
    End Set
  End Property

  Protected Shared ReadOnly Property CGUIMessages() As CGUIMessages
    Get
      Return m_CGUIMessages
    End Get
  End Property
#End Region

#Region " Mediator "
  Public MustOverride Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult Implements IGUIColleague.UpdateGUI

  Protected Overridable Function CommonGUIRelease() As Integer
    Return 0
  End Function

  ''' <summary>
  ''' The mediator's answer; rError while no mediator is set.
  ''' </summary>
  Protected Function ChangedGUI(ByVal aEventData As CGUIEventData, ByVal aColleague As IGUIColleague) As CGUIEventData.eResult
    If m_Mediator Is Nothing Then Return CGUIEventData.eResult.rError
    Return m_Mediator.ChangedGUI(aEventData, aColleague)
  End Function

  Protected Sub Trace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, ByVal aSeverity As ITracer.RTSeverity)
    ChangedGUI(New CGUIControlEventData(aMessage, aMethod, aSeverity), Me)
  End Sub

  ''' <summary>
  ''' True when the host accepts the request.
  ''' </summary>
  Protected Function SendCommunicationRequest(ByVal aRequest As GuiCommunicationRequest, ByVal aNode As IGUINavigationNode, ByVal aToken As String) As Boolean
    Return ChangedGUI(New CCommunicationRequestEventData(aRequest, aNode, aToken), Me) = CGUIEventData.eResult.rOk
  End Function
#End Region

#Region " Node access "
  ''' <summary>
  ''' A node is readable with communication set, neither locked nor disabled, when it is visible at
  ''' the user level and holds a visible node item (with CurrentAndSiblings: it or a visible group
  ''' below it).
  ''' </summary>
  Protected Function IsNodeReadable(ByVal aNode As IGUINavigationNode, ByVal aChildOption As NodeChildOption, _
                                    ByVal aLocked As Boolean, ByVal aDisabled As Boolean, _
                                    ByVal aCommunicationIsSet As Boolean, ByVal aUserLevel As Integer) As Boolean
    If aNode Is Nothing OrElse Not aCommunicationIsSet OrElse aLocked OrElse aDisabled Then Return False
    If Not aNode.IsVisible(aUserLevel) Then Return False
    Return HasVisibleNodeItem(aNode, aChildOption, aUserLevel)
  End Function

  ''' <summary>
  ''' Readable, and no group it counts (with CurrentAndSiblings the visible groups below too) is
  ''' locked at the user level.
  ''' </summary>
  Protected Function IsNodeWriteable(ByVal aNode As IGUINavigationNode, ByVal aChildOption As NodeChildOption, _
                                     ByVal aLocked As Boolean, ByVal aDisabled As Boolean, _
                                     ByVal aCommunicationIsSet As Boolean, ByVal aUserLevel As Integer) As Boolean
    If Not IsNodeReadable(aNode, aChildOption, aLocked, aDisabled, aCommunicationIsSet, aUserLevel) Then Return False
    Return Not HasLockedGroup(aNode, aChildOption, aUserLevel)
  End Function

  Private Function HasVisibleNodeItem(ByVal aNode As IGUINavigationNode, ByVal aChildOption As NodeChildOption, ByVal aUserLevel As Integer) As Boolean
    For Each lNodeItem As IGUINodeItem In aNode.GetNodeItems()
      If lNodeItem.IsVisible(aUserLevel) Then Return True
    Next
    If aChildOption = NodeChildOption.CurrentAndSiblings Then
      For i As Integer = 0 To aNode.ChildNodeCount - 1
        Dim lChild As IGUINavigationNode = aNode.ChildNode(i)
        If lChild.IsVisible(aUserLevel) AndAlso HasVisibleNodeItem(lChild, aChildOption, aUserLevel) Then Return True
      Next
    End If
    Return False
  End Function

  Private Function HasLockedGroup(ByVal aNode As IGUINavigationNode, ByVal aChildOption As NodeChildOption, ByVal aUserLevel As Integer) As Boolean
    If aNode.IsLocked(aUserLevel) Then Return True
    If aChildOption = NodeChildOption.CurrentAndSiblings Then
      For i As Integer = 0 To aNode.ChildNodeCount - 1
        Dim lChild As IGUINavigationNode = aNode.ChildNode(i)
        If lChild.IsVisible(aUserLevel) AndAlso HasLockedGroup(lChild, aChildOption, aUserLevel) Then Return True
      Next
    End If
    Return False
  End Function
#End Region

#Region " External controls "
  ''' <summary>
  ''' The node's control of the type, or Nothing: without such a control, or when it cannot be
  ''' made, which the message label then shows.
  ''' </summary>
  Protected Function GetExternGUIControl(ByVal aNode As IGUINavigationNode, ByVal aMessageLabel As CMessageLabel, ByVal aControlType As String) As IGUIDataControl
    If aNode Is Nothing OrElse Not aNode.IsControl(aControlType) Then Return Nothing
    Try
      Return CreateExternalControl(aNode.GetControl(aControlType))
    Catch ex As Exception
      If aMessageLabel IsNot Nothing Then aMessageLabel.ShowErrorMessage(ex.Message)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Creates the class registered under the control's ProgId and initializes it with the control.
  ''' </summary>
  Protected Function CreateExternalControl(ByVal aExternalControl As IGUIExternalControl) As IGUIDataControl
    Dim lDataControl As IGUIDataControl = DirectCast(CreateObject(aExternalControl.ProgId), IGUIDataControl)
    lDataControl.Initialize(aExternalControl)
    Return lDataControl
  End Function
#End Region

End Class
