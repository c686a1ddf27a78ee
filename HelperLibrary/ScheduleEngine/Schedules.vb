Namespace ScheduleEngine

    ''' <summary>One run of a schedule.</summary>
    Public Class ScheduleHistoryItem
        Public Property StartTime As DateTime?
        Public Property EndTime As DateTime?

        Public Sub New(ByVal startTime As DateTime?, ByVal endTime As DateTime?)
            Me.StartTime = startTime
            Me.EndTime = endTime
        End Sub
    End Class

    ''' <summary>A schedule, ordered by ScheduleID.</summary>
    Public MustInherit Class ScheduleBase
        Implements IComparable

        Public Property ScheduleID As Integer
        Public Property ScheduleName As String
        Public Property Description As String
        Public ReadOnly Property History As New ArrayList(Of ScheduleHistoryItem)

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return ScheduleID.CompareTo(DirectCast(obj, ScheduleBase).ScheduleID)
        End Function
    End Class

    ''' <summary>Runs when the engine starts.</summary>
    Public Class ScheduleOnStartup
        Inherits ScheduleBase
    End Class

    ''' <summary>Runs once, at LaunchDate.</summary>
    Public Class ScheduleRunOnce
        Inherits ScheduleBase

        Public Property LaunchDate As Date

        Public Sub New()
        End Sub

        Public Sub New(ByVal launch As Date)
            LaunchDate = launch
        End Sub
    End Class

    ''' <summary>
    ''' Runs every RecursEveryPeriod days, weeks or months between DurationStartDate and
    ''' DurationEndDate: once a day at DailyOccursOnceTime, or every DailyOccursEvery minutes from
    ''' DailyStartTime to DailyEndTime.
    ''' </summary>
    Public MustInherit Class ScheduleRecurrent
        Inherits ScheduleBase

        Public Property DurationStartDate As Date = Date.Today
        Public Property DurationEndDate As Date?
        Public Property DailyOccursOnceTime As TimeSpan?
        Public Property DailyStartTime As TimeSpan?
        Public Property DailyEndTime As TimeSpan?
        Public Property DailyOccursEvery As Integer?
        Public Property RecursEveryPeriod As Integer = 1
        Public Property DailyFrequencyType As ScheduleDailyFrequencyType = ScheduleDailyFrequencyType.Once

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal durationStartDate As Date, ByVal durationEndDate As DateTime?, ByVal occursOnceTime As TimeSpan?,
                          ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?, ByVal dailyOccursEvery As Integer?,
                          ByVal recursEveryPeriod As Integer, ByVal dailyFrequencyType As ScheduleDailyFrequencyType)
            Me.DurationStartDate = durationStartDate
            Me.DurationEndDate = durationEndDate
            Me.DailyOccursOnceTime = occursOnceTime
            Me.DailyStartTime = startTime
            Me.DailyEndTime = endTime
            Me.DailyOccursEvery = dailyOccursEvery
            Me.RecursEveryPeriod = recursEveryPeriod
            Me.DailyFrequencyType = dailyFrequencyType
        End Sub
    End Class

    Public Class ScheduleRecurrentDaily
        Inherits ScheduleRecurrent

        Public Sub New()
        End Sub

        Public Sub New(ByVal durationStartDate As Date, ByVal durationEndDate As DateTime?, ByVal occursOnceTime As TimeSpan?,
                       ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?, ByVal dailyOccursEvery As Integer?,
                       ByVal recursEveryPeriod As Integer, ByVal dailyFrequencyType As ScheduleDailyFrequencyType)
            MyBase.New(durationStartDate, durationEndDate, occursOnceTime, startTime, endTime, dailyOccursEvery, recursEveryPeriod, dailyFrequencyType)
        End Sub
    End Class

    Public Class ScheduleRecurrentWeekly
        Inherits ScheduleRecurrent

        Public Property SelectedDay As ScheduleDayOfWeek

        Public Sub New()
        End Sub

        Public Sub New(ByVal durationStartDate As Date, ByVal durationEndDate As DateTime?, ByVal occursOnceTime As TimeSpan?,
                       ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?, ByVal dailyOccursEvery As Integer?,
                       ByVal recursEveryPeriod As Integer, ByVal selectedDay As ScheduleDayOfWeek, ByVal dailyFrequencyType As ScheduleDailyFrequencyType)
            MyBase.New(durationStartDate, durationEndDate, occursOnceTime, startTime, endTime, dailyOccursEvery, recursEveryPeriod, dailyFrequencyType)
            Me.SelectedDay = selectedDay
        End Sub
    End Class

    Public Class ScheduleRecurrentMonthly
        Inherits ScheduleRecurrent

        Public Property SelectedDay As ScheduleDayOfWeekEx
        Public Property Day As Integer = 1
        Public Property MonthlyFrequencyType As ScheduleMonthlyFrequencyType = ScheduleMonthlyFrequencyType.Day
        Public Property Week As ScheduleWeekOrder = ScheduleWeekOrder.First

        Public Sub New()
        End Sub

        Public Sub New(ByVal durationStartDate As Date, ByVal durationEndDate As DateTime?, ByVal occursOnceTime As TimeSpan?,
                       ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?, ByVal dailyOccursEvery As Integer?,
                       ByVal recursEveryPeriod As Integer, ByVal selectedDay As ScheduleDayOfWeekEx, ByVal monthlyDay As Integer?,
                       ByVal monthlyFrequencyType As ScheduleMonthlyFrequencyType, ByVal week As ScheduleWeekOrder,
                       ByVal dailyFrequencyType As ScheduleDailyFrequencyType)
            MyBase.New(durationStartDate, durationEndDate, occursOnceTime, startTime, endTime, dailyOccursEvery, recursEveryPeriod, dailyFrequencyType)
            Me.SelectedDay = selectedDay
            Me.Day = monthlyDay.GetValueOrDefault(1)
            Me.MonthlyFrequencyType = monthlyFrequencyType
            Me.Week = week
        End Sub
    End Class

End Namespace
