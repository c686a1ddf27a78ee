Namespace ScheduleEngine

    ''' <summary>One run of a schedule.</summary>
    Public Class ScheduleHistoryItem
        ''' <summary>
        ''' Either time may be Nothing, and nothing here requires StartTime to come before EndTime.
        ''' </summary>
        Public Property StartTime As DateTime?
        Public Property EndTime As DateTime?

        Public Sub New(ByVal startTime As DateTime?, ByVal endTime As DateTime?)
            Me.StartTime = startTime
            Me.EndTime = endTime
        End Sub
    End Class

    ''' <summary>A schedule, ordered by ScheduleID.</summary>
    Partial Public MustInherit Class ScheduleBase
        Implements IComparable

        ''' <summary>
        ''' The only key CompareTo uses, so two schedules with the same id compare as 0 whatever
        ''' their kind.
        ''' </summary>
        Public Property ScheduleID As Integer
        Public Property ScheduleName As String
        Public Property Description As String
        Public ReadOnly Property History As New ArrayList(Of ScheduleHistoryItem)

        ''' <summary>
        ''' DirectCast makes a non-ScheduleBase argument throw InvalidCastException, and a Nothing
        ''' argument throws NullReferenceException when its ScheduleID is read.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return ScheduleID.CompareTo(DirectCast(obj, ScheduleBase).ScheduleID)
        End Function

        ''' <summary>The first run time later than after, or Nothing when the schedule runs no more.</summary>
        Public MustOverride Function GetNextRuntime(ByVal after As DateTime) As DateTime?
    End Class

    ''' <summary>Runs when the engine starts, and at no set time.</summary>
    Public Class ScheduleOnStartup
        Inherits ScheduleBase

        ''' <summary>
        ''' A start-up schedule has no time of its own, so no date is ever returned for it.
        ''' </summary>
        Public Overrides Function GetNextRuntime(ByVal after As DateTime) As DateTime?
            Return Nothing
        End Function
    End Class

    ''' <summary>Runs once, at LaunchDate.</summary>
    Public Class ScheduleRunOnce
        Inherits ScheduleBase

        ''' <summary>
        ''' The full date and time of the single run. The default constructor leaves it at
        ''' Date.MinValue, which GetNextRuntime never returns because no after is earlier.
        ''' </summary>
        Public Property LaunchDate As Date

        Public Sub New()
        End Sub

        Public Sub New(ByVal launch As Date)
            LaunchDate = launch
        End Sub

        ''' <summary>
        ''' The test is strict, so once LaunchDate itself is passed as after the schedule reports no
        ''' further run.
        ''' </summary>
        Public Overrides Function GetNextRuntime(ByVal after As DateTime) As DateTime?
            If LaunchDate > after Then Return LaunchDate
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Runs every RecursEveryPeriod days, weeks or months between DurationStartDate and
    ''' DurationEndDate: once a day at DailyOccursOnceTime, or every DailyOccursEvery minutes from
    ''' DailyStartTime to DailyEndTime.
    ''' </summary>
    Public MustInherit Class ScheduleRecurrent
        Inherits ScheduleBase

        ''' <summary>
        ''' Defaults to midnight of the day the object is made. A time part set later still counts,
        ''' because GetNextRuntime skips run times earlier than it.
        ''' </summary>
        Public Property DurationStartDate As Date = Date.Today
        Public Property DurationEndDate As Date?
        Public Property DailyOccursOnceTime As TimeSpan?
        Public Property DailyStartTime As TimeSpan?
        Public Property DailyEndTime As TimeSpan?
        Public Property DailyOccursEvery As Integer?
        ''' <summary>
        ''' The step in days, weeks or months; every IsRunDay treats values below 1 as 1 through
        ''' Math.Max.
        ''' </summary>
        Public Property RecursEveryPeriod As Integer = 1
        ''' <summary>
        ''' Once uses DailyOccursOnceTime; any other value uses DailyStartTime, DailyEndTime and
        ''' DailyOccursEvery.
        ''' </summary>
        Public Property DailyFrequencyType As ScheduleDailyFrequencyType = ScheduleDailyFrequencyType.Once

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Stores the arguments without checking them against each other; an end time before the
        ''' start time is kept and simply yields no repeated times.
        ''' </summary>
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

        ''' <summary>Whether the schedule runs on this day at all.</summary>
        Protected MustOverride Function IsRunDay(ByVal day As Date) As Boolean

        ''' <summary>The run times of one run day, in order.</summary>
        Private Iterator Function TimesOfDay(ByVal day As Date) As IEnumerable(Of DateTime)
            ' Once yields a single time, and a missing DailyOccursOnceTime counts as midnight.
            If DailyFrequencyType = ScheduleDailyFrequencyType.Once Then
                Yield day + DailyOccursOnceTime.GetValueOrDefault()
            ElseIf DailyOccursEvery.GetValueOrDefault() > 0 Then
                ' With no end time the repeats run to 23:59:59, end included. From 22:00 every 45
                ' minutes gives 22:00, 22:45 and 23:30; the next step is 24:15 as a TimeSpan,
                ' which passes the end and stops the loop.
                Dim last As TimeSpan = If(DailyEndTime, New TimeSpan(23, 59, 59))
                Dim time As TimeSpan = DailyStartTime.GetValueOrDefault()
                While time <= last
                    Yield day + time
                    time = time.Add(TimeSpan.FromMinutes(DailyOccursEvery.Value))
                End While
            End If
        End Function

        ''' <summary>Looks ahead day by day within the duration, up to ten years.</summary>
        Public Overrides Function GetNextRuntime(ByVal after As DateTime) As DateTime?
            ' Starts from the later of after's day and the first duration day, so days before the
            ' schedule begins are never examined; the time of after is left to the check inside
            ' the loop.
            Dim day As Date = If(after.Date > DurationStartDate.Date, after.Date, DurationStartDate.Date)
            ' The search is bounded at ten years past after, so a schedule whose days never match
            ' returns Nothing instead of looping on.
            Dim lastDay As Date = after.Date.AddYears(10)
            ' An earlier end date shortens the bound. The end day itself is still searched, and
            ' all its times count whatever time part DurationEndDate has.
            If DurationEndDate.HasValue AndAlso DurationEndDate.Value.Date < lastDay Then lastDay = DurationEndDate.Value.Date
            While day <= lastDay
                If IsRunDay(day) Then
                    For Each time As DateTime In TimesOfDay(day)
                        ' Times on after's own day can fall at or before after, and times on the
                        ' start day can fall before DurationStartDate's time part. TimesOfDay
                        ' yields in order, so the first time passing both tests is the earliest;
                        ' with after at 10:00 and runs at 09:00 and 12:00, 12:00 that day is
                        ' returned.
                        If time > after AndAlso time >= DurationStartDate Then Return time
                    Next
                End If
                day = day.AddDays(1)
            End While
            Return Nothing
        End Function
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

        ''' <summary>Every RecursEveryPeriod days from the start day.</summary>
        Protected Overrides Function IsRunDay(ByVal day As Date) As Boolean
            ' Counts whole days from the start day; with RecursEveryPeriod = 3, days 0, 3, 6 and
            ' so on run. GetNextRuntime never asks about days before the start, so the difference
            ' it passes is not negative.
            Return (day - DurationStartDate.Date).Days Mod Math.Max(1, RecursEveryPeriod) = 0
        End Function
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

        ''' <summary>The selected days of every RecursEveryPeriod weeks, the weeks starting on the start day's Sunday.</summary>
        Protected Overrides Function IsRunDay(ByVal day As Date) As Boolean
            ' Goes back to the Sunday on or before the start day, since DayOfWeek counts Sunday as
            ' 0; a Wednesday start (3) gives the Sunday three days earlier.
            Dim firstWeek As Date = DurationStartDate.Date.AddDays(-DurationStartDate.DayOfWeek)
            ' Integer division gives a week index counted from that Sunday, so all seven days of
            ' one week share the same index.
            Dim week As Integer = (day - firstWeek).Days \ 7
            ' 1 << DayOfWeek turns Sunday to Saturday (0 to 6) into the flags 1 to 64; with
            ' RecursEveryPeriod = 2 and Monday selected, the Mondays of weeks 0, 2, 4 and so on
            ' run.
            Return week Mod Math.Max(1, RecursEveryPeriod) = 0 AndAlso (SelectedDay And CType(1 << day.DayOfWeek, ScheduleDayOfWeek)) <> 0
        End Function
    End Class

    Public Class ScheduleRecurrentMonthly
        Inherits ScheduleRecurrent

        Public Property SelectedDay As ScheduleDayOfWeekEx
        ''' <summary>
        ''' Read only when MonthlyFrequencyType is Day; a value past the month's length, such as 31
        ''' in a 30-day month, matches no day, so that month has no run.
        ''' </summary>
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
            ' A missing monthly day becomes 1.
            Me.Day = monthlyDay.GetValueOrDefault(1)
            Me.MonthlyFrequencyType = monthlyFrequencyType
            Me.Week = week
        End Sub

        ''' <summary>
        ''' Every RecursEveryPeriod months from the start month: on day Day, or on the Week-th
        ''' (First to Fourth, or Last) day of the month that is SelectedDay.
        ''' </summary>
        Protected Overrides Function IsRunDay(ByVal day As Date) As Boolean
            ' Counts calendar months and ignores the day of month; a November start and a day in
            ' the following February give 1 × 12 + 2 − 11 = 3.
            Dim months As Integer = (day.Year - DurationStartDate.Year) * 12 + day.Month - DurationStartDate.Month
            If months Mod Math.Max(1, RecursEveryPeriod) <> 0 Then Return False
            If MonthlyFrequencyType = ScheduleMonthlyFrequencyType.Day Then Return day.Day = Me.Day
            ' Lists, in date order, each day of this month that SelectedDay accepts; the list is
            ' rebuilt for every day asked about.
            Dim matching As Date() = Enumerable.Range(1, Date.DaysInMonth(day.Year, day.Month)).
                Select(Function(d) New Date(day.Year, day.Month, d)).Where(AddressOf IsSelectedDay).ToArray()
            ' Last takes the final entry and First to Fourth take index 0 to 3. Second Tuesday in
            ' a month whose Tuesdays are days 2, 9, 16, 23 and 30 matches only day 9.
            Dim index As Integer = If(Week = ScheduleWeekOrder.Last, matching.Length - 1, CInt(Week) - 1)
            ' Every weekday occurs at least four times a month, so First to Fourth find an entry
            ' for a single weekday; the length check guards the index in any other case.
            Return index < matching.Length AndAlso matching(index) = day
        End Function

        Private Function IsSelectedDay(ByVal day As Date) As Boolean
            Select Case SelectedDay
                Case ScheduleDayOfWeekEx.Day
                    Return True
                Case ScheduleDayOfWeekEx.WeekDay
                    Return day.DayOfWeek <> DayOfWeek.Saturday AndAlso day.DayOfWeek <> DayOfWeek.Sunday
                Case ScheduleDayOfWeekEx.WeekendDay
                    Return day.DayOfWeek = DayOfWeek.Saturday OrElse day.DayOfWeek = DayOfWeek.Sunday
                ' The single-day members run from 1 for Sunday to 7 for Saturday, one above .NET's
                ' DayOfWeek values 0 to 6.
                Case Else
                    Return CInt(day.DayOfWeek) + 1 = CInt(SelectedDay)
            End Select
        End Function
    End Class

End Namespace
