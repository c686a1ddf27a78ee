''' <summary>The thread that the tests' WCF work runs on.</summary>
Friend Module OwnThread
    ''' <summary>
    ''' Mono's WCF leaves a transaction scope on the thread that opens a host or uses a channel, so
    ''' that work gets a thread of its own; its failure is thrown here.
    ''' </summary>
    Public Sub OnOwnThread(ByVal work As Action)
        Dim failure As Exception = Nothing
        Dim worker As New Threading.Thread(Sub()
                                               Try
                                                   work()
                                               Catch ex As Exception
                                                   failure = ex
                                               End Try
                                           End Sub)
        worker.Start()
        worker.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub
End Module
