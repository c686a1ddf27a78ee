Imports EBLP.CommonLib
Imports HelperLibrary

''' <summary>
''' Shared status and message texts. Each getter returns a constant, so changing a literal changes
''' the value every caller receives.
''' </summary>
Public Class StatusMessages

    Public Shared ReadOnly Property None() As String
        Get
            Const lngStatus As String = ""
            Return lngStatus
        End Get
    End Property


    Public Shared ReadOnly Property Printing() As String
        Get
            ' A local Const is fixed when the code is built, so no caller can change these texts
            ' at run time. Editing one means rebuilding, and every caller then gets the new
            ' wording.
            Const lngStatus As String = "Printing"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property EDIing() As String
        Get
            ' The returned text is spelled exactly as the property name here. Several getters
            ' below differ from their names, so check the literal, not the name, before matching
            ' stored text.
            Const lngStatus As String = "EDIing"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property CreatingPDF() As String
        Get
            ' CreatingPDF returns "Creating PDF", with a space the property name lacks.
            Const lngStatus As String = "Creating PDF"
            Return lngStatus
        End Get
    End Property
    ''' <summary>
    ''' The property is named EMailed but returns "Emailed". Default String comparison is
    ''' case-sensitive, so callers matching text must use the literal's casing.
    ''' </summary>
    Public Shared ReadOnly Property EMailed() As String
        Get
            Const lngStatus As String = "Emailed"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property EDIed() As String
        Get
            Const lngStatus As String = "EDIed"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property Emailing() As String
        Get
            Const lngStatus As String = "Emailing"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property NotProcessed() As String
        Get
            ' The text has a space, "Not Processed", unlike the property name NotProcessed.
            Const lngStatus As String = "Not Processed"
            Return lngStatus
        End Get
    End Property


    Public Shared ReadOnly Property Assigned() As String
        Get
            Const lngStatus As String = "Assigned"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property ErrorMessage() As String
        Get
            ' ErrorMessage returns just "Error", so a search for the property name's wording will
            ' not find values built from it.
            Const lngStatus As String = "Error"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property Cancelled() As String
        Get
            Const lngStatus As String = "Cancelled"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property Printed() As String
        Get
            ' "Printed" here and "Printed Successfully" further down are separate texts. Code that
            ' tests for a finished print must compare against the one actually stored.
            Const lngStatus As String = "Printed"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property Completed() As String
        Get
            Const lngStatus As String = "Completed"
            Return lngStatus
        End Get
    End Property

    Public Shared ReadOnly Property NoPrintTemplate() As String
        Get
            ' From here on the local is named strMessage instead of lngStatus. The local's name
            ' has no effect on the returned value.
            Const strMessage As String = "No Print Template"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property PrintTemplateNotFound() As String
        Get
            Const strMessage As String = "Print Template Not Found"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property NoDataToPrint() As String
        Get
            Const strMessage As String = "No Data To Print"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property NoPrinterSpecified() As String
        Get
            Const strMessage As String = "No Printer Specified"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property InvalidPrinterSys() As String
        Get
            ' The text adds "Specified" after PrinterSys, a word the property name does not carry.
            Const strMessage As String = "Invalid PrinterSys Specified"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property InvalidDriverName() As String
        Get
            Const strMessage As String = "Invalid Driver Name"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property InvalidDeviceName() As String
        Get
            Const strMessage As String = "Invalid Device Name"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property InvalidPort() As String
        Get
            Const strMessage As String = "Invalid Port"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property DatabaseConnectionFailed() As String
        Get
            Const strMessage As String = "Database Connection Failed"
            Return strMessage
        End Get
    End Property

    'Final state of records
    Public Shared ReadOnly Property PrintedSuccessfully() As String
        Get
            ' Each pair of Successfully and Failed getters returns a different literal, so a
            ' record carries exactly one of the two texts for a given outcome.
            Const strMessage As String = "Printed Successfully"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property EmailedSuccessfully() As String
        Get
            Const strMessage As String = "Emailed Successfully"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property EmailingFailed() As String
        Get
            Const strMessage As String = "Emailing Failed"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property PrintingFailed() As String
        Get
            Const strMessage As String = "Printing Failed"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property PrinterInactive() As String
        Get
            Const strMessage As String = "Printer Inactive"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property EDISiteInactive() As String
        Get
            Const strMessage As String = "EDI Site Inactive"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property EDISefFileMissing() As String
        Get
            ' The text uses "SEF" in capitals while the property name uses Sef.
            Const strMessage As String = "EDI SEF File Missing"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property EDIAliasPartnumberMissing() As String
        Get
            Const strMessage As String = "EDI Alias Partnumber Missing"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property EDIAliasUPCMissing() As String
        Get
            Const strMessage As String = "EDI Alias UPC Missing"
            Return strMessage
        End Get
    End Property

    Public Shared ReadOnly Property EDISuccessfully() As String
        Get
            ' The text reads "EDI Sent Successfully", which includes a word missing from the name
            ' EDISuccessfully.
            Const StrMessage As String = "EDI Sent Successfully"
            Return StrMessage
        End Get
    End Property

    ''' <summary>
    ''' Records a status change through the UpdateDispatchQueueStatus procedure. Status is sent as
    ''' the enum's Int32 value, not its name.
    ''' </summary>
    Public Shared Sub UpdateStatusMessage(ByVal DispatchQueueSysString As String, ByVal lngStatus As AvailableStatusTypes, _
                                          Optional ByVal strStatusMessage As String = "", _
                                          Optional ByVal resetDateTimeInsered As Boolean = False, _
                                          Optional ByVal NumberOfRetries As Integer = 0)
        ' Each Item pairs a parameter name with its value. The whole list goes to
        ' CommonDataAccess.PrepareParameters, and its output is appended after the procedure name
        ' in the SQL text.
        Dim itmPath As New ArrayList(Of Item)

        ' The string is passed on as given; no check for Nothing or empty input is made here.
        itmPath.Add(New Item("DispatchQueueSysString", DispatchQueueSysString))
        ' Convert.ToInt32 turns the enum member into its underlying number. For a member declared
        ' with value 4, Status carries 4.
        itmPath.Add(New Item("Status", Convert.ToInt32(lngStatus)))
        ' The message is free text. The optional default is used whenever the caller passes none,
        ' so every call still sends a Message item.
        itmPath.Add(New Item("Message", strStatusMessage))
        ' The key is spelled ResetDateTimeInserted while the argument is resetDateTimeInsered. The
        ' key text, not the argument name, is what reaches PrepareParameters.
        itmPath.Add(New Item("ResetDateTimeInserted", resetDateTimeInsered))
        ' The count defaults to 0 when omitted, so a status update without a retry count still
        ' sends this parameter with a value.
        itmPath.Add(New Item("NumberOfRetries", NumberOfRetries))

        ' doNotCache and enforceOnline are both True, so this always runs against the database.
        ' The result is discarded, and a Nothing result from no returned rows is not treated as
        ' failure.
        DataAccess.ExecuteCommand("EXEC UpdateDispatchQueueStatus " & CommonDataAccess.PrepareParameters(itmPath), True, True)
    End Sub

End Class
