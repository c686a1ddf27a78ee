' Runs stored procedures for chat server, TAPI, status, export template, AD template and version
' data. Each call builds an "Exec" command string, appends the PrepareParameters output for an
' ArrayList of Item name/value pairs, and runs it through the inherited DataAccess object. Most
' methods simply pass the caller's list through, but a few build the list themselves from typed
' arguments. ValidateOrganizationsChatServerAndPortNumber chains a read and a write: it reads the
' stored chat server and port, compares them with EvtaRioSettings, and writes the configured
' values back only when they differ.
Imports DACommon
Imports HelperLibrary

''' <summary>
''' Relies on CommonDataAccess for DataAccess, PrepareParameters, Settings and the list-taking
''' GetLogHeaderType, and supplies its own anomaly procedure name through the
''' GetAnomalyProcedureName override.
''' </summary>
Public Class EvtaRioServerDataAccess : Inherits CommonDataAccess

#Region " Ribbon static caller methods "

    Public Function GetOrganizationsChatServerAndPortNumber() As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_GetOrganizationsChatServerAndPortNumber ")
    End Function

    Public Function UpdateOrganizationsChatServerAndPortNumber(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_UpdateOrganizationsChatServerAndPortNumber " + PrepareParameters(Parameters))
    End Function

    ''' <summary>
    ''' Does nothing when the query returns no DataSet, no tables or zero rows, so a missing row is
    ''' never inserted here. Only the first row is compared.
    ''' </summary>
    Public Sub ValidateOrganizationsChatServerAndPortNumber()
        Dim chatServer As String
        Dim chatServerPort As Integer?

        Dim ChatServerPortNumberTable As DataSet
        ChatServerPortNumberTable = GetOrganizationsChatServerAndPortNumber()

        If Not ChatServerPortNumberTable Is Nothing Then
            If ChatServerPortNumberTable.Tables.Count > 0 Then
                If ChatServerPortNumberTable.Tables(0).Rows.Count <> 0 Then
                    ' Field(Of String) yields Nothing for a database null, and VB's string <>
                    ' treats Nothing as an empty string, so a null server counts as equal to an
                    ' empty configured address.
                    chatServer = ChatServerPortNumberTable.Tables(0).Rows(0).Field(Of String)("ChatServer")
                    ' A stored null port is read as an empty value and treated as different.
                    chatServerPort = ChatServerPortNumberTable.Tables(0).Rows(0).Field(Of Integer?)("ChatServerPort")

                    ' OrElse short-circuits, so chatServerPort.Value is read only after HasValue
                    ' is known to be True. Example: stored port 5000 with configured port 5001
                    ' makes the third test True and triggers the update even when the servers
                    ' match.
                    If (chatServer <> EvtaRioSettings.ChatServerAddress OrElse Not chatServerPort.HasValue OrElse chatServerPort.Value <> EvtaRioSettings.ChatTCPPort) Then

                        Dim parameters As New ArrayList(Of Item)()

                        parameters.Add(New Item("ChatServer", EvtaRioSettings.ChatServerAddress))

                        parameters.Add(New Item("ChatServerPort", EvtaRioSettings.ChatTCPPort))

                        ' The returned DataSet is discarded, and there is no Try block here, so a
                        ' failing update surfaces to whoever called the validation.
                        UpdateOrganizationsChatServerAndPortNumber(parameters)
                    End If

                End If
            End If
        End If

    End Sub

    Public Function GetOrganizationsTAPIServerSettings() As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_GetOrganizationsTAPIServerSettings ")
    End Function

    Public Function UpdateOrganizationsTAPIServerSettings(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_UpdateOrganizationsTAPIServerSettings " + PrepareParameters(Parameters))
    End Function

    Public Function UpdateChatStatus(ByVal Parameters As ArrayList(Of Item)) As DataSet
        ' Unlike most procedures here, it has no dbo. prefix, so SQL Server resolves the name
        ' against the caller's default schema. UpdateChatStatusAsync sends the same text.
        Return DataAccess.ExecuteCommand("Exec UpdateChatStatus " + PrepareParameters(Parameters))
    End Function

    Public Function SetStatusForTAPI(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_SetStatusForTAPI " + PrepareParameters(Parameters))
    End Function

    ''' <summary>
    ''' Adds ContactSys then ChatStatus and delegates to the list overload, so both overloads send
    ''' the same command.
    ''' </summary>
    Public Function UpdateChatStatus(contactSys As Integer, chatStatus As Boolean) As DataSet
        Dim parameters As New ArrayList(Of Item)
        parameters.Add(New Item("ContactSys", contactSys))
        parameters.Add(New Item("ChatStatus", chatStatus))
        Return UpdateChatStatus(parameters)
    End Function

    ''' <summary>
    ''' Builds the same two parameters as the synchronous overload but runs them through
    ''' ExecuteNonQueryAsync, so no DataSet comes back. The callback and stateObject are passed
    ''' through unchanged, and the IAsyncResult is returned to the caller.
    ''' </summary>
    Public Function UpdateChatStatusAsync(contactSys As Integer, chatStatus As Boolean, callback As EventHandler(Of EventArgs(Of Object, Exception)), Optional stateObject As Object = Nothing) As IAsyncResult
        Dim parameters As New ArrayList(Of Item)
        parameters.Add(New Item("ContactSys", contactSys))
        parameters.Add(New Item("ChatStatus", chatStatus))
        Return DataAccess.ExecuteNonQueryAsync("Exec UpdateChatStatus " + PrepareParameters(parameters), callback, stateObject)
    End Function

