' Collects the values shared across the program: SQL fragments, user-facing message text, an enum
' of directory item kinds, limits and timeouts, UI colors, date and time patterns, registry key
' templates and help page names. Every member is a Const or a Shared ReadOnly property, so callers
' read it through the class name without creating an instance. Command strings come in two forms.
' EXEC prefixes are completed by appending arguments, and statements with {0} or {1} placeholders
' are filled with String.Format before they run. HelpPage, declared after Global ends, maps help
' topics to page names and anchors inside the compiled help files named here.
Imports System.Globalization
Imports System.Drawing

''' <summary>
''' Holds no instance members, so each value is reached as Global.Name; the brackets let the
''' reserved word Global serve as the class name.
''' </summary>
Public Class [Global]
#Region "Database Queries"
    ''' <summary>
    ''' Each EXEC prefix ends in a space so the caller can append the parameter list straight after
    ''' it. For example, DB_UsersRemove &amp; "5" becomes "EXEC dbo.eb_UsersRemove 5"; without the
    ''' space the procedure name would run into the first argument.
    ''' </summary>
    Public Const DB_InsertUpdateUser As String = "EXEC dbo.eb_InsertUpdateUser "
    Public Const DB_UsersRemove As String = "EXEC dbo.eb_UsersRemove "
    Public Const DB_CheckUserExists As String = "EXEC dbo.eb_CheckUserExists "
    Public Const DB_LoginCheck As String = "EXEC dbo.LoginCheck "
    Public Const DB_GetContactInformation As String = "EXEC dbo.eb_GetContactInformation "
    Public Const DB_SendEmail As String = "EXEC dbo.eb_SendEmail "
    Public Const DB_GetUserContacts As String = "EXEC dbo.eb_GetUserContacts "
    Public Const DB_GetOrganizationList As String = "EXEC dbo.eb_GetOrganizationList "
    Public Const DB_SetSession As String = "EXEC dbo.SetSession "
    Public Const DB_VersionCheck As String = "EXEC dbo.eb_VersionCheck "
    Public Const DB_DeleteEDISite As String = "EXEC dbo.DeleteEDISite "
    Public Const DB_InsertUpdateEDISite As String = "EXEC dbo.os_InsertUpdateEDISites "
    ''' <summary>
    ''' Procedures written without the dbo. prefix are resolved by SQL Server through the connecting
    ''' login's default schema, so they depend on that setting where the qualified names do not.
    ''' </summary>
    Public Const DB_InsertUpdateEDIDocument As String = "EXEC os_InsertUpdateEDIDocument "
    Public Const DB_EDIProcess810Invoice As String = "EXEC os_EDI_Process_810_Invoice "
    Public Const DB_EDIProcess810InvoiceDetail As String = "EXEC os_EDI_Process_810_Invoice_Detail "
    Public Const DB_InsertUpdateDispatchQueue As String = "EXEC InsertUpdateDispatchQueue "
    Public Const DB_ManageNextDeliveryMethod As String = "EXEC ManageNextDeliveryMethod "
    Public Const DB_GetVendor997Status As String = "EXEC os_GetVendor997Status "
    Public Const DB_DeleteEDIDocument As String = "EXEC DeleteEDIDocument "
    Public Const DB_GetEDIDocumentSys As String = "EXEC os_GetEDIDocumentSys "
    Public Const DB_UpdateDispatchQueueStatus As String = "EXEC UpdateDispatchQueueStatus "
    Public Const DB_OSSendEmail As String = "EXEC os_SendEmail "
    Public Const DB_GetSecurityKeys As String = "EXEC GetSecurityKeys "
    Public Const DB_InsertUpdateSecurityKey As String = "EXEC InsertUpdateSecurityKeys "
    Public Const DB_InsertUpdateSytariaServerStatistics As String = "EXEC InsertUpdateSytariaServerStatistics "
    ''' <summary>
    ''' Unlike its neighbours, this is a complete statement with no trailing space or placeholder.
    ''' It returns one row with a single column named Date, holding the database server's clock
    ''' rather than the local machine's.
    ''' </summary>
    Public Const DB_GetServerDate As String = "SELECT GetDate() as Date"

    ''' <summary>
    ''' T-SQL keywords are case-insensitive, so the "Exec" spelling used here and below behaves the
    ''' same as "EXEC".
    ''' </summary>
    Public Const DB_InsertUpdateDispatchQueueEmail As String = "Exec dbo.InsertUpdateDispatchQueueEmail "
    'Query to Continous Import site
    Public Const DB_GetContinuousImportTypes As String = "EXEC dbo.os_GetContinuousImportTypes "
    Public Const DB_InsertUpdateContImportSite As String = "EXEC dbo.os_InsertUpdateContinuousImportSites "
    Public Const DB_DeleteContImportSite As String = "EXEC os_DeleteContinuousImportSites "
    Public Const DB_GetContinuousImportSites As String = "EXEC dbo.os_GetContinuousImportSites "


    Public Const DB_GetMonthlyFrequencyType As String = "EXEC dbo.GetMonthlyFrequencyType "
    Public Const DB_GetDailyFrequencyType As String = "EXEC dbo.GetDailyFrequencyType "
    Public Const DB_GetRecurrentType As String = "EXEC dbo.GetRecurrentType "
    Public Const DB_GetSchedule As String = "EXEC dbo.GetSchedule "
    Public Const DB_GetScheduleAction As String = "EXEC dbo.GetScheduleAction "
    Public Const DB_GetScheduleActionType As String = "EXEC dbo.GetScheduleActionType "
    Public Const DB_GetScheduleHistory As String = "EXEC dbo.GetScheduleHistory "
    Public Const DB_GetScheduleType As String = "EXEC dbo.GetScheduleType "
    Public Const DB_GetWeekDay As String = "EXEC dbo.GetWeekDay "
    Public Const DB_GetWeekOrder As String = "EXEC dbo.GetWeekOrder "
    Public Const DB_InsertScheduleHistory As String = "EXEC dbo.InsertScheduleHistory "
    Public Const DB_InsertUpdateSchedule As String = "EXEC dbo.InsertUpdateSchedule "
    Public Const DB_InsertUpdateScheduleAction As String = "EXEC dbo.InsertUpdateScheduleAction "
    Public Const DB_UpdateScheduleAction As String = "EXEC dbo.UpdateScheduleAction "
    Public Const DB_DeleteSchedule As String = "EXEC dbo.DeleteSchedule "
    Public Const DB_DeleteScheduleAction As String = "EXEC dbo.DeleteScheduleAction "
    Public Const DB_GetLogHeaderType As String = "EXEC dbo.GetLogHeaderType "
    Public Const DB_GetLogStatusType As String = "EXEC dbo.GetLogStatusType "
    Public Const DB_DeleteLog As String = "EXEC dbo.DeleteLog "
    Public Const DB_InsertLogLine As String = "EXEC dbo.InsertLogLine "
    Public Const DB_InsertLogHeader As String = "EXEC dbo.InsertLogHeader "
    Public Const DB_GetLogLineType As String = "EXEC dbo.GetLogLineType "
    Public Const DB_GetLogHeader As String = "EXEC dbo.GetLogHeader "
    Public Const DB_GetLogLine As String = "EXEC dbo.GetLogLine "

    'Autodistributor
    Public Const DB_DeleteADTemplateLine As String = "EXEC dbo.eb_DeleteADTemplateLine "
    Public Const DB_DeleteADTemplateHeader As String = "EXEC dbo.eb_DeleteADTemplateHeader "
    Public Const DB_InsertUpdateADTemplateLine As String = "EXEC dbo.eb_InsertUpdateADTemplateLine "
    Public Const DB_InsertUpdateADTemplateHeader As String = "EXEC dbo.eb_InsertUpdateADTemplateHeader "
    Public Const DB_GetADTemplateLine As String = "EXEC dbo.eb_GetADTemplateLine "
    Public Const DB_GetADTemplateHeader As String = "EXEC dbo.eb_GetADTemplateHeader "
    Public Const DB_GetADItemType As String = "EXEC dbo.eb_GetADItemType "

    'Future Status
    Public Const DB_GetContactList As String = "EXEC dbo.eb_GetContactList "
    Public Const DB_GetDispatchQueueStatus As String = "EXEC dbo.GetDispatchQueueStatus "


    ''' <summary>
    ''' The {0} value goes in without quotes, so it must be a number:
    ''' String.Format(DB_SetMaintenanceMode, 1) gives "UPDATE Sites SET MaintenanceModeEnabled = 1".
    ''' There is no WHERE clause, so every row in Sites receives the value.
    ''' </summary>
    Public Const DB_SetMaintenanceMode As String = "UPDATE Sites SET MaintenanceModeEnabled = {0}"
    Public Const DB_UpdateLastEDISiteRun As String = "UPDATE EDISites SET LastRun = GetDate() WHERE EDISiteSys = {0}"
    ''' <summary>
    ''' The error text comes first and the site key second. The text lands inside single quotes
    ''' while the key stays bare, so String.Format(DB_UpdateLastEDIError, "Timeout", 7) yields
    ''' LastError = 'Timeout' WHERE EDISiteSys = 7.
    ''' </summary>
    Public Const DB_UpdateLastEDIError As String = "UPDATE EDISites SET LastError = '{0}' WHERE EDISiteSys = {1}"
    ''' <summary>
    ''' Reads the flag from a single row; because DB_SetMaintenanceMode writes the same value to
    ''' every row, any row returned reflects the last setting.
    ''' </summary>
    Public Const DB_GetMaintenanceMode As String = "SELECT TOP 1 MaintenanceModeEnabled FROM Sites "
    'DispatchServers
    Public Const DB_DispatchServerQueueMaintenance As String = "EXEC dbo.DispatchServerQueueMaintenance "
    ''' <summary>
    ''' The server name is placed inside quotes, so it is compared as text.
    ''' </summary>
    Public Const DB_GetDispatchServerByDispatchServerName As String = "SELECT * FROM DispatchServers WHERE DispatchServerName = '{0}'"
    ''' <summary>
    ''' The address in {0} is quoted as text, while the port in {1} is bare and must be numeric;
    ''' pass them in that order.
    ''' </summary>
    Public Const DB_GetDispatchServerByDispatchServerIPAndPort As String = "SELECT * FROM DispatchServers WHERE DispatchServerIP = '{0}' AND DispatchServerPort = {1}"
    Public Const DB_InsertUpdateDispatchServers As String = "EXEC dbo.InsertUpdateDispatchServers "
    Public Const DB_GetEDISites As String = "Exec os_GetEDISites "


    'DispatchServerPrinters
    Public Const DB_UpdateDispatchServerPrinters As String = "Exec UpdateDispatchServerPrinters "
    Public Const DB_PermDeletePrinter As String = "Exec os_PermDeletePrinter "
    Public Const DB_DeactivatePrinter As String = "Exec DeleteDispatchServerPrinters "
    Public Const DB_DispatchServerPrintersCheckNew As String = "EXEC DispatchServerPrintersCheck "
    Public Const DB_GetDispatchServerPrinters As String = "EXEC GetDispatchServerPrinters "
    Public Const DB_DispatchServerPrintersDateUpdatedCheck As String = "EXEC DispatchServerPrintersDateUpdatedCheck "
    Public Const DB_GetWarehouseList As String = "Exec os_GetWarehouseList "
    ''' <summary>
    ''' TemplateSys is inserted unquoted, and the query returns two columns, PaperSize then
    ''' Orientation.
    ''' </summary>
    Public Const DB_GetPaperSizeFromTemplate As String = "SELECT PaperSize,Orientation FROM Templates WHERE TemplateSys= {0}"
    Public Const DB_InsertUpdateDispatchServerPrinters As String = "Exec InsertUpdateDispatchServerPrinters "
    Public Const DB_ReprintJob As String = "Exec ReprintJob "



    'For BoardDataSet Queue Tableadapter
    Public Const DB_QueueRefresh As Integer = 0
    Public Const DB_GetJobToProcess As Integer = 1
    ''' <summary>
    ''' The row stays and only CurrentValue is zeroed, while DB_PermDeleteSecurityKey below removes
    ''' the row; MsgConfirmDeleteKey and MsgConfirmPermDeleteKey are the matching confirmation
    ''' texts.
    ''' </summary>
    Public Const DB_DeleteSecurityKey As String = "UPDATE SecurityKeys SET CurrentValue = 0 WHERE SecurityKeySys = {0}" 'just set it to 0 in the database instead of delete
    ''' <summary>
    ''' Takes no arguments and looks up one site by a fixed SiteSys key. ISNULL returns
    ''' SiteShortName when SiteName is NULL, and the alias keeps the result column named SiteName
    ''' either way.
    ''' </summary>
    Public Const DB_GetDefaultSiteName As String = "SELECT ISNULL(SiteName,SiteShortName) as SiteName From Sites WHERE SiteSys=100000"

    Public Const DB_PermDeleteSecurityKey As String = "DELETE FROM SecurityKeys WHERE SecurityKeySys = {0}"

    'Updating Last Run of Continuous Import Sites
    Public Const DB_UpdateLastContSiteRun As String = "UPDATE ContinuousImportSites SET LastRun = GetDate() WHERE ContinuousImportSiteSys = {0}"
    Public Const DB_UpdateLastContSiteError As String = "UPDATE ContinuousImportSites SET LastError = '{0}' WHERE ContinuousImportSiteSys = {1}"

    'Future Status
    Public Const DB_GetFutureStatuses As String = "Exec dbo.eb_GetFutureStatuses "
    Public Const DB_FutureStatusRemove As String = "Exec dbo.eb_FutureStatusRemove "
    Public Const DB_SetFutureStatus As String = "Exec dbo.eb_SetFutureStatus "
    Public Const DB_GetAvailableStatuses As String = "Exec dbo.eb_GetAvailableStatuses "


    'Email Template
    Public Const DB_GetEXTemplateHeader As String = "Exec dbo.eb_GetEXTemplateHeader "
    Public Const DB_InsertUpdateEXTemplateHeader As String = "Exec dbo.eb_InsertUpdateEXTemplateHeader "

    'ChatService
    Public Const DB_GetOrganizationUsers As String = "Exec dbo.eb_GetOrganizationUsers "
    Public Const DB_GetOrganizationGroups As String = "Exec eb_GetOrganizationGroups "
    Public Const DB_UpdateChatStatus As String = "Exec UpdateChatStatus "

    'IP Phone
    Public Const DB_SetStatusForTAPI As String = "Exec dbo.eb_SetStatusForTAPI "

    'Server Settings
    Public Const DB_GetOrganizationsChatServerAndPortNumber As String = "Exec dbo.eb_GetOrganizationsChatServerAndPortNumber "
    Public Const DB_UpdateOrganizationsChatServerAndPortNumber As String = "Exec dbo.eb_UpdateOrganizationsChatServerAndPortNumber "

    'GetOrganizationsTAPIServerSettings
    Public Const DB_GetOrganizationsTAPIServerSettings As String = "Exec dbo.eb_GetOrganizationsTAPIServerSettings "
    Public Const DB_UpdateOrganizationsTAPIServerSettings As String = "Exec dbo.eb_UpdateOrganizationsTAPIServerSettings "


#End Region
#Region "AD Query"
    ''' <summary>
    ''' ADO.NET replaces the |DataDirectory| token with the application's data directory when the
    ''' connection opens, so the database file must sit there. The Jet 4.0 OLE DB provider exists
    ''' only as a 32-bit component, so a process using this string has to run as 32-bit.
    ''' </summary>
    Public Const ADB_Connection As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=|DataDirectory|\SyncAD.mdb;Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
