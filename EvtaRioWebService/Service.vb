Imports System.Web.Services.WebService
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Data
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing

<WebService(Namespace:="EvtaRioWebService")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service
    Inherits System.Web.Services.WebService

#Region "WebServiceVars"
    ''' <summary>
    ''' These four constants describe two raw image formats that GetGrTemplateFromImage tells apart
    ''' by buffer length alone. The code expects one byte per pixel, so a buffer of 320*480 = 153600
    ''' bytes uses the first width/height/resolution set and a buffer of 500*550 = 275000 bytes uses
    ''' the second. Any other length produces no template.
    ''' </summary>
    Const _FTRWidth As Integer = 320
    Const _FTRHeight As Integer = 480
    Const _FTRImageResolution As Integer = 500
    Const _DPWidth As Integer = 500
    Const _DPHeight As Integer = 550
    Const _DPImageResolution As Integer = 500
    Const _FTRScanner As Integer = 1
    Const _DPScanner As Integer = 2
#End Region

#Region "User Contact 'GetStatus'"
    ''' <summary>
    ''' Every user and status web method below checks the organization through this function first.
    ''' It runs the authentication procedure with the numeric id and the quoted key, and returns
    ''' True only when the first row's OrganizationValidated column equals 1. A result with no table
    ''' or no row gives False.
    ''' </summary>
    Public Function VerifyOrgSysAndKey(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String) As Boolean
        'Create var strSQL to hold sql statement
        Dim strSQL As String = ""

        ' DBInNum writes the Long as a bare number (0 stays "0" because NullsOK is False). DBIn
        ' wraps the key in single quotes and doubles any quote inside it, so the line reads like
        ' EXEC eb_AuthenticateOrganization 12, 'ab''c' for the key ab'c.
        strSQL = "EXEC eb_AuthenticateOrganization " & DBInNum(lngOrganizationSys) & ", " & DBIn(strOrganizationKey)

        'Return data set from eb_AuthenticateOrganization
        Dim ds As DataSet = WebServiceSQLLoadData(strSQL)

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                If ds.Tables(0).Rows(0).Item("OrganizationValidated") = 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    <WebMethod()> _
    Public Function GetUserStatus(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String, ByVal lngUserSys As Long) As DataSet
        'Verify lngOrganizationSys is a valid value
        If VerifyOrgSysAndKey(lngOrganizationSys, strOrganizationKey) Then
            Dim lngContactSys As Long
            ' GetContactSys returns 0 when the user is not current or its contact belongs to
            ' another organization. That 0 makes this method return Nothing even though the key
            ' was accepted.
            lngContactSys = GetContactSys(lngUserSys, lngOrganizationSys)
            If lngUserSys <> 0 And lngContactSys <> 0 Then
                'Create SQL statement
                Dim strSQL As String = ""
                ' The first argument of eb_GetUserStatuses is always sent as NULL, and only the
                ' contact id is supplied.
                strSQL = "EXEC eb_GetUserStatuses "
                strSQL = strSQL & "NULL, "
                strSQL = strSQL & DBInNum(lngContactSys)

                'Build and fill datatable and return to end user
                Dim dsReturnDataSet As DataSet
                dsReturnDataSet = WebServiceSQLLoadData(strSQL)
                Return dsReturnDataSet
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    <WebMethod()> _
    Public Function GetUserStatusArrayTable(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String, ByVal lngUserSys As Long) As DataRowProxy()
        ' This returns the same data as GetUserStatus, flattened: the first table goes through
        ' DataRowProxy.BuildArray. A Nothing result, from a rejected key or an unknown user,
        ' passes straight through as Nothing. A non-Nothing result must hold at least one table,
        ' because Tables(0) is read without a check.
        Dim ds As DataSet = GetUserStatus(lngOrganizationSys, strOrganizationKey, lngUserSys)
        If Not ds Is Nothing Then
            Dim dt = ds.Tables(0)
            Dim RowProxies As DataRowProxy() = DataRowProxy.BuildArray(dt)
            Return RowProxies
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "User Contact 'GetUsers'"
    <WebMethod()> _
    Public Function GetUsers(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String) As DataSet
        If VerifyOrgSysAndKey(lngOrganizationSys, strOrganizationKey) Then
            ' An id of 0 returns Nothing even if the authentication procedure accepted it.
            If lngOrganizationSys <> 0 Then

                'Create SQL statement
                Dim strSQL As String = ""
                ' eb_GetUserList receives only the organization id. Its result sets come back
                ' unchanged as the tables of the DataSet.
                strSQL = "EXEC eb_GetUserList " & DBInNum(lngOrganizationSys)

                'Build and run command, build dataset and return to end user
                Dim dsReturnDataSet As DataSet
                dsReturnDataSet = WebServiceSQLLoadData(strSQL)
                Return dsReturnDataSet
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    <WebMethod()> _
    Public Function GetUsersArrayTable(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String) As DataRowProxy()
        ' This converts GetUsers' first table in the same way as GetUserStatusArrayTable, and also
        ' passes Nothing through.
        Dim ds As DataSet = GetUsers(lngOrganizationSys, strOrganizationKey)
        If Not ds Is Nothing Then
            Dim dt = ds.Tables(0)
            Dim RowProxies As DataRowProxy() = DataRowProxy.BuildArray(dt)
            Return RowProxies
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "User Contact 'GetStatuses'"
    <WebMethod()> _
    Public Function GetStatuses(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String) As DataSet
        If VerifyOrgSysAndKey(lngOrganizationSys, strOrganizationKey) Then
            If lngOrganizationSys <> 0 Then

                'Create SQL statement
                Dim strSQL As String = ""
                ' Only statuses flagged CurrentValue = 1 for this organization are listed, with
                ' the two columns StatusSys and Status.
                strSQL = "SELECT StatusSys, Status FROM Statuses WHERE CurrentValue = 1 AND OrganizationSys = " & DBInNum(lngOrganizationSys)

                'Build and run command, build dataset and return to end user
                Dim dsReturnDataSet As DataSet
                dsReturnDataSet = WebServiceSQLLoadData(strSQL)
                Return dsReturnDataSet
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    <WebMethod()> _
    Public Function GetStatusesArrayTable(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String) As DataRowProxy()
        ' This converts GetStatuses' first table through DataRowProxy.BuildArray. Nothing from a
        ' rejected key stays Nothing.
        Dim ds As DataSet = GetStatuses(lngOrganizationSys, strOrganizationKey)
        If Not ds Is Nothing Then
            Dim dt = ds.Tables(0)
            Dim RowProxies As DataRowProxy() = DataRowProxy.BuildArray(dt)
            Return RowProxies
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "User Contact 'UpdateUserStatus'"
    ''' <summary>
    ''' The user id is mapped to its contact, then eb_SetStatus is called with, in order: contact,
    ''' status, a combined returning date-time, the raw time, the comment and the updating user. The
    ''' Boolean result only tells whether the command ran without an exception, not whether any row
    ''' changed.
    ''' </summary>
    <WebMethod()> _
    Public Function UpdateUserStatus(ByVal lngOrganizationSys As Long, ByVal strOrganizationKey As String, ByVal lngUpdatedByUserSys As Long, ByVal lngUserSys As Long, ByVal lngStatusSys As Long, ByVal strReturningDate As String, ByVal strReturningTime As String, ByVal strComment As String) As Boolean
        'Verify lngOrganizationSys is a valid value
        If VerifyOrgSysAndKey(lngOrganizationSys, strOrganizationKey) Then

            'Verify lngOrganizationSys is not 0
            If lngOrganizationSys <> 0 Then

                'Create var strSQL to hold sql statement
                Dim strSQL As String = ""
                ' If the user has no current contact in this organization the value is 0. It is
                ' still sent, as the number 0, because DBInNum is called without NullsOK.
                Dim lngContactSys As Long = GetContactSys(lngUserSys, lngOrganizationSys)


                strSQL = "EXEC eb_SetStatus "
                strSQL = strSQL & DBInNum(lngContactSys) & ","
                strSQL = strSQL & DBInNum(lngStatusSys) & ","
                ' Date and time are joined with a space. When the time is the literal "NULL", only
                ' the date plus a trailing space is kept, and DBIn trims that space. A date D
                ' therefore becomes 'D'. If both date and time are "NULL", the joined "NULL "
                ' trims to NULL and is sent unquoted. Two empty values trim to "" and become ''.
                strSQL = strSQL & DBIn(strReturningDate & " " & IIf(strReturningTime = "NULL", "", strReturningTime)) & ","
                ' The time is sent again as its own argument. "NULL" in any case becomes SQL NULL,
                ' and blank text becomes an empty literal.
                strSQL = strSQL & DBIn(strReturningTime) & ","
                strSQL = strSQL & DBIn(strComment) & ","
                strSQL = strSQL & DBInNum(lngUpdatedByUserSys)

                ' This is True whenever no exception is raised. Failures have already been logged
                ' through ErrorManager inside WebServiceSQLRunCommand.
                Dim blnUpdateStatus As Boolean = WebServiceSQLRunCommand(strSQL)

                Return blnUpdateStatus

            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#End Region