#End Region '" Ribbon static caller methods "

#Region " Batch exports "

    ''' <summary>
    ''' Adds IsEvtaRioServer = 1 to the base query's parameters. Unlike the template readers below,
    ''' enforceOnline defaults to False here.
    ''' </summary>
    Public Overloads Function GetLogHeaderType(Optional enforceOnline As Boolean = False) As DataSet
        Dim Parameters As New ArrayList(Of Item)
        Parameters.Add(New Item("IsEvtaRioServer", 1))

        ' MyBase binds this call to the base class's list-taking overload, not to any override in
        ' a derived class.
        Return MyBase.GetLogHeaderType(Parameters, enforceOnline)
    End Function

    ''' <summary>
    ''' Like UpdateChatStatus, this procedure name carries no dbo. prefix.
    ''' </summary>
    Public Function EX_GetOrganizationGroups(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec eb_GetOrganizationGroups " + PrepareParameters(Parameters))
    End Function

    Public Function EX_GetFutureStatuses(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_GetFutureStatuses " + PrepareParameters(Parameters))
    End Function

    Public Function EX_RemoveFutureStatuses(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_FutureStatusRemove " + PrepareParameters(Parameters))
    End Function

    Public Function EX_SetFutureStatuses(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_SetFutureStatus " + PrepareParameters(Parameters))
    End Function

    Public Function EX_GetAvailableStatuses(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_GetAvailableStatuses " + PrepareParameters(Parameters))
    End Function

    Public Function EX_GetEXTemplateHeader(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_GetEXTemplateHeader " + PrepareParameters(Parameters))
    End Function

    Public Function EX_InsertUpdateEXTemplateHeader(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_InsertUpdateEXTemplateHeader " + PrepareParameters(Parameters))
    End Function

    Public Function EX_GetOrganizationUsers(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("Exec dbo.eb_GetOrganizationUsers " + PrepareParameters(Parameters))
    End Function

#End Region

#Region " Anomaly "

    ''' <summary>
    ''' The text ends with a space, matching every other command prefix built in this class.
    ''' </summary>
    Protected Overrides Function GetAnomalyProcedureName() As String
        Return "Exec LogAnomaly "
    End Function

#End Region

#Region " Instance "

    ''' <summary>
    ''' The settings object goes straight to the base constructor. EvtaRioSettings later casts the
    ''' inherited Settings back to this same type.
    ''' </summary>
    Public Sub New(ByVal daSettings As JalvoBexSettings)
        MyBase.New(daSettings)
    End Sub

    Public ReadOnly Property EvtaRioSettings() As JalvoBexSettings
        Get
            ' DirectCast throws if Settings holds anything other than a JalvoBexSettings.
            Return DirectCast(Settings, JalvoBexSettings)
        End Get
    End Property

#End Region

#Region " Called from ADTemplateForm "

    ''' <summary>
    ''' Passes False as the second ExecuteCommand argument, as the header and line readers do. Its
    ''' enforceOnline defaults to False, while theirs defaults to True.
    ''' </summary>
    Public Function GetADItemType(Optional enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_GetADItemType ", False, enforceOnline)
    End Function

    Public Function GetADTemplateHeader(ByVal Parameters As ArrayList(Of Item), Optional enforceOnline As Boolean = True) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_GetADTemplateHeader " + PrepareParameters(Parameters), False, enforceOnline)
    End Function

    Public Function GetADTemplateLine(ByVal Parameters As ArrayList(Of Item), Optional enforceOnline As Boolean = True) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_GetADTemplateLine " + PrepareParameters(Parameters), False, enforceOnline)
    End Function

    Public Function InsertUpdateADTemplateHeader(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_InsertUpdateADTemplateHeader " + PrepareParameters(Parameters))
    End Function

    Public Function InsertUpdateADTemplateLine(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_InsertUpdateADTemplateLine " + PrepareParameters(Parameters))
    End Function

    Public Function DeleteADTemplateHeader(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_DeleteADTemplateHeader " + PrepareParameters(Parameters))
    End Function

    Public Function DeleteADTemplateLine(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_DeleteADTemplateLine " + PrepareParameters(Parameters))
    End Function

    Public Function GetContactList(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_GetContactList " + PrepareParameters(Parameters))
    End Function

    ''' <summary>
    ''' The same single-item list keyed by OrganizationSys drives both deletes. The header is
    ''' deleted first, so if that call throws, the line delete never runs. Any exception is shown in
    ''' a message box and not rethrown, so the caller cannot tell whether the clear succeeded.
    ''' </summary>
    Public Sub ClearTemplate(organizationSys As Integer)
        Try
            Dim parameters As New ArrayList(Of Item)
            parameters.Add(New Item("OrganizationSys", organizationSys))
            DeleteADTemplateHeader(parameters)
            DeleteADTemplateLine(parameters)
        Catch ex As Exception
            AdvMessageBox.Show(ex)
        End Try
    End Sub

#End Region

#Region " Called from VersionCheckForm "

    ''' <summary>
    ''' Takes no parameters; the trailing space is kept only for consistency with the other command
    ''' prefixes.
    ''' </summary>
    Public Function GetVersionCheck() As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_VersionCheck ")
    End Function

#End Region
End Class
