Imports System.Runtime.InteropServices

''' <summary>
''' Helpers shared by the GUI areas: drawing suspension and the values of configuration tables.
''' </summary>
Public Class CGUIHelpers

#Region " API Declarations "
  <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
  Private Shared Function SetWindowTheme(ByVal hWnd As IntPtr, ByVal pszSubAppName As String, ByVal pszSubIdList As String) As Integer
  End Function
#End Region

#Region " Drawing "
  ''' <summary>
  ''' Layout and the drawing it causes wait until ResumeDrawing; the calls nest.
  ''' </summary>
  Public Shared Sub SuspendDrawing(ByVal aControl As Control)
    aControl.SuspendLayout()
  End Sub

  Public Shared Sub ResumeDrawing(ByVal aControl As Control)
    aControl.ResumeLayout(True)
    aControl.Invalidate(True)
  End Sub

  ''' <summary>
  ''' Removes the visual theme of the window. False where the platform has no visual themes.
  ''' </summary>
  Public Shared Function SetNoWindowTheme(ByVal aHandle As IntPtr) As Boolean
    If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return False
    Try
      Return SetWindowTheme(aHandle, "", "") = 0
    Catch ex As DllNotFoundException
      Return False
    End Try
  End Function
#End Region

#Region " Configuration values "
  ''' <summary>
  ''' A known colour name, "#RRGGBB" or "R, G, B"; Color.Empty for anything else.
  ''' </summary>
  Public Shared Function ColorFromConfiguration(ByVal aValue As String) As Color
    If String.IsNullOrEmpty(aValue) Then Return Color.Empty
    Dim lValue As String = aValue.Trim()
    Dim lNumber As Integer
    If lValue.StartsWith("#") AndAlso lValue.Length = 7 AndAlso _
       Integer.TryParse(lValue.Substring(1), Globalization.NumberStyles.HexNumber, Nothing, lNumber) Then
      Return Color.FromArgb(255, Color.FromArgb(lNumber))
    End If
    Dim lParts() As String = lValue.Split(","c)
    If lParts.Length = 3 Then
      Dim lRed, lGreen, lBlue As Byte
      If Byte.TryParse(lParts(0).Trim(), lRed) AndAlso Byte.TryParse(lParts(1).Trim(), lGreen) AndAlso Byte.TryParse(lParts(2).Trim(), lBlue) Then
        Return Color.FromArgb(lRed, lGreen, lBlue)
      End If
      Return Color.Empty
    End If
    Dim lColor As Color = Color.FromName(lValue)
    If lColor.IsKnownColor Then Return lColor
    Return Color.Empty
  End Function

  ''' <summary>
  ''' "Family, Size[, Style]" such as "Arial, 9, Bold"; Nothing when the text does not fit.
  ''' </summary>
  Public Shared Function FontFromConfiguration(ByVal aValue As String) As Font
    If String.IsNullOrEmpty(aValue) Then Return Nothing
    Dim lParts() As String = aValue.Split(","c)
    Dim lSize As Single
    If lParts.Length < 2 OrElse lParts.Length > 3 OrElse lParts(0).Trim() = "" OrElse _
       Not Single.TryParse(lParts(1).Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, lSize) OrElse lSize <= 0 Then
      Return Nothing
    End If
    Dim lStyle As FontStyle = FontStyle.Regular
    If lParts.Length = 3 Then
      Try
        lStyle = DirectCast([Enum].Parse(GetType(FontStyle), lParts(2).Trim(), True), FontStyle)
      Catch ex As ArgumentException
        Return Nothing
      End Try
    End If
    Return New Font(lParts(0).Trim(), lSize, lStyle)
  End Function

  ''' <summary>
  ''' The image of the file the value names, relative to aApplPath unless rooted; Nothing for an
  ''' empty value or a missing or unreadable file.
  ''' </summary>
  Public Shared Function GetConfiguredImage(ByVal aValue As String, ByVal aApplPath As String) As Image
    If String.IsNullOrEmpty(aValue) Then Return Nothing
    Dim lPath As String = aValue.Trim()
    If Not IO.Path.IsPathRooted(lPath) AndAlso aApplPath IsNot Nothing Then lPath = IO.Path.Combine(aApplPath, lPath)
    If Not IO.File.Exists(lPath) Then Return Nothing
    Try
      Using lImage As Image = Image.FromFile(lPath)
        Return New Bitmap(lImage)
      End Using
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
#End Region

End Class
