Imports System.ComponentModel

Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing
    Private lblProductName As System.Windows.Forms.Label
    Private lblCreatedBy As System.Windows.Forms.Label
    Private lblManufacturer As System.Windows.Forms.Label
    Private lblCopyright As System.Windows.Forms.Label
    Private lblVersionText As System.Windows.Forms.Label
    Private lblVersion As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.lblProductName = New System.Windows.Forms.Label
        Me.lblCreatedBy = New System.Windows.Forms.Label
        Me.lblManufacturer = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblVersionText = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCopySystemInfo = New System.Windows.Forms.Button
        Me.LabelInstance = New System.Windows.Forms.Label
        Me.TextBoxInstance = New System.Windows.Forms.TextBox
        Me.LabelComputerName = New System.Windows.Forms.Label
        Me.TextBoxMachineName = New System.Windows.Forms.TextBox
        Me.LabelWindowsKey = New System.Windows.Forms.Label
        Me.TextBoxWindowsKey = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblProductName
        '
        Me.lblProductName.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblProductName.ForeColor = System.Drawing.Color.Blue
        Me.lblProductName.Location = New System.Drawing.Point(0, 19)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(339, 27)
        Me.lblProductName.TabIndex = 1
        Me.lblProductName.Text = "EvtaRio Server"
        Me.lblProductName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCreatedBy
        '
        Me.lblCreatedBy.AutoSize = True
        Me.lblCreatedBy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCreatedBy.Location = New System.Drawing.Point(12, 69)
        Me.lblCreatedBy.Name = "lblCreatedBy"
        Me.lblCreatedBy.Size = New System.Drawing.Size(72, 13)
        Me.lblCreatedBy.TabIndex = 2
        Me.lblCreatedBy.Text = "Created By:"
        '
        'lblManufacturer
        '
        Me.lblManufacturer.AutoSize = True
        Me.lblManufacturer.Location = New System.Drawing.Point(108, 81)
        Me.lblManufacturer.Name = "lblManufacturer"
        Me.lblManufacturer.Size = New System.Drawing.Size(35, 13)
        Me.lblManufacturer.TabIndex = 3
        Me.lblManufacturer.Text = "label3"
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.Location = New System.Drawing.Point(108, 102)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(35, 13)
        Me.lblCopyright.TabIndex = 4
        Me.lblCopyright.Text = "label4"
        '
        'lblVersionText
        '
        Me.lblVersionText.AutoSize = True
        Me.lblVersionText.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersionText.Location = New System.Drawing.Point(12, 124)
        Me.lblVersionText.Name = "lblVersionText"
        Me.lblVersionText.Size = New System.Drawing.Size(52, 13)
        Me.lblVersionText.TabIndex = 5
        Me.lblVersionText.Text = "Version:"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(108, 137)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(35, 13)
        Me.lblVersion.TabIndex = 6
        Me.lblVersion.Text = "label6"
        '
        'btnOk
        '
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOk.Image = Global.ServerAdminCommon.My.Resources.Resources.OK16
        Me.btnOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOk.Location = New System.Drawing.Point(173, 282)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(103, 28)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCopySystemInfo
        '
        Me.btnCopySystemInfo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCopySystemInfo.Image = Global.ServerAdminCommon.My.Resources.Resources.DocCopy16
        Me.btnCopySystemInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopySystemInfo.Location = New System.Drawing.Point(46, 282)
        Me.btnCopySystemInfo.Name = "btnCopySystemInfo"
        Me.btnCopySystemInfo.Size = New System.Drawing.Size(121, 28)
        Me.btnCopySystemInfo.TabIndex = 13
        Me.btnCopySystemInfo.Text = "     &Copy System Info"
        Me.btnCopySystemInfo.UseVisualStyleBackColor = True
        '
        'LabelInstance
        '
        Me.LabelInstance.AutoSize = True
        Me.LabelInstance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelInstance.Location = New System.Drawing.Point(12, 158)
        Me.LabelInstance.Name = "LabelInstance"
        Me.LabelInstance.Size = New System.Drawing.Size(95, 13)
        Me.LabelInstance.TabIndex = 7
        Me.LabelInstance.Text = "Instance Name:"
        '
        'TextBoxInstance
        '
        Me.TextBoxInstance.BackColor = System.Drawing.Color.White
        Me.TextBoxInstance.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxInstance.Location = New System.Drawing.Point(111, 174)
        Me.TextBoxInstance.Name = "TextBoxInstance"
        Me.TextBoxInstance.ReadOnly = True
        Me.TextBoxInstance.Size = New System.Drawing.Size(217, 13)
        Me.TextBoxInstance.TabIndex = 8
        Me.TextBoxInstance.Text = "Text"
        '
        'LabelComputerName
        '
        Me.LabelComputerName.AutoSize = True
        Me.LabelComputerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelComputerName.Location = New System.Drawing.Point(12, 194)
        Me.LabelComputerName.Name = "LabelComputerName"
        Me.LabelComputerName.Size = New System.Drawing.Size(101, 13)
        Me.LabelComputerName.TabIndex = 9
        Me.LabelComputerName.Text = "Computer Name:"
        '
        'TextBoxMachineName
        '
        Me.TextBoxMachineName.BackColor = System.Drawing.Color.White
        Me.TextBoxMachineName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMachineName.Location = New System.Drawing.Point(111, 210)
        Me.TextBoxMachineName.Name = "TextBoxMachineName"
        Me.TextBoxMachineName.ReadOnly = True
        Me.TextBoxMachineName.Size = New System.Drawing.Size(217, 13)
        Me.TextBoxMachineName.TabIndex = 10
        Me.TextBoxMachineName.Text = "Text"
        '
        'LabelWindowsKey
        '
        Me.LabelWindowsKey.AutoSize = True
        Me.LabelWindowsKey.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelWindowsKey.Location = New System.Drawing.Point(12, 231)
        Me.LabelWindowsKey.Name = "LabelWindowsKey"
        Me.LabelWindowsKey.Size = New System.Drawing.Size(31, 13)
        Me.LabelWindowsKey.TabIndex = 11
        Me.LabelWindowsKey.Text = "Key:"
        '
        'TextBoxWindowsKey
        '
        Me.TextBoxWindowsKey.BackColor = System.Drawing.Color.White
        Me.TextBoxWindowsKey.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxWindowsKey.Location = New System.Drawing.Point(111, 248)
        Me.TextBoxWindowsKey.Name = "TextBoxWindowsKey"
        Me.TextBoxWindowsKey.ReadOnly = True
        Me.TextBoxWindowsKey.Size = New System.Drawing.Size(217, 13)
        Me.TextBoxWindowsKey.TabIndex = 12
        Me.TextBoxWindowsKey.Text = "Text"
        '
        'AboutForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnOk
        Me.ClientSize = New System.Drawing.Size(340, 329)
        Me.Controls.Add(Me.TextBoxWindowsKey)
        Me.Controls.Add(Me.LabelWindowsKey)
        Me.Controls.Add(Me.TextBoxMachineName)
        Me.Controls.Add(Me.LabelComputerName)
        Me.Controls.Add(Me.TextBoxInstance)
        Me.Controls.Add(Me.LabelInstance)
        Me.Controls.Add(Me.btnCopySystemInfo)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblVersionText)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblManufacturer)
        Me.Controls.Add(Me.lblCreatedBy)
        Me.Controls.Add(Me.lblProductName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About EvtaRio Server"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnOk As System.Windows.Forms.Button
    Private WithEvents btnCopySystemInfo As System.Windows.Forms.Button
    Private WithEvents LabelInstance As System.Windows.Forms.Label
    Friend WithEvents TextBoxInstance As System.Windows.Forms.TextBox
    Private WithEvents LabelComputerName As System.Windows.Forms.Label
    Friend WithEvents TextBoxMachineName As System.Windows.Forms.TextBox
    Private WithEvents LabelWindowsKey As System.Windows.Forms.Label
    Friend WithEvents TextBoxWindowsKey As System.Windows.Forms.TextBox
End Class
