Imports System.Reflection

''' <summary>
''' The logo window shown while the admin program starts: it stays up at least MinWaitTime and
''' closes itself once the program's first other window is visible, or after MaxWaitTime.
''' </summary>
Public Class FormSplash
    Inherits Form

    Public ReadOnly ImgLogo As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.CenterImage}
    ''' <summary>
    ''' A Windows Forms timer ticks on the window's thread, so the tick handler can read
    ''' Application.OpenForms and close the form directly.
    ''' </summary>
    Private WithEvents closeTimer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' Set in OnShown, so every tick measures from the moment the splash actually appeared.
    ''' </summary>
    Private shownAt As Date

    Public Property MaxWaitTime As TimeSpan = TimeSpan.FromSeconds(30)
    Public Property MinWaitTime As TimeSpan = TimeSpan.FromSeconds(1)

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        Size = New Size(400, 240)
        BackColor = Color.White
        Controls.Add(ImgLogo)
    End Sub

    Public ReadOnly Property AssemblyProduct As String
        Get
            Dim asm As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
            Return HelperLibrary.AssemblyDetails.GetProductName(asm)
        End Get
    End Property

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        shownAt = Date.Now
        closeTimer.Start()
        MyBase.OnShown(e)
    End Sub

    Private Sub closeTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles closeTimer.Tick
        ' With the defaults (1 s minimum, 30 s maximum), a tick at 0.5 s returns early. A tick at
        ' 1.2 s closes the splash if another window is visible, and otherwise the splash waits
        ' until 30 s.
        Dim shownFor As TimeSpan = Date.Now - shownAt
        If shownFor < MinWaitTime Then Exit Sub
        ' The splash is itself a visible open form, so it must be excluded or this test would
        ' always be true.
        Dim otherWindowUp As Boolean = Application.OpenForms.Cast(Of Form)().Any(Function(f) f IsNot Me AndAlso f.Visible)
        If otherWindowUp OrElse shownFor >= MaxWaitTime Then
            ' Stopping first keeps a tick from running against a closed form.
            closeTimer.Stop()
            Close()
        End If
    End Sub
End Class
