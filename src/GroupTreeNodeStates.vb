''' <summary>
''' The states a group shows in the navigation tree. Each value is the index of its image in the
''' tree view's image list.
''' </summary>
Public Enum GroupTreeNodeStates
  nsNone
  nsInitial
  nsInitialSelected
  nsLeafInitial
  nsLeafInitialSelected
  nsLeafValidModified
  nsLeafValidModifiedSelected
  nsLeafInvalidModified
  nsLeafInvalidModifiedSelected
  nsCollapsedInitial
  nsCollapsedInitialSelected
  nsCollapsedValidModified
  nsCollapsedValidModifiedSelected
  nsCollapsedInvalidModified
  nsCollapsedInvalidModifiedSelected
  nsExpandedInitial
  nsExpandedInitialSelected
  nsExpandedValidModified
  nsExpandedValidModifiedSelected
  nsExpandedInvalidModified
  nsExpandedInvalidModifiedSelected
End Enum