#Region "Web Service Public Functions"
    ''' <summary>
    ''' This looks up the organization id by its key. It returns the first matching row's
    ''' OrganizationSys, or 0 when there is no table or no matching row. The function name serves as
    ''' the result variable before the final Return.
    ''' </summary>
    Public Function GetOrganizationSys(ByVal strOrganizationKey As String) As Long
        'Create SQL statement
        Dim strSQL As String = ""
        strSQL = "SELECT OrganizationSys FROM Organizations WHERE OrganizationKey = " & DBIn(strOrganizationKey)

        'Run command 
        Dim ds As DataSet = WebServiceSQLLoadData(strSQL)

        'Return organization sys
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                GetOrganizationSys = ds.Tables(0).Rows(0).Item("OrganizationSys")
            Else
                GetOrganizationSys = 0
            End If
        Else
            GetOrganizationSys = 0
        End If
        Return GetOrganizationSys
    End Function

    ''' <summary>
    ''' This returns the contact of a current user (CurrentValue = 1), but only if that contact
    ''' belongs to the given organization. No matching row gives 0. If the DataSet has no table at
    ''' all, execution reaches the end of the function, which returns the Long default of 0.
    ''' </summary>
    Public Function GetContactSys(ByVal lngUserSys As Long, ByVal lngOrganizationSys As Long) As Long
        Dim ds As DataSet
        'Create SQL statement
        Dim strSQL As String = ""
        strSQL = "SELECT u.ContactSys FROM Users u JOIN Contacts c ON c.Contactsys = u.ContactSys WHERE u.CurrentValue = 1 AND u.UserSys = " & DBInNum(lngUserSys) & " AND c.OrganizationSys = " & DBInNum(lngOrganizationSys)

        'Run command 
        ds = WebServiceSQLLoadData(strSQL)
        If ds.Tables.Count > 0 Then
            'Return contact sys
            If ds.Tables(0).Rows.Count > 0 Then
                Dim blnContactSys As Long = ds.Tables(0).Rows(0).Item("ContactSys")
                Return blnContactSys
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Each call opens a fresh connection from the ConnectionString app setting and fills a new
    ''' DataSet with whatever the SQL text returns. Fill adds one table per result set, which is why
    ''' callers read Tables(0). Open is called before the Try, so an open failure reaches the caller
    ''' directly. Once the connection is open, Finally closes it even if Fill throws.
    ''' </summary>
    Public Function WebServiceSQLLoadData(ByVal strSQL As String) As DataSet
        'Create Vars
        Dim dsReturnDataSet As New DataSet
        Dim cnConnection As SqlConnection
        Dim daAdapter As SqlDataAdapter
        Dim strConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")

        cnConnection = New SqlConnection(strConnectionString)
        cnConnection.Open()
        Try
            daAdapter = New SqlDataAdapter(strSQL, cnConnection)
            daAdapter.Fill(dsReturnDataSet)
        Finally
            cnConnection.Close()
        End Try

        Return dsReturnDataSet
    End Function

    ''' <summary>
    ''' This works like the text-only overload, except that values arrive as SqlParameter objects
    ''' bound to the command instead of being written into the SQL text. Each parameter joins this
    ''' command's collection, so a parameter instance cannot be added to a second command
    ''' afterwards.
    ''' </summary>
    Public Function WebServiceSQLLoadData(ByVal strSql As String, ByVal params() As SqlParameter) As DataSet
        'Create Vars
        Dim dsReturnDataSet As New DataSet
        Dim cnConnection As SqlConnection
        Dim daAdapter As SqlDataAdapter
        Dim strConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")

        cnConnection = New SqlConnection(strConnectionString)
        cnConnection.Open()

        Dim comm As SqlClient.SqlCommand = cnConnection.CreateCommand
        comm.CommandType = CommandType.Text
        comm.CommandText = strSql

        For Each param As SqlParameter In params
            comm.Parameters.Add(param)
        Next

        Try
            daAdapter = New SqlDataAdapter(comm)
            daAdapter.Fill(dsReturnDataSet)
        Finally
            cnConnection.Close()
        End Try

        Return dsReturnDataSet
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object that callers assign to a DataSet.
    ''' Every exception is caught and yields Nothing, including a failed open or an error raised by
    ''' the procedure. Enroll and RemoveEnrollment treat Nothing as failure. The connection is
    ''' closed in Finally whenever it was created.
    ''' </summary>
    Public Function WebServiceExecuteStoredProcedure(ByVal strSp As String, ByVal params() As SqlParameter)
        Dim cnConnection As SqlConnection = Nothing
        Try
            Dim dsReturnDataSet As New DataSet
            Dim daAdapter As SqlDataAdapter
            Dim strConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")

            cnConnection = New SqlConnection(strConnectionString)
            cnConnection.Open()

            Dim comm As SqlClient.SqlCommand = cnConnection.CreateCommand
            comm.CommandType = CommandType.StoredProcedure
            comm.CommandText = strSp
            comm.Parameters.Clear()

            For Each param As SqlParameter In params
                comm.Parameters.Add(param)
            Next

            dsReturnDataSet = New DataSet
            daAdapter = New SqlDataAdapter(comm)
            daAdapter.Fill(dsReturnDataSet)
            Return dsReturnDataSet
        Catch ex As Exception
            Return Nothing
        Finally
            If cnConnection IsNot Nothing Then cnConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' The client sends SQL text encrypted with the TripleDES helper. It is decrypted, run through
    ''' a data adapter, and the resulting DataSet is written as XML text. That text is encrypted
    ''' with the same helper before it is returned, so the client must use the matching helper in
    ''' both directions.
    ''' </summary>
    <WebMethod()> _
    Function SQLLoadData(ByVal bytSQLString As Byte()) As Byte()
        Dim dsQueryDataSet As New DataSet
        Dim comm As SqlClient.SqlCommand
        Dim con As SqlClient.SqlConnection
        Dim strConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")
        Dim objTripleDES As New TripleDES
        Dim da As SqlDataAdapter
        Dim strSQLCommand, strSQLCommandDecrypted As String

        dsQueryDataSet = New DataSet
        con = New SqlClient.SqlConnection(strConnectionString)
        ' A decryption failure throws here, before any connection is opened. Nothing in this
        ' method catches it, so it goes back to the caller as a SOAP fault.
        strSQLCommandDecrypted = objTripleDES.Decrypt(bytSQLString)
        comm = New SqlClient.SqlCommand(strSQLCommandDecrypted, con)

        con.Open()
        Try
            da = New SqlDataAdapter(strSQLCommandDecrypted, con)
            da.Fill(dsQueryDataSet)
        Finally
            con.Close()
        End Try

        ' From here on strSQLCommand holds the XML of the query results, not a command.
        strSQLCommand = Serialize(dsQueryDataSet)

        Dim encData As Byte() = objTripleDES.Encrypt(strSQLCommand)
        Return encData

    End Function

    ''' <summary>
    ''' The command text is decrypted and executed with ExecuteReader; no rows are read. The method
    ''' returns True when no exception occurs. On failure the message and the decrypted text are
    ''' logged through ErrorManager and False is returned. If decryption itself failed, the logged
    ''' text is Nothing.
    ''' </summary>
    <WebMethod()> _
    Public Function SQLRunCommand(ByVal bytSQLString As Byte()) As Boolean
        Dim strSQLCommand As String
        Dim TripleDES As New TripleDES
        strSQLCommand = Nothing
        Dim sqlConPer As SqlClient.SqlConnection = Nothing

        Try
            strSQLCommand = TripleDES.Decrypt(bytSQLString)
            Dim sqlComPer As SqlClient.SqlCommand
            Dim strConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")
            sqlConPer = New SqlClient.SqlConnection(strConnectionString)
            sqlComPer = New SqlClient.SqlCommand(strSQLCommand, sqlConPer)
            sqlConPer.Open()
            sqlComPer.ExecuteReader()
            Return True
        Catch ex As Exception
            ErrorManager(ex.Message, strSQLCommand)
            Return False
        Finally
            If sqlConPer IsNot Nothing Then sqlConPer.Close()
        End Try
    End Function

    ''' <summary>
    ''' This is the plain-text counterpart of SQLRunCommand. ErrorManager runs inside the Catch, so
    ''' an exception raised while logging propagates to the caller after Finally closes the
    ''' connection, instead of the method returning False.
    ''' </summary>
    Public Function WebServiceSQLRunCommand(ByVal strSQL As String) As Boolean
        Dim sqlConPer As SqlClient.SqlConnection = Nothing
        Try
            Dim sqlComPer As SqlClient.SqlCommand
            Dim strConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")
            sqlConPer = New SqlClient.SqlConnection(strConnectionString)
            sqlComPer = New SqlClient.SqlCommand(strSQL, sqlConPer)
            sqlConPer.Open()
            sqlComPer.ExecuteReader()
            Return True
        Catch ex As Exception
            ErrorManager(ex.Message, strSQL)
            Return False
        Finally
            If sqlConPer IsNot Nothing Then sqlConPer.Close()
        End Try
    End Function

    ''' <summary>
    ''' The DataSet is written as XML into memory with WriteXml's default mode, which omits the
    ''' schema. The bytes are then decoded as UTF-8 text. SQLLoadData's callers therefore receive
    ''' data only, with column types not described.
    ''' </summary>
    Public Shared Function Serialize(ByVal data As DataSet) As String
        Dim strStream As New MemoryStream
        data.WriteXml(strStream)
        Serialize = System.Text.Encoding.UTF8.GetString(strStream.ToArray)
    End Function

    ''' <summary>
    ''' This records a failure through the LogAnomaly procedure on its own connection. Exceptions
    ''' are not caught here, so they surface in the calling method's Catch block.
    ''' </summary>
    Public Sub ErrorManager(ByVal strErrorMessage As String, ByVal strSQLCommand As String)
        Dim sqlComPer As SqlClient.SqlCommand
        Dim sqlConPer As SqlClient.SqlConnection
        ' Both strings pass through DBIn. For the message it's and the SQL X, the line becomes:
        ' EXECUTE LogAnomaly 'it''s',0,NULL,'OS Web Service',NULL,'X'. Quotes inside the failing
        ' SQL are doubled in the same way, so any statement fits inside the literal.
        Dim strSQL As String = "EXECUTE LogAnomaly " & DBIn(strErrorMessage) & "," & 0 & ",NULL," & DBIn("OS Web Service") & ",NULL," & DBIn(strSQLCommand)
        Dim strConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")
        sqlConPer = New SqlClient.SqlConnection(strConnectionString)
        sqlComPer = New SqlClient.SqlCommand(strSQL, sqlConPer)
        sqlConPer.Open()
        sqlComPer.ExecuteReader()
        sqlConPer.Close()
    End Sub
