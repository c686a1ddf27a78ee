Imports System.Data.SqlClient

''' <summary>The tests' own fixture SQL against the test database, its values passed as parameters @p0, @p1, ...</summary>
Friend Module Fixture
    ''' <summary>Runs the statement and gives the first column of its first row, Nothing when there is none.</summary>
    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using connection As New SqlConnection(DACommon.DataAccess.ConnectionString), command As New SqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Whether the condition holds within the given seconds, checking it four times a second.</summary>
    Public Function Until(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim giveUp As Date = Date.Now.AddSeconds(seconds)
        While Date.Now < giveUp
            If condition() Then Return True
            Threading.Thread.Sleep(250)
        End While
        Return condition()
    End Function
End Module
