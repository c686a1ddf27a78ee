' Synchronizes users' statuses for each organization through ExchangeEngine and SyncEngine,
' reading templates, users and settings through EvtaRioServerDataAccess and writing results to its
' log tables. SyncAll tests the connection, loads every organization's template and calls Sync for
' each one. Sync initializes ExchangeEngine and attaches data-access methods to SyncEngine's
' shared events for the length of the run. It then runs one SyncEngine per eligible user and
' buffers the per-user results before writing a log header and its lines. Templates are saved and
' deleted through one stored call, and its Action item picks the operation.
Imports HelperLibrary
Imports DACommon
Imports FenteNia

Public Class EX

	''' <summary>
	''' Raised by Sync only when useEvents is True, with Nothing as the sender. The Double is a
	''' percentage, and a handler sets the Boolean Tag to False to stop the run.
	''' </summary>
	Public Shared Event EventProgress As EventHandler(Of EventArgs(Of Double, Boolean))

#Region "Connection"

	Public Shared Function TestConnection(ByVal da As EvtaRioServerDataAccess) As Boolean
		Dim daSettings As JalvoBexSettings = da.Settings
		Return TestConnection(daSettings.EXServer, daSettings.EXDomainName, daSettings.EXUsername, daSettings.EXPassword)
	End Function

	''' <summary>
	''' Any exception from ExchangeEngine is reported as False rather than propagated, and the
	''' settings-based overload inherits this through delegation.
	''' </summary>
	Public Shared Function TestConnection(ByVal serviceURL As String, ByVal domainName As String, ByVal username As String, ByVal password As String) As Boolean
		Try
			Return ExchangeEngine.TestConnection(serviceURL, domainName, username, password)
		Catch err As Exception
			Return False
		End Try
	End Function

#End Region

#Region "Template"

	''' <summary>
	''' AllOrganizations is sent as the only filter item; SyncAll passes 0 and other callers default
	''' to 1. SyncAll passes the keys of the returned dictionary to Sync as organizationSys.
	''' </summary>
	Public Shared Function GetTemplates(ByVal da As EvtaRioServerDataAccess, Optional ByVal AllOrganizations As Integer = 1) As Dictionary(Of Integer, EXTemplate)
		Dim list As New ArrayList(Of Item)
		list.Add(New Item("AllOrganizations", AllOrganizations))
		Return EXTemplate.GetTemplates(da.EX_GetEXTemplateHeader(list))
	End Function

	Public Shared Sub DeleteTemplate(ByVal organizationSys As Integer, ByVal da As EvtaRioServerDataAccess)
		Dim list As New ArrayList(Of Item)
		' Action 2, sent with only OrganizationSys, sets this call apart from SaveTemplate's
		' Action 0 and 1 on the same stored call.
		list.Add(New Item("Action", 2))
		list.Add(New Item("OrganizationSys", organizationSys))
		da.EX_InsertUpdateEXTemplateHeader(list)
	End Sub

	Public Shared Sub SaveTemplate(ByVal organizationSys As Integer, ByVal template As EXTemplate, ByVal da As EvtaRioServerDataAccess)
		Dim list As New ArrayList(Of Item)
		' Action is 1 when the template already HasTemplate and 0 otherwise, so one call covers
		' both an existing and a new template row.
		If (template.HasTemplate) Then
			list.Add(New Item("Action", 1))
		Else
			list.Add(New Item("Action", 0))
		End If
		list.Add(New Item("AutoFreeSyncStatus", template.AutoFreeSyncStatus))
		list.Add(New Item("AutoFreeReturnStatus", template.AutoFreeReturnStatus))
		list.Add(New Item("AutoOutOfOfficeSyncStatus", template.AutoOutOfOfficeSyncStatus))
		list.Add(New Item("AutoOutOfOfficeReturnStatus", template.AutoOutOfOfficeReturnStatus))
		list.Add(New Item("AutoBusySyncStatus", template.AutoBusySyncStatus))
		list.Add(New Item("AutoBusyReturnStatus", template.AutoBusyReturnStatus))
		list.Add(New Item("AutoTentativeReturnStatus", template.AutoTentativeReturnStatus))
		list.Add(New Item("AutoTentativeSyncStatus", template.AutoTentativeSyncStatus))
		list.Add(New Item("AutoFreeReturn", template.AutoFreeReturn))
		list.Add(New Item("AutoFreeSync", template.AutoFreeSync))
		list.Add(New Item("AutoTentativeReturn", template.AutoTentativeReturn))
		list.Add(New Item("AutoTentativeSync", template.AutoTentativeSync))
		list.Add(New Item("AutoOutOfOfficeSync", template.AutoOutOfOfficeSync))
		list.Add(New Item("AutoOutOfOfficeReturn", template.AutoOutOfOfficeReturn))
		list.Add(New Item("AutoBusyReturn", template.AutoBusyReturn))
		list.Add(New Item("AutoBusySync", template.AutoBusySync))
		list.Add(New Item("NumberOfDays", template.NumberOfDays))
		list.Add(New Item("OrganizationSys", organizationSys))
		list.Add(New Item("ShowLocationWithStatus", template.ShowLocationWithStatus))
		list.Add(New Item("SetCommentForPrivateEvents", template.SetCommentForPrivateEvents))
		list.Add(New Item("SetCommentForPersonalEvents", template.SetCommentForPersonalEvents))
		list.Add(New Item("SetCommentForConfidentialEvents", template.SetCommentForConfidentialEvents))
		list.Add(New Item("SyncAll", template.SyncAll))
		list.Add(New Item("ContactSysList", template.ContactSysList))

		da.EX_InsertUpdateEXTemplateHeader(list)
	End Sub

