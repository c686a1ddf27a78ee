Imports Microsoft.Win32
Imports EvtaRioServerAdmin

''' <summary>The admin program and its forms, with the settings in the test run's registry folder and the test database.</summary>
Public Class AdminTests
    ''' <summary>
    ''' The service name is the last segment of the registry key and the name under which the
    ''' settings object is fetched.
    ''' </summary>
    Private Const ServiceName As String = "EvtaRio Server Service"
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\" & ServiceName

    ''' <summary>
    ''' The registry value is written before the cache is cleared so that it is picked up.
    ''' DACommon's connection string and CommonData's data access are both built from the same
    ''' settings object.
    ''' </summary>
    Public Sub New()
        DALogReport.FileName = IO.Path.Combine(IO.Path.GetTempPath(), "ServerAdminTestsSession.log")
        Registry.SetValue(Root, "LogScheduleEnabled", 1, RegistryValueKind.DWord)
        DACommonSettings.ClearCache()
        CommonData.CustomActions = New EvtaRioCustomActions()
        Dim settings As DACommonSettings = CommonData.CustomActions.GetSettingsObject(ServiceName)
        DACommon.DataAccess.ConnectionString = settings.GetConnectionString()
        CommonData.DataAccess = CommonData.CustomActions.GetDataAcessObject(settings)
    End Sub

    ''' <summary>
    ''' Searches depth first: each child is tested before its own descendants, and earlier children
    ''' before later ones. When name is Nothing, the first control of type T wins; Nothing is
    ''' returned when nothing matches.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal name As String = Nothing) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso (name Is Nothing OrElse child.Name = name) Then Return DirectCast(child, T)
            Dim inner As T = Find(Of T)(child, name)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike Fixture.Until, this pumps window messages with DoEvents between checks, so forms on
    ''' this thread can load and repaint while it waits. It checks every 50 ms for a fixed 20
    ''' seconds and gives a final check after the deadline.
    ''' </summary>
    Private Shared Function Until(ByVal condition As Func(Of Boolean)) As Boolean
        Dim giveUp As Date = Date.Now.AddSeconds(20)
        While Not condition() AndAlso Date.Now < giveUp
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    <Fact>
    Public Sub TheTraysSwitchesReachItsStarter()
        ' ParseParameters is private and Shared, so reflection needs NonPublic Or Static. Invoke
        ' gets Nothing as its target and wraps the String() in an Object array as its single
        ' argument.
        Dim parse As Reflection.MethodInfo = GetType(PriroVel.TrayApplicationStarter).GetMethod("ParseParameters", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        parse.Invoke(Nothing, New Object() {New String() {"-tevtario", "-sEvtaRio Server Service-Two", "-dblogt"}})

        Assert.Equal(PriroVel.ApplicationType.EvtaRioServer, PriroVel.TrayApplicationStarter.ApplicationType)
        Assert.True(PriroVel.TrayApplicationStarter.OpenDBLog)
        ' The service name comes back lowercased.
        Assert.Equal("evtario server service-two", PriroVel.TrayApplicationStarter.LastConnectedService)
    End Sub

    <Fact>
    Public Sub WindowTitlesNameTheServiceAsTheTrayDoes()
        Assert.Equal("About EvtaRio Admin", CommonData.GenerateWindowTitle(ServerForm.About, "EvtaRio Admin"))
        Assert.Equal("Select Service", CommonData.GenerateWindowTitle(ServerForm.SelectService, "EvtaRio Admin"))
        Assert.Equal("Service Control Panel", CommonData.GenerateWindowTitle(ServerForm.ServiceControlPanel, "EvtaRio Admin"))
        Assert.Equal("EvtaRio Admin", CommonData.GenerateWindowTitle(ServerForm.Main, "EvtaRio Admin"))
        Assert.Equal("EvtaRio Admin Active Log", CommonData.GenerateWindowTitle(ServerForm.ActiveLog, "EvtaRio Admin"))
        Assert.Equal("EvtaRio Admin Settings", CommonData.GenerateWindowTitle(ServerForm.Settings, "EvtaRio Admin"))
        ' With a service name given, for example "EvtaRio Server Service-Two", the title becomes
        ' "EvtaRio Server -Two": the part after the default service name follows "EvtaRio Server".
        Assert.Equal("EvtaRio Server -Two", CommonData.GenerateWindowTitle(ServerForm.Main, "EvtaRio Admin", "EvtaRio Server Service-Two"))
        Assert.Equal("EvtaRio Server Active Log", CommonData.GenerateWindowTitle(ServerForm.ActiveLog, "EvtaRio Admin", ServiceName))
        Assert.Equal("EvtaRio Server Settings", CommonData.GenerateWindowTitle(ServerForm.Settings, "EvtaRio Admin", ServiceName))
    End Sub

    <Fact>
    Public Sub TheActiveLogOpenedFromTheMenuShowsHeadersAndTheirLinesFromTheDatabase()
        ' Starts at -1 and is later matched against a tree item's Tag, so the first call must set
        ' it to the new header's key. Both lines then belong to that header.
        Dim headerSys As Integer = -1
        CommonData.DataAccess.InsertLogLine(headerSys, "first step", LogLineType.Report, LogStatusType.OK, "went fine", Nothing, 0, "Log window test", LogHeaderType.Schedule, LogStatusType.OK, "header")
        CommonData.DataAccess.InsertLogLine(headerSys, "second step", LogLineType.Warning, LogStatusType.Failure, "went wrong", Nothing, 0, "Log window test", LogHeaderType.Schedule, LogStatusType.Failure, "header")
        Trace.Flush()
        ' Records the log file's length after a flush, so the check below reads only what was
        ' traced while the form opened.
        Dim logged As Long = New IO.FileInfo(DALogReport.FileName).Length
        Using log As LogForm = CommonData.CustomActions.OpenDBLogForm()
            Trace.Flush()
            ' FileShare.ReadWrite lets the file be read while the trace listener may still hold it
            ' open for writing.
            Using reader As New IO.StreamReader(New IO.FileStream(DALogReport.FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                reader.BaseStream.Seek(logged, IO.SeekOrigin.Begin)
                Assert.DoesNotContain("ExceptionType", reader.ReadToEnd())
            End Using
            Dim types As AdvComboBox = Find(Of AdvComboBox)(log)
            ' Choosing the Schedule header type fills the tree. The header is waited for with
            ' Until rather than expected at once.
            types.SelectedItemTag = CInt(LogHeaderType.Schedule)
            Dim tree As TreeListView = Find(Of TreeListView)(log)
            Dim header As TreeListViewItem = Nothing
            Assert.True(Until(Function()
                                  ' Assigning inside the lambda keeps the found item for the
                                  ' assertions that follow.
                                  header = tree.Items.FirstOrDefault(Function(i) Convert.ToInt32(i.Tag) = headerSys)
                                  Return header IsNot Nothing
                              End Function))

            Assert.Equal("Log window test", header.SubItems(1).Text)
            ' Toggling the header expands it, and its two lines are expected under it in insert
            ' order.
            tree.Toggle(header)
            Assert.Equal({"first step", "second step"}, header.Items.Select(Function(i) i.SubItems(1).Text).ToArray())
            ' The second line was written as a Warning with Failure status, and its first cell
            ' shows the error colour.
            Assert.Equal(GlobalLibrary.Global.LogLineErrorColor, header.Items(1).SubItems(0).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub AWeeklyScheduleIsSavedAndReadBackByTheScheduleForm()
        Dim parameters As New ArrayList(Of Item)
        ' Each pair is a column and value for InsertUpdateSchedule. Or combines the two weekday
        ' flags into one day code.
        For Each pair As Object() In {New Object() {"ScheduleName", "weekly before"}, New Object() {"ScheduleTypeSys", 3}, New Object() {"IsBuiltIn", False},
                                     New Object() {"RecurringTypeSys", 2}, New Object() {"RecursEveryPeriod", 1}, New Object() {"SelectedDayCode", CInt(ScheduleDayOfWeek.Tuesday Or ScheduleDayOfWeek.Thursday)},
                                     New Object() {"DailyFrequencyTypeSys", 1}, New Object() {"DailyOccursOnceTime", Date.Today.AddHours(7)}, New Object() {"DurationStartDate", Date.Today}}
            parameters.Add(New Item(pair(0), pair(1)))
        Next
        ' The new ScheduleSys is the first field of the first row of the first returned table.
        Dim scheduleSys As Integer = CommonData.DataAccess.InsertUpdateSchedule(parameters).Tables(0).Rows(0).Field(Of Integer)(0)

        Using form As New DefineScheduleForm With {.scheduleSys = scheduleSys}
            form.Show()
            ' DoEvents lets the form's load finish before the name box is edited.
            Application.DoEvents()
            Find(Of TextBox)(form, "txtScheduleName").Text = "weekly after"
            Find(Of Button)(form, "btnOk").PerformClick()
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using

        ' GetScheduleEx(Nothing) is searched for the new key. IsType both checks that the schedule
        ' is weekly and casts it.
        Dim saved As ScheduleRecurrentWeekly = Assert.IsType(Of ScheduleRecurrentWeekly)(CommonData.DataAccess.GetScheduleEx(Nothing).ToArray().Single(Function(s) s.ScheduleID = scheduleSys))
        Assert.Equal("weekly after", saved.ScheduleName)
        Assert.Equal(ScheduleDayOfWeek.Tuesday Or ScheduleDayOfWeek.Thursday, saved.SelectedDay)
        Assert.Equal(New TimeSpan(7, 0, 0), saved.DailyOccursOnceTime.Value)
        Assert.Contains("on Tuesday, Thursday at 07:00:00", saved.Description)
    End Sub
End Class
