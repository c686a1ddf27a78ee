''' <summary>What the admin program asks of the running service, and the events it can raise in it.</summary>
Public Class ServiceInfo
    Private ReadOnly owner As WindowsServiceCommon

    Public Event RestartChatRequired As EventHandler
    Public Event RestartADRequired As EventHandler

    Public Sub New(ByVal owner As WindowsServiceCommon)
        Me.owner = owner
    End Sub

    Public ReadOnly Property Service As WindowsServiceCommon
        Get
            Return owner
        End Get
    End Property

    Protected Sub OnRestartChatRequired()
        RaiseEvent RestartChatRequired(Me, EventArgs.Empty)
    End Sub

    Protected Sub OnRestartADRequired()
        RaiseEvent RestartADRequired(Me, EventArgs.Empty)
    End Sub
End Class
