''' <summary>Event data carrying one value in Tag.</summary>
Public Class EventArgs(Of T)
    Inherits System.EventArgs

    Public Property Tag As T

    Public Sub New(ByVal tag As T)
        Me.Tag = tag
    End Sub

    Public Shared Function Create(ByVal tag As T) As EventArgs(Of T)
        Return New EventArgs(Of T)(tag)
    End Function
End Class

''' <summary>Event data carrying two values, Data and Tag.</summary>
Public Class EventArgs(Of T1, T2)
    Inherits System.EventArgs

    Public Property Data As T1
    Public Property Tag As T2

    Public Sub New()
    End Sub

    Public Sub New(ByVal data As T1, ByVal tag As T2)
        Me.Data = data
        Me.Tag = tag
    End Sub

    Public Shared Function Create(ByVal data As T1, ByVal tag As T2) As EventArgs(Of T1, T2)
        Return New EventArgs(Of T1, T2)(data, tag)
    End Function
End Class

''' <summary>Event data for an insert that a handler may cancel.</summary>
Public Class CancelEventArgs(Of T)
    Inherits System.ComponentModel.CancelEventArgs

    Public Property Tag As T

    Public Sub New(ByVal tag As T)
        Me.Tag = tag
    End Sub
End Class
