Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>User32 window calls.</summary>
Public Class User32

    ''' <summary>
    ''' Values are passed straight to ShowWindow as its command, so they must keep the Win32 SW_
    ''' numbers.
    ''' </summary>
    Public Enum ShowWindowFlags
        Hide = 0
        Normal = 1
        Minimize = 6
        Restore = 9
    End Enum

    Public Enum WindowMessage
        WM_CLOSE = &H10
    End Enum

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function FindWindow(ByVal className As String, ByVal windowName As String) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal command As ShowWindowFlags) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function BringWindowToTop(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' PostMessage queues the message and returns without waiting for the window to handle it.
    ''' </summary>
    <DllImport("user32.dll")>
    Public Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal message As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function
End Class

Public Enum TOKEN_ELEVATION_TYPE
    TokenElevationTypeDefault = 1
    TokenElevationTypeFull = 2
    TokenElevationTypeLimited = 3
End Enum

''' <summary>The elevation of a process's token (GetTokenInformation, TokenElevationType).</summary>
Public Class ProcessPrivilege
    Private Const TOKEN_QUERY As Integer = 8
    Private Const TokenElevationType As Integer = 18

    <DllImport("advapi32.dll", SetLastError:=True)>
    Private Shared Function OpenProcessToken(ByVal processHandle As IntPtr, ByVal desiredAccess As Integer, ByRef tokenHandle As IntPtr) As Boolean
    End Function

    <DllImport("advapi32.dll", SetLastError:=True)>
    Private Shared Function GetTokenInformation(ByVal tokenHandle As IntPtr, ByVal informationClass As Integer, ByRef information As Integer, ByVal length As Integer, ByRef returnLength As Integer) As Boolean
    End Function

    <DllImport("kernel32.dll")>
    Private Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Opens the token with query access only and reads the elevation as a 4-byte Integer. Throws
    ''' Win32Exception with the last error if either call fails, and the Finally closes the token
    ''' even when the read fails.
    ''' </summary>
    Public Shared Function GetProcessElevationType(ByVal processHandle As IntPtr) As TOKEN_ELEVATION_TYPE
        Dim token As IntPtr
        If Not OpenProcessToken(processHandle, TOKEN_QUERY, token) Then Throw New ComponentModel.Win32Exception()
        Try
            Dim elevation As Integer, length As Integer
            If Not GetTokenInformation(token, TokenElevationType, elevation, 4, length) Then Throw New ComponentModel.Win32Exception()
            Return CType(elevation, TOKEN_ELEVATION_TYPE)
        Finally
            CloseHandle(token)
        End Try
    End Function
End Class

''' <summary>The Windows product key, decoded from the DigitalProductId registry value.</summary>
Public Class WindowsKeyDecoder
    Private Const Digits As String = "BCDFGHJKMPQRTVWXY2346789"

    Public Shared Function GetWindowsProductKey() As String
        Dim id As Byte() = TryCast(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "DigitalProductId", Nothing), Byte())
        ' Returns an empty string when the value is missing, is not a byte array, or is under 67
        ' bytes.
        If id Is Nothing OrElse id.Length < 67 Then Return String.Empty
        ' ToArray makes a separate copy, so the division below overwrites key without changing id.
        Dim key As Byte() = id.Skip(52).Take(15).ToArray()
        Dim chars(28) As Char
        ' Filled right to left: positions 5, 11, 17 and 23 become dashes, leaving 25 characters in
        ' five groups of five.
        For i As Integer = 28 To 0 Step -1
            If (i + 1) Mod 6 = 0 Then
                chars(i) = "-"c
                Continue For
            End If
            Dim current As Integer = 0
            ' Long division of the 15-byte number by 24, with key(14) most significant. Current
            ' stays below 24, so current * 256 has a zero low byte and Xor acts as addition.
            ' Example: current 1 and key(j) 10 give 266, so key(j) becomes 11 and current 2.
            For j As Integer = 14 To 0 Step -1
                current = current * 256 Xor key(j)
                key(j) = CByte(current \ 24)
                current = current Mod 24
            Next
            ' The last remainder, 0 to 23, picks one Digits character.
            chars(i) = Digits(current)
        Next
        Return New String(chars)
    End Function
End Class
