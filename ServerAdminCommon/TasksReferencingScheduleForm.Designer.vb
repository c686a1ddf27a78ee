<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TasksReferencingScheduleForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbSchedule = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.ListViewTasks = New HelperLibrary.ListViewEx()
        Me.chScheduleActionName = New System.Windows.Forms.ColumnHeader()
        Me.chEnabled = New System.Windows.Forms.ColumnHeader()
        Me.chIsBuiltIn = New System.Windows.Forms.ColumnHeader()
        Me.chType = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Schedule:"
        '
        'tbSchedule
        '
        Me.tbSchedule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSchedule.Location = New System.Drawing.Point(72, 13)
        Me.tbSchedule.Name = "tbSchedule"
        Me.tbSchedule.ReadOnly = True
        Me.tbSchedule.Size = New System.Drawing.Size(469, 20)
        Me.tbSchedule.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Image = My.Resources.Resources.Close16
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(466, 366)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 28)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(12, 366)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 28)
        Me.btnHelp.TabIndex = 3
        Me.btnHelp.Text = "  &Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'ListViewTasks
        '
        Me.ListViewTasks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewTasks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chScheduleActionName, Me.chEnabled, Me.chIsBuiltIn, Me.chType})
        Me.ListViewTasks.FullRowSelect = True
        Me.ListViewTasks.HideSelection = False
        Me.ListViewTasks.Location = New System.Drawing.Point(12, 39)
        Me.ListViewTasks.Name = "ListViewTasks"
        Me.ListViewTasks.OwnerDraw = True
        Me.ListViewTasks.ShowItemToolTips = True
        Me.ListViewTasks.Size = New System.Drawing.Size(529, 321)
        Me.ListViewTasks.SortColumn = 0
        Me.ListViewTasks.TabIndex = 2
        Me.ListViewTasks.UseCompatibleStateImageBehavior = False
        Me.ListViewTasks.UseStylishHeader = True
        Me.ListViewTasks.View = System.Windows.Forms.View.Details
        '
        'chScheduleActionName
        '
        Me.chScheduleActionName.Text = "Name"
        Me.chScheduleActionName.Width = 183
        '
        'chEnabled
        '
        Me.chEnabled.Text = "Enabled"
        Me.chEnabled.Width = 73
        '
        'chIsBuiltIn
        '
        Me.chIsBuiltIn.Text = "System Task"
        Me.chIsBuiltIn.Width = 110
        '
        'chType
        '
        Me.chType.Text = "Type"
        Me.chType.Width = 149
        '
        'TasksReferencingScheduleForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(553, 406)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.ListViewTasks)
        Me.Controls.Add(Me.tbSchedule)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "TasksReferencingScheduleForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Tasks Referencing a Schedule"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbSchedule As System.Windows.Forms.TextBox
    Friend WithEvents ListViewTasks As HelperLibrary.ListViewEx
    Friend WithEvents chScheduleActionName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chEnabled As System.Windows.Forms.ColumnHeader
    Friend WithEvents chIsBuiltIn As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Private WithEvents btnHelp As System.Windows.Forms.Button
End Class
