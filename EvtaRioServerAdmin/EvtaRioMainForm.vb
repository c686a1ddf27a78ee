''' <summary>The main window, with the dispatch queue on its Dispatch tab, the active log and help.</summary>
Public Class EvtaRioMainForm
    Inherits MainForm

    Public Sub New()
        tabPageDispatch.Controls.Add(New DispatchQueueUC() With {.Dock = DockStyle.Fill})
    End Sub

    Public Overrides Sub viewDBLogToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            CommonData.CustomActions.OpenDBLogForm()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Protected Overrides Sub HelpToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            CommonData.CustomActions.OpenHelp(GlobalLibrary.HelpPage.Introduction)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
End Class
