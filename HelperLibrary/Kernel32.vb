Imports System.Runtime.InteropServices

''' <summary>
''' The Win32 TIME_ZONE_INFORMATION: biases in minutes, added to local time to give UTC.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Public Structure TimeZoneInformation
    Public Const TIME_ZONE_ID_UNKNOWN As Int32 = 0
    Public Const TIME_ZONE_ID_STANDARD As Int32 = 1
    Public Const TIME_ZONE_ID_DAYLIGHT As Int32 = 2

    Public bias As Int32
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public standardName As String
    Public standardBias As Int32
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public daylightName As String
    Public daylightBias As Int32
End Structure

''' <summary>
''' Kernel32 calls. GetTimeZoneInformation is computed from TimeZoneInfo.Local, so it gives the
''' Windows answer on any system.
''' </summary>
Public Class Kernel32

    Public Shared Function GetTimeZoneInformation(ByRef lpTimeZoneInformation As TimeZoneInformation) As Int32
        Dim zone As TimeZoneInfo = TimeZoneInfo.Local
        Dim now As Date = Date.Now
        Dim rule As TimeZoneInfo.AdjustmentRule = zone.GetAdjustmentRules().FirstOrDefault(Function(r) r.DateStart <= now AndAlso r.DateEnd >= now)

        With lpTimeZoneInformation
            .bias = -CInt(zone.BaseUtcOffset.TotalMinutes)
            .standardName = zone.StandardName
            .daylightName = zone.DaylightName
            .standardBias = 0
            .daylightBias = If(rule Is Nothing, 0, -CInt(rule.DaylightDelta.TotalMinutes))
        End With

        If Not zone.SupportsDaylightSavingTime Then Return TimeZoneInformation.TIME_ZONE_ID_UNKNOWN
        Return If(zone.IsDaylightSavingTime(now), TimeZoneInformation.TIME_ZONE_ID_DAYLIGHT, TimeZoneInformation.TIME_ZONE_ID_STANDARD)
    End Function
End Class