#End Region

#Region "Regular Functions"
    ' Prepare the string data for entry into the Database
    Function DBIn(ByVal strValue As String, Optional ByVal NullsOK As Boolean = False, Optional ByVal blnWildCard As Boolean = False, Optional ByVal blnFrontWildCard As Boolean = False, Optional ByVal blnDontTrim As Boolean = False) As String
        ' Trimming comes first, so whitespace-only text counts as empty. VB's Trim also turns
        ' Nothing into an empty string, so Nothing is handled like "": it becomes NULL only when
        ' NullsOK is set, and '' otherwise.
        strValue = Trim(strValue)
        If strValue = "" Then
            DBIn = IIf(NullsOK = True, "NULL", "''")
        Else
            ' The word null in any letter case, after trimming, is passed as the bare SQL NULL
            ' keyword rather than as a quoted string.
            If LCase(strValue) = "null" Then
                DBIn = "NULL"
            Else
                ' Quotes are doubled before the wildcards and the outer quotes are added. For
                ' example, O'Brien with blnWildCard gives 'O''Brien%', and with blnFrontWildCard
                ' as well it gives '%O''Brien%'.
                strValue = Replace(strValue, "'", "''")
                If blnFrontWildCard = True Then strValue = "%" + strValue
                If blnWildCard = True Then strValue = strValue + "%"
                strValue = "'" + strValue + "'"
                DBIn = strValue
            End If
        End If
    End Function

    ' Prepare the NUMBER data for entry into the Database
    Function DBInNum(ByVal numValue As String, Optional ByVal NullsOK As Boolean = False) As String
        ' The parameter is a String, so Long and Boolean arguments arrive converted to text. The
        ' Boolean values True and False become 1 and 0.
        If numValue = "True" Then
            numValue = 1
        ElseIf numValue = "False" Then
            numValue = 0
        End If

        ' Thousands separators are removed first, then Val reads the leading numeric part. So
        ' "1,234" becomes 1234, "12abc" becomes 12, and text that does not start with a number
        ' becomes 0.
        numValue = Replace(numValue, ",", "")

        numValue = Val(numValue)
        ' And binds tighter than Or, so NullsOK only affects the zero case: 0 becomes NULL only
        ' when NullsOK is True. -999999 becomes NULL whatever NullsOK is. Every other number is
        ' returned as plain digits.
        If numValue = "-999999" Or numValue = "" Or numValue = "0" And NullsOK = True Then
            DBInNum = "NULL"
        Else
            DBInNum = numValue
        End If
    End Function
