<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectServiceForm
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
        Me.lblService = New System.Windows.Forms.Label()
        Me.cobServices = New System.Windows.Forms.ComboBox()
        Me.serviceControllerServices = New System.ServiceProcess.ServiceController()
        Me.cmdConnect = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.CheckBoxConnectByDefault = New System.Windows.Forms.CheckBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.bwServiceInfo = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'lblService
        '
        Me.lblService.AutoSize = True
        Me.lblService.Location = New System.Drawing.Point(5, 15)
        Me.lblService.Name = "lblService"
        Me.lblService.Size = New System.Drawing.Size(42, 13)
        Me.lblService.TabIndex = 0
        Me.lblService.Text = "Service"
        '
        'cobServices
        '
        Me.cobServices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cobServices.FormattingEnabled = True
        Me.cobServices.Location = New System.Drawing.Point(56, 12)
        Me.cobServices.Name = "cobServices"
        Me.cobServices.Size = New System.Drawing.Size(245, 21)
        Me.cobServices.TabIndex = 1
        '
        'cmdConnect
        '
        Me.cmdConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdConnect.Image = Global.ServerAdminCommon.My.Resources.Resources.RightArrow16
        Me.cmdConnect.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdConnect.Location = New System.Drawing.Point(145, 78)
        Me.cmdConnect.Name = "cmdConnect"
        Me.cmdConnect.Size = New System.Drawing.Size(75, 28)
        Me.cmdConnect.TabIndex = 4
        Me.cmdConnect.Text = "Co&nnect"
        Me.cmdConnect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdConnect.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Image = Global.ServerAdminCommon.My.Resources.Resources.Close16
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(226, 78)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 28)
        Me.ButtonCancel.TabIndex = 5
        Me.ButtonCancel.Text = "  &Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'CheckBoxConnectByDefault
        '
        Me.CheckBoxConnectByDefault.AutoSize = True
        Me.CheckBoxConnectByDefault.Location = New System.Drawing.Point(59, 43)
        Me.CheckBoxConnectByDefault.Name = "CheckBoxConnectByDefault"
        Me.CheckBoxConnectByDefault.Size = New System.Drawing.Size(188, 17)
        Me.CheckBoxConnectByDefault.TabIndex = 2
        Me.CheckBoxConnectByDefault.Text = "Connect to this service by default"
        Me.CheckBoxConnectByDefault.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(8, 78)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 28)
        Me.btnHelp.TabIndex = 3
        Me.btnHelp.Text = "&Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'bwServiceInfo
        '
        Me.bwServiceInfo.WorkerSupportsCancellation = True
        '
        'SelectServiceForm
        '
        Me.AcceptButton = Me.cmdConnect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(313, 118)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.CheckBoxConnectByDefault)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.cmdConnect)
        Me.Controls.Add(Me.cobServices)
        Me.Controls.Add(Me.lblService)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "SelectServiceForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Service"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblService As System.Windows.Forms.Label
    Friend WithEvents cobServices As System.Windows.Forms.ComboBox
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    Private WithEvents serviceControllerServices As System.ServiceProcess.ServiceController
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Private WithEvents CheckBoxConnectByDefault As System.Windows.Forms.CheckBox
    Private WithEvents btnHelp As System.Windows.Forms.Button
    Protected WithEvents bwServiceInfo As System.ComponentModel.BackgroundWorker

End Class
