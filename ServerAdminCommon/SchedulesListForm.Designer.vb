<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SchedulesListForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ListViewSchedules = New HelperLibrary.ListViewEx()
        Me.chSchedule = New System.Windows.Forms.ColumnHeader()
        Me.chIsBuiltIn = New System.Windows.Forms.ColumnHeader()
        Me.chScheduleType = New System.Windows.Forms.ColumnHeader()
        Me.chDescription = New System.Windows.Forms.ColumnHeader()
        Me.cmsSchedules = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.cmsSchedules.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAdd.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockAdd16
        Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.Location = New System.Drawing.Point(280, 351)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 28)
        Me.btnAdd.TabIndex = 2
        Me.btnAdd.Text = "&Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockSchedule16
        Me.btnEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEdit.Location = New System.Drawing.Point(362, 351)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(75, 28)
        Me.btnEdit.TabIndex = 3
        Me.btnEdit.Text = "&Edit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockDelete16
        Me.btnDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelete.Location = New System.Drawing.Point(443, 351)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 28)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "   &Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Image = Global.ServerAdminCommon.My.Resources.Resources.Close16
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(524, 351)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 28)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "  &Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ListViewSchedules
        '
        Me.ListViewSchedules.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewSchedules.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chSchedule, Me.chIsBuiltIn, Me.chScheduleType, Me.chDescription})
        Me.ListViewSchedules.ContextMenuStrip = Me.cmsSchedules
        Me.ListViewSchedules.FullRowSelect = True
        Me.ListViewSchedules.HideSelection = False
        Me.ListViewSchedules.Location = New System.Drawing.Point(6, 3)
        Me.ListViewSchedules.Name = "ListViewSchedules"
        Me.ListViewSchedules.OwnerDraw = True
        Me.ListViewSchedules.ShowItemToolTips = True
        Me.ListViewSchedules.Size = New System.Drawing.Size(593, 342)
        Me.ListViewSchedules.SortColumn = 0
        Me.ListViewSchedules.TabIndex = 0
        Me.ListViewSchedules.UseCompatibleStateImageBehavior = False
        Me.ListViewSchedules.UseStylishHeader = True
        Me.ListViewSchedules.View = System.Windows.Forms.View.Details
        '
        'chSchedule
        '
        Me.chSchedule.Text = "Schedule"
        Me.chSchedule.Width = 188
        '
        'chIsBuiltIn
        '
        Me.chIsBuiltIn.Text = "System Schedule"
        Me.chIsBuiltIn.Width = 115
        '
        'chScheduleType
        '
        Me.chScheduleType.Text = "Schedule Type"
        Me.chScheduleType.Width = 100
        '
        'chDescription
        '
        Me.chDescription.Text = "Description"
        Me.chDescription.Width = 239
        '
        'cmsSchedules
        '
        Me.cmsSchedules.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem, Me.EditToolStripMenuItem, Me.DeleteToolStripMenuItem})
        Me.cmsSchedules.Name = "cmsSchedules"
        Me.cmsSchedules.Size = New System.Drawing.Size(106, 70)
        '
        'AddToolStripMenuItem
        '
        Me.AddToolStripMenuItem.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockAdd16
        Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
        Me.AddToolStripMenuItem.Size = New System.Drawing.Size(105, 22)
        Me.AddToolStripMenuItem.Text = "&Add"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockSchedule16
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(105, 22)
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockDelete16
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(105, 22)
        Me.DeleteToolStripMenuItem.Text = "&Delete"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(6, 351)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 28)
        Me.btnHelp.TabIndex = 1
        Me.btnHelp.Text = "  &Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'SchedulesListForm
        '
        Me.AcceptButton = Me.btnAdd
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(605, 382)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.ListViewSchedules)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnEdit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "SchedulesListForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Schedules"
        Me.cmsSchedules.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents ListViewSchedules As HelperLibrary.ListViewEx
    Friend WithEvents chSchedule As System.Windows.Forms.ColumnHeader
    Friend WithEvents chScheduleType As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents chDescription As System.Windows.Forms.ColumnHeader
    Private WithEvents btnHelp As System.Windows.Forms.Button

    Friend WithEvents cmsSchedules As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chIsBuiltIn As System.Windows.Forms.ColumnHeader
End Class
