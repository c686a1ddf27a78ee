<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LargeMessageForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LargeMessageForm))
        Me.LabelHeader = New System.Windows.Forms.Label()
        Me.TextBoxMessage = New System.Windows.Forms.TextBox()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelHeader
        '
        Me.LabelHeader.BackColor = System.Drawing.SystemColors.Control
        Me.LabelHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelHeader.Location = New System.Drawing.Point(2, 7)
        Me.LabelHeader.Name = "LabelHeader"
        Me.LabelHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelHeader.Size = New System.Drawing.Size(656, 40)
        Me.LabelHeader.TabIndex = 2
        Me.LabelHeader.Text = "[labelHeader]"
        Me.LabelHeader.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TextBoxMessage
        '
        Me.TextBoxMessage.Location = New System.Drawing.Point(2, 50)
        Me.TextBoxMessage.Multiline = True
        Me.TextBoxMessage.Name = "TextBoxMessage"
        Me.TextBoxMessage.ReadOnly = True
        Me.TextBoxMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMessage.Size = New System.Drawing.Size(656, 125)
        Me.TextBoxMessage.TabIndex = 3
        '
        'ButtonClose
        '
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonClose.Image = Global.ServerAdminCommon.My.Resources.Resources.CloseBlue16
        Me.ButtonClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonClose.Location = New System.Drawing.Point(293, 182)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(75, 28)
        Me.ButtonClose.TabIndex = 4
        Me.ButtonClose.Text = "  &Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'LargeMessageForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(660, 215)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.TextBoxMessage)
        Me.Controls.Add(Me.LabelHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LargeMessageForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents LabelHeader As System.Windows.Forms.Label
    Private WithEvents TextBoxMessage As System.Windows.Forms.TextBox
    Private WithEvents ButtonClose As System.Windows.Forms.Button
End Class
