Imports System.Text
Imports System.Windows.Forms

''' <summary>The icon of a message; Err is the same as Error.</summary>
Public Enum AdvMessageBoxIcon
    Information
    Warning
    [Error]
    Err = [Error]
End Enum

''' <summary>
''' Message boxes for errors, and the text they show for an exception.
''' </summary>
Public Class AdvMessageBox

    ''' <summary>Shows the exception's message, with its full text under it.</summary>
    Public Shared Function Show(ByVal ex As Exception) As DialogResult
        Return Show(ex, Application.ProductName)
    End Function

    Public Shared Function Show(ByVal ex As Exception, ByVal caption As String) As DialogResult
        Return MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & PrintExceptionRec(ex), caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function

    ''' <summary>Message, type, source and stack of the exception, then of each inner exception.</summary>
    Public Shared Function PrintExceptionRec(ByVal ex As Exception) As String
        Dim text As New StringBuilder
        Dim level As Integer = 0
        While ex IsNot Nothing
            If level > 0 Then text.AppendLine("InnerException>>")
            text.AppendLine("Message: " & ex.Message)
            text.AppendLine("ExceptionType: " & ex.GetType().FullName)
            If ex.Source IsNot Nothing Then text.AppendLine("Source: " & ex.Source)
            If ex.StackTrace IsNot Nothing Then text.AppendLine("StackTrace: " & ex.StackTrace)
            ex = ex.InnerException
            level += 1
        End While
        Return text.ToString()
    End Function
End Class
