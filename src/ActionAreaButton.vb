''' <summary>
''' The buttons of the action area.
''' </summary>
Public Enum ActionAreaButton
  Refresh
End Enum
