' Stand-in for the outside assembly of the namespace MIDETRA.DTM.Model.PrivateFunctions: the
' notification contract through which data controls report to their owner, and the parameter
' binding handed along with it.
Imports MIDETRA.DTM.GUI.Interface

Namespace MIDETRA.DTM.Model.PrivateFunctions

  Public Enum TSeverity
    None
    Information
    Warning
    [Error]
    Debug
  End Enum

  Public Interface IParameterBinding
  End Interface

  ''' <summary>
  ''' Binds a control of an external view to a parameter of the data model.
  ''' </summary>
  Public Class CParameterBinding
    Implements IParameterBinding

    Private m_Parameter As IGUIParameter

    Public Sub New(ByVal aParameter As IGUIParameter)
      m_Parameter = aParameter
    End Sub

    Public ReadOnly Property Parameter() As IGUIParameter
      Get
        Return m_Parameter
      End Get
    End Property

  End Class

  Public Interface INotificationBinding
    Sub Exception(ByVal aException As System.Exception, ByVal aMethod As System.Reflection.MethodBase)
    Function Message(ByVal aMethod As System.Reflection.MethodBase, _
                     ByVal aMessage As String, _
                     Optional ByVal aTitle As String = Nothing, _
                     Optional ByVal aButtons As MessageBoxButtons = MessageBoxButtons.OK, _
                     Optional ByVal aIcon As MessageBoxIcon = MessageBoxIcon.Exclamation, _
                     Optional ByVal aDefButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, _
                     Optional ByVal aHelpFile As String = Nothing, _
                     Optional ByVal aHelpContext As String = Nothing) As DialogResult
    Sub Trace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, Optional ByVal aSeverity As TSeverity = TSeverity.Information)
    Function GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String()
    Sub EditParameterValue(ByVal aParameter As IParameterBinding, ByVal aValue As String)
    Function DoParameterAction(ByVal aParameter As IParameterBinding) As Boolean
    Function DoPreEdit(ByVal aParameter As IParameterBinding) As Boolean
  End Interface

End Namespace
