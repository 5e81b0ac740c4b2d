' Stand-in for the outside assembly of the namespace ICS.DTM.GUI.ParameterGrid: the parameter grid
' of a group and the host that binds the controls of an external view to parameters.
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.PrivateFunctions

Namespace ICS.DTM.GUI.ParameterGrid

  ''' <summary>
  ''' What the grid asks of its owner, beside the notification binding.
  ''' </summary>
  Public Interface IParamViewNotification
    Inherits INotificationBinding
    Overloads Sub EditParameterValue(ByVal aParameter As IGUIParameter, ByVal aValue As String)
    Overloads Function DoParameterAction(ByVal aParameter As IGUIParameter) As Boolean
    Overloads Function DoPreEdit(ByVal aParameter As IGUIParameter) As Boolean
    Overloads Sub Trace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.Information)
    Overloads Function CreateExternalControl(ByVal aIExternalControl As IGUIExternalControl) As IGUIDataControl
  End Interface

  ''' <summary>
  ''' One row a parameter: status icon, source icon, name, value and the value's icon. An action
  ''' parameter shows a button in place of its value.
  ''' </summary>
  Public Class CSimpleParametersView
    Inherits DataGridView
    Implements IGUIDataControl

    Private m_Notification As IParamViewNotification
    Private m_UserLevel As Integer
    Private m_StatusImages As Dictionary(Of ParameterState, Image)
    Private m_SourceImages As Dictionary(Of ParameterSource, Image)
    Private m_ValueImages As Dictionary(Of String, Icon)
    Private m_NodeItems As New ArrayList
    Private m_ShowInvisibleParameter As Boolean
    Private m_Locked As Boolean
    Private m_CommunicationSet As Boolean
    Private m_Language As Integer
    Private Shared m_BlankImage As New Bitmap(1, 1)

    Public Sub New(ByVal aNotification As IParamViewNotification, ByVal aNode As IGUINavigationNode, ByVal aUserLevel As Integer, _
                   ByVal aStatusImages As Dictionary(Of ParameterState, Image), ByVal aSourceImages As Dictionary(Of ParameterSource, Image), _
                   ByVal aValueImages As Dictionary(Of String, Icon), ByVal aConfigurationEntries As Hashtable)
      m_Notification = aNotification
      m_UserLevel = aUserLevel
      m_StatusImages = aStatusImages
      m_SourceImages = aSourceImages
      m_ValueImages = aValueImages
      AllowUserToAddRows = False
      AllowUserToDeleteRows = False
      RowHeadersVisible = False
      Columns.Add(NewImageColumn("Status"))
      Columns.Add(NewImageColumn("Source"))
      Columns.Add("Name", "Name")
      Columns("Name").ReadOnly = True
      Columns.Add("Value", "Value")
      Columns.Add(NewImageColumn("ValueIcon"))
    End Sub

    Private Shared Function NewImageColumn(ByVal aName As String) As DataGridViewImageColumn
      Dim lColumn As New DataGridViewImageColumn()
      lColumn.Name = aName
      lColumn.HeaderText = ""
      Return lColumn
    End Function

    ''' <summary>
    ''' A cell without an image shows blank.
    ''' </summary>
    Private Sub CSimpleParametersView_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles Me.CellFormatting
      If e.Value Is Nothing AndAlso TypeOf Columns(e.ColumnIndex) Is DataGridViewImageColumn Then
        e.Value = m_BlankImage
        e.FormattingApplied = True
      End If
    End Sub

    Public Property ShowInvisibleParameter() As Boolean
      Get
        Return m_ShowInvisibleParameter
      End Get
      Set(ByVal Value As Boolean)
        m_ShowInvisibleParameter = Value
      End Set
    End Property

    ''' <summary>
    ''' One row a parameter visible at the user level, or every parameter with
    ''' ShowInvisibleParameter.
    ''' </summary>
    Public Sub SetNodeItems(ByVal aNodeItems As ArrayList)
      m_NodeItems = aNodeItems
      Rows.Clear()
      For Each lParameter As IGUIParameter In m_NodeItems
        If lParameter.IsVisible(m_UserLevel) OrElse m_ShowInvisibleParameter Then
          Dim lRow As New DataGridViewRow()
          lRow.CreateCells(Me)
          lRow.Tag = lParameter
          If lParameter.IsAction Then
            lRow.Cells.RemoveAt(Columns("Value").Index)
            lRow.Cells.Insert(Columns("Value").Index, New DataGridViewButtonCell())
          End If
          Rows.Add(lRow)
          UpdateRow(lRow, False)
        End If
      Next
    End Sub

    Public Sub AdjustColumnsWidth()
      AutoResizeColumns()
    End Sub

    Private Sub UpdateRow(ByVal aRow As DataGridViewRow, ByVal aCyclicUpdate As Boolean)
      Dim lParameter As IGUIParameter = DirectCast(aRow.Tag, IGUIParameter)
      Dim lState As ParameterState = lParameter.State
      If aCyclicUpdate Then lState = ParameterState.CyclicRefresh
      Dim lImage As Image = Nothing
      m_StatusImages.TryGetValue(lState, lImage)
      aRow.Cells("Status").Value = lImage
      lImage = Nothing
      m_SourceImages.TryGetValue(lParameter.Source, lImage)
      aRow.Cells("Source").Value = lImage
      aRow.Cells("Name").Value = lParameter.Name
      aRow.Cells("Value").Value = lParameter.Value
      Dim lIcon As Icon = Nothing
      If lParameter.Value IsNot Nothing Then m_ValueImages.TryGetValue(lParameter.Value, lIcon)
      If lIcon Is Nothing Then aRow.Cells("ValueIcon").Value = Nothing Else aRow.Cells("ValueIcon").Value = lIcon.ToBitmap()
    End Sub

    Private Sub CSimpleParametersView_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles Me.CellBeginEdit
      ' No edit while locked, and none that the owner refuses.
      If m_Locked OrElse Not m_Notification.DoPreEdit(DirectCast(Rows(e.RowIndex).Tag, IGUIParameter)) Then
        e.Cancel = True
      End If
    End Sub

    Private Sub CSimpleParametersView_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellEndEdit
      Dim lParameter As IGUIParameter = DirectCast(Rows(e.RowIndex).Tag, IGUIParameter)
      Dim lText As String = CStr(Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
      If lText <> lParameter.Value Then m_Notification.EditParameterValue(lParameter, lText)
    End Sub

    Private Sub CSimpleParametersView_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellContentClick
      If m_Locked OrElse e.RowIndex < 0 OrElse Columns(e.ColumnIndex).Name <> "Value" Then Return
      Dim lParameter As IGUIParameter = DirectCast(Rows(e.RowIndex).Tag, IGUIParameter)
      If lParameter.IsAction Then m_Notification.DoParameterAction(lParameter)
    End Sub

#Region " IGUIDataControl "

    Public ReadOnly Property FormControl() As Control Implements IGUIDataControl.FormControl
      Get
        Return Me
      End Get
    End Property

    Public Property Locked() As Boolean Implements IGUIDataControl.Locked
      Get
        Return m_Locked
      End Get
      Set(ByVal Value As Boolean)
        m_Locked = Value
      End Set
    End Property

    Public Property CommunicationSet() As Boolean Implements IGUIDataControl.CommunicationSet
      Get
        Return m_CommunicationSet
      End Get
      Set(ByVal Value As Boolean)
        m_CommunicationSet = Value
      End Set
    End Property

    Public Property Language() As Integer Implements IGUIDataControl.Language
      Get
        Return m_Language
      End Get
      Set(ByVal Value As Integer)
        m_Language = Value
      End Set
    End Property

    ''' <summary>
    ''' A new user level shows the rows of the parameters visible at it.
    ''' </summary>
    Public Property UserLevel() As Integer Implements IGUIDataControl.UserLevel
      Get
        Return m_UserLevel
      End Get
      Set(ByVal Value As Integer)
        m_UserLevel = Value
        SetNodeItems(m_NodeItems)
      End Set
    End Property

    Public Sub Initialize(ByVal aExternalControl As IGUIExternalControl) Implements IGUIDataControl.Initialize
      SetNodeItems(aExternalControl.Node.GetNodeItems())
    End Sub

    ''' <summary>
    ''' Commits a value still being edited.
    ''' </summary>
    Public Function UpdateData(ByVal aAction As UpdateDataAction) As Boolean Implements IGUIDataControl.UpdateData
      Return EndEdit()
    End Function

    Public Function Close() As Boolean Implements IGUIDataControl.Close
      Return EndEdit()
    End Function

    Public Function UpdateNodeItems() As Boolean Implements IGUIDataControl.UpdateNodeItems
      For Each lRow As DataGridViewRow In Rows
        UpdateRow(lRow, False)
      Next
      Return True
    End Function

    Public Function UpdateNodeItemStates(ByVal aCyclicUpdate As Boolean) As Boolean Implements IGUIDataControl.UpdateNodeItemStates
      For Each lRow As DataGridViewRow In Rows
        UpdateRow(lRow, aCyclicUpdate)
      Next
      Return True
    End Function

    ''' <summary>
    ''' False while a shown parameter is invalid.
    ''' </summary>
    Public Function ValidateParameters() As Boolean Implements IGUIDataControl.ValidateParameters
      EndEdit()
      For Each lRow As DataGridViewRow In Rows
        If DirectCast(lRow.Tag, IGUIParameter).State = ParameterState.Invalid Then Return False
      Next
      Return True
    End Function

    Public Sub UpdateParameterActionDone() Implements IGUIDataControl.UpdateParameterActionDone
      UpdateNodeItems()
    End Sub

    Public Sub UpdateReadWriteNodeDone(ByVal aToken As String, ByVal abSuccess As Boolean) Implements IGUIDataControl.UpdateReadWriteNodeDone
      UpdateNodeItems()
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Binds the controls of an external view that are named after a parameter of the group: shows
  ''' the value and reports an edit through the notification binding.
  ''' </summary>
  Public Class CParameterControlHost

    Private m_Notification As INotificationBinding
    Private m_NodeItems As New ArrayList
    Private m_BoundControls As New Dictionary(Of Control, IGUIParameter)
    Private m_BoundIds As New ArrayList

    Public Sub New(ByVal aNotification As INotificationBinding, ByVal aNode As IGUINavigationNode, ByVal aUserLevel As Integer, _
                   ByVal aStatusImages As Dictionary(Of ParameterState, Image), ByVal aSourceImages As Dictionary(Of ParameterSource, Image), _
                   ByVal aValueImages As Dictionary(Of String, Icon), ByVal aConfigurationEntries As Hashtable)
      m_Notification = aNotification
    End Sub

    Public Sub SetNodeItems(ByVal aNodeItems As ArrayList)
      m_NodeItems = aNodeItems
    End Sub

    ''' <summary>
    ''' Binds every control below aControl, at any depth, whose Name is a parameter's name.
    ''' </summary>
    Public Sub BindControls(ByVal aControl As Control)
      If aControl Is Nothing Then Return
      For Each lChild As Control In aControl.Controls
        For Each lParameter As IGUIParameter In m_NodeItems
          If lParameter.Name = lChild.Name AndAlso Not m_BoundControls.ContainsKey(lChild) Then
            m_BoundControls.Add(lChild, lParameter)
            m_BoundIds.Add(lChild.Name)
            lChild.Text = lParameter.Value
            AddHandler lChild.Validated, AddressOf BoundControl_Validated
          End If
        Next
        BindControls(lChild)
      Next
    End Sub

    Public Function GetBoundParameterControlIds() As ArrayList
      Return m_BoundIds
    End Function

    ''' <summary>
    ''' A changed text is reported as an edit when the owner allows it, else the value comes back.
    ''' </summary>
    Private Sub BoundControl_Validated(ByVal sender As Object, ByVal e As EventArgs)
      Dim lControl As Control = DirectCast(sender, Control)
      Dim lParameter As IGUIParameter = m_BoundControls(lControl)
      If lControl.Text = lParameter.Value Then Return
      Dim lBinding As New CParameterBinding(lParameter)
      If m_Notification.DoPreEdit(lBinding) Then
        m_Notification.EditParameterValue(lBinding, lControl.Text)
      Else
        lControl.Text = lParameter.Value
      End If
    End Sub

  End Class

End Namespace
