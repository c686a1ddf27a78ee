Imports System.Globalization

Namespace ScheduleEngine

    ''' <summary>A schedule that cannot be saved as defined.</summary>
    Public Class ScheduleException
        Inherits Exception

        ''' <summary>
        ''' The message is handed unchanged to Exception, so it is exactly what Message returns to
        ''' whoever catches it.
        ''' </summary>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>The summary texts of a schedule's definition, as the schedule forms show and save them.</summary>
    Partial Public MustInherit Class ScheduleBase

        ''' <summary>
        ''' The date uses the current culture's short date pattern ("d") and the time its long time
        ''' pattern ("T"), so the text follows the calling thread's culture; in en-US a launch at
        ''' half past two in the afternoon ends "at 2:30:00 PM.".
        ''' </summary>
        Public Shared Function GenerateSummary(ByVal scheduleType As ScheduleType, ByVal runOnce As Date) As String
            Return String.Format("Occurs on {0} at {1}.", runOnce.ToString("d", CultureInfo.CurrentCulture), runOnce.ToString("T", CultureInfo.CurrentCulture))
        End Function

        ''' <summary>
        ''' The text is fixed, since a start-up schedule has no date or time to describe.
        ''' </summary>
        Public Shared Function GenerateSummary(ByVal scheduleType As ScheduleType) As String
            Return "Starts automatically when the service starts."
        End Function

        ''' <summary>
        ''' Builds only the period from recursEveryDays and leaves times and duration to Compose; 2
        ''' days, once at 08:00, with no end date, gives "Occurs every 2 day(s) at 08:00:00.
        ''' Schedule will be used starting on" and the start date.
        ''' </summary>
        Public Shared Function GenerateSummary(ByVal scheduleType As ScheduleType, ByVal recurrentType As ScheduleRecurrentType, ByVal durationStart As Date, ByVal durationEnd As Date?,
                                               ByVal dailyOccursEvery As Integer?, ByVal dailyFrequencyType As ScheduleDailyFrequencyType, ByVal occursOnce As TimeSpan?,
                                               ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?, ByVal recursEveryDays As Integer) As String
            Return Compose(String.Format("every {0} day(s)", recursEveryDays), durationStart, durationEnd, dailyOccursEvery, dailyFrequencyType, occursOnce, startTime, endTime)
        End Function

        Public Shared Function GenerateSummary(ByVal scheduleType As ScheduleType, ByVal recurrentType As ScheduleRecurrentType, ByVal durationStart As Date, ByVal durationEnd As Date?,
                                               ByVal dailyOccursEvery As Integer?, ByVal dailyFrequencyType As ScheduleDailyFrequencyType, ByVal occursOnce As TimeSpan?,
                                               ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?, ByVal recursEveryWeeks As Integer, ByVal selectedDays As ScheduleDayOfWeek) As String
            ' GetValues returns the members in ascending value order, Sunday first; None is
            ' skipped because its zero passes any mask test. Monday Or Friday (2 + 32 = 34) gives
            ' "Monday, Friday", and a mask with no bit set gives an empty list.
            Dim days As IEnumerable(Of String) = [Enum].GetValues(GetType(ScheduleDayOfWeek)).Cast(Of ScheduleDayOfWeek)().
                Where(Function(d) d <> ScheduleDayOfWeek.None AndAlso (selectedDays And d) = d).Select(Function(d) d.ToString())
            Return Compose(String.Format("every {0} week(s) on {1}", recursEveryWeeks, String.Join(", ", days)), durationStart, durationEnd,
                           dailyOccursEvery, dailyFrequencyType, occursOnce, startTime, endTime)
        End Function

        Public Shared Function GenerateSummary(ByVal scheduleType As ScheduleType, ByVal recurrentType As ScheduleRecurrentType, ByVal durationStart As Date, ByVal durationEnd As Date?,
                                               ByVal dailyOccursEvery As Integer?, ByVal dailyFrequencyType As ScheduleDailyFrequencyType, ByVal occursOnce As TimeSpan?,
                                               ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?, ByVal recursEveryMonths As Integer, ByVal selectedDay As ScheduleDayOfWeekEx,
                                               ByVal monthlyType As ScheduleMonthlyFrequencyType, ByVal week As ScheduleWeekOrder, ByVal day As Integer) As String
            ' Only the Day mode names a day number; any other mode lowercases the week order and
            ' adds the SelectedDay name, so Last with Friday gives "the last Friday".
            Dim which As String = If(monthlyType = ScheduleMonthlyFrequencyType.Day,
                                     String.Format("day {0}", day),
                                     String.Format("the {0} {1}", week.ToString().ToLower(), selectedDay))
            Return Compose(String.Format("every {0} month(s) on {1}", recursEveryMonths, which), durationStart, durationEnd,
                           dailyOccursEvery, dailyFrequencyType, occursOnce, startTime, endTime)
        End Function

        ''' <summary>
        ''' Shared tail of the recurrent overloads: it appends the time-of-day part and the duration
        ''' part to the caller's period text.
        ''' </summary>
        Private Shared Function Compose(ByVal period As String, ByVal durationStart As Date, ByVal durationEnd As Date?, ByVal dailyOccursEvery As Integer?,
                                        ByVal dailyFrequencyType As ScheduleDailyFrequencyType, ByVal occursOnce As TimeSpan?,
                                        ByVal startTime As TimeSpan?, ByVal endTime As TimeSpan?) As String
            ' Only Once uses occursOnce; any other type is written as a repeat. Missing values
            ' print as zero, so 30 minutes from 09:00 to 17:00 reads "every 30 minute(s) between
            ' 09:00:00 and 17:00:00", and a missing start reads "00:00:00".
            Dim times As String = If(dailyFrequencyType = ScheduleDailyFrequencyType.Once,
                                     String.Format("at {0:hh\:mm\:ss}", occursOnce.GetValueOrDefault()),
                                     String.Format("every {0} minute(s) between {1:hh\:mm\:ss} and {2:hh\:mm\:ss}", dailyOccursEvery.GetValueOrDefault(),
                                                   startTime.GetValueOrDefault(), endTime.GetValueOrDefault()))
            ' Without an end date the schedule is open-ended, so only the start date is named.
            Dim duration As String = If(durationEnd.HasValue,
                                        String.Format("between {0} and {1}", durationStart.ToString("d", CultureInfo.CurrentCulture), durationEnd.Value.ToString("d", CultureInfo.CurrentCulture)),
                                        String.Format("starting on {0}", durationStart.ToString("d", CultureInfo.CurrentCulture)))
            Return String.Format("Occurs {0} {1}. Schedule will be used {2}.", period, times, duration)
        End Function
    End Class

End Namespace
