Imports MIDETRA.DTM.GUI.Interface

''' <summary>
''' The default images of the GUI: tree node images by state, parameter status and source images.
''' No image files ship, so each default is a blank 16 x 16 placeholder made here.
''' </summary>
Public Class CComponents
  Implements IDisposable

#Region " Member Variables "
  Private m_StatusImageList As New Dictionary(Of ParameterState, Image)
  Private m_SourceImageList As New Dictionary(Of ParameterSource, Image)
#End Region

#Region " Constructor "
  Public Sub New()
    For Each lState As ParameterState In New ParameterState() {ParameterState.Insecure, ParameterState.Invalid, ParameterState.Modified, ParameterState.Unmodified, ParameterState.CyclicRefresh}
      m_StatusImageList.Add(lState, NewPlaceholder())
    Next
    For Each lSource As ParameterSource In [Enum].GetValues(GetType(ParameterSource))
      m_SourceImageList.Add(lSource, NewPlaceholder())
    Next
  End Sub
#End Region

#Region " Methods "
  Private Shared Function NewPlaceholder() As Image
    Return New Bitmap(16, 16)
  End Function

  ''' <summary>
  ''' A new image, owned by the caller.
  ''' </summary>
  Public Function GetTreeNodeImage(ByVal aState As GroupTreeNodeStates) As Image
    Return NewPlaceholder()
  End Function

  Public Function GetStatusImageList() As Dictionary(Of ParameterState, Image)
    Return m_StatusImageList
  End Function

  Public Function GetSourceImageList() As Dictionary(Of ParameterSource, Image)
    Return m_SourceImageList
  End Function

  ''' <summary>
  ''' False for Nothing or a state the list does not hold.
  ''' </summary>
  Public Function ReplaceStatusImage(ByVal aState As ParameterState, ByVal aImage As Image) As Boolean
    If aImage Is Nothing OrElse Not m_StatusImageList.ContainsKey(aState) Then Return False
    m_StatusImageList(aState) = aImage
    Return True
  End Function

  Public Function ReplaceSourceImage(ByVal aSource As ParameterSource, ByVal aImage As Image) As Boolean
    If aImage Is Nothing OrElse Not m_SourceImageList.ContainsKey(aSource) Then Return False
    m_SourceImageList(aSource) = aImage
    Return True
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    For Each lImage As Image In m_StatusImageList.Values
      lImage.Dispose()
    Next
    For Each lImage As Image In m_SourceImageList.Values
      lImage.Dispose()
    Next
    m_StatusImageList.Clear()
    m_SourceImageList.Clear()
  End Sub
#End Region

End Class
