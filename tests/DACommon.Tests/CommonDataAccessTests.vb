''' <summary>
''' Checks that CommonDataAccess.PrepareParameters turns Item pairs into one Exec argument list. A
''' string is quoted with its apostrophes doubled, a date is written as 'yyyy-MM-dd HH:mm:ss', True
''' becomes 1, Nothing becomes NULL, numbers stay bare and an empty name leaves a bare value. The
''' same text is expected under the de-DE and th-TH cultures; Finally restores the thread's culture
''' so later tests are unaffected. A name holding a semicolon and spaces throws an Exception with a
''' fixed message, and a Nothing item throws ProgramException.
''' </summary>
Public Class CommonDataAccessTests

    <Fact>
    Public Sub PrepareParametersWritesEachKindOfValueAsExecArguments()
        Dim parameters As New ArrayList(Of Item)
        parameters.Add(New Item("Name", "O'Brien"))
        parameters.Add(New Item("Runtime", New Date(2026, 3, 4, 5, 6, 7)))
        parameters.Add(New Item("Enabled", True))
        parameters.Add(New Item("Message", Nothing))
        parameters.Add(New Item("Count", 42))
        parameters.Add(New Item("", 7))

        Assert.Equal("@Name= 'O''Brien', @Runtime= '2026-03-04 05:06:07', @Enabled= 1, @Message= NULL, @Count= 42, 7",
                     CommonDataAccess.PrepareParameters(parameters))

        ' A machine whose culture writes a decimal comma or another calendar sends the same text.
        Dim machineCulture = Threading.Thread.CurrentThread.CurrentCulture
        Dim numberAndDate As New ArrayList(Of Item)
        numberAndDate.Add(New Item("Rate", 2.5))
        numberAndDate.Add(New Item("Runtime", New Date(2026, 3, 4, 5, 6, 7)))
        Try
            For Each name In {"de-DE", "th-TH"}
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
                Assert.Equal("@Rate= 2.5, @Runtime= '2026-03-04 05:06:07'", CommonDataAccess.PrepareParameters(numberAndDate))
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = machineCulture
        End Try
    End Sub

    <Fact>
    Public Sub PrepareParametersRefusesAnUnsafeNameOrAMissingItem()
        Dim unsafeName As New ArrayList(Of Item)
        unsafeName.Add(New Item("x; DROP TABLE Users", 1))
        Assert.Equal("Invalid database parameters.", Assert.Throws(Of Exception)(Function() CommonDataAccess.PrepareParameters(unsafeName)).Message)

        Dim missing As New ArrayList(Of Item)
        missing.Add(Nothing)
        Assert.Throws(Of ProgramException)(Function() CommonDataAccess.PrepareParameters(missing))
    End Sub
End Class
