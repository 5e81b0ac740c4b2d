Namespace ApplicationArea
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CApplicationArea

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
      Me.DisposeMyObjects()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  Friend WithEvents pnlApplArea As CApplPanel

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Me.pnlApplArea = New MIDETRA.DTM.GUI.Controls.ApplicationArea.CApplPanel
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.SuspendLayout()
    '
    'pnlApplArea
    '
    Me.pnlApplArea.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.pnlApplArea.CommunicationSet = False
    Me.pnlApplArea.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlApplArea.Language = 0
    Me.pnlApplArea.Location = New System.Drawing.Point(0, 0)
    Me.pnlApplArea.MessageLabel.Location = New System.Drawing.Point(50, 38)
    Me.pnlApplArea.MessageLabel.Name = ""
    Me.pnlApplArea.MessageLabel.TabIndex = 0
    Me.pnlApplArea.MessageLabel.Visible = False
    Me.pnlApplArea.Name = "pnlApplArea"
    Me.pnlApplArea.Size = New System.Drawing.Size(328, 150)
    Me.pnlApplArea.TabIndex = 0
    Me.pnlApplArea.UserLevel = 0
    '
    'CApplicationArea
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.Controls.Add(Me.pnlApplArea)
    Me.Name = "CApplicationArea"
    Me.Size = New System.Drawing.Size(328, 150)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents m_PanelParameterGrid As CApplPanel
  Friend WithEvents m_PanelExternControl As CApplPanel
  Friend WithEvents m_Splitter As System.Windows.Forms.Splitter
  Friend WithEvents m_OnlineLabel As System.Windows.Forms.Label = Nothing

End Class
End Namespace
