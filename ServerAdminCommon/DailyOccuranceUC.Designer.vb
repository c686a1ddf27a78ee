<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DailyOccuranceUC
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
        Me.lblRecursEvery = New System.Windows.Forms.Label()
        Me.lblDays = New System.Windows.Forms.Label()
        Me.numericUpDown = New HelperLibrary.ImmediateNumericUpDown()
        CType(Me.numericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblRecursEvery
        '
        Me.lblRecursEvery.AutoSize = True
        Me.lblRecursEvery.Location = New System.Drawing.Point(0, 7)
        Me.lblRecursEvery.Name = "lblRecursEvery"
        Me.lblRecursEvery.Size = New System.Drawing.Size(75, 13)
        Me.lblRecursEvery.TabIndex = 1
        Me.lblRecursEvery.Text = "Recurs every:"
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.Location = New System.Drawing.Point(191, 7)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.Size = New System.Drawing.Size(38, 13)
        Me.lblDays.TabIndex = 2
        Me.lblDays.Text = "day(s)"
        '
        'numericUpDown
        '
        Me.numericUpDown.Location = New System.Drawing.Point(115, 3)
        Me.numericUpDown.Name = "numericUpDown"
        Me.numericUpDown.Size = New System.Drawing.Size(50, 20)
        Me.numericUpDown.TabIndex = 3
        '
        'DailyOccuranceUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.numericUpDown)
        Me.Controls.Add(Me.lblDays)
        Me.Controls.Add(Me.lblRecursEvery)
        Me.Name = "DailyOccuranceUC"
        Me.Size = New System.Drawing.Size(329, 27)
        CType(Me.numericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRecursEvery As System.Windows.Forms.Label
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents numericUpDown As HelperLibrary.ImmediateNumericUpDown

End Class
