' Holds one log record returned by EX.Sync when returnLog is True. A summary entry's lines list
' holds one child entry per user result, with every value already converted to a string.
Imports DACommon
Imports System.Collections.Generic

Public Class EXLogLine

	Public RunTime As DateTime
	Public Name As String
	Public Type As String
	Public Status As String
	Public Message As String
	Public Detail As String
	Public lines As New List(Of EXLogLine)

	Public Sub New(ByVal RunTime As DateTime, ByVal name As String, ByVal type As String, _
				   ByVal status As String, ByVal message As String, ByVal detail As String)
		Me.RunTime = RunTime
		Me.Name = name
		Me.Type = type
		Me.Status = status
		Me.Message = message
		Me.Detail = detail
	End Sub

End Class
