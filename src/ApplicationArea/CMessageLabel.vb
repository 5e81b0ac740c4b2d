Namespace ApplicationArea

  ''' <summary>
  ''' Shows an error text in front of a panel's content.
  ''' </summary>
  Public Class CMessageLabel
    Inherits Label

    Public Sub ShowErrorMessage(ByVal aText As String)
      Text = aText
      AutoSize = True
      Visible = True
      BringToFront()
    End Sub

    Public Sub DeleteErrorMessage()
      Text = ""
      Visible = False
    End Sub

  End Class

End Namespace