#End Region
#Region "Error Messages"
    Public Const DB_EnterLockError As String = "Warning: timeout to enter locked object."
    Public Const ErrDBError As String = "DB Error Occurred."
    Public Const ErrLoginFirstDB As String = "You must login first to the Database."
    Public Const ErrLoginFirstAD As String = "You must login first to the Active Directory."
    Public Const ErrStatusFirst As String = "You must select status first."
    Public Const ErrInvalidDBUser As String = "Invalid Database User Name and Password."
    Public Const ErrInvalidADUser As String = "Invalid ActiveDirectory User Name and Password."
    Public Const ErrInvalidAutoLogin As String = "Invalid User Name and Password for auto login."
    Public Const ErrEmptyUser As String = "User Name and Password can not be empty."
    Public Const ErrInvalidDate As String = "Invalid date. End Date cannot be before Start Date."
    Public Const ErrInvalidValue As String = "Invalid value."
    Public Const ErrMinRefreshInterval As String = "The refresh interval must be at least 30 seconds."
    Public Const ErrMinMiniColumnNumber As String = "The minimum number of columns is one."
    Public Const ErrConnectionFailed As String = "Test connection failed."
    Public Const ErrAtleastOneColumn As String = "You must at least select one column."
    Public Const ErrAtleastOneItem As String = "You must at least select one item."
    ''' <summary>
    ''' The {0} sits just before the closing period of the first line, so callers must format it
    ''' with a fragment that reads naturally there; shown unformatted, the braces appear literally.
    ''' The &amp; _ joins are evaluated at compile time, so the result is still a Const.
    ''' </summary>
    Public Const ErrExpired As String = "Your current version is expired{0}." & vbCrLf & _
                                        "Go to this link to upgrade your version http://upgrade.example"
    Public Const ErrServerIsNotOperational As String = "The Active Directory server connection is unavailable.  Please check your network connection and ensure you have authenticated to the domain or server as an administrator."
    Public Const ErrInvalidDBConnection As String = "Invalid Database connection, please check your settings."
    Public Const ErrUnhandledException As String = "Sorry for the inconvenience. Please contact your administrator about this problem."
    Public Const ErrUnhandledExceptionTerminating As String = "Sorry for the inconvenience. Save your work because the application is closing." & vbCrLf & _
                                                              "Please contact your administrator about this problem."
    ''' <summary>
    ''' These four strings are message box captions, one per severity, to pair with the Err and Msg
    ''' body texts.
    ''' </summary>
    Public Const ErrErrorHeader As String = "Error"
    Public Const ErrWarningHeader As String = "Warning"
    Public Const ErrInfoHeader As String = "Information"
    Public Const ErrQuestionHeader As String = "Question"

#End Region
#Region "Information Messages"
    Public Const MsgSyncFinished As String = "Synchronization Finished"
    Public Const MsgConnectionSucceeded As String = "Test connection succeeded."
    Public Const MsgHelpDesk As String = "You have successfully submitted a help desk request." & vbCrLf & _
                                         "We will address your concerns as quickly as possible."
    Public Const MsgProgramInTray As String = "EvtaRio application is already running, please check your system tray."

    Public Const MsgUpdating As String = "Updating..."
    Public Const MsgADIsNotInit As String = "AD is not initialized."
    Public Const MsgCustomerHostedVersion As String = "This tool is for Customer-Hosted version only."
    Public Const MsgLogHeaderFailed As String = "Failed to insert log header."

#End Region
#Region "Warning Message"
    Public Const MsgSelectEDISiteToEdit As String = "Select an EDI Site to edit."
    Public Const MsgSelectEDISiteToDelete As String = "Select an EDI Site to delete first."
    Public Const MsgConfirmCancel As String = "Are you sure you want to lose your changes?"
    Public Const MsgSelectScheduleToEdit As String = "Select a Schedule to Edit."
    Public Const MsgSelectScheduleToDelete As String = "Select a Schedule to Delete."
    Public Const MsgSQLStringCannotBeEmpty As String = "Sql Query cannot be empty."
    Public Const MsgNoDataReturn As String = "Query doesn't return Data."
    Public Const MsgEndDateLessThanStartDate As String = "Schedule end date cannot be less than it's start date."
    Public Const MsgConfirmSaveBuiltInTask As String = "Are you sure you want to change this system task?"
    Public Const MsgConfirmSaveBuiltInSchedule As String = "Are you sure you want to change this system schedule?"
    Public Const MsgEnterValidTaskName As String = "Enter a valid task name."
    Public Const MsgEnterValidSQLQuery As String = "Enter a valid sql query."
    Public Const MsgEnterValidNumber As String = "Enter a valid number."
    Public Const MsgEnterValidTaskSchedule As String = "Select a valid schedule."

    Public Const MsgConfirmDeletePrinter As String = "Are you sure you want to permanently delete this Printer?"
    Public Const MsgConfirmDeletePrinterHeader As String = "Confirm Delete Printer"

    Public Const MsgConfirmDeactivatePrinter As String = "Are you sure you want to deactivate this Printer?"
    Public Const MsgConfirmDeactivatePrinterHeader As String = "Confirm Deactivate Printer"

    Public Const MsgSelectWarehouseBeforeSavePrinter As String = "Sorry, but you must first select a Warehouse before you can save this printer."

    Public Const MsgSelectSQLTaskToEdit As String = "Select SQL task to Edit."
    Public Const MsgSelectSQLTaskToProcess As String = "Select SQL task to Process."
    Public Const MsgSelectSQLTaskToDelete As String = "Select SQL task first to delete."
    Public Const MsgScheduleDoesNotExist As String = "Cannot load the schedule of this task."
    Public Const MsgConfirmDeleteSQLTask As String = "Are you sure you want to delete this SQL task?"
    Public Const MsgConfirmDeleteKey As String = "Are you sure you want to delete this key?"
    Public Const MsgConfirmPermDeleteKey As String = "Are you sure you want to permanently delete this key?"
    Public Const MsgSQLTaskNotProcesed As String = "The SQL task was not Processed."
    Public Const MsgSQLTaskProcesed As String = "The SQL Task was Processed Successfully."
    Public Const MsgSQLTaskValidated As String = "The command was validated successfully."
    ''' <summary>
    ''' Each {0} in this group must be filled with String.Format before display: the first takes the
    ''' name of what is not running, the next two take a start time and a port number.
    ''' </summary>
    Public Const MsgServiceIsNotCurrentlyRunning As String = "{0} is not currently running."
    Public Const MsgServerStartedAt As String = "Started at {0}"
    Public Const MsgListeningPort As String = "Listening Port: {0}"
    Public Const MsgServiceStopped As String = "Stopped."
    Public Const MsgServiceStarted As String = "Started."
    Public Const MsgServiceStarting As String = "Service is Starting."

    'Messageboxes that appear in various Settings Tabs
    Public Const MsgRequiredScheduleName As String = "Schedule name is required."
    Public Const MsgRestartRequired As String = "To Save your changes the service must be restarted, are you sure you want to save?"
    Public Const MsgCloseMainWindowAndOpenSelectForm As String = "Are you sure you want to close all open forms and open the select service form?"
    Public Const MsgCloseMainWindowAndSelectService As String = "Are you sure you want to close all open forms and load the selected service data?"
    Public Const MsgAdjustSettingsFirst As String = "Please adjust your Settings first."
    Public Const MsgSelectLogTypeFirst As String = "Please select Log Type first."


#End Region
#Region "Enums"
    ''' <summary>
    ''' Members start at 1, so an ADItemType variable left at its default of 0 matches no named
    ''' member. Converting a stored number outside 1 to 7 to this type also succeeds without error,
    ''' so code that branches on it must handle values with no name.
    ''' </summary>
    Public Enum ADItemType
        OU = 1
        User = 2
        Group = 3
        Computer = 4
        Contact = 5
        Printer = 6
        Domain = 7
    End Enum
