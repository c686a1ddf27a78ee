Imports System.DirectoryServices

Imports FenteNia
Imports DACommon
Imports GlobalLibrary
Imports HelperLibrary

Public Class SyncUser
    Implements IComparable(Of SyncUser)
    Implements IComparer(Of SyncUser)
    Implements IComparer
    Implements IEquatable(Of SyncUser)
    Implements IEqualityComparer
    Implements IEqualityComparer(Of SyncUser)
    Implements IComparable

#Region "Events"
    ''' <summary>
    ''' Raised from the Finally block of StartSyncUser once per call, after either success or
    ''' failure, unless Cancel is set; exceptions thrown by handlers are written to the log and not
    ''' passed back to the caller.
    ''' </summary>
    Public Event UserSynchronized As UserEventHandler
#End Region

#Region "Private Members"
    ''' <summary>
    ''' Holds only what callers assign through IsExistInDB; nothing in this class reads it.
    ''' </summary>
    Private isExistInDB_Renamed As Boolean
    ''' <summary>
    ''' Chooses the StartSyncUser branch: SetAsDeleted removes the user, Added and Modified write
    ''' the user, and any other value only marks the action as succeeded. StartSyncUser may change
    ''' it after the write, based on the OpCode the database returns.
    ''' </summary>
    Private action_Renamed As LogLineType = LogLineType.None
    ''' <summary>
    ''' Starts as Pending; StartSyncUser sets Succeed or Failed, and setting Cancel sets Canceled.
    ''' </summary>
    Private actionStatus_Renamed As LogStatusType = LogStatusType.Pending
    ''' <summary>
    ''' Set when the object is created, refreshed when StartSyncUser begins, and restamped whenever
    ''' ActionStatus is set to anything other than Pending.
    ''' </summary>
    Private actionDateTime_Renamed As Date = DateTime.Now
    Private lastError_Renamed As Exception = Nothing
    ''' <summary>
    ''' Display names of the fields that differ from the stored record. UpdatedFields and
    ''' FieldsUpdated both return this same list, and SyncUserEquals copies its contents into the
    ''' other user's list.
    ''' </summary>
    Private updatedFields_Renamed As ArrayList(Of String) = New ArrayList(Of String)
    Private cancel_Renamed As Boolean
    Private InsertLocalFlag As Boolean
    ''' <summary>
    ''' Stored-procedure parameters for a Modified write, built by DetremineUpdatedFields and
    ''' appended by StartSyncUser. If DetremineUpdatedFields has not run, it stays Nothing and a
    ''' Modified write sends only the identity, Enabled and flag parameters.
    ''' </summary>
    Private ChangedParameters As ArrayList(Of Item)
#End Region

#Region "Public Members"
    ''' <summary>
    ''' -1 means no stored record is known yet; StartSyncUser replaces it with the UserSys the
    ''' database returns and treats a result of zero or less as a failed insert.
    ''' </summary>
    Public UserSys As Integer = -1
    ''' <summary>
    ''' Same -1 convention as UserSys; DetremineUpdatedFields copies the stored value when this one
    ''' is zero or less.
    ''' </summary>
    Public ContactSys As Integer = -1
    Public UserName As String
    Public Password As String
    Public FirstName As String
    Public LastName As String
    Public Position As String
    Public Phone As String
    Public Fax As String
    Public Cell As String
    Public Ext As String
    Public EmailAddress As String
    Public Pager As String
    Public HomePhone As String
    Public HomeAddress As String
    Public HomeFax As String
    Public HomeZip As String
    Public HomeEmail As String
    Public HomeCity As String
    Public HomeState As String
    Public MSNAccountName As String
    Public AIMAccountName As String
    Public StaticComment As String
    Public UserID As String
    Public UserPin As String
    ''' <summary>
    ''' Filled from the multi-valued memberOf attribute, so several group names arrive joined by
    ''' commas.
    ''' </summary>
    Public Groups As String
    Public UserPrincipalName As String
    Public IsAddedByAD As Integer
    ''' <summary>
    ''' 1 for an enabled account, 0 for a disabled one; it comes from the account-disable bit of
    ''' userAccountControl or from a CurrentValue column.
    ''' </summary>
    Public Enabled As Integer
    ''' <summary>
    ''' Owning collection that supplies settings, data access, the organization header, the user
    ''' counter and the log header. It must be set before StartSyncUser, DetremineUpdatedFields or
    ''' SaveLog runs, since each of them dereferences it without a check.
    ''' </summary>
    Public SyncUserColl As SyncUserCollection
    Public GeneralError As String = String.Empty
#End Region

#Region "Properties"
    Public ReadOnly Property UpdatedFields() As ArrayList(Of String)
        Get
            Return updatedFields_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Joins the updated field names with ", " behind a fixed label. For example, ["Phone", "Fax"]
    ''' gives "Updated Fields: Phone, Fax", and an empty list gives String.Empty, so the log gets no
    ''' details text.
    ''' </summary>
    Public ReadOnly Property UpdatedFieldsStr() As String
        Get
            Dim str As String = String.Empty
            If updatedFields_Renamed.Count > 0 Then
                str = updatedFields_Renamed(0)
            End If

            For i As Integer = 1 To updatedFields_Renamed.Count - 1
                str = str & ", " & updatedFields_Renamed(i)
            Next

            If Not String.IsNullOrEmpty(str) Then
                Return String.Format("Updated Fields: {0}", str)
            End If

            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Assigning any value, even False, moves the status to Canceled. It writes the backing field
    ''' directly, so ActionDateTime is not restamped.
    ''' </summary>
    Public Property Cancel() As Boolean
        Get
            Return cancel_Renamed
        End Get
        Set(ByVal value As Boolean)
            cancel_Renamed = value
            actionStatus_Renamed = LogStatusType.Canceled
        End Set
    End Property

    Public ReadOnly Property FieldsUpdated() As ArrayList(Of String)
        Get
            Return updatedFields_Renamed
        End Get
    End Property

    Public Property ActionDateTime() As Date
        Get
            Return actionDateTime_Renamed
        End Get
        Set(ByVal value As Date)
            actionDateTime_Renamed = value
        End Set
    End Property

    Public Property IsExistInDB() As Boolean
        Get
            Return isExistInDB_Renamed
        End Get
        Set(ByVal value As Boolean)
            isExistInDB_Renamed = value
        End Set
    End Property

    Public Property Action() As LogLineType
        Get
            Return action_Renamed
        End Get
        Set(ByVal value As LogLineType)
            action_Renamed = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stamps ActionDateTime for every final status, so Succeed and Failed record the
    ''' time the sync finished.
    ''' </summary>
    Public Property ActionStatus() As LogStatusType
        Get
            Return actionStatus_Renamed
        End Get
        Set(ByVal value As LogStatusType)
            actionStatus_Renamed = value
            If value <> LogStatusType.Pending Then
                ActionDateTime = DateTime.Now
            End If
        End Set
    End Property

    Public Property LastError() As Exception
        Get
            Return lastError_Renamed
        End Get
        Set(ByVal value As Exception)
            lastError_Renamed = value
        End Set
    End Property
