Imports System.Runtime.CompilerServices
Imports DACommon
Imports HelperLibrary

''' <summary>
''' The admin program's message boxes. Each message is written to the log file; it is shown unless
''' the service's settings suppress messages, and a message marked forceShow is always shown.
''' </summary>
Public Module AdvMessageBoxExt

    ''' <summary>
    ''' Asking with forceShow skips the settings read entirely. If no data access is set up yet, or
    ''' reading the settings throws, the message counts as not suppressed, so a box still appears.
    ''' </summary>
    Private Function Suppressed(ByVal forceShow As Boolean) As Boolean
        If forceShow Then Return False
        Try
            Return CommonData.DataAccess IsNot Nothing AndAlso CommonData.DataAccess.Settings.SuppressMessages
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Information and Warning map to the same icons, and every other value falls through to the
    ''' Error icon.
    ''' </summary>
    Private Function ToIcon(ByVal icon As AdvMessageBoxIcon) As MessageBoxIcon
        Select Case icon
            Case AdvMessageBoxIcon.Information
                Return MessageBoxIcon.Information
            Case AdvMessageBoxIcon.Warning
                Return MessageBoxIcon.Warning
            Case Else
                Return MessageBoxIcon.Error
        End Select
    End Function

    ''' <summary>
    ''' The Extension attribute lets callers write ex.Show(). This form takes the program's product
    ''' name as caption, the Error icon and no forceShow.
    ''' </summary>
    <Extension()>
    Public Sub Show(ByVal ex As Exception)
        Show(ex, Application.ProductName, AdvMessageBoxIcon.Error, False)
    End Sub

    Public Sub Show(ByVal ex As Exception, ByVal caption As String)
        Show(ex, caption, AdvMessageBoxIcon.Error, False)
    End Sub

    Public Sub Show(ByVal ex As Exception, ByVal caption As String, ByVal forceShow As Boolean)
        Show(ex, caption, AdvMessageBoxIcon.Error, forceShow)
    End Sub

    Public Sub Show(ByVal ex As Exception, ByVal caption As String, ByVal icon As AdvMessageBoxIcon)
        Show(ex, caption, icon, False)
    End Sub

    ''' <summary>
    ''' The exception goes to the log before the suppression check, so it is recorded even when no
    ''' box appears. The box itself shows only ex.Message.
    ''' </summary>
    Public Sub Show(ByVal ex As Exception, ByVal caption As String, ByVal icon As AdvMessageBoxIcon, ByVal forceShow As Boolean)
        DALogReport.WriteLine(ex)
        If Not Suppressed(forceShow) Then MessageBox.Show(ex.Message, caption, MessageBoxButtons.OK, ToIcon(icon))
    End Sub

    ''' <summary>
    ''' Plain text defaults to the Information icon, while the exception overloads default to Error.
    ''' </summary>
    Public Sub Show(ByVal text As String, ByVal caption As String)
        Show(text, caption, AdvMessageBoxIcon.Information, False)
    End Sub

    Public Sub Show(ByVal text As String, ByVal caption As String, ByVal icon As AdvMessageBoxIcon)
        Show(text, caption, icon, False)
    End Sub

    ''' <summary>
    ''' The log line puts the caption in brackets. For example, caption "Save" and text "Done" give
    ''' "[Save]: Done".
    ''' </summary>
    Public Sub Show(ByVal text As String, ByVal caption As String, ByVal icon As AdvMessageBoxIcon, ByVal forceShow As Boolean)
        DALogReport.WriteLine(String.Format("[{0}]: {1}", caption, text))
        If Not Suppressed(forceShow) Then MessageBox.Show(text, caption, MessageBoxButtons.OK, ToIcon(icon))
    End Sub
End Module