#End Region
#Region "Constants Values"
    Public Const RootNamespace As String = "http://www.vendor.example"
    ''' <summary>
    ''' The net.pipe scheme is the WCF named-pipe transport, which accepts connections only from the
    ''' same machine; {0} becomes the path after localhost, so each name formatted in gets its own
    ''' endpoint.
    ''' </summary>
    Public Const BaseAddress As String = "net.pipe://localhost/{0}"
    ''' <summary>
    ''' The log lock waits longest and the chat lock shortest; DB_EnterLockError holds the warning
    ''' text for a timed-out lock entry.
    ''' </summary>
    Public Const EnterLockTimeOut As Integer = 30000
    Public Const LogEnterLockTimeOut As Integer = 40000
    Public Const ChatEnterLockTimeOut As Integer = 10000


    Public Const ProductName As String = "EvtaRio"
    Public Const ManufacturerName As String = "Sytaria"
    Public Const Copyright As String = "Copyright 2008"
    Public Const Support As String = "http://support.example/Default.aspx?tabid=66"
    Public Const EmailSupport As String = "help@vendor.example"


#End Region
#Region "Form drawing"
    ''' <summary>
    ''' Radius of the rounded rectangles that are filled with RoundedRectangleInnerColor below.
    ''' </summary>
    Public Const RoundedRectangleRadius As Integer = 15
    'Rect
    Public Shared ReadOnly Property RoundedRectangleInnerColor() As Color
        Get
            ' Colors are exposed as Shared ReadOnly properties because a VB Const cannot hold a
            ' Color structure. Each read returns a fresh value built from red, green and blue,
            ' with alpha fixed at 255, fully opaque.
            Return Color.FromArgb(192, 192, 255)
        End Get
    End Property
    'Calendar Grid
    Public Shared ReadOnly Property CalenderGridColor1() As Color
        Get
            ' Each grid gets a Color1 and Color2 pair; all three pairs start with White and differ
            ' only in the second color.
            Return Color.White
        End Get
    End Property
    Public Shared ReadOnly Property CalenderGridColor2() As Color
        Get
            Return Color.FromArgb(250, 215, 120)
        End Get
    End Property
    'Contact Grid
    Public Shared ReadOnly Property ContactGridColor1() As Color
        Get
            Return Color.White
        End Get
    End Property
    Public Shared ReadOnly Property ContactGridColor2() As Color
        Get
            Return Color.FromArgb(255, 244, 188)
        End Get
    End Property
    'Board grid
    Public Shared ReadOnly Property BoardGridColor1() As Color
        Get
            Return Color.White
        End Get
    End Property
    Public Shared ReadOnly Property BoardGridColor2() As Color
        Get
            ' This value, RoundedRectangleInnerColor and LogHeaderColor are all (192, 192, 255)
            ' but are defined separately, so changing one leaves the others as they are.
            Return Color.FromArgb(192, 192, 255)
        End Get
    End Property
    'Log grid
    Public Shared ReadOnly Property LogHeaderColor() As Color
        Get
            Return Color.FromArgb(192, 192, 255)
        End Get
    End Property
    Public Shared ReadOnly Property LogHeaderErrorColor() As Color
        Get
            ' Error states swap in different colors: headers turn gray (192, 192, 192) instead of
            ' LogHeaderColor's (192, 192, 255), and lines turn (255, 90, 80) instead of white.
            Return Color.FromArgb(192, 192, 192)
        End Get
    End Property
    Public Shared ReadOnly Property LogLineErrorColor() As Color
        Get
            Return Color.FromArgb(255, 90, 80)
        End Get
    End Property
    Public Shared ReadOnly Property LogLineColor() As Color
        Get
            Return Color.White
        End Get
    End Property
    Public Const StatusLength As Integer = 15
    Public Shared ReadOnly Property ComboColor() As Color
        Get
            Return Color.LightBlue
        End Get
    End Property
    Public Shared ReadOnly Property DateEBFormat() As String
        Get
            ' Read from the current culture on every call, so it follows the calling thread's
            ' culture at that moment; under en-US it returns "M/d/yyyy".
            Return DateTimeFormatInfo.CurrentInfo.ShortDatePattern
        End Get
    End Property
    Public Shared ReadOnly Property TimeEBFormat() As String
        Get
            ' Drops the seconds from the culture's long time pattern by deleting the separator and
            ' "ss" together; for en-US, "h:mm:ss tt" with separator ":" becomes "h:mm tt". Replace
            ' removes every match, and a pattern without that exact pair comes back unchanged.
            Dim format As String = DateTimeFormatInfo.CurrentInfo.LongTimePattern
            format = format.Replace(DateTimeFormatInfo.CurrentInfo.TimeSeparator + "ss", "")
            Return format
        End Get
    End Property

