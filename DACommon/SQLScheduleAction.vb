' Runs one SQL statement as a scheduled action. The constructor binds ActionWork to
' ExecuteCommand, which sends the command through DataAccess.ExecuteCommand with the action's
' timeout. A command containing "DeleteLog" is wrapped in CommonDataAccess.BeginClearingDBLog and
' EndClearingDBLog. Any failure is stored in Error and logged instead of being thrown. Equality
' requires both base equality and the same command text.
Imports EBLP.CommonLib
Imports EBLP.LibraryInterface
Imports HelperLibrary
Imports System.Threading

''' <summary>
''' Represents a scheduled SQL action that can be added inside Schedule List.
''' </summary>
''' <remarks></remarks>
Public Class SQLScheduleAction
    Inherits ScheduleEngine.ScheduleAction
    Implements IEquatable(Of SQLScheduleAction)

#Region " Constant Fields "
    Private Const typeStrField As String = "SQL Task"
#End Region

#Region " Fields "
    Private _Command As String
    ''' <summary>
    ''' Nothing means "use the default". The first run stores 1800, so that value stays visible
    ''' afterward. The value ends up in SqlCommand.CommandTimeout, which is in seconds.
    ''' </summary>
    Private _DefaultTimeout As Integer?

    Private isDeleteLog As Boolean
#End Region

#Region " Properties "
    Public Property DefaultTimeout() As Integer?
        Get
            Return _DefaultTimeout
        End Get
        Set(ByVal value As Integer?)
            _DefaultTimeout = value
        End Set
    End Property

    ''' <summary>Command to execute.</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Command() As String
        Get
            Return _Command
        End Get
        Set(ByVal value As String)
            _Command = value
            ' The match on "DeleteLog" is case-sensitive. Assigning a command without that text
            ' clears the flag.
            isDeleteLog = Not String.IsNullOrEmpty(value) AndAlso value.Contains("DeleteLog")
        End Set
    End Property
#End Region

#Region " Constructors "
    Public Sub New()
        Me.New(String.Empty)
    End Sub

    Public Sub New(ByVal command As String)
        Me.Command = command
        ' ActionWork is what the scheduler runs, so every run of this action executes the current
        ' Command.
        Me.ActionWork = New ThreadStart(AddressOf ExecuteCommand)
    End Sub
#End Region

#Region " Methods "
    Public Sub ExecuteCommand()
        Try
            ' An empty command runs nothing and records no error.
            If String.IsNullOrEmpty(Command) Then Exit Sub

            If Not Me.DefaultTimeout.HasValue Then Me.DefaultTimeout = 1800

            Try
                If isDeleteLog Then Call CommonDataAccess.BeginClearingDBLog()

                ' The default arguments skip the cache in both directions, and the returned
                ' DataSet is discarded.
                Call DataAccess.ExecuteCommand(Command, , , Me.DefaultTimeout.Value)
            Finally
                ' EndClearingDBLog runs whenever Begin was attempted, even if Begin itself or the
                ' command threw.
                If isDeleteLog Then Call CommonDataAccess.EndClearingDBLog()
            End Try
        Catch exc As Exception
            Me.Error = exc
            DALogReport.WriteLine(exc)
        End Try
    End Sub
#End Region

#Region " Properties "
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return typeStrField
        End Get
    End Property
#End Region

#Region " Overrides "
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim item As SQLScheduleAction = TryCast(obj, SQLScheduleAction)

        If obj Is Nothing Then Return False
        If item IsNot Nothing Then Return SQLScheduleActionEquals(item)
        Return MyBase.Equals(obj)
    End Function

    Public Overloads Function SQLScheduleActionEquals(ByVal other As SQLScheduleAction) As Boolean
        If other Is Nothing Then Return False
        ' The command comparison is ordinal and case-sensitive.
        If MyBase.Equals(CType(other, ScheduleEngine.ScheduleAction)) AndAlso _
            Command.Equals(other.Command) Then Return True

        Return False
    End Function

#Region " IEquatable(Of SQLScheduleAction) Members "

    Private Overloads Function Equals1(ByVal other As SQLScheduleAction) As Boolean Implements IEquatable(Of SQLScheduleAction).Equals
        Return SQLScheduleActionEquals(other)
    End Function

#End Region

#End Region

End Class
