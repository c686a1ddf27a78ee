<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MonthlyOccuranceUC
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
        Me.lblOfEvery = New System.Windows.Forms.Label()
        Me.lblMonthes = New System.Windows.Forms.Label()
        Me.rbDay = New System.Windows.Forms.RadioButton()
        Me.rbThe = New System.Windows.Forms.RadioButton()
        Me.cbOrder = New System.Windows.Forms.ComboBox()
        Me.cbWeekdays = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numericUpDownDayOfMonth = New HelperLibrary.ImmediateNumericUpDown()
        Me.numericUpDownMonthes1 = New HelperLibrary.ImmediateNumericUpDown()
        Me.numericUpDownMonthes2 = New HelperLibrary.ImmediateNumericUpDown()
        CType(Me.numericUpDownDayOfMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericUpDownMonthes1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericUpDownMonthes2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblOfEvery
        '
        Me.lblOfEvery.AutoSize = True
        Me.lblOfEvery.Location = New System.Drawing.Point(194, 8)
        Me.lblOfEvery.Name = "lblOfEvery"
        Me.lblOfEvery.Size = New System.Drawing.Size(48, 13)
        Me.lblOfEvery.TabIndex = 2
        Me.lblOfEvery.Text = "of every"
        '
        'lblMonthes
        '
        Me.lblMonthes.AutoSize = True
        Me.lblMonthes.Location = New System.Drawing.Point(333, 8)
        Me.lblMonthes.Name = "lblMonthes"
        Me.lblMonthes.Size = New System.Drawing.Size(50, 13)
        Me.lblMonthes.TabIndex = 4
        Me.lblMonthes.Text = "Month(s)"
        '
        'rbDay
        '
        Me.rbDay.AutoSize = True
        Me.rbDay.Location = New System.Drawing.Point(0, 6)
        Me.rbDay.Name = "rbDay"
        Me.rbDay.Size = New System.Drawing.Size(44, 17)
        Me.rbDay.TabIndex = 0
        Me.rbDay.Text = "Day"
        Me.rbDay.UseVisualStyleBackColor = True
        '
        'rbThe
        '
        Me.rbThe.AutoSize = True
        Me.rbThe.Location = New System.Drawing.Point(0, 38)
        Me.rbThe.Name = "rbThe"
        Me.rbThe.Size = New System.Drawing.Size(43, 17)
        Me.rbThe.TabIndex = 5
        Me.rbThe.Text = "The"
        Me.rbThe.UseVisualStyleBackColor = True
        '
        'cbOrder
        '
        Me.cbOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbOrder.FormattingEnabled = True
        Me.cbOrder.Location = New System.Drawing.Point(118, 36)
        Me.cbOrder.Name = "cbOrder"
        Me.cbOrder.Size = New System.Drawing.Size(93, 21)
        Me.cbOrder.TabIndex = 6
        '
        'cbWeekdays
        '
        Me.cbWeekdays.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWeekdays.FormattingEnabled = True
        Me.cbWeekdays.Location = New System.Drawing.Point(226, 36)
        Me.cbWeekdays.Name = "cbWeekdays"
        Me.cbWeekdays.Size = New System.Drawing.Size(121, 21)
        Me.cbWeekdays.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(492, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Month(s)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(353, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "of every"
        '
        'numericUpDownDayOfMonth
        '
        Me.numericUpDownDayOfMonth.Location = New System.Drawing.Point(118, 4)
        Me.numericUpDownDayOfMonth.Name = "numericUpDownDayOfMonth"
        Me.numericUpDownDayOfMonth.Size = New System.Drawing.Size(48, 20)
        Me.numericUpDownDayOfMonth.TabIndex = 1
        '
        'numericUpDownMonthes1
        '
        Me.numericUpDownMonthes1.Location = New System.Drawing.Point(257, 4)
        Me.numericUpDownMonthes1.Name = "numericUpDownMonthes1"
        Me.numericUpDownMonthes1.Size = New System.Drawing.Size(70, 20)
        Me.numericUpDownMonthes1.TabIndex = 3
        '
        'numericUpDownMonthes2
        '
        Me.numericUpDownMonthes2.Location = New System.Drawing.Point(412, 36)
        Me.numericUpDownMonthes2.Name = "numericUpDownMonthes2"
        Me.numericUpDownMonthes2.Size = New System.Drawing.Size(70, 20)
        Me.numericUpDownMonthes2.TabIndex = 9
        '
        'MonthlyOccuranceUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.numericUpDownMonthes2)
        Me.Controls.Add(Me.numericUpDownMonthes1)
        Me.Controls.Add(Me.numericUpDownDayOfMonth)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbWeekdays)
        Me.Controls.Add(Me.cbOrder)
        Me.Controls.Add(Me.rbThe)
        Me.Controls.Add(Me.rbDay)
        Me.Controls.Add(Me.lblMonthes)
        Me.Controls.Add(Me.lblOfEvery)
        Me.Name = "MonthlyOccuranceUC"
        Me.Size = New System.Drawing.Size(615, 65)
        CType(Me.numericUpDownDayOfMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericUpDownMonthes1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericUpDownMonthes2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblOfEvery As System.Windows.Forms.Label
    Friend WithEvents lblMonthes As System.Windows.Forms.Label
    Friend WithEvents rbDay As System.Windows.Forms.RadioButton
    Friend WithEvents rbThe As System.Windows.Forms.RadioButton
    Friend WithEvents cbOrder As System.Windows.Forms.ComboBox
    Friend WithEvents cbWeekdays As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numericUpDownDayOfMonth As HelperLibrary.ImmediateNumericUpDown
    Friend WithEvents numericUpDownMonthes1 As HelperLibrary.ImmediateNumericUpDown
    Friend WithEvents numericUpDownMonthes2 As HelperLibrary.ImmediateNumericUpDown

End Class