#End Region
#Region "Thread Name"
    Public Const TRDSleep As Integer = 500
    Public Const TRDRefreshStatusTries As Integer = 10
    Public Const TRDGetContactStatusCounter As Integer = 60
    ''' <summary>
    ''' Each thread-name string is identical to the name of its own constant.
    ''' </summary>
    Public Const TRDGetMyStatus As String = "TRDGetMyStatus"
    Public Const TRDRefreshStatus As String = "TRDRefreshStatus"
    Public Const TRDRefreshAll As String = "TRDRefreshAll"
    Public Const TRDInitBoard As String = "TRDInitBoard"
    Public Const TRDInitStatusForm As String = "TRDInitStatusForm"
    Public Const TRDSync As String = "TRDSync"

#End Region
#Region "Registry Key"
    ''' <summary>
    ''' The {0} takes the subkey name. The HKEY_LOCAL_MACHINE prefix is the full-path form accepted
    ''' by Microsoft.Win32.Registry.GetValue and SetValue, and writing under that hive normally
    ''' needs administrative rights.
    ''' </summary>
    Public Const SytariaServerRootKey As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\SytariaServer\{0}"
    Public Const EvtaRioServerRootKey As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\{0}"

    ''' <summary>
    ''' Equals SytariaServerRootKey formatted with "Admin", so changing the root path means
    ''' changing both.
    ''' </summary>
    Public Const LocalSytariaServerRootKey As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\SytariaServer\Admin"
    ''' <summary>
    ''' Equals EvtaRioServerRootKey formatted with "Admin". Keep the two in step.
    ''' </summary>
    Public Const LocalEvtaRioServerRootKey As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\Admin"

#End Region

#Region "Online Help"
    ''' <summary>
    ''' HelpPage values name pages inside these compiled help files; an optional anchor after the #
    ''' selects a section of a page.
    ''' </summary>
    Public Const EBHelpFilename As String = "EvtaRioServerHelp.chm"
    Public Const SSHelpFilename As String = "SytariaServerHelp.chm"

#End Region
#Region "Other Constants"

    Public Const EBServiceName As String = "EvtaRio Server Service"
    Public Const SSServiceName As String = "Sytaria Server"
    Public Const MaxStandardColumns As Integer = 6
    Public Const CachedLogHeaderLimit As Integer = 1000
    Public Const MaxLinesPerLogHeader As Integer = 1000
    Public Const MaxUsers As Integer = 50
    ''' <summary>
    ''' The default and the maximum are both in seconds, the same unit as SqlCommand.CommandTimeout,
    ''' so either can be assigned to it without conversion.
    ''' </summary>
    Public Const DefaultTimeoutToExecuteSQLCommand As Integer = 60 'seconds
    Public Const MaxTimeoutToExecuteSQLCommand As Integer = 1800 'seconds (30 minutes)
    ''' <summary>
    ''' The sentinel is the text "0", not an Integer, so comparisons against it must be string
    ''' comparisons.
    ''' </summary>
    Public Const InvalidChatUserName As String = "0"
    Public Const Default_MiniColumnNumber As Integer = 5
    ''' <summary>
    ''' Each default satisfies its minimum: 180 against 30, and 5 against 1. ErrMinRefreshInterval
    ''' and ErrMinMiniColumnNumber spell those minimums out in words, so changing MinRefreshInterval
    ''' or MinMiniColumnNumber means editing those messages too.
    ''' </summary>
    Public Const Default_RefreshInterval As Integer = 180
    Public Const MinRefreshInterval As Integer = 30
    Public Const MinMiniColumnNumber As Integer = 1
    ''' <summary>
    ''' No operation code uses 0, so an unset Integer matches neither insert nor update.
    ''' </summary>
    Public Const OpCode_Insert As Integer = 1
    Public Const OpCode_Update As Integer = 2
    ''' <summary>
    ''' 52428800 is 50 × 1024 × 1024 bytes.
    ''' </summary>
    Public Const DefaultMaxLogFileSize As Integer = 52428800 '50 MB (in bytes)
    ''' <summary>
    ''' With 25 cached items of up to MaxLinesPerLogHeader (1000) lines each, the cache holds at
    ''' most 25,000 lines under the defaults.
    ''' </summary>
    Public Const DefaultMaxLogCachedItems As Integer = 25  'each item can reach the max limit (1000)
    Public Const DefaultLogPiecesCount As Integer = 5  'MaxLogFileSize = MaxLogFileSize * DefaultLogPiecesCount
    Public Const ChatVersion As String = "2.0"

    'Track Messages
    Public Const TrackMessageTimeout As Integer = 10 'sec
    Public Const TimerTrackMessageTimeout As Integer = 5 'sec

    Public Const CompressChatMessageSizeLimit As Integer = 4096 'byte

