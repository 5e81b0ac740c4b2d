' Extends the Windows Forms menu item with designer-style construction and disposal, plus Win32
' menu declarations: a sequential MENUITEMINFO layout and flag constants for describing a native
' menu item. Each constructor runs InitializeComponent, which creates the components container
' that Dispose later releases.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

Public Class CMenuItem
    Inherits System.Windows.Forms.MenuItem

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal Container As IContainer)
        ' MyClass.New runs this class's parameterless constructor, so InitializeComponent
        ' completes before the item joins the supplied container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Public Sub New(ByVal text As String, ByVal onClick As EventHandler)
        MyBase.New(text, onClick)
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Managed components are released only on explicit disposal, not finalization; the base class
    ''' is disposed in every case.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'CMenuItem
        '
        components = New System.ComponentModel.Container()
    End Sub

#End Region
    ''' <summary>
    ''' Sequential layout keeps the fields in the native structure's order; Win32 expects cbSize to
    ''' hold the marshalled size before use.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
  Public Structure MENUITEMINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public fType As Integer
        Public fState As Integer
        Public wID As Integer
        Public hSubMenu As IntPtr
        Public hbmpChecked As IntPtr
        Public hbmpUnchecked As IntPtr
        Public dwItemData As IntPtr
        <MarshalAs(UnmanagedType.LPWStr)> Public dwTypeData As String
        Public cch As Integer
        Public hbmpItem As IntPtr
    End Structure

    '---constants used in Win32 functions---
    Private Const MIIM_STATE As Integer = &H1
    ''' <summary>
    ''' These MIIM values are bit flags combined into fMask to say which fields are valid.
    ''' </summary>
    Private Const MIIM_ID As Integer = &H2
    Private Const MIIM_TYPE As Integer = &H10
    Private Const MIIM_SUBMENU As Integer = &H4
    Private Const MIIM_CHECKMARKS As Integer = &H8
    Private Const MIIM_BITMAP As Integer = &H80
    Private Const MIIM_DATA As Integer = &H20
    Public Const MIIM_FTYPE As Integer = &H100

    Public Const MIIM_STRING As Integer = &H40

    ''' <summary>
    ''' With this flag, a menu item is located by its index rather than its command identifier.
    ''' </summary>
    Public Const MF_BYPOSITION As Integer = &H400

    Public Const HBMMENU_SYSTEM As Integer = 1

    Private Const MFT_BITMAP As Integer = 4

    '----variables----
    Private m_Bitmap As Bitmap

End Class
