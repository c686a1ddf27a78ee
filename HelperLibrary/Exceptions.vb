''' <summary>An application error that wraps the error that caused it.</summary>
Public Class PException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    ''' <summary>The outermost exception of type T in the InnerException chain, or Nothing.</summary>
    Public Shared Function GetFirstOccurenceOfException(Of T As Exception)(ByVal ex As Exception) As T
        While ex IsNot Nothing
            If TypeOf ex Is T Then Return DirectCast(ex, T)
            ex = ex.InnerException
        End While
        Return Nothing
    End Function
End Class

''' <summary>A fault in the program's own use of an API.</summary>
Public Class ProgramException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
