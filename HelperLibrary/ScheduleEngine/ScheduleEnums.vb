Namespace ScheduleEngine

    ''' <summary>Kinds of schedule; the values are the ScheduleTypeSys ids of the database.</summary>
    Public Enum ScheduleType
        OnStartup = 1
        StartupRun = 1
        Continuous = 1
        RunOnce = 2
        OneTime = 2
        Recurrent = 3
        Recurring = 3
    End Enum

    Public Enum ScheduleRecurrentType
        None = 0
        Daily = 1
        Weekly = 2
        Monthly = 3
    End Enum

    ''' <summary>Once a day, or every DailyOccursEvery minutes between a start and an end time.</summary>
    Public Enum ScheduleDailyFrequencyType
        Once = 1
        ScheduleDailyFrequencyType_Occurred = 1
        ScheduleDailyFrequencyType_Repeated = 2
    End Enum

    ''' <summary>A day number of the month, or a week order and a day of the week.</summary>
    Public Enum ScheduleMonthlyFrequencyType
        Day = 1
        DayofMonth = 1
        WeekDay = 2
    End Enum

    ''' <summary>The days a weekly schedule runs on, one bit a day.</summary>
    <Flags()>
    Public Enum ScheduleDayOfWeek
        None = 0
        Sunday = 1
        Monday = 2
        Tuesday = 4
        Wednesday = 8
        Thursday = 16
        Friday = 32
        Saturday = 64
    End Enum

    ''' <summary>The day a monthly schedule picks in the week it names; the values are WeekDaySys ids.</summary>
    Public Enum ScheduleDayOfWeekEx
        Sunday = 1
        Monday = 2
        Tuesday = 3
        Wednesday = 4
        Thursday = 5
        Friday = 6
        Saturday = 7
        Day = 8
        WeekDay = 9
        WeekendDay = 10
    End Enum

    ''' <summary>Which of a month's matching days; the values are WeekOrderSys ids.</summary>
    Public Enum ScheduleWeekOrder
        First = 1
        Second = 2
        Third = 3
        Fourth = 4
        Last = 5
    End Enum

End Namespace
