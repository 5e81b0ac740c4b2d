Namespace NavigationArea
Partial Class CNavigationArea
    Inherits CCommonGUIColleague

    ' Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Dispose of the visual component list.
            If Not components Is Nothing Then
                components.Dispose()
            End If

            ' Dispose of other GUI component like objects. 
            ' Set fields to nothing to do not cause memory leak.
            ' Dispose script includes handling of (Im)mutable fields!
            If (m_SelTreeNode IsNot Nothing) Then m_SelTreeNode = Nothing
            If (m_NavigationRootNode IsNot Nothing) Then m_NavigationRootNode = Nothing
            If (m_GUIMirror IsNot Nothing) Then m_GUIMirror = Nothing
            If (m_GUIDataServer IsNot Nothing) Then m_GUIDataServer = Nothing

            ' Dispose of member collections
            If m_InvisibleNodes IsNot Nothing Then
                If m_InvisibleNodes.Count() > 0 Then
                    m_InvisibleNodes.Clear()
                End If
                m_InvisibleNodes = Nothing
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TreeView1 As MIDETRA.DTM.GUI.Controls.NavigationArea.CTreeView

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TreeView1 = New MIDETRA.DTM.GUI.Controls.NavigationArea.CTreeView
        Me.SuspendLayout()
        '
        'TreeView1
        '
        Me.TreeView1.ContextMenuAvailable = False
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.HideSelection = False
        Me.TreeView1.Location = New System.Drawing.Point(0, 0)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedNode = Nothing
        Me.TreeView1.Size = New System.Drawing.Size(352, 184)
        Me.TreeView1.TabIndex = 0
        '
        'CNavigationArea
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TreeView1)
        Me.Name = "CNavigationArea"
        Me.Size = New System.Drawing.Size(352, 184)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