#End Region

#Region "Functions"

    ''' <summary>
    ''' Reads an attribute from a search result and returns its first value, or Nothing when it is
    ''' absent. If multiValues is set, every value is joined with commas; for example, ["CN=A",
    ''' "CN=B"] becomes "CN=A,CN=B".
    ''' </summary>
    Private Function GetPropertyValue(ByVal result As SearchResult, ByVal PropertyName As String, ByVal multiValues As Boolean) As Object
        Dim values As ResultPropertyValueCollection = result.Properties(PropertyName)

        Dim Val As Object
        If values IsNot Nothing AndAlso values.Count > 0 Then
            Val = values(0)
        Else
            Val = Nothing
        End If

        If multiValues AndAlso values.Count > 1 Then
            Dim ValStr As String = Val.ToString()

            For i As Integer = 1 To values.Count - 1
                ValStr = ValStr & "," & values(i).ToString()
            Next
            Val = ValStr
        End If

        Return Val
    End Function

    ''' <summary>
    ''' Returns Nothing instead of an empty string for a missing attribute, so callers such as
    ''' FromatPhoneNumber and DetremineUpdatedFields can tell "not supplied" apart from "blank".
    ''' </summary>
    Private Function GetPropertyValueStr(ByVal result As SearchResult, ByVal PropertyName As String, ByVal multiValues As Boolean) As String
        Dim Val As Object = GetPropertyValue(result, PropertyName, multiValues)
        If Val Is Nothing Then
            Return Nothing
        Else
            Return Convert.ToString(Val)
        End If
    End Function

    ''' <summary>
    ''' Same first-value or comma-joined logic as the SearchResult overload, applied to the property
    ''' collection of a bound DirectoryEntry.
    ''' </summary>
    Private Function GetPropertyValue(ByVal entry As DirectoryEntry, ByVal PropertyName As String, ByVal multiValues As Boolean) As Object
        Dim values As PropertyValueCollection = entry.Properties(PropertyName)

        Dim Val As Object
        If values IsNot Nothing AndAlso values.Count > 0 Then
            Val = values(0)
        Else
            Val = Nothing
        End If

        If multiValues AndAlso values.Count > 1 Then
            Dim ValStr As String = Val.ToString()

            For i As Integer = 1 To values.Count - 1
                ValStr = ValStr & "," & values(i).ToString()
            Next
            Val = ValStr
        End If

        Return Val
    End Function

    Private Function GetPropertyValueStr(ByVal entry As DirectoryEntry, ByVal PropertyName As String, ByVal multiValues As Boolean) As String
        Dim Val As Object = GetPropertyValue(entry, PropertyName, multiValues)
        If Val Is Nothing Then
            Return Nothing
        Else
            Return Convert.ToString(Val)
        End If
    End Function

    ''' <summary>
    ''' Normalizes a phone number after removing dashes, slashes, backslashes, parentheses and
    ''' spaces. For example, "212 555-0100" strips to "2125550100" (10 digits) and becomes "(212)
    ''' 555-0100", or "212-555-0100" without parentheses; "5550100" (7 digits) becomes "555-0100".
    ''' Nothing stays Nothing.
    ''' </summary>
    Public Overloads Shared Function FromatPhoneNumber(ByVal str As String, ByVal parenthesis As Boolean) As String
        If str Is Nothing Then
            Return Nothing
        End If

        ' Keeps the untouched input so that any length other than 7 or 10 after stripping returns
        ' it as given. Periods, plus signs and letters are not stripped, so "+1 212..." keeps its
        ' original form.
        Dim originalStr As String = str.Substring(0)

        str = str.Replace("-", "")
        str = str.Replace("\", "")
        str = str.Replace("/", "")
        str = str.Replace("(", "")
        str = str.Replace(")", "")
        str = str.Replace(" ", "")

        ' An empty result or one made only of zeros, such as "000-0000", is treated as no number
        ' and becomes "".
        If str.Length = 0 OrElse str.Replace("0", "").Length = 0 Then
            Return ""
        End If

        If str.Length = 10 Then
            If parenthesis Then
                str = String.Format("({0}) {1}-{2}", str.Substring(0, 3), str.Substring(3, 3), str.Substring(6))
            Else
                str = String.Format("{0}-{1}-{2}", str.Substring(0, 3), str.Substring(3, 3), str.Substring(6))
            End If
        ElseIf str.Length = 7 Then
            str = String.Format("{0}-{1}", str.Substring(0, 3), str.Substring(3))
        Else
            Return originalStr
        End If

        Return str
    End Function

    ''' <summary>
    ''' Copies directory attributes of a bound entry into the fields, running phone-type attributes
    ''' through FromatPhoneNumber with parentheses. A Nothing entry leaves every field unchanged.
    ''' </summary>
    Public Sub SetValues(ByVal entry As DirectoryEntry)
        If entry Is Nothing Then
            Return
        End If

        Me.UserName = GetPropertyValueStr(entry, "sAMAccountName", False)
        Me.Password = UserName
        Me.FirstName = GetPropertyValueStr(entry, "givenName", False)
        Me.LastName = GetPropertyValueStr(entry, "sn", False)
        Me.Position = GetPropertyValueStr(entry, "title", False)
        Me.Phone = FromatPhoneNumber(GetPropertyValueStr(entry, "telephoneNumber", False), True)
        Me.Fax = FromatPhoneNumber(GetPropertyValueStr(entry, "facsimileTelephoneNumber", False), True)
        Me.Cell = FromatPhoneNumber(GetPropertyValueStr(entry, "mobile", False), True)
        Me.EmailAddress = GetPropertyValueStr(entry, "mail", False)

        Me.HomePhone = FromatPhoneNumber(GetPropertyValueStr(entry, "homePhone", False), True)
        Me.Pager = FromatPhoneNumber(GetPropertyValueStr(entry, "pager", False), True)

        Me.HomeAddress = GetPropertyValueStr(entry, "streetAddress", False)
        Me.HomeFax = FromatPhoneNumber(GetPropertyValueStr(entry, "otherFacsimileTelephoneNumber", False), True)
        Me.HomeEmail = GetPropertyValueStr(entry, "otherMailbox", False)
        Me.HomeCity = GetPropertyValueStr(entry, "l", False)
        Me.HomeState = GetPropertyValueStr(entry, "st", False)
        Me.HomeZip = GetPropertyValueStr(entry, "postalCode", False)
        Me.Groups = GetPropertyValueStr(entry, "memberOf", True)
        Me.UserPrincipalName = GetPropertyValueStr(entry, "userPrincipalName", False)

        ' A missing attribute yields Nothing, which Convert.ToInt32 turns into 0; the disable bit
        ' is then clear and the user is treated as enabled.
        Dim userAccountControl As Object = GetPropertyValue(entry, "userAccountControl", False)

        ' The &H2 bit of userAccountControl is the account-disabled flag, so a clear bit gives
        ' Enabled = 1. For example, a value with &H2 set gives 0.
        If (Convert.ToInt32(userAccountControl) And &H2) <> &H2 Then
            Me.Enabled = 1
        Else
            Me.Enabled = 0
        End If
    End Sub

    ''' <summary>
    ''' Same attribute mapping as the DirectoryEntry overload, but reading the property collection
    ''' of a search result, so no separate bind to the entry is needed.
    ''' </summary>
    Public Sub SetValues(ByVal result As SearchResult)
        If result Is Nothing Then
            Return
        End If

        Me.UserName = GetPropertyValueStr(result, "sAMAccountName", False)
        Me.Password = UserName
        Me.FirstName = GetPropertyValueStr(result, "givenName", False)
        Me.LastName = GetPropertyValueStr(result, "sn", False)
        Me.Position = GetPropertyValueStr(result, "title", False)

        Me.Phone = FromatPhoneNumber(GetPropertyValueStr(result, "telephoneNumber", False), True)
        Me.Fax = FromatPhoneNumber(GetPropertyValueStr(result, "facsimileTelephoneNumber", False), True)
        Me.Cell = FromatPhoneNumber(GetPropertyValueStr(result, "mobile", False), True)
        Me.EmailAddress = GetPropertyValueStr(result, "mail", False)
        Me.HomePhone = FromatPhoneNumber(GetPropertyValueStr(result, "homePhone", False), True)
        Me.Pager = FromatPhoneNumber(GetPropertyValueStr(result, "pager", False), True)

        Me.HomeAddress = GetPropertyValueStr(result, "streetAddress", False)
        Me.HomeFax = FromatPhoneNumber(GetPropertyValueStr(result, "otherFacsimileTelephoneNumber", False), True)
        Me.HomeEmail = GetPropertyValueStr(result, "otherMailbox", False)
        Me.HomeCity = GetPropertyValueStr(result, "l", False)
        Me.HomeState = GetPropertyValueStr(result, "st", False)
        Me.HomeZip = GetPropertyValueStr(result, "postalCode", False)
        Me.Groups = GetPropertyValueStr(result, "memberOf", True)
        Me.UserPrincipalName = GetPropertyValueStr(result, "userPrincipalName", False)

        Dim userAccountControl As Object = GetPropertyValue(result, "userAccountControl", False)

        If (Convert.ToInt32(userAccountControl) And &H2) <> &H2 Then
            Me.Enabled = 1
        Else
            Me.Enabled = 0
        End If
    End Sub

    ''' <summary>
    ''' Copies a database row into the fields by exact column name; a column with no matching case
    ''' is ignored, and a field with no matching column keeps its value. Convert.ToString turns a
    ''' DBNull text column into String.Empty, not Nothing.
    ''' </summary>
    Public Sub SetValues(ByVal dr As DataRow)
        If dr IsNot Nothing Then

            If dr.Table.Columns.Count = 0 Then
                Return
            End If

            Dim col As DataColumn
            Dim val As Object
            For Each col In dr.Table.Columns
                val = dr(col)

                Select Case col.ColumnName
                    Case "UserName"
                        UserName = Convert.ToString(val)
                    Case "Password"
                        Password = Convert.ToString(val)
                    Case "FirstName"
                        FirstName = Convert.ToString(val)
                    Case "LastName"
                        LastName = Convert.ToString(val)
                    Case "Phone"
                        Phone = Convert.ToString(val)
                    Case "Position"
                        Position = Convert.ToString(val)
                    Case "Fax"
                        Fax = Convert.ToString(val)
                    Case "Ext"
                        Ext = Convert.ToString(val)
                    Case "EmailAddress"
                        EmailAddress = Convert.ToString(val)
                    Case "Cell"
                        Cell = Convert.ToString(val)
                    Case "HomePhone"
                        HomePhone = Convert.ToString(val)
                    Case "HomeAddress"
                        HomeAddress = Convert.ToString(val)
                    Case "HomeFax"
                        HomeFax = Convert.ToString(val)
                    Case "HomeEmail"
                        HomeEmail = Convert.ToString(val)
                    Case "HomeCity"
                        HomeCity = Convert.ToString(val)
                    Case "HomeState"
                        HomeState = Convert.ToString(val)
                    Case "HomeZip"
                        HomeZip = Convert.ToString(val)
                    Case "Pager"
                        Pager = Convert.ToString(val)
                    Case "StaticComment"
                        StaticComment = Convert.ToString(val)
                    Case "UserID"
                        UserID = Convert.ToString(val)
                    Case "UserPin"
                        UserPin = Convert.ToString(val)
                    Case "CurrentValue"
                        ' The CurrentValue column drives Enabled: only a value that converts to 1
                        ' enables the user, and any other number disables it.
                        If val IsNot Nothing AndAlso Convert.ToInt32(val) = 1 Then
                            Enabled = 1
                        Else
                            Enabled = 0
                        End If
                    Case "IsAddedByAD"
                        IsAddedByAD = Convert.ToInt32(val)
                    Case "UserSys"
                        UserSys = Convert.ToInt32(val)
                    Case "ContactSys"
                        ContactSys = Convert.ToInt32(val)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads only the first row; an empty table, or one without columns, leaves the object
    ''' unchanged.
    ''' </summary>
    Public Sub SetValues(ByVal dt As DataTable)
        If dt IsNot Nothing Then
            If dt.Columns.Count = 0 Then
                Return
            End If

            If dt.Rows.Count = 0 Then
                Return
            End If

            SetValues(dt.Rows(0))
        End If
    End Sub

    ''' <summary>
    ''' Only the first table of the set is used.
    ''' </summary>
    Public Sub SetValues(ByVal ds As DataSet)
        If ds IsNot Nothing Then
            If ds.Tables.Count = 0 Then
                Return
            End If
            SetValues(ds.Tables(0))
        End If
    End Sub

    ''' <summary>
    ''' Applies the pending Action to the database and records the outcome in ActionStatus and
    ''' LastError instead of throwing. For a Modified action, DetremineUpdatedFields must have run
    ''' first so that ChangedParameters holds the changed fields.
    ''' </summary>
    Public Sub StartSyncUser()
        Dim opCode As Integer = -1
        Dim untillUserSys As Integer = -1

        Try
            ' Returning here still runs the Finally block, but because Cancel is set, no
            ' UserSynchronized event is raised.
            If Cancel Then
                Return
            End If

            ActionDateTime = DateTime.Now
            If action_Renamed = LogLineType.SetAsDeleted Then
                Dim dsDelUser As DataSet
                Dim procParams As ArrayList(Of HelperLibrary.Item)
                procParams = New ArrayList(Of Item)
                procParams.Add(New Item("OrgSys", SyncUserColl.TemplateHeader.OrganizationSys))
                procParams.Add(New Item("UserSys", UserSys))
                dsDelUser = SyncUserColl.DataAcess.RemoveUsers(procParams)
                ' The shared user counter goes down right after the remove call, since the dataset
                ' it returns is not examined.
                SyncUserColl.UsersCount -= 1
            ElseIf action_Renamed = LogLineType.Added OrElse action_Renamed = LogLineType.Modified Then
                If action_Renamed = LogLineType.Added Then
                    If SyncUserColl.TemplateHeader.MaxUsers.HasValue Then
                        ' Only new users are checked against the limit. With MaxUsers = 50 and
                        ' UsersCount = 50, the add is refused; a user that already exists can
                        ' still be modified.
                        If SyncUserColl.UsersCount >= SyncUserColl.TemplateHeader.MaxUsers.Value Then
                            Throw New ADException(String.Format("User is not added since account is over it's max user limit of {0}.", SyncUserColl.TemplateHeader.MaxUsers.Value))
                        End If
                    End If
                End If

                ' A user with no first and no last name gets the account name as first name. The
                ' exception is thrown only when the account name is empty as well.
                If String.IsNullOrEmpty(FirstName) AndAlso String.IsNullOrEmpty(LastName) Then
                    FirstName = UserName
                    If String.IsNullOrEmpty(FirstName) AndAlso String.IsNullOrEmpty(LastName) Then
                        Throw New ADException("FirstName and LastName could not be empty.")
                    End If
                End If

                If action_Renamed = LogLineType.Added Then
                    ' A new user has nothing to compare against, so any field names left from an
                    ' earlier comparison are discarded.
                    UpdatedFields.Clear()

                    Dim dsUserExists As DataSet
                    Dim procParams As ArrayList(Of HelperLibrary.Item)
                    procParams = New ArrayList(Of Item)
                    procParams.Add(New Item("OrganizationSys", SyncUserColl.TemplateHeader.OrganizationSys))
                    procParams.Add(New Item("UserName", UserName))
                    procParams.Add(New Item("Password", Password))

                    dsUserExists = SyncUserColl.DataAcess.CheckUserExists(procParams)

                    ' The first row's UserExists value must be 1 to reject the insert; an empty
                    ' table or a Nothing result lets the insert go ahead.
                    If dsUserExists IsNot Nothing AndAlso dsUserExists.Tables(0).Rows.Count > 0 AndAlso Convert.ToInt32(dsUserExists.Tables(0).Rows(0).Field(Of Object)("UserExists")) = 1 Then
                        Throw New ADException("User could not be inserted, because it is already exist in another organization.")
                    End If
                End If

                ' Identity parameters are sent for every write. The current UserSys is passed as
                ' well, which is -1 for a user not yet stored.
                Dim ProcParams2 As ArrayList(Of Item)
                ProcParams2 = New ArrayList(Of Item)
                ProcParams2.Add(New Item("lngUserSys", UserSys))
                ProcParams2.Add(New Item("strUserName", UserName))
                ProcParams2.Add(New Item("strPassword", Password))
                ProcParams2.Add(New Item("lngContactSys", ContactSys))
                ProcParams2.Add(New Item("strOrganizationSys", SyncUserColl.TemplateHeader.OrganizationSys))

                ' An add sends every profile field, while a modify sends only the parameters that
                ' DetremineUpdatedFields collected. In that list, first and last name are always
                ' present, set to Nothing when unchanged.
                If action_Renamed = LogLineType.Added Then
                    ProcParams2.Add(New Item("strFirstName", FirstName))
                    ProcParams2.Add(New Item("strLastName", LastName))
                    ProcParams2.Add(New Item("strPosition", Position))
                    ProcParams2.Add(New Item("strPhone", Phone))
                    ProcParams2.Add(New Item("strFax", Fax))
                    ProcParams2.Add(New Item("strCell", Cell))
                    ProcParams2.Add(New Item("strEmailAddress", EmailAddress))
                    ProcParams2.Add(New Item("strPager", Pager))

                    ProcParams2.Add(New Item("strHomePhone", HomePhone))
                    ProcParams2.Add(New Item("strHomeAddress", HomeAddress))
                    ProcParams2.Add(New Item("strHomeFax", HomeFax))
                    ProcParams2.Add(New Item("strHomeEmail", HomeEmail))
                    ProcParams2.Add(New Item("strHomeCity", HomeCity))
                    ProcParams2.Add(New Item("strHomeState", HomeState))
                    ProcParams2.Add(New Item("strHomeZip", HomeZip))

                    ProcParams2.Add(New Item("StaticComment", StaticComment))
                ElseIf action_Renamed = LogLineType.Modified AndAlso ChangedParameters IsNot Nothing AndAlso ChangedParameters.Count > 0 Then
                    ProcParams2.AddRange(ChangedParameters)
                End If
                ProcParams2.Add(New Item("Enabled", Enabled))

                ProcParams2.Add(New Item("IsAddedByAD", IsAddedByAD))
                ProcParams2.Add(New Item("EnforceNull", 0))

                Dim dsUserInfo As DataSet = SyncUserColl.DataAcess.InsertUpdateUser(ProcParams2)
                If dsUserInfo Is Nothing Then
                    Throw New ADException("User could not be inserted.")
                End If

                untillUserSys = UserSys

                ' A value missing from the returned dataset falls back to -1, which the UserSys
                ' check just below turns into a failure.
                ContactSys = Convert.ToInt32(CommonDataAccess.GetValue(dsUserInfo, "ContactSys", -1))
                UserSys = Convert.ToInt32(CommonDataAccess.GetValue(dsUserInfo, "UserSys", -1))
                opCode = Convert.ToInt32(CommonDataAccess.GetValue(dsUserInfo, "OpCode", -1))

                If UserSys <= 0 Then
                    Throw New ADException("User could not be inserted.")
                End If

                ' OpCode reports what the database did: 1 is a new insert, so the action becomes
                ' Added and the counter goes up; 2 is an update of an existing record, so the
                ' action becomes Modified. Any other value leaves Action as requested.
                If opCode <> -1 Then
                    If opCode = 1 Then
                        Me.Action = LogLineType.Added

                        updatedFields_Renamed.Clear()

                        SyncUserColl.UsersCount += 1
                    ElseIf opCode = 2 Then
                        ' When an add ended as an update, no comparison with the stored record was
                        ' made. The log therefore lists every field that the settings allow to be
                        ' updated, in place of a computed difference.
                        If action_Renamed <> LogLineType.Modified Then
                            updatedFields_Renamed.Clear()

                            If SyncUserColl.Settings.UFFirstName Then
                                updatedFields_Renamed.Add("First Name")
                            End If

                            If SyncUserColl.Settings.UFLastName Then
                                updatedFields_Renamed.Add("Last Name")
                            End If

                            If SyncUserColl.Settings.UFPosition Then
                                updatedFields_Renamed.Add("Position")
                            End If

                            If SyncUserColl.Settings.UFPhone Then
                                updatedFields_Renamed.Add("Phone")
                            End If

                            If SyncUserColl.Settings.UFFax Then
                                updatedFields_Renamed.Add("Fax")
                            End If

                            If SyncUserColl.Settings.UFCell Then
                                updatedFields_Renamed.Add("Cell")
                            End If

                            If SyncUserColl.Settings.UFEmailAddress Then
                                updatedFields_Renamed.Add("Email Address")
                            End If

                            If SyncUserColl.Settings.UFHomePhone Then
                                updatedFields_Renamed.Add("Home Phone")
                            End If

                            If SyncUserColl.Settings.UFHomeAddress Then
                                updatedFields_Renamed.Add("Home Address")
                            End If

                            If SyncUserColl.Settings.UFHomeFax Then
                                updatedFields_Renamed.Add("Home Fax")
                            End If

                            If SyncUserColl.Settings.UFHomeEmail Then
                                updatedFields_Renamed.Add("Home Email")
                            End If

                            If SyncUserColl.Settings.UFHomeCity Then
                                updatedFields_Renamed.Add("Home City")
                            End If

                            If SyncUserColl.Settings.UFHomeState Then
                                updatedFields_Renamed.Add("Home State")
                            End If

                            If SyncUserColl.Settings.UFHomeZip Then
                                updatedFields_Renamed.Add("Zip")
                            End If

                            If SyncUserColl.Settings.UFPager Then
                                updatedFields_Renamed.Add("Pager")
                            End If
                        End If
                        Me.Action = LogLineType.Modified
                    End If
                End If

            End If

            ActionStatus = LogStatusType.Succeed
        Catch exc As Exception
            ' Builds the full exception text so a database error tag can be pulled out. For
            ' example, "... DBError: Duplicate name. Details" yields a new exception with the
            ' message "DBError: Duplicate name", with the original as its inner exception.
            Dim exMessage As String = AdvMessageBox.PrintExceptionRec(exc)
            Dim startIndex As Integer = 0
            Dim endIndex As Integer = 0
            Dim pattern As String = "DBError:"
            startIndex = exMessage.IndexOf(pattern)
            If startIndex > 0 Then
                endIndex = exMessage.IndexOf("."c, startIndex)
                If endIndex <= 0 Then
                    endIndex = exMessage.Length - 1
                End If
            End If

            If startIndex > 0 AndAlso endIndex > startIndex Then
                ' The new exception is never thrown, so its StackTrace stays Nothing; SaveLog then
                ' logs only its short message, not the full exception text.
                exc = New Exception(exMessage.Substring(startIndex, endIndex - startIndex), exc)
            End If
            ActionStatus = LogStatusType.Failed

            LastError = exc
        Finally
            Try
                If Cancel = False Then
                    ' Subscribers receive the object in its final state, with ActionStatus,
                    ' LastError and UpdatedFields already set.
                    RaiseEvent UserSynchronized(Me, New SyncUserEventArgs(Me))
                End If
            Catch exc As Exception
                DALogReport.WriteLine(exc)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Compares this incoming user with otherUser, the stored record, and prepares the parameters
    ''' for a Modified write. Fields not tracked by the settings take the stored value, so no write
    ''' overwrites them. A tracked field counts as changed only when its incoming value is not
    ''' Nothing and differs from the stored value. A Nothing value counts as unchanged, and VB
    ''' string comparison treats "" and Nothing as equal.
    ''' </summary>
    Public Sub DetremineUpdatedFields(ByVal otherUser As SyncUser)
        ChangedParameters = New ArrayList(Of Item)

        If ContactSys <= 0 Then
            ContactSys = otherUser.ContactSys
        End If

        ' Fields that come from no directory attribute, and the flag that marks an account as
        ' added by AD, are always taken from the stored record, so a sync preserves them.
        Password = otherUser.Password

        Ext = otherUser.Ext
        MSNAccountName = otherUser.MSNAccountName
        AIMAccountName = otherUser.AIMAccountName
        UserID = otherUser.UserID
        UserPin = otherUser.UserPin
        IsAddedByAD = otherUser.IsAddedByAD

        updatedFields_Renamed.Clear()

        If SyncUserColl.Settings.UFFirstName Then
            ' For example, with UFFirstName on, an incoming "Ann" against a stored "Anne" adds
            ' "First Name" to the list and sends strFirstName = "Ann". If they match, the
            ' parameter is still sent, but with Nothing.
            If FirstName IsNot Nothing AndAlso FirstName <> otherUser.FirstName Then
                updatedFields_Renamed.Add("First Name")
                ChangedParameters.Add(New Item("strFirstName", FirstName))
            Else
                ChangedParameters.Add(New Item("strFirstName", Nothing))
            End If
        Else
            FirstName = otherUser.FirstName
            ChangedParameters.Add(New Item("strFirstName", Nothing))
        End If

        If SyncUserColl.Settings.UFLastName Then
            If LastName IsNot Nothing AndAlso LastName <> otherUser.LastName Then
                updatedFields_Renamed.Add("Last Name")
                ChangedParameters.Add(New Item("strLastName", LastName))
            Else
                ChangedParameters.Add(New Item("strLastName", Nothing))
            End If
        Else
            LastName = otherUser.LastName
            ChangedParameters.Add(New Item("strLastName", Nothing))
        End If

        ' From Position onward, a parameter is added only when the field changed, unlike first and
        ' last name, which are always included.
        If SyncUserColl.Settings.UFPosition Then
            If Position IsNot Nothing AndAlso Position <> otherUser.Position Then
                updatedFields_Renamed.Add("Position")
                ChangedParameters.Add(New Item("strPosition", Position))
            End If
        Else
            Position = otherUser.Position
        End If

        If SyncUserColl.Settings.UFPhone Then
            If Phone IsNot Nothing AndAlso Phone <> otherUser.Phone Then
                updatedFields_Renamed.Add("Phone")
                ChangedParameters.Add(New Item("strPhone", Phone))
            End If
        Else
            Phone = otherUser.Phone
        End If

        If SyncUserColl.Settings.UFFax Then
            If Fax IsNot Nothing AndAlso Fax <> otherUser.Fax Then
                updatedFields_Renamed.Add("Fax")
                ChangedParameters.Add(New Item("strFax", Fax))
            End If
        Else
            Fax = otherUser.Fax
        End If

        If SyncUserColl.Settings.UFCell Then
            If Cell IsNot Nothing AndAlso Cell <> otherUser.Cell Then
                updatedFields_Renamed.Add("Cell")
                ChangedParameters.Add(New Item("strCell", Cell))
            End If
        Else
            Cell = otherUser.Cell
        End If

        If SyncUserColl.Settings.UFEmailAddress Then
            If EmailAddress IsNot Nothing AndAlso EmailAddress <> otherUser.EmailAddress Then
                updatedFields_Renamed.Add("Email Address")
                ChangedParameters.Add(New Item("strEmailAddress", EmailAddress))
            End If
        Else
            EmailAddress = otherUser.EmailAddress
        End If

        If SyncUserColl.Settings.UFHomePhone Then
            If HomePhone IsNot Nothing AndAlso HomePhone <> otherUser.HomePhone Then
                updatedFields_Renamed.Add("Home Phone")
                ChangedParameters.Add(New Item("strHomePhone", HomePhone))
            End If
        Else
            HomePhone = otherUser.HomePhone
        End If

        If SyncUserColl.Settings.UFHomeAddress Then
            If HomeAddress IsNot Nothing AndAlso HomeAddress <> otherUser.HomeAddress Then
                updatedFields_Renamed.Add("Home Address")
                ChangedParameters.Add(New Item("strHomeAddress", HomeAddress))
            End If
        Else
            HomeAddress = otherUser.HomeAddress
        End If

        If SyncUserColl.Settings.UFHomeFax Then
            If HomeFax IsNot Nothing AndAlso HomeFax <> otherUser.HomeFax Then
                updatedFields_Renamed.Add("Home Fax")
                ChangedParameters.Add(New Item("strHomeFax", HomeFax))
            End If
        Else
            HomeFax = otherUser.HomeFax
        End If

        If SyncUserColl.Settings.UFHomeEmail Then
            If HomeEmail IsNot Nothing AndAlso HomeEmail <> otherUser.HomeEmail Then
                updatedFields_Renamed.Add("Home Email")
                ChangedParameters.Add(New Item("strHomeEmail", HomeEmail))
            End If
        Else
            HomeEmail = otherUser.HomeEmail
        End If

        If SyncUserColl.Settings.UFHomeCity Then
            If HomeCity IsNot Nothing AndAlso HomeCity <> otherUser.HomeCity Then
                updatedFields_Renamed.Add("Home City")
                ChangedParameters.Add(New Item("strHomeCity", HomeCity))
            End If
        Else
            HomeCity = otherUser.HomeCity
        End If

        If SyncUserColl.Settings.UFHomeState Then
            If HomeState IsNot Nothing AndAlso HomeState <> otherUser.HomeState Then
                updatedFields_Renamed.Add("Home State")
                ChangedParameters.Add(New Item("strHomeState", HomeState))
            End If
        Else
            HomeState = otherUser.HomeState
        End If

        If SyncUserColl.Settings.UFHomeZip Then
            If HomeZip IsNot Nothing AndAlso HomeZip <> otherUser.HomeZip Then
                updatedFields_Renamed.Add("Zip")
                ChangedParameters.Add(New Item("strHomeZip", HomeZip))
            End If
        Else
            HomeZip = otherUser.HomeZip
        End If

        If SyncUserColl.Settings.UFPager Then
            If Pager IsNot Nothing AndAlso Pager <> otherUser.Pager Then
                updatedFields_Renamed.Add("Pager")
                ChangedParameters.Add(New Item("strPager", Pager))
            End If
        Else
            Pager = otherUser.Pager
        End If

        ' The comment has no directory source, so the stored text is always kept.
        StaticComment = otherUser.StaticComment
    End Sub

    ''' <summary>
    ''' Writes one log line for this user under the collection's log header, using the action, the
    ''' status, the error text and the updated-field summary.
    ''' </summary>
    Public Sub SaveLog()
        Dim cancelInt As Integer
        If cancel_Renamed Then
            cancelInt = 1
        Else
            cancelInt = 0
        End If

        ' An exception that was never thrown, such as the wrapped DBError one, has no stack trace,
        ' so only its message is logged. A thrown exception gets the full recursive text.
        If lastError_Renamed Is Nothing Then
            Me.GeneralError = String.Empty
        ElseIf lastError_Renamed.StackTrace Is Nothing Then
            Me.GeneralError = lastError_Renamed.Message
        Else
            Me.GeneralError = AdvMessageBox.PrintExceptionRec(lastError_Renamed)
        End If

        InsertLogLine(SyncUserColl.LogHeaderID, UserName, action_Renamed, actionStatus_Renamed, GeneralError, UpdatedFieldsStr, UserSys)
    End Sub

    ''' <summary>
    ''' Adds the organization name, a User header type, the collection's own status and error, and a
    ''' "&lt;Type&gt; Sync." description to the line. headerSys is ByRef, so a value written back
    ''' through it reaches the caller's variable.
    ''' </summary>
    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType, ByVal statusType As LogStatusType, ByVal message As String, Optional ByVal details As String = Nothing, Optional ByVal detailsSys As Integer = 0) As Object
        Return SyncUserColl.DataAcess.InsertLogLine(headerSys, lineName, lineType, statusType, message, details, detailsSys, SyncUserColl.TemplateHeader.OrgName, LogHeaderType.User, SyncUserColl.ActionStatus, SyncUserColl.GeneralError, String.Format("{0} Sync.", SyncUserColl.Type))
    End Function

    ''' <summary>
    ''' Same as the string overload, except that the message is passed as an exception object.
    ''' </summary>
    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType, ByVal statusType As LogStatusType, ByVal message As Exception, Optional ByVal details As String = Nothing, Optional ByVal detailsSys As Integer = 0) As Object
        Return SyncUserColl.DataAcess.InsertLogLine(headerSys, lineName, lineType, statusType, message, details, detailsSys, SyncUserColl.TemplateHeader.OrgName, LogHeaderType.User, SyncUserColl.ActionStatus, SyncUserColl.GeneralError, String.Format("{0} Sync.", SyncUserColl.Type))
    End Function

    ''' <summary>
    ''' Shows "UserName: Empty" when no account name is set, so log output never shows a blank name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim str As String = "UserName: "
        If UserName Is Nothing Then
            str = str & "Empty"
        Else
            str = str & UserName
        End If

        Return str
    End Function
#End Region

#Region "Comparers"

    ''' <summary>
    ''' Casts obj to SyncUser and applies SyncUserEquals, so calling Equals also runs
    ''' DetremineUpdatedFields and changes both users' field lists.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim otherUser As SyncUser = CType(obj, SyncUser)
        Return SyncUserEquals(Me, otherUser)
    End Function

    ''' <summary>
    ''' Orders users by account name, ignoring case, through Compare.
    ''' </summary>
    Public Function CompareTo(ByVal other As SyncUser) As Integer Implements IComparable(Of SyncUser).CompareTo
        Return Compare(Me, other)
    End Function

    ''' <summary>
    ''' Nulls sort before every user. Two users are ordered by String.Compare on UserName with
    ''' ignoreCase = True, so "alice" and "ALICE" compare as 0.
    ''' </summary>
    Public Function Compare(ByVal x As SyncUser, ByVal y As SyncUser) As Integer Implements IComparer(Of SyncUser).Compare
        If x Is Nothing Then
            If y Is Nothing Then
                ' If x is null and y is null, they're
                ' equal. 
                Return 0
            Else
                ' If x is null and y is not null, y
                ' is greater. 
                Return -1
            End If
        Else
            ' If x is not null...
            '
            If y Is Nothing Then
                ' ...and y is null, x is greater.
                Return 1
            Else
                Return [String].Compare(x.UserName, y.UserName, True)
            End If

        End If
    End Function

    ''' <summary>
    ''' Non-generic form for untyped sorts. A pair of non-null values that are not both SyncUser
    ''' raises an exception instead of being ordered.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        If x Is Nothing Then

            If y Is Nothing Then
                ' If x is null and y is null, they're
                ' equal. 
                Return 0
            Else
                ' If x is null and y is not null, y
                ' is greater. 
                Return -1
            End If
        Else
            ' If x is not null...
            '
            If y Is Nothing Then
                ' ...and y is null, x is greater.
                Return 1
            Else
                ' Both values must be SyncUser to reach the typed comparison; any other pair ends
                ' in the exception below.
                If TypeOf x Is SyncUser AndAlso TypeOf y Is SyncUser Then
                    Return Compare(CType(x, SyncUser), CType(y, SyncUser))
                Else
                    Throw New Exception("Failed to compare two elements in the array.")
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' IEquatable form, comparing this user with other through the two-argument overload.
    ''' </summary>
    Public Overloads Function SyncUserEquals(ByVal other As SyncUser) As Boolean Implements IEquatable(Of SyncUser).Equals
        Return SyncUserEquals(Me, other)
    End Function

    Public Overloads Function Equals(ByVal x As Object, ByVal y As Object) As Boolean Implements IEqualityComparer.Equals
        If x Is Nothing Then
            If y Is Nothing Then
                Return False
            Else
                Return True
            End If
        Else
            If y Is Nothing Then
                Return True
            Else
                ' Two SyncUser values are compared with Object.Equals, which reaches the
                ' overridden Equals and therefore the field comparison and its side effects.
                If TypeOf x Is SyncUser AndAlso TypeOf y Is SyncUser Then
                    Return Object.Equals(CType(x, SyncUser), CType(y, SyncUser))
                Else
                    Throw New Exception("Failed to compare two elements in the array.")
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns 0 for Nothing and otherwise the object's own hash code. This class overrides no
    ''' parameterless GetHashCode, so that is the default per-instance hash.
    ''' </summary>
    Public Overloads Function GetHashCode(ByVal obj As Object) As Integer Implements IEqualityComparer.GetHashCode
        If obj Is Nothing Then
            Return 0
        End If

        Return obj.GetHashCode()
    End Function

    ''' <summary>
    ''' Returns True when no tracked field differs. It also fills x's ChangedParameters and copies
    ''' stored values into x, so a comparison also prepares x for a Modified StartSyncUser.
    ''' </summary>
    Public Overloads Function SyncUserEquals(ByVal x As SyncUser, ByVal y As SyncUser) As Boolean Implements IEqualityComparer(Of SyncUser).Equals
        If x Is Nothing Then
            Return True
        End If

        If y Is Nothing Then
            Return True
        End If

        Dim Modified As Boolean

        x.DetremineUpdatedFields(y)
        ' Replaces y's updated-field list with x's, so the same change list can be read from
        ' either user after the comparison.
        y.updatedFields_Renamed.Clear()
        y.updatedFields_Renamed.AddRange(x.updatedFields_Renamed)

        If x.updatedFields_Renamed.Count = 0 Then
            Modified = True
        Else
            Modified = False
        End If

        Return Modified
    End Function

    ''' <summary>
    ''' Defers to the instance's own GetHashCode, the same one the non-generic GetHashCode uses.
    ''' </summary>
    Public Overloads Function SyncUserGetHashCode(ByVal obj As SyncUser) As Integer Implements IEqualityComparer(Of SyncUser).GetHashCode
        Return obj.GetHashCode
    End Function

    ''' <summary>
    ''' Non-generic IComparable entry point, routed through the object Compare, so a non-SyncUser
    ''' argument raises the same exception.
    ''' </summary>
    Public Overloads Function CompareTo1(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return Compare(CObj(Me), obj)
    End Function
#End Region
End Class