#End Region

#Region "UserPicture Functions"
    ' Upload a Picture
    <WebMethod()> Public Function UploadPicture(ByVal inputInBytes() As Byte, ByVal fileName As String) As Boolean
        Dim fileWriter As BinaryWriter = Nothing
        Try

            Dim SourceDirectory As DirectoryInfo

            ' The target folder comes from the UserPicturesPath app setting and must already
            ' exist. When it does not, False is returned and no folder is created.
            SourceDirectory = New DirectoryInfo(ConfigurationManager.AppSettings("UserPicturesPath"))
            If SourceDirectory.Exists = False Then
                Return False
            End If

            ' Path.GetFileName keeps only the last part of the supplied name, so the file always
            ' lands directly in the pictures folder. FileMode.Create replaces any existing file
            ' with that name.
            fileWriter = New BinaryWriter(New FileStream(SourceDirectory.FullName & "\" & Path.GetFileName(fileName), FileMode.Create))
            fileWriter.Write(inputInBytes)
            fileWriter.Close()
            Return True

        Catch ex As Exception
            ' Any I/O error gives False. Finally still closes the writer if it was created.
            Return False
        Finally
            If Not fileWriter Is Nothing Then
                fileWriter.Close()
            End If
        End Try
    End Function

    ' Delete a Picture
    <WebMethod()> Public Function DeletePicture(ByVal fileName As String) As Boolean
        Dim binaryFile As FileInfo
        Try
            Dim SourceDirectory As DirectoryInfo
            ' This uses the same folder setting as UploadPicture. The method returns True only
            ' when the named file existed and was deleted. A missing folder, a missing file or a
            ' failed delete all give False.
            SourceDirectory = New DirectoryInfo(ConfigurationManager.AppSettings("UserPicturesPath"))

            If SourceDirectory.Exists = False Then
                Return False
            End If

            binaryFile = New FileInfo(SourceDirectory.FullName & "\" & Path.GetFileName(fileName))
            If binaryFile.Exists Then
                binaryFile.Delete()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Download a Picture
    <WebMethod()> Public Function DownloadPicture(ByVal fileName As String) As Byte()
        Dim writereader As BinaryReader = Nothing
        Try
            Dim SourceDirectory As DirectoryInfo
            ' Backslash-separated names are first cut down to their last segment, then
            ' Path.GetFileName removes any other path separators. "a\b\pic.jpg" becomes "pic.jpg".
            If fileName.Contains("\") Then fileName = fileName.Split("\")(fileName.Split("\").Length - 1)
            fileName = Path.GetFileName(fileName)
            SourceDirectory = New DirectoryInfo(ConfigurationManager.AppSettings("UserPicturesPath"))

            If SourceDirectory.Exists = False Then
                Return Nothing
            End If

            writereader = New BinaryReader(New FileStream(SourceDirectory.FullName & "\" & fileName, FileMode.Open))

            Dim file As New FileInfo(SourceDirectory.FullName & "\" & fileName)
            ' The array's upper bound is Length minus one, so it holds exactly Length bytes, and
            ' an empty file yields an empty array. CInt throws for files beyond Int32 range; the
            ' Catch turns that into Nothing.
            Dim fileBytes(CInt(file.Length) - 1) As Byte
            writereader.Read(fileBytes, 0, fileBytes.Length)

            writereader.Close()
            Return fileBytes
        Catch ex As Exception
            Return Nothing
        Finally
            If Not writereader Is Nothing Then
                writereader.Close()
            End If
        End Try
    End Function
#End Region

#Region "Fingerprint Functions"
    ''' <summary>
    ''' This library core is shared by every request and service instance. The Core property creates
    ''' it on first use. The catch blocks of Enroll, Verify and Identify set it back to Nothing so
    ''' that the next access builds a fresh one.
    ''' </summary>
    Private Shared _Core As GriauleFingerprintLibrary.FingerprintCore

    ''' <summary>
    ''' If initialization fails, _Core stays Nothing and this property returns Nothing.
    ''' GetGrTemplateFromImage, Verify, Identify and GetUserFingerPrintImages all check for that
    ''' before using the core.
    ''' </summary>
    Public ReadOnly Property Core() As GriauleFingerprintLibrary.FingerprintCore
        Get
            If _Core Is Nothing Then GetFingerPrintCore()
            Return _Core
        End Get
    End Property

    Private _CoreInitialized As Boolean = False

    ''' <summary>
    ''' This is a shared cache of every row of UserFingerprints across all organizations. Verify and
    ''' Identify match against it instead of querying the database. It is reloaded after each
    ''' successful Enroll or RemoveEnrollment, and cleared in their failure paths.
    ''' </summary>
    Private Shared _CashedTemplatesTable As DataTable = Nothing
    Private Shared _TemplatesTableIsCashed As Boolean = False

    Public ReadOnly Property CashedTemplatesTable() As DataTable
        Get
            ' A load is attempted only while the field is Nothing. An exception during loading
            ' leaves the field Nothing, so this property can still return Nothing; Identify checks
            ' for that, and in Verify the loop falls through to its Catch.
            If _CashedTemplatesTable Is Nothing Then CashTemplatesTable()
            Return _CashedTemplatesTable
        End Get
    End Property

    ''' <summary>
    ''' The whole template table is read in one query and the cache is replaced wholesale. When no
    ''' result set comes back, an empty table is cached and False is returned. When an exception
    ''' occurs, the previous cache, or Nothing, is kept and the default False is returned.
    ''' </summary>
    Private Function CashTemplatesTable() As Boolean
        Try
            Dim DS As DataSet
            Dim strSQL = "Select UserSys,OrganizationSys, Template1, Template2, Template3 From UserFingerprints"
            DS = WebServiceSQLLoadData(strSQL)
            If DS Is Nothing OrElse DS.Tables.Count = 0 Then
                _CashedTemplatesTable = New DataTable
                Return False
            End If
            _CashedTemplatesTable = DS.Tables(0)
            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' A new core is published to the shared field only after Initialize succeeds. A failed
    ''' initialization therefore leaves _Core as Nothing and returns False, and the next access to
    ''' Core tries again.
    ''' </summary>
    Private Function GetFingerPrintCore() As Boolean
        Try
            If _Core Is Nothing Then
                Dim newCore As New GriauleFingerprintLibrary.FingerprintCore()
                Try
                    newCore.Initialize()
                Catch ex As Exception
                    Return False
                End Try
                _Core = newCore
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The raw buffer is copied into unmanaged memory and described with the width, height and
    ''' resolution chosen from its length, then the core extracts a template from it. The result is
    ''' Nothing for an unknown size, a missing core or an extraction error. Once the buffer has been
    ''' allocated, Finally frees it on every path.
    ''' </summary>
    Private Function GetGrTemplateFromImage(imageBytes As Byte()) As GriauleFingerprintLibrary.DataTypes.FingerprintTemplate
        Dim w, h, resolution As Integer

        ' A Nothing array throws at this Length check, which sits outside the Try, so the caller's
        ' Catch handles it. A 275000-byte buffer selects 500x550 at resolution 500.
        If imageBytes.Length = (_DPWidth * _DPHeight) Then
            ' Assume this is a DigitalPersona
            w = _DPWidth
            h = _DPHeight
            resolution = _DPImageResolution
        ElseIf imageBytes.Length = (_FTRWidth * _FTRHeight) Then
            ' Assume this is a Futronic
            w = _FTRWidth
            h = _FTRHeight
            resolution = _FTRImageResolution
        Else
            Return Nothing
        End If

        Dim NativeImageBufferPtr As IntPtr = IntPtr.Zero
        Try
            NativeImageBufferPtr = Marshal.AllocHGlobal(imageBytes.Length)
            Marshal.Copy(imageBytes, 0, NativeImageBufferPtr, imageBytes.Length)
            Dim NativeRawImage As New GriauleFingerprintLibrary.DataTypes.FingerprintRawImage(NativeImageBufferPtr, w, h, resolution)

            Dim FingerprintTemplate As New GriauleFingerprintLibrary.DataTypes.FingerprintTemplate
            ' Reading Core here may initialize the shared core on first use. Returning from inside
            ' the Try still runs the Finally that frees the buffer.
            If Core Is Nothing Then Return Nothing

            Core.Extract(NativeRawImage, FingerprintTemplate)
            Return FingerprintTemplate

        Catch ex As Exception
            Return Nothing
        Finally
            If NativeImageBufferPtr <> IntPtr.Zero Then Marshal.FreeHGlobal(NativeImageBufferPtr)
        End Try

    End Function

    ''' <summary>
    ''' This rebuilds a library template from stored bytes. Only the buffer is stored (see
    ''' GetBytesFromGrTemplate), so the size is taken from the array length and the quality is set
    ''' to the fixed value 2. A Nothing argument throws on Length and yields Nothing.
    ''' </summary>
    Private Function GetGrTemplateFromBytes(bytes As Byte()) As GriauleFingerprintLibrary.DataTypes.FingerprintTemplate
        Try
            Dim t As New GriauleFingerprintLibrary.DataTypes.FingerprintTemplate
            t.Quality = 2
            t.Buffer = bytes
            t.Size = bytes.Length
            Return t
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This value type mirrors the library template's size, quality and buffer. Sequential layout
    ''' fixes the field order that the Marshal calls below rely on when they move it to and from
    ''' unmanaged memory.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure KIOSKTemplate
        Public Size As Integer
        Public Quality As Integer
        Public Buffer() As Byte
    End Structure

    ''' <summary>
    ''' The bytes are copied to unmanaged memory and a KIOSKTemplate is read from their start, so
    ''' the bytes must already hold Size, Quality and Buffer in that field order. On an exception,
    ''' Return Nothing yields the default structure, whose Buffer is Nothing.
    ''' </summary>
    Private Function GetKIOSKTemplateFromBytes(ByRef arr() As Byte) As KIOSKTemplate
        Try
            Dim temp2 As New KIOSKTemplate
            Dim blobLength As Integer = arr.Length
            Dim NativeImageBufferPtr As IntPtr = Marshal.AllocHGlobal(blobLength)
            Marshal.Copy(arr, 0, NativeImageBufferPtr, blobLength)
            temp2 = Marshal.PtrToStructure(NativeImageBufferPtr, GetType(KIOSKTemplate))
            Marshal.FreeHGlobal(NativeImageBufferPtr)

            Return temp2
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This copies quality, size and buffer field by field into a new library template. It is the
    ''' inverse of GetKIOSKTemplateFromGrTemplate.
    ''' </summary>
    Private Function GetGrTemplateFromKIOSKTemplate(temp As KIOSKTemplate) As GriauleFingerprintLibrary.DataTypes.FingerprintTemplate
        Try
            Dim grTemp As New GriauleFingerprintLibrary.DataTypes.FingerprintTemplate
            grTemp.Quality = temp.Quality
            grTemp.Size = temp.Size
            grTemp.Buffer = temp.Buffer
            Return grTemp
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' If the input is Nothing, the exception is swallowed and the function ends without a Return.
    ''' That gives the default structure, with Buffer Nothing and both integers 0.
    ''' </summary>
    Private Function GetKIOSKTemplateFromGrTemplate(temp As GriauleFingerprintLibrary.DataTypes.FingerprintTemplate) As KIOSKTemplate
        Try
            Dim t As New KIOSKTemplate
            t.Quality = temp.Quality
            t.Size = temp.Size
            t.Buffer = temp.Buffer
            Return t
        Catch ex As Exception

        End Try
    End Function

    Private Function GetBytesFromKIOSKTemplate(template As KIOSKTemplate) As Byte()
        Try
            ' The structure is written into template.Size bytes of unmanaged memory, and that many
            ' bytes are copied back into a new array. Because the array is declared with upper
            ' bound Size, it holds Size + 1 elements, of which the first Size are filled.
            Dim blobLength As Integer = template.Size
            Dim templateBytes(blobLength) As Byte
            Dim UnManagedPtr As IntPtr = Marshal.AllocHGlobal(blobLength)
            Marshal.StructureToPtr(template, UnManagedPtr, False)
            Marshal.Copy(UnManagedPtr, templateBytes, 0, blobLength)
            Marshal.FreeHGlobal(UnManagedPtr)
            Return templateBytes

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only the template buffer is kept; size and quality are dropped. That is why
    ''' GetGrTemplateFromBytes rebuilds them from the array length and a fixed quality. A Nothing
    ''' template yields Nothing through the Catch.
    ''' </summary>
    Private Function GetBytesFromGrTemplate(template As GriauleFingerprintLibrary.DataTypes.FingerprintTemplate) As Byte()
        Try
            Return template.Buffer
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This flattens a bitmap row by row into one byte per pixel, taking the red channel of each
    ''' pixel. For example, pixel x=3, y=2 of a 320-wide image lands at index 2*320+3 = 643. ReDim
    ''' with upper bound w*h gives w*h+1 elements.
    ''' </summary>
    Private Function GetByteArrayFromImage(img As Bitmap) As Byte()
        Dim imageBytes() As Byte
        Dim w As Integer = img.Width
        Dim h As Integer = img.Height

        ReDim imageBytes(w * h)

        Try
            For y = 0 To h - 1
                For x = 0 To w - 1
                    imageBytes(y * w + x) = img.GetPixel(x, y).R
                Next
            Next

            Return imageBytes

        Catch ex As Exception
            ' An exception jumps to the fail label and returns Nothing. A successful pass returns
            ' inside the Try and never reaches the label.
            GoTo fail
        End Try
        Exit Function
fail:
        Return Nothing
    End Function

    ''' <summary>
    ''' A template is extracted from the raw image and the library's quality value is reported. The
    ''' result is -1 when the image size is not recognized, the core is unavailable or extraction
    ''' fails.
    ''' </summary>
    <WebMethod()> _
    Public Function CheckImageQuality(imageBytes As Byte()) As Integer
        Try
            Dim temp = GetKioskTemplateFromImageBytes(imageBytes)
            ' A failed conversion returns the structure's default value rather than Nothing, so an
            ' empty Buffer is the failure signal here.
            If temp.Buffer Is Nothing Then Return -1
            Return temp.Quality
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Private Function GetKioskTemplateFromImageBytes(imageBytes As Byte()) As KIOSKTemplate
        Try
            Dim GrTemplate As GriauleFingerprintLibrary.DataTypes.FingerprintTemplate = GetGrTemplateFromImage(imageBytes)
            ' Return Nothing from a function whose result is a structure yields the default
            ' structure with Buffer Nothing. CheckImageQuality treats that as failure.
            If GrTemplate Is Nothing Then Return Nothing
            Dim temp As KIOSKTemplate
            temp.Buffer = GrTemplate.Buffer
            temp.Quality = GrTemplate.Quality
            temp.Size = GrTemplate.Size
            Return temp
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' This stores up to three images and their extracted templates for one user through
    ''' eb_InsertUpdateUserFingerprints, then reloads the shared template cache. It returns True
    ''' only when the procedure returns at least one row.
    ''' </summary>
    <WebMethod()> Public Function Enroll(userSys As Integer, organizationSys As Integer, Image1 As Byte(), Image2 As Byte(), Image3 As Byte()) As Boolean
        Try

            Dim SPName = "eb_InsertUpdateUserFingerprints"
            ' params(7) declares eight slots, matching the procedure's parameters in order: user
            ' id, organization id, three templates, three images.
            Dim params(7) As System.Data.SqlClient.SqlParameter
            Dim uin As New SqlParameter("@UserSys", SqlDbType.Int)
            uin.Value = userSys
            Dim oin As New SqlParameter("@OrganizationSys", SqlDbType.Int)
            oin.Value = organizationSys
            Dim ic1 As New SqlParameter("@Template1", SqlDbType.VarBinary)
            Dim ic2 As New SqlParameter("@Template2", SqlDbType.VarBinary)
            Dim ic3 As New SqlParameter("@Template3", SqlDbType.VarBinary)
            Dim ii1 As New SqlParameter("@Image1", SqlDbType.VarBinary)
            Dim ii2 As New SqlParameter("@Image2", SqlDbType.VarBinary)
            Dim ii3 As New SqlParameter("@Image3", SqlDbType.VarBinary)

            ' A SqlParameter whose Value is Nothing is not sent to the server, so for any image
            ' that was not supplied the procedure uses its own default for that parameter.
            ic1.Value = Nothing
            ic2.Value = Nothing
            ic3.Value = Nothing
            ii1.Value = Nothing
            ii2.Value = Nothing
            ii2.Value = Nothing

            Try
                If Not Image1 Is Nothing Then
                    ' Each image is handled in its own Try, so one bad image does not stop the
                    ' others. An unrecognized size gives a Nothing template, and
                    ' GetBytesFromGrTemplate then returns Nothing. The image is still stored, but
                    ' with no template value.
                    Dim t = GetGrTemplateFromImage(Image1)
                    ic1.Value = GetBytesFromGrTemplate(t)
                    ii1.Value = Image1
                End If
            Catch ex As Exception
            End Try
            Try
                If Not Image2 Is Nothing Then
                    Dim t = GetGrTemplateFromImage(Image2)
                    ic2.Value = GetBytesFromGrTemplate(t)
                    ii2.Value = Image2
                End If
            Catch ex As Exception
            End Try
            Try
                If Not Image3 Is Nothing Then
                    Dim t = GetGrTemplateFromImage(Image3)
                    ic3.Value = GetBytesFromGrTemplate(t)
                    ii3.Value = Image3
                End If
            Catch ex As Exception
            End Try
            params(0) = uin
            params(1) = oin
            params(2) = ic1
            params(3) = ic2
            params(4) = ic3
            params(5) = ii1
            params(6) = ii2
            params(7) = ii3
            Dim DS As DataSet = WebServiceExecuteStoredProcedure(SPName, params)
            If DS Is Nothing OrElse DS.Tables.Count = 0 Then Return False
            If DS.Tables(0).Rows.Count = 0 Then Return False
            ' The cache is refreshed right after a successful store, so that Verify and Identify
            ' see the new templates on their next call.
            CashTemplatesTable()
            Return True
        Catch ex As Exception
            ' On an unexpected failure the shared core and the cache are both dropped, so the next
            ' request rebuilds them from scratch.
            _Core = Nothing
            _CashedTemplatesTable = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This deletes the user's stored fingerprints and reloads the cache. Any non-Nothing result
    ''' from the procedure counts as success, even one with no tables. Enroll, by contrast, also
    ''' needs a returned row.
    ''' </summary>
    <WebMethod()> Public Function RemoveEnrollment(userSys As Integer, organizationSys As Integer) As Boolean
        Try
            Dim SPName = "eb_DeleteUserFingerprints"
            Dim params(1) As System.Data.SqlClient.SqlParameter
            Dim uin As New SqlParameter("@UserSys", SqlDbType.Int)
            uin.Value = userSys
            Dim oin As New SqlParameter("@OrganizationSys", SqlDbType.Int)
            oin.Value = organizationSys
            params(0) = uin
            params(1) = oin
            Dim DS As DataSet = WebServiceExecuteStoredProcedure(SPName, params)
            If DS Is Nothing Then Return False
            CashTemplatesTable()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' This is a one-to-one check. The probe image is compared with up to three stored templates of
    ''' the user's cached row, and the highest score is returned. The result is -1 when the probe
    ''' could not be extracted, the core is unavailable or no template could be compared.
    ''' </summary>
    <WebMethod()> Public Function Verify(userSys As Integer, OrganizationSys As Integer, imageBytes As Byte()) As Integer
        Dim maxScore As Integer = -1
        Dim score As Integer
        Try
            Dim t = GetGrTemplateFromImage(imageBytes)
            If t Is Nothing OrElse t.Buffer Is Nothing Then Return -1
            If Core Is Nothing Then Return -1

            For Each row As DataRow In CashedTemplatesTable().Rows
                ' Cached values are Objects, so these are late-bound numeric comparisons with the
                ' Integer arguments. Only the first matching row is checked, because the loop
                ' stops with Exit For after it.
                If row("UserSys") = userSys AndAlso row("OrganizationSys") = OrganizationSys Then
                    Dim t1 = row("Template1")
                    Dim t2 = row("Template2")
                    Dim t3 = row("Template3")
                    If Not t1 Is DBNull.Value Then
                        Try
                            Dim gt1 = GetGrTemplateFromBytes(DirectCast(t1, Byte()))
                            If Not gt1.Buffer Is Nothing Then
                                ' Core.Verify writes the similarity into score by reference. Each
                                ' template has its own Try, so one unreadable template does not
                                ' stop the others. If the three templates score 30, 55 and 40,
                                ' maxScore ends at 55.
                                Core.Verify(t, gt1, score)
                                If score > maxScore Then
                                    maxScore = score
                                End If
                            End If

                        Catch ex As Exception
                        End Try
                    End If
                    If Not t2 Is DBNull.Value Then
                        Try
                            Dim gt2 = GetGrTemplateFromBytes(DirectCast(t2, Byte()))
                            If Not gt2.Buffer Is Nothing Then
                                Core.Verify(t, gt2, score)
                                If score > maxScore Then
                                    maxScore = score
                                End If
                            End If

                        Catch ex As Exception
                        End Try
                    End If
                    If Not t3 Is DBNull.Value Then
                        Try
                            Dim gt3 = GetGrTemplateFromBytes(DirectCast(t3, Byte()))
                            If Not gt3.Buffer Is Nothing Then
                                Core.Verify(t, gt3, score)
                                If score > maxScore Then
                                    maxScore = score
                                End If
                            End If

                        Catch ex As Exception
                        End Try
                    End If
                    Exit For
                End If
            Next
            Return maxScore
        Catch ex As Exception
            ' On an unexpected error the shared core and cache are cleared for rebuilding, and the
            ' best score found so far is still returned.
            _Core = Nothing
            _CashedTemplatesTable = Nothing
            Return maxScore
        End Try

    End Function
    ''' <summary>
    ''' This is a one-to-many search. Every cached row of the organization is scanned, and the
    ''' UserSys whose template scores highest above minScore is returned, or -1 when no score
    ''' exceeds it. Here maxScore holds a user id while curMaxScore holds the best score.
    ''' </summary>
    <WebMethod()> Public Function Identify(OrganizationSys As Integer, imageBytes As Byte(), minScore As Integer) As Integer
        Try
            If CashedTemplatesTable Is Nothing Then Return -1

            Dim score As Integer
            Dim maxScore As Integer = -1
            ' curMaxScore starts at 0, so a match must score above both minScore and 0, even when
            ' minScore is negative.
            Dim curMaxScore As Integer = 0
            Dim t = GetGrTemplateFromImage(imageBytes)
            If Core Is Nothing Then Return -1
            For Each row As DataRow In CashedTemplatesTable().Rows
                ' Rows of other organizations are skipped. The cache holds all organizations'
                ' templates together.
                If row("OrganizationSys") <> OrganizationSys Then Continue For
                Dim t1 = row("Template1")
                Dim t2 = row("Template2")
                Dim t3 = row("Template3")
                If Not t1 Is DBNull.Value Then
                    Dim gt1 = GetGrTemplateFromBytes(DirectCast(t1, Byte()))
                    If Not gt1.Buffer Is Nothing Then
                        Try
                            Core.Verify(t, gt1, score)
                            ' Both tests are strict. With minScore 40, a score of 35 for user 7 is
                            ' ignored, and 60 for user 9 sets curMaxScore to 60 with result 9. A
                            ' later 60 from another user does not replace it.
                            If score > minScore AndAlso score > curMaxScore Then
                                curMaxScore = score
                                maxScore = row("UserSys")
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If
                If Not t2 Is DBNull.Value Then
                    Dim gt2 = GetGrTemplateFromBytes(DirectCast(t2, Byte()))
                    Try
                        Core.Verify(t, gt2, score)
                        If score > minScore AndAlso score > curMaxScore Then
                            curMaxScore = score
                            maxScore = row("UserSys")
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If Not t3 Is DBNull.Value Then
                    Dim gt3 = GetGrTemplateFromBytes(DirectCast(t3, Byte()))
                    Try
                        Core.Verify(t, gt3, score)
                        If score > minScore AndAlso score > curMaxScore Then
                            curMaxScore = score
                            maxScore = row("UserSys")
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
            Return maxScore
        Catch ex As Exception
            ' On an error the shared core and cache are cleared so the next call rebuilds them,
            ' and -1 is returned.
            _Core = Nothing
            _CashedTemplatesTable = Nothing
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' This queries the database directly rather than the cache, using bound parameters. True means
    ''' at least one stored row exists, whatever its template and image columns contain.
    ''' </summary>
    <WebMethod()> Public Function IsFingerPrintEnrolled(userSys As Integer, OrganizationSys As Integer) As Boolean
        Try
            Dim strSQL As String = "Select * From UserFingerPrints Where userSys  = @UserSys And OrganizationSys = @OrganizationSys"
            Dim parms(1) As SqlParameter

            parms(0) = New SqlParameter("UserSys", userSys)
            parms(1) = New SqlParameter("OrganizationSys", OrganizationSys)
            Dim DS As DataSet = WebServiceSQLLoadData(strSQL, parms)
            If DS Is Nothing OrElse DS.Tables.Count = 0 Then Return False
            If DS.Tables(0).Rows.Count = 0 Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    <WebMethod()> Public Function GetUserFingerPrintImages(UserSys As Integer, OrganizationSys As Integer) As Byte()()
        Try
            ' This reads the user's stored row with bound Int parameters. The result is Nothing
            ' when the query fails or no row exists.
            Dim strSQL As String = "Select * From UserFingerprints Where userSys = @UserSys And OrganizationSys = @OrganizationSys"
            Dim parms(1) As System.Data.SqlClient.SqlParameter
            parms(0) = New SqlParameter("@UserSys", SqlDbType.Int)
            parms(0).Value = UserSys
            parms(1) = New SqlParameter("@OrganizationSys", SqlDbType.Int)
            parms(1).Value = OrganizationSys

            Dim DS As DataSet = WebServiceSQLLoadData(strSQL, parms)
            If DS Is Nothing OrElse DS.Tables.Count = 0 Then Return Nothing
            If DS.Tables(0).Rows.Count = 0 Then Return Nothing
            ' The result is a jagged array with three slots that holds the images in the order
            ' Image1, Image2, Image3. A slot stays Nothing when its column is NULL.
            Dim ret(2)() As Byte
            Dim img1, img2, img3 As Object

            ' An unavailable core returns Nothing here, even though reading stored images does not
            ' otherwise use the core.
            If Core Is Nothing Then Return Nothing
            Dim row = DS.Tables(0).Rows(0)
            img1 = row("Image1")
            img2 = row("Image2")
            img3 = row("Image3")

            ' A non-null varbinary column arrives as a Byte array inside an Object, and late
            ' binding assigns it to the slot.
            If img1 IsNot DBNull.Value Then ret(0) = img1
            If img2 IsNot DBNull.Value Then ret(1) = img2
            If img3 IsNot DBNull.Value Then ret(2) = img3

            Return ret
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region


End Class
