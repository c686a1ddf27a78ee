Imports System.IO

Namespace LibraryInterface

    ''' <summary>
    ''' A trace listener that writes to FileName. When the file reaches MaxFileSize it becomes
    ''' FileName.1 (older pieces move up one number) and a new file starts; PiecesCount files are
    ''' kept in all. Nothing is written while Enabled is False.
    ''' </summary>
    Public Class TextLogWriterTraceListener
        Inherits TraceListener

        Private writer As StreamWriter
        Private ReadOnly sync As New Object
        ''' <summary>
        ''' True when the next Write begins a new line, so the date and thread prefix is written
        ''' once per line: Write("a") then WriteLine("b") gives one prefix before "ab".
        ''' </summary>
        Private atLineStart As Boolean = True

        Public ReadOnly Property FileName As String
        ''' <summary>
        ''' In bytes: 52428800 is 50 × 1024 × 1024, so a file rolls over once it reaches 50 MiB.
        ''' </summary>
        Public Property MaxFileSize As Integer = 52428800
        Public Property PiecesCount As Integer = 5
        Public Property Enabled As Boolean = True

        Public Sub New(ByVal fileName As String, ByVal name As String)
            MyBase.New(name)
            Me.FileName = Path.GetFullPath(fileName)
        End Sub

        Public Overrides Sub Write(ByVal message As String)
            If Not Enabled OrElse message Is Nothing Then Exit Sub
            SyncLock sync
                ' The file is opened on the first write and again after each RollOver or Close.
                ' Append keeps earlier text, and ReadWrite sharing lets other programs read the
                ' file while it is open.
                If writer Is Nothing Then
                    Directory.CreateDirectory(Path.GetDirectoryName(FileName))
                    writer = New StreamWriter(New FileStream(FileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
                End If
                If atLineStart Then
                    Dim prefix As String = String.Empty
                    If TraceOutputOptions.HasFlag(TraceOptions.DateTime) Then prefix &= Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff ")
                    If TraceOutputOptions.HasFlag(TraceOptions.ThreadId) Then prefix &= "[" & Threading.Thread.CurrentThread.ManagedThreadId & "] "
                    writer.Write(prefix)
                End If
                writer.Write(message)
                atLineStart = message.EndsWith(Environment.NewLine)
                ' Checked after writing, so a file may pass MaxFileSize by up to one message.
                If writer.BaseStream.Length >= MaxFileSize Then RollOver()
            End SyncLock
        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            Write(message & Environment.NewLine)
        End Sub

        Private Sub RollOver()
            writer.Close()
            writer = Nothing
            ' Runs from the highest piece down so no piece is overwritten before it has moved.
            ' With PiecesCount 5, .4 is deleted, .3 to .1 become .4 to .2, then FileName becomes
            ' .1, leaving five files.
            For piece As Integer = PiecesCount - 1 To 1 Step -1
                Dim older As String = FileName & "." & piece
                If Not File.Exists(older) Then Continue For
                If piece + 1 >= PiecesCount Then File.Delete(older) Else File.Copy(older, FileName & "." & (piece + 1), True)
            Next
            If PiecesCount > 1 Then File.Copy(FileName, FileName & ".1", True)
            ' With PiecesCount 1 the file is simply deleted. The next Write starts a new one
            ' because writer is Nothing.
            File.Delete(FileName)
        End Sub

        Public Overrides Sub Flush()
            SyncLock sync
                If writer IsNot Nothing Then writer.Flush()
            End SyncLock
        End Sub

        Public Overrides Sub Close()
            SyncLock sync
                If writer IsNot Nothing Then writer.Close()
                writer = Nothing
            End SyncLock
        End Sub

        ''' <summary>Opens the log file in the program the system gives for it.</summary>
        Public Function OpenLogFile() As Boolean
            Try
                ' Flushed first so the opened file shows everything written so far. Any failure,
                ' including in the flush, gives False.
                Flush()
                Process.Start(FileName)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace
