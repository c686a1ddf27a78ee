''' <summary>
''' Holds a count, zero by default, and the day it was created, without a time part.
''' </summary>
Public Class LogTracking

    Public Sub New(Optional ByVal count As Integer = 0)
        Me.Count = count
        Me.DateInserted = Date.Today
    End Sub


    Public Count As Integer
    Public DateInserted As Date

End Class