#End Region
#Region "Date, Time and Timespan Format"
    ''' <summary>
    ''' In .NET custom formats, uppercase Z has no meaning and is copied as a literal, so formatting
    ''' does no UTC conversion; the value must already be UTC for the suffix to hold. The yy
    ''' specifier keeps only two year digits.
    ''' </summary>
    Public Const DateTimeADFormat As String = "yyMMddHHmmssZ"
    ''' <summary>
    ''' Hyphens are literal, but ':' is the culture's time-separator placeholder in .NET formats.
    ''' Pass CultureInfo.InvariantCulture when producing database text, or the output can change
    ''' with the user's culture.
    ''' </summary>
    Public Const DateTimeDBFormat As String = "yyyy-MM-dd HH:mm:ss"
    Public Const DateDBFormat As String = "yyyy-MM-dd"
    Public Const TimeDBFormat As String = "HH:mm:ss"

    ''' <summary>
    ''' Here '/' is the culture's date-separator placeholder, not a literal slash: under a culture
    ''' whose separator is '.', DateOLFormat produces "MM.dd.yyyy" output.
    ''' </summary>
    Public Const DateTimeOLFormat As String = "MM/dd/yyyy HH:mm"
    Public Const DateOLFormat As String = "MM/dd/yyyy"
    Public Const TimeOLFormat As String = "HH:mm"

    ''' <summary>
    ''' Same pattern as TimeOLFormat but a separate constant, so the two can diverge.
    ''' </summary>
    Public Const TimeRegFormat As String = "HH:mm"

#End Region


End Class
    ''' <summary>
    ''' Declared after End Class, so it is a top-level class beside Global, referenced as
    ''' HelpPage.Name. Each value is a page file name, optionally followed by # and an anchor inside
    ''' that page.
    ''' </summary>
    Public Class HelpPage
        Public Const Introduction As String = "introduction.htm"
        Public Const Service As String = "service.htm"
        Public Const Management As String = "management.htm"

        ''' <summary>
        ''' The three dispatch entries share one page: the two anchored ones jump to sections, and
        ''' the plain one opens the page at its top.
        ''' </summary>
        Public Const DispatchQueue As String = "dispatch.htm"
        Public Const DispatchQueueProcessed As String = "dispatch.htm#processed"
        Public Const DispatchQueueUnprocessed As String = "dispatch.htm#unprocessed"

        Public Const Security As String = "security.htm"
        Public Const SecurityConnections As String = "security.htm#connections"
        Public Const SecurityKeys As String = "security.htm#keys"

        Public Const Settings As String = "settings.htm"
        Public Const SettingsDatabase As String = "settings.htm#database"
        Public Const SettingsEmail As String = "settings.htm#email"
        Public Const SettingsQueue As String = "settings.htm#queue"
        Public Const SettingsChat As String = "settings.htm#chat"
        Public Const SettingsADSync As String = "settings.htm#adsync."
        Public Const SettingsADSyncUpdatedFields As String = "settings.htm#updatedfields"
        Public Const SettingsADSyncOptions As String = "settings.htm#options"
        Public Const SettingsTAPI As String = "settings.htm#TAPI"
        Public Const SettingsPrint As String = "settings.htm#print"
        Public Const SettingsEDI As String = "settings.htm#edi"
        Public Const SettingsAdvanced As String = "settings.htm#advanced"

        Public Const Schedules As String = "schedules.htm"
        Public Const SchedulesTasksReferencingSchedule As String = "schedules.htm#tasksinschedule"
        Public Const SchedulesAddEditSchedule As String = "schedules.htm#addeditschedule"
        Public Const SchedulesRunOnce As String = "schedules.htm#runonce"
        Public Const SchedulesOnStartup As String = "schedules.htm#onstartup"
        Public Const SchedulesRecurrent As String = "schedules.htm#recurrent"
        Public Const SchedulesDaily As String = "schedules.htm#daily"
        Public Const SchedulesWeekly As String = "schedules.htm#weekly"
        Public Const SchedulesMonthly As String = "schedules.htm#monthly"

        Public Const Log As String = "log.htm"
        Public Const LogViewActiveLog As String = "log.htm#viewactivelog"
        Public Const LogViewAdminLog As String = "log.htm#viewadminlog"
        Public Const LogViewServiceLog As String = "log.htm#viewservicelog"

        Public Const Emailing As String = "emailing.htm"
        Public Const EmailingProcessed As String = "emailing.htm#processed"
        Public Const EmailingUnprocessed As String = "emailing.htm#unprocessed"

        Public Const SQLTasks As String = "sqltasks.htm"
        Public Const SQLTasksAddEditTask As String = "sqltasks.htm#addedittask"

        Public Const Chat As String = "chat.htm"
        Public Const ChatGeneral As String = "chat.htm#general"
        Public Const ChatUsers As String = "chat.htm#users"

        Public Const ActiveDirectorySync As String = "activedirectorysync.htm"
        Public Const ActiveDirectorySyncSynchronize As String = "activedirectorysync.htm#synchronize"
        Public Const ActiveDirectorySyncManualSyncLog As String = "activedirectorysync.htm#manualsynclog"

        Public Const Printers As String = "printers.htm"
        Public Const PrintersAvailablePrinters As String = "printers.htm#availableprinters"
        Public Const PrintersPrinterDetails As String = "printers.htm#printerdetails"
        Public Const PrintersReassignPrints As String = "printers.htm#reassignprints"
        Public Const PrintersRefreshPrinters As String = "printers.htm#refreshprinters"

        Public Const EDISites As String = "edisites.htm"
        Public Const EDISitesOverview As String = "edisites.htm#overview"
        Public Const EDISitesDetails As String = "edisites.htm#details"

    End Class
