' Schedule action that runs EX.SyncAll with the data access object given at construction. The
' constructor enables the action and points ActionWork at StartSync. ActionID and ActionName
' return fixed values, and their setters discard whatever is assigned.
Imports HelperLibrary
Imports FenteNia

Public Class EXScheduleAction
	Inherits ScheduleEngine.ScheduleAction
	Implements IEquatable(Of EXScheduleAction)

	Private _settings As EvtaRioServerDataAccess
	Private Const typeStrField As String = "EX Schedule Action"

	Public Sub New(ByVal Settings As EvtaRioServerDataAccess)
		_settings = Settings
		Me.Enabled = True
		Me.ActionWork = AddressOf Me.StartSync

	End Sub

	Private Sub StartSync()
		EX.SyncAll(_settings)
	End Sub

	Public Overrides Property ActionID() As Integer
		Get
			Return 1
		End Get
		Set(ByVal value As Integer)

		End Set
	End Property

	Public Overrides Property ActionName() As String
		Get
			Return "EX Sync"
		End Get
		Set(ByVal value As String)

		End Set
	End Property

	Public Overrides ReadOnly Property TypeStr() As String
		Get
			Return typeStrField
		End Get
	End Property

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Dim other As EXScheduleAction = TryCast(obj, EXScheduleAction)
		If obj Is Nothing Then Return False
		If other IsNot Nothing Then
			Return EXScheduleActionEquals(other)
		Else
			Return MyBase.Equals(obj)
		End If
	End Function

	''' <summary>
	''' Any two non-null EXScheduleAction instances compare equal, so a schedule that compares
	''' actions treats all of them as one action.
	''' </summary>
	Public Overloads Function EXScheduleActionEquals(ByVal other As EXScheduleAction) As Boolean Implements IEquatable(Of EXScheduleAction).Equals

		If other Is Nothing Then Return False
		Return True

	End Function

End Class