#End Region

#Region "Sync"

	''' <summary>
	''' ForExchange is fixed at 1. Sync reads only the first table, which must provide ContactSys,
	''' UserSys, UserName and Email.
	''' </summary>
	Private Shared Function GetUsers(ByVal da As EvtaRioServerDataAccess, ByVal organizationSys As Integer) As DataSet
		Dim list As New ArrayList(Of Item)
		list.Add(New Item("OrganizationSys", organizationSys))
		list.Add(New Item("ForExchange", 1))
		Return da.EX_GetOrganizationUsers(list)
	End Function

	''' <summary>
	''' Returns Nothing unless returnLog is True. The overall status stays OK even when users fail.
	''' It becomes Warning only on a cancel from a progress handler, and FatalError only when setup
	''' or the loop itself throws; in that case a single error header is written and no per-user
	''' lines are.
	''' </summary>
	Public Shared Function Sync(ByVal organizationSys As Integer, ByVal template As EXTemplate, ByVal da As EvtaRioServerDataAccess, Optional ByVal useEvents As Boolean = False, Optional ByVal returnLog As Boolean = False) As EXLogLine
		Dim status As LogStatusType = LogStatusType.OK
		Dim counterOK As Integer = 0
		Dim counterNoMatch As Integer = 0
		Dim counterNoAccess As Integer = 0
		Dim counterError As Integer = 0
		Dim total As Integer = 0
		' Results are buffered because InsertLogLine needs the header id, which exists only after
		' the summary header is inserted below.
		Dim logHeader As New DataTable
		logHeader.Columns.Add("UserSys", GetType(Integer))
		logHeader.Columns.Add("Username")
		logHeader.Columns.Add("LogLineType", GetType(LogLineType))
		logHeader.Columns.Add("LogStatusType", GetType(LogStatusType))
		logHeader.Columns.Add("Message")
		logHeader.Columns.Add("DetailMessage")
		Dim summary As String
		Try
			'determine contacts to sync
			Dim contactSysList As New List(Of Integer)
			If (Not template.SyncAll) Then
				' This list is used only when SyncAll is False; for example, "12;;7;" gives 12 and
				' 7. A non-numeric entry makes Convert.ToInt32 throw, which ends the run as
				' FatalError.
				Dim stringContacts() As String = template.ContactSysList.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
				For Each stringContact As String In stringContacts
					contactSysList.Add(Convert.ToInt32(stringContact))
				Next
			End If
			'initialize service & provider
			Dim daSettings As JalvoBexSettings = da.Settings
			ExchangeEngine.Initialize(daSettings.EXServer, daSettings.EXDomainName, daSettings.EXUsername, daSettings.EXPassword)

			'set up delegates from server methods
			AddHandler SyncEngine.EventGetFutureStatuses, AddressOf da.EX_GetFutureStatuses
			AddHandler SyncEngine.EventRemoveFutureStatusAsync, AddressOf da.EX_RemoveFutureStatuses
			AddHandler SyncEngine.EventSetFutureStatusAsync, AddressOf da.EX_SetFutureStatuses

			'start the process
			Dim ds As DataSet = GetUsers(da, organizationSys)
			If (Not ds Is Nothing) Then
				total = ds.Tables(0).Rows.Count
				Dim dr As DataRow
				Dim contactSys As Integer
				Dim userSys As Integer
				Dim userName As String
				Dim email As String
				For i As Integer = 0 To total - 1
					dr = ds.Tables(0).Rows(i)
					contactSys = CType(dr("ContactSys"), Integer)
					userSys = CType(dr("UserSys"), Integer)
					userName = CType(dr("UserName"), String)
					' Rows with no email are skipped silently, with no counter change and no log
					' line, but they still count in total for progress.
					If (dr("Email") Is DBNull.Value) Then Continue For
					email = CType(dr("Email"), String)
					If (template.SyncAll OrElse contactSysList.Contains(contactSys)) Then
						Dim engine As New SyncEngine(contactSys, userSys, userName, template, email)

						'then sync the user
						Try
							' A failure for one user is caught here, so the loop goes on to the
							' next user.
							engine.Start()
							counterOK += 1
							logHeader.Rows.Add(userSys, userName, LogLineType.EXUser, LogStatusType.OK, "Successfully Sync", _
											   String.Format("{0} Updated, {1} Added, {2} Removed", engine.CounterUpdated, engine.CounterAdded, engine.CounterRemoved))
						Catch mosex As Exception
							' Failures are classified by exact message text, and any other wording
							' falls through to Unknown Error.
							If (mosex.Message = "The SMTP address has no mailbox associated with it.") Then
								logHeader.Rows.Add(userSys, userName, LogLineType.EXUser, LogStatusType.FatalError, "No User Match", "Cannot find account for this user on Exchange Server")
								counterNoMatch += 1
							ElseIf (mosex.Message = "The specified folder could not be found in the store.") Then
								logHeader.Rows.Add(userSys, userName, LogLineType.EXUser, LogStatusType.FatalError, "Access Denied", "Cannot access user's calendar")
								counterNoAccess += 1
							Else
								logHeader.Rows.Add(userSys, userName, LogLineType.EXUser, LogStatusType.FatalError, "Unknown Error", AdvMessageBox.PrintExceptionRec(mosex))
								counterError += 1
							End If
						End Try

						If (useEvents) Then
							' The value comes from index i after the user is processed, so with
							' total 4 the users report 0, 25, 50 and 75, and 100 is never sent.
							Dim ea As New EventArgs(Of Double, Boolean)(i * 100 / total, True)
							RaiseEvent EventProgress(Nothing, ea)
							' When a handler sets Tag to False, the remaining users are not
							' processed, and the header still records the counts gathered so far.
							If (Not ea.Tag) Then
								status = LogStatusType.Warning
								Exit For
							End If
						End If
					End If
				Next
			End If

		Catch err As Exception
			' The Return in this Catch still runs Finally, so the handlers are detached on this
			' path too.
			status = LogStatusType.FatalError

			da.InsertLogHeader(template.OrganizationName, LogHeaderType.Exchange, status, "Unknown Error", AdvMessageBox.PrintExceptionRec(err), organizationSys)
			If (returnLog) Then
				Return New EXLogLine(Date.Now, template.OrganizationName, LogHeaderType.Exchange.ToString, status.ToString, "Unknown Error", AdvMessageBox.PrintExceptionRec(err))
			Else
				Return Nothing
			End If
		Finally
			'detach delegates
			RemoveHandler SyncEngine.EventGetFutureStatuses, AddressOf da.EX_GetFutureStatuses
			RemoveHandler SyncEngine.EventRemoveFutureStatusAsync, AddressOf da.EX_RemoveFutureStatuses
			RemoveHandler SyncEngine.EventSetFutureStatusAsync, AddressOf da.EX_SetFutureStatuses

		End Try

		summary = String.Format("{0} Users Synchronized", counterOK)
		Dim details As String = String.Format("{0} OK,{1} No Match,{2} No Access,{3} Error", counterOK, counterNoMatch, counterNoAccess, counterError)
		' headerId links each buffered line to this header, and it is written even after a cancel.
		Dim headerId As Integer = da.InsertLogHeader(template.OrganizationName, LogHeaderType.Exchange, status, summary, details, organizationSys)
		Dim logReturn As EXLogLine = Nothing
		If (returnLog) Then
			logReturn = New EXLogLine(Date.Now, template.OrganizationName, _
													LogHeaderType.Exchange.ToString, status.ToString, _
													summary, details)
		End If

		For Each dr As DataRow In logHeader.Rows
			da.InsertLogLine(headerId, dr("Username"), dr("LogLineType"), dr("LogStatusType"), dr("Message"), dr("DetailMessage"), _
							 dr("UserSys"), template.OrganizationName, LogHeaderType.Exchange, status, summary, details)
			If (returnLog) Then
				logReturn.lines.Add(New EXLogLine(Date.Now, CType(dr("Username"), String), CType(dr("LogLineType"), LogLineType).ToString, CType(dr("LogStatusType"), LogStatusType).ToString, CType(dr("Message"), String), CType(dr("DetailMessage"), String)))
			End If
		Next
		Return logReturn

	End Function

	Public Shared Sub SyncAll(ByVal da As EvtaRioServerDataAccess)
		Try
			' A failed connection writes one FatalError header with organizationSys 0 and skips
			' every organization.
			If (Not TestConnection(da)) Then
				da.InsertLogHeader("Automatic Sync", LogHeaderType.Exchange, LogStatusType.FatalError, "Cannot Connect To Exchange", "Please verify the exchange server settings.", 0)
				Exit Sub
			End If

			Dim templates As Dictionary(Of Integer, EXTemplate) = GetTemplates(da, 0)
			For Each p As KeyValuePair(Of Integer, EXTemplate) In templates
				' Sync is called without events or a returned log. An exception escaping one Sync
				' ends the loop here, so later organizations are not synced and only the report
				' file below records it.
				Sync(p.Key, p.Value, da)
			Next
		Catch err As Exception
			DACommon.DALogReport.WriteLine("[Unhandled Exception]: " & AdvMessageBox.PrintExceptionRec(err), False)
		End Try

	End Sub

#End Region

End Class
