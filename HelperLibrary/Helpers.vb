Imports System.Drawing
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>Page layout of a printed list.</summary>
Public Enum PrintPageOrientation
    Portrait
    Landscape
End Enum

''' <summary>String matching.</summary>
Public Class AdvString

    ''' <summary>True when text matches pattern, where * stands for any run and ? for one character; case is ignored.</summary>
    Public Shared Function CompareStringLike(ByVal text As String, ByVal pattern As String) As Boolean
        Dim expression As String = "^" & Regex.Escape(If(pattern, "")).Replace("\*", ".*").Replace("\?", ".") & "$"
        Return Regex.IsMatch(If(text, ""), expression, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function
End Class

''' <summary>Colour helpers.</summary>
Public Class ExtendedGraphics

    ''' <summary>The colour of "#RRGGBB" or "#AARRGGBB" (the # may be left out).</summary>
    Public Shared Function GetColorFromHex(ByVal hex As String) As Color
        Dim digits As String = hex.Trim().TrimStart("#"c)
        Dim argb As Integer = Integer.Parse(digits, NumberStyles.HexNumber)
        Return If(digits.Length <= 6, Color.FromArgb(255, Color.FromArgb(argb)), Color.FromArgb(argb))
    End Function
End Class

''' <summary>The schedule types as the schedule list names them; the values are the ScheduleTypeSys ids.</summary>
Public Enum FETScheduleType
    NoSchedule = 0
    Startup = 1
    RunOnce = 2
    Recurrent = 3
End Enum
