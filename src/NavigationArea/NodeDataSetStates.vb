Namespace NavigationArea

  ''' <summary>
  ''' The data state of a group as the tree shows it.
  ''' </summary>
  Public Enum NodeDataSetStates
    Initial
    ValidModified
    InvalidModified
  End Enum

End Namespace
