<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScheduleActionsUC
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ButtonActions = New System.Windows.Forms.Button
        Me.ContextMenuStripActions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemAdd = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStripActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonActions
        '
        Me.ButtonActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonActions.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockSchedule16
        Me.ButtonActions.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonActions.Location = New System.Drawing.Point(0, 0)
        Me.ButtonActions.Name = "ButtonActions"
        Me.ButtonActions.Size = New System.Drawing.Size(122, 28)
        Me.ButtonActions.TabIndex = 0
        Me.ButtonActions.Text = "    Sc&hedule Actions"
        Me.ButtonActions.UseVisualStyleBackColor = True
        '
        'ContextMenuStripActions
        '
        Me.ContextMenuStripActions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemEdit, Me.ToolStripMenuItemAdd})
        Me.ContextMenuStripActions.Name = "ContextMenuStripActions"
        Me.ContextMenuStripActions.Size = New System.Drawing.Size(183, 48)
        '
        'ToolStripMenuItemEdit
        '
        Me.ToolStripMenuItemEdit.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockSchedule16
        Me.ToolStripMenuItemEdit.Name = "ToolStripMenuItemEdit"
        Me.ToolStripMenuItemEdit.Size = New System.Drawing.Size(182, 22)
        Me.ToolStripMenuItemEdit.Text = "Edit Selected Schedule"
        '
        'ToolStripMenuItemAdd
        '
        Me.ToolStripMenuItemAdd.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockAdd16
        Me.ToolStripMenuItemAdd.Name = "ToolStripMenuItemAdd"
        Me.ToolStripMenuItemAdd.Size = New System.Drawing.Size(182, 22)
        Me.ToolStripMenuItemAdd.Text = "Add New Schedule"
        '
        'ScheduleActionsUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonActions)
        Me.Name = "ScheduleActionsUC"
        Me.Size = New System.Drawing.Size(122, 28)
        Me.ContextMenuStripActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ButtonActions As System.Windows.Forms.Button
    Private WithEvents ContextMenuStripActions As System.Windows.Forms.ContextMenuStrip
    Private WithEvents ToolStripMenuItemEdit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemAdd As System.Windows.Forms.ToolStripMenuItem

End Class
