' Sends all logging through System.Diagnostics.Trace to one shared TextLogWriterTraceListener,
' which is created lazily. Every read or write member first calls CheckInit. If nothing has called
' Init yet, the first use builds a listener that writes to "<product name>Session.log" beside the
' entry assembly. Calling Init again switches files: it unregisters and closes the old listener
' before it registers the new one, so this class never has two of its listeners registered at
' once. PrintExceptionRec turns an exception and its chain of inner exceptions into text.
Imports System.Text
Imports System.Diagnostics
Imports System.IO
Imports HelperLibrary
Imports EBLP.LibraryInterface

''' <summary>
''' Control class for logging DA functions.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class DALogReport
#Region " Class Variables "
    Private Shared traceListener As TextLogWriterTraceListener

#End Region

#Region " Class Methods "
    ''' <summary>
    ''' The default log path comes from the entry assembly, not this one. For example, an entry
    ''' assembly at C:\App\Tool.exe whose product name is "Tool" logs to C:\App\ToolSession.log.
    ''' </summary>
    Public Shared Sub Init()
        Dim index As Integer
        Dim auxString As String = Reflection.Assembly.GetExecutingAssembly.Location
        index = auxString.LastIndexOf("\")

        If auxString.IndexOf("\") <> index Then
            auxString = auxString.Substring(0, index)
        End If
        Init(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location), _
                        String.Format("{0}Session.log", AssemblyDetails.GetProductName(Reflection.Assembly.GetEntryAssembly))), 52428800)
    End Sub

    Public Shared Sub Init(ByVal filename As String, Optional ByVal maxFileSize As Integer = 52428800)
        ' The old listener is removed from Trace before it is closed, so later writes don't reach
        ' a closed writer.
        If traceListener IsNot Nothing Then
            Trace.Listeners.Remove(traceListener)
            traceListener.Close()
            traceListener = Nothing
        End If
        traceListener = New TextLogWriterTraceListener(filename, System.Diagnostics.Process.GetCurrentProcess.ProcessName)
        ' Each entry asks for the date and time, the thread id and the call stack.
        traceListener.TraceOutputOptions = TraceOptions.DateTime Or TraceOptions.ThreadId Or TraceOptions.Callstack

        traceListener.MaxFileSize = maxFileSize
        traceListener.PiecesCount = 5

        Trace.Listeners.Add(traceListener)
        ' Only the exact value "1" turns autoflush on, and a missing setting turns it off.
        ' Trace.AutoFlush is process-wide, so this also affects every other registered listener.
        If System.Configuration.ConfigurationManager.AppSettings("AutoFlush") = "1" Then Trace.AutoFlush = True Else Trace.AutoFlush = False
        ' This banner is written after the listener is added, so it is the first line of the new
        ' file.
        Trace.WriteLine(String.Format("************** Set Working File '{0}' with max size= {1} **************", traceListener.FileName, traceListener.MaxFileSize))
    End Sub

    ''' <summary>
    ''' Lazy setup, so any member can be called without an explicit Init.
    ''' </summary>
    Private Shared Sub CheckInit()
        If traceListener Is Nothing Then Init()
    End Sub

    Public Shared Property FileName() As String
        Get
            CheckInit()
            Return traceListener.FileName
        End Get
        Set(ByVal value As String)
            ' Setting the file name re-runs Init with the default maximum size, which drops any
            ' size given to an earlier Init call.
            Init(value)
        End Set
    End Property

    Public Shared Property Enabled() As Boolean
        Get
            CheckInit()
            Return traceListener.Enabled
        End Get
        Set(ByVal value As Boolean)
            CheckInit()
            traceListener.Enabled = value
        End Set
    End Property

    Public Shared Sub Write(ByVal message As String)
        CheckInit()
        Trace.Write(message)
    End Sub

    ''' <summary>
    ''' The exception is formatted by AdvMessageBox.PrintExceptionRec, not by this class's own
    ''' PrintExceptionRec.
    ''' </summary>
    Public Shared Sub Write(ByVal ex As Exception)
        CheckInit()
        Trace.Write(AdvMessageBox.PrintExceptionRec(ex))
    End Sub

    Public Shared Sub WriteIf(ByVal condition As Boolean, ByVal value As Object)
        CheckInit()
        Trace.WriteIf(condition, value)
    End Sub

    Public Shared Sub WriteIf(ByVal condition As Boolean, ByVal message As String)
        CheckInit()
        Trace.WriteIf(condition, message)
    End Sub

    ''' <summary>
    ''' A null or empty message gives an empty line. With appendStackTrace, the current stack
    ''' follows on a new line, and that stack includes this method's own frame.
    ''' </summary>
    Public Shared Sub WriteLine(ByVal message As String, Optional ByVal appendStackTrace As Boolean = False)
        CheckInit()
        Dim tmp As String = String.Empty

        If Not String.IsNullOrEmpty(message) Then tmp &= message
        If appendStackTrace Then
            tmp &= String.Format("{0}Stack Trace: {1}", Environment.NewLine, Environment.StackTrace)
        End If

        Trace.WriteLine(tmp)
    End Sub

    Public Shared Sub WriteLine(ByVal ex As Exception)
        CheckInit()
        Trace.WriteLine(AdvMessageBox.PrintExceptionRec(ex))
    End Sub

    Public Shared Sub WriteLine(ByVal value As Object)
        CheckInit()
        Trace.WriteLine(value)
    End Sub

    Public Shared Sub WriteLineIf(ByVal condition As Boolean, ByVal value As Object)
        CheckInit()
        Trace.WriteLineIf(condition, value)
    End Sub

    Public Shared Sub WriteLineIf(ByVal condition As Boolean, ByVal message As String)
        CheckInit()
        Trace.WriteLineIf(condition, message)
    End Sub

    Public Shared Function OpenLogFile() As Boolean
        CheckInit()
        Return traceListener.OpenLogFile()
    End Function

    ''' <summary>
    ''' Recurses once for each inner exception. An exception with one inner exception gives its own
    ''' block, a blank line, "InnerException&gt;&gt;" and then the inner block. The type line is
    ''' always present; Message, Source and StackTrace lines appear only when they are not null. A
    ''' null exception gives an empty string.
    ''' </summary>
    Public Shared Function PrintExceptionRec(ByVal ex As Exception) As String

        If ex Is Nothing Then Return String.Empty
        Dim builder As New StringBuilder

        If ex.Message IsNot Nothing Then builder.AppendLine(String.Format("Message: {0}", ex.Message))
        builder.AppendLine(String.Format("ExceptionType: {0}", ex.GetType))
        If ex.Source IsNot Nothing Then builder.AppendLine(String.Format("Source: {0}", ex.Source))
        If ex.StackTrace IsNot Nothing Then builder.AppendLine(String.Format("StackTrace: {0}", ex.StackTrace))

        builder.AppendLine()
        If ex.InnerException IsNot Nothing Then
            builder.AppendLine("InnerException>>")
            builder.AppendLine(PrintExceptionRec(ex.InnerException))
        End If

        Return builder.ToString
    End Function
#End Region

End Class
