''' <summary>
''' The format texts of the GUI's messages: {0} is the table, {1} the key.
''' </summary>
Public Class CGUIMessages

  ''' <summary>
  ''' The Else branch of Item also answers InvalidConfigurationParameters and any integer cast to
  ''' Keys outside these four values, so no key leaves Item without a format text.
  ''' </summary>
  Public Enum Keys
    DiscardedConfigurationParameterHasUnhandledName
    DiscardedConfigurationParameterHasInvalidValue
    UnknownConfigurationParameter
    InvalidConfigurationParameters
  End Enum

  ''' <summary>
  ''' Each text is a composite format for String.Format with two arguments, e.g.
  ''' String.Format(Me(Keys.UnknownConfigurationParameter), "Configuration", "BackColor").
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal aKey As Keys) As String
    Get
      Select Case aKey
        Case Keys.DiscardedConfigurationParameterHasUnhandledName
          Return "Table {0}: the configuration parameter {1} has an unhandled name and is discarded."
        Case Keys.DiscardedConfigurationParameterHasInvalidValue
          Return "Table {0}: the configuration parameter {1} has an invalid value and is discarded."
        Case Keys.UnknownConfigurationParameter
          Return "Table {0}: the configuration parameter {1} is unknown."
        Case Else
          Return "Table {0}: the configuration parameter {1} has an invalid value."
      End Select
    End Get
  End Property

End Class
