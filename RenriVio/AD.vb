Imports System.DirectoryServices
Imports HelperLibrary
Imports DACommon
Imports System.Runtime.InteropServices

''' <summary>
''' Wraps one directory connection. Initialize must succeed before the instance searches run; the
''' Shared members do not use the stored root or credentials.
''' </summary>
Public Class AD

    Public Event ADInitialized As EventHandler
    Private initialized_Renamed As Boolean
    Private root_Renamed As DirectoryEntry
    Private path_Renamed As String
    Private username_Renamed As String
    Private password_Renamed As String
    Private domainName_Renamed As String

    Private searcher As DirectorySearcher

    ''' <summary>
    ''' Search reloads these names into the searcher on every call. EnumerateGroups reads
    ''' sAMAccountName from the results, so a replacement list needs to keep that attribute.
    ''' </summary>
    Private propertiesToLoad_Renamed() As String = New String() {"sAMAccountName", "givenName", "sn", "title", "telephoneNumber", "facsimileTelephoneNumber", "mobile", "mail", "homePhone", "pager", "streetAddress", "otherFacsimileTelephoneNumber", "otherMailbox", "l", "st", "postalCode", "comment", "memberOf", "userAccountControl", "userPrincipalName"}

    Public ReadOnly Property Initialized() As Boolean
        Get
            Return initialized_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Setting this to Nothing makes Search skip reloading, so the searcher keeps whatever list it
    ''' was last given.
    ''' </summary>
    Public Property PropertiesToLoad() As String()
        Get
            Return propertiesToLoad_Renamed
        End Get
        Set(ByVal Value As String())
            propertiesToLoad_Renamed = Value
        End Set
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return path_Renamed
        End Get
    End Property

    Public ReadOnly Property Username() As String
        Get
            Return username_Renamed
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return password_Renamed
        End Get
    End Property

    Public ReadOnly Property DomainName() As String
        Get
            Return domainName_Renamed
        End Get
    End Property

    Public ReadOnly Property Root() As DirectoryEntry
        Get
            Return root_Renamed
        End Get
    End Property

    Public Sub New()
        initialized_Renamed = False
        root_Renamed = Nothing
        searcher = Nothing
    End Sub

    Public Sub Initialize(ByVal path As String, ByVal domainName As String, ByVal username As String, ByVal password As String)
        ' Note: path example: "LDAP://corp.example" or "LDAP://local.corp.example"
        If Not path.StartsWith("LDAP://") Then
            path = "LDAP://" & path
        End If
        path_Renamed = path
        username_Renamed = String.Format("{0}@{1}", username, domainName)
        password_Renamed = password
        domainName_Renamed = domainName

        ' Creating the entry does not contact the server. The bind happens when a property such as
        ' Name is first read, inside the Try below.
        root_Renamed = New DirectoryEntry(path_Renamed, username_Renamed, password_Renamed)

        ' this seems like a good way to tell there was an error initializing and to throw an actual error.
        Try
            ' Reading Name forces the bind, so a wrong server or bad credentials surface here as a
            ' COMException.
            If root_Renamed Is Nothing OrElse root_Renamed.Username <> username_Renamed OrElse root_Renamed.Name Is Nothing Then
                initialized_Renamed = False
                Throw New Exception("Invalid Active Directory Root.")
            End If
        Catch ex As COMException
            ' This matches on the message text, so it only recognizes the server-unavailable case
            ' when the message contains that exact wording.
            If ex.Message.Contains("The server is not operational") Then
                Throw New COMException("The Active Directory server connection is unavailable.  Please check your network connection and ensure you have authenticated to the domain or server as an administrator.", ex)
            End If

            ' Rethrown with the original message and the original exception as the inner
            ' exception.
            Throw New COMException(ex.Message, ex)
        End Try
        ' Reached only when the bind check passed without throwing.
        initialized_Renamed = True
        RaiseEvent ADInitialized(password_Renamed, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Does the same bind check as Initialize without storing anything. A failed check returns
    ''' False, but COM errors such as an unreachable server still throw.
    ''' </summary>
    Public Shared Function TestConnection(ByVal path As String, ByVal domainName As String, ByVal username As String, ByVal password As String) As Boolean
        ' Note: path example: "LDAP://corp.example" or "LDAP://local.corp.example"
        If Not path.StartsWith("LDAP://") Then
            path = "LDAP://" & path
        End If
        username = String.Format("{0}@{1}", username, domainName)
        Dim theRoot As New DirectoryEntry(path, username, password)
        Try
            If theRoot Is Nothing OrElse theRoot.Username <> username OrElse theRoot.Name Is Nothing Then
                Return False
            End If
        Catch ex As COMException
            If ex.Message.Contains("The server is not operational") Then
                Throw New COMException("The Active Directory server connection is unavailable.  Please check your network connection and ensure you have authenticated to the domain or server as an administrator.", ex)
            End If

            Throw New COMException(ex.Message, ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Every call on this instance shares one searcher, so each call overwrites the filter and
    ''' property list set by the previous call.
    ''' </summary>
    Public Function Search(ByVal filter As String) As SearchResultCollection
        If Not initialized_Renamed Then
            Throw New Exception("AD is not initialized.")
        End If
        If searcher Is Nothing Then
            searcher = New DirectorySearcher(root_Renamed)
        End If
        searcher.Filter = filter
        If Me.propertiesToLoad_Renamed IsNot Nothing Then
            searcher.PropertiesToLoad.Clear()
            searcher.PropertiesToLoad.AddRange(propertiesToLoad_Renamed)
        End If
        Return searcher.FindAll()
    End Function

    Public Function Search(ByVal filter As String, ByVal group As String, ByVal enabled As Nullable(Of Integer), ByVal path As String) As ArrayList(Of SyncUser)
        ' This code is an overload of the search function above, it enumerates the search result collection and populates the return arraylist with sync users.
        If path IsNot Nothing AndAlso path.Length > 0 Then
            Dim DEntry As New DirectoryEntry(path, username_Renamed, password_Renamed)
            Return Me.Search(filter, group, enabled, DEntry)
        End If
        Return Me.Search(filter, group, enabled, root_Renamed)

    End Function

    ''' <summary>
    ''' Fetches every match first, then narrows the list in memory by group and by enabled state. A
    ''' Nothing DEntry uses the shared searcher on the stored root.
    ''' </summary>
    Public Function Search(ByVal filter As String, ByVal group As String, ByVal enabled As Nullable(Of Integer), ByVal DEntry As DirectoryEntry) As ArrayList(Of SyncUser)
        ' This code is an overload of the search function above, it enumerates the search result collection and populates the return arraylist with sync users.
        Dim searchResult As SearchResultCollection, AMU As SyncUser, i As Integer
        Dim returnList As New ArrayList(Of SyncUser)

        If Not initialized_Renamed Then
            Throw New Exception("AD is not initialized.")
        End If

        Dim theSearcher As DirectorySearcher
        If DEntry Is Nothing Then
            If searcher Is Nothing Then
                searcher = New DirectorySearcher(root_Renamed)
            End If
            theSearcher = searcher
        Else
            theSearcher = New DirectorySearcher(DEntry)
        End If

        theSearcher.Filter = filter
        If Me.propertiesToLoad_Renamed IsNot Nothing Then
            theSearcher.PropertiesToLoad.Clear()
            theSearcher.PropertiesToLoad.AddRange(propertiesToLoad_Renamed)
        End If
        searchResult = theSearcher.FindAll()

        For Each result As SearchResult In searchResult
            If result IsNot Nothing Then
                ' We have some results, so at least we are connected.
                AMU = New SyncUser
                AMU.SetValues(result)
                returnList.Add(AMU)
            End If
        Next

        ' This routine does group filtering with a wildcard match on the group list, and a straight enable value vs disable / reset flag
        If group IsNot Nothing AndAlso group.Length <> 0 AndAlso group <> "*" Then
            i = 0
            ' The index advances only when an item is kept, because RemoveAt shifts the later
            ' items down into the current slot.
            While i < returnList.Count
                If returnList(i).Groups IsNot Nothing AndAlso AdvString.CompareStringLike(returnList(i).Groups, "*" & group & "*") Then
                    ' selected group is in the list
                    i += 1
                Else
                    returnList.RemoveAt(i)
                End If
            End While
        End If

        ' Nothing keeps all users. Otherwise Enabled must equal the given value exactly.
        If enabled IsNot Nothing Then
            i = 0
            While i < returnList.Count
                If returnList(i).Enabled = enabled.Value Then
                    i += 1
                Else
                    returnList.RemoveAt(i)
                End If
            End While
        End If

        Return returnList
    End Function

    ''' <summary>
    ''' Uses the instance Search, so it changes the shared searcher's filter. A group with no
    ''' sAMAccountName value would make the (0) index throw.
    ''' </summary>
    Public Function EnumerateGroups() As ArrayList(Of String)
        If Not initialized_Renamed Then
            Throw New Exception("AD is not initialized.")
        End If

        Dim searchResult As SearchResultCollection
        Dim AL As New ArrayList(Of String)

        searchResult = Me.Search("(objectClass=group)")
        For Each sr As SearchResult In searchResult
            AL.Add(sr.Properties("sAMAccountName")(0))
        Next

        Return AL
    End Function

    ''' <summary>
    ''' Example: "OU=Sales\, East,DC=corp" becomes "OU=Sales$% East,DC=corp" so the escaped comma
    ''' survives the split; labels(1) is then "Sales$% East", returned as "Sales, East". A string
    ''' with no "=" or "," comes back whole.
    ''' </summary>
    Public Shared Function GetLabel(ByVal dn As String) As String
        ' This code will give the labelName of the object, either a user ("o" label) or the OU ("ou" label)
        If dn Is Nothing Then
            Return Nothing
        End If
        dn = dn.Replace("\,", "$%")

        Dim labels() As String = dn.Split(CChar("="), CChar(","))
        If labels.Length = 0 Then
            Return ""
        End If
        If labels.Length = 1 Then
            Return labels(0).Replace("$%", ",")
        End If
        Return labels(1).Replace("$%", ",")

    End Function

#Region "Domain and Forest information"
    ''' <summary>
    ''' Uses the forest of the process's own security context, not credentials passed to Initialize.
    ''' </summary>
    Public Shared Function EnumerateDomains() As ArrayList
        ' Description: Returns all domains in the forest
        Dim arrDomains As New ArrayList
        Dim thisForest As DirectoryServices.ActiveDirectory.Forest = _
            DirectoryServices.ActiveDirectory.Forest.GetCurrentForest
        Dim thisDomainCollection As DirectoryServices.ActiveDirectory.DomainCollection = thisForest.Domains

        For Each thisDomain As DirectoryServices.ActiveDirectory.Domain In thisDomainCollection
            arrDomains.Add(thisDomain.Name)
        Next

        Return arrDomains
    End Function

    Public Shared Function EnumerateGlobalCatalogs() As ArrayList
        ' Description: Returns all global catalogs in the forest
        Dim arrGlobalCatalogs As New ArrayList
        Dim thisForest As DirectoryServices.ActiveDirectory.Forest = _
            DirectoryServices.ActiveDirectory.Forest.GetCurrentForest

        For Each theGC As DirectoryServices.ActiveDirectory.GlobalCatalog In thisForest.GlobalCatalogs
            arrGlobalCatalogs.Add(theGC.Name)
        Next

        Return arrGlobalCatalogs
    End Function

    Public Shared Function EnumerateDomainControllers() As ArrayList
        ' Description: Returns all domain controllers for the current domain.
        Dim arrDomains As New ArrayList
        Dim thisDomain As DirectoryServices.ActiveDirectory.Domain = _
            DirectoryServices.ActiveDirectory.Domain.GetCurrentDomain

        For Each thisDC As DirectoryServices.ActiveDirectory.DomainController In thisDomain.DomainControllers
            arrDomains.Add(thisDC.Name)
        Next

        Return arrDomains
    End Function

    ''' <summary>
    ''' OuDn must not carry a prefix; it is added here. Every child object is returned, not only
    ''' OUs, and the bind uses the process's own credentials.
    ''' </summary>
    Public Shared Function EnumerateOU(ByVal OuDn As String) As ArrayList
        ' Enumerate all child OU for the OU specific by the DN.  Itwill return an arraylist of format ou=OUName,dn=OUParentName...
        Dim ArrOutput As New ArrayList
        Dim entry As DirectoryServices.DirectoryEntry
        Dim tempPath As String
        Dim parent As New DirectoryServices.DirectoryEntry("LDAP://" & OuDn)
        For Each entry In parent.Children
            tempPath = entry.Path.ToString
            ArrOutput.Add(tempPath.Remove(0, 7)) ' Strip out the LDAP:// part of the path
            entry.Close()
            entry.Dispose()
        Next
        parent.Close()
        parent.Dispose()
        Return ArrOutput

    End Function
#End Region

#Region "Object Existance"
    Public Shared Function Exists(ByVal objectPath As String) As Boolean
        ' Qualifier is the object path, this will look like  "OU=test,DC=machine;CN=User,OU=test,DC=machine" or "OU=test,DC=machine"
        ' This routine checks whether the object with that DN exists
        Dim result As Boolean = False
        If DirectoryEntry.Exists("LDAP://" & objectPath) Then
            result = True
        End If
        Return result
    End Function
#End Region

#Region "Object Attribute List"
    Public Shared Function AttributeValuesMultiString(ByVal attributeName As String, ByVal objectDn As String, ByVal valuesCollection As ArrayList, ByVal recursive As Boolean) As ArrayList
        ' Qualifier is the object DN format "LDAP://cn=user, ou=test,dc=domainn"
        ' This routine enumerates the values of a multiString attribute for the given object.
        ' If Recursive is passed in as true then it recursively goes up the tree enumerating the attributes values of all parent oobjects.
        Dim thisEntry As New DirectoryEntry(objectDn)
        Dim thisCollection As PropertyValueCollection = thisEntry.Properties(attributeName)
        Dim thisObject As IEnumerator = thisCollection.GetEnumerator
        While thisObject.MoveNext()
            ' A value already in the collection is neither added nor followed again. This stops
            ' the recursion when groups are members of each other.
            If thisObject.Current IsNot Nothing AndAlso Not valuesCollection.Contains(thisObject.Current.ToString) Then
                valuesCollection.Add(thisObject.Current.ToString)
                If recursive Then ' Go up the tree and get the parent's attribute values
                    AttributeValuesMultiString(attributeName, "LDAP://" & thisObject.Current.ToString, valuesCollection, True)
                End If
            End If
        End While
        thisEntry.Close()
        thisEntry.Dispose()
        Return valuesCollection
    End Function

    Public Shared Function AttributeValuesSingleString(ByVal attributeName As String, ByVal objectDn As String) As String
        ' Qualifier is the object DN format "LDAP://cn=user, ou=test,dc=domainn"
        ' This routine enumerates the values of a IntSingleString attribute such as cn for an object.
        Dim thisEntry As New DirectoryEntry(objectDn)
        Dim thisCollection As String = thisEntry.Properties(attributeName).Value.ToString
        thisEntry.Close()
        thisEntry.Dispose()
        Return thisCollection
    End Function

    ''' <summary>
    ''' Unlike the two methods above, this one takes a bare DN and adds the prefix itself.
    ''' </summary>
    Public Shared Function GetUsedAttributes(ByVal objectDn As String) As ArrayList
        ' Qualifier is the object DN format "LDAP://cn=user, ou=test,dc=domainn"
        ' This routine Gets all attributes with values for the given object
        Dim thisEntry As New DirectoryEntry("LDAP://" & objectDn)
        Dim returnArray As New ArrayList
        For Each thisAttributeName As String In thisEntry.Properties.PropertyNames
            returnArray.Add(thisAttributeName)
        Next
        Return returnArray
    End Function
#End Region

#Region "Object Details"
    ''' <summary>
    ''' Escapes the characters that carry meaning in an LDAP filter, so a name matches only
    ''' literally. Example: "R&amp;D (old)" becomes "R&amp;D \28old\29".
    ''' </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal value As String) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Dim sb As New System.Text.StringBuilder
        For Each ch As Char In value
            Select Case ch
                Case "\"c
                    sb.Append("\5c")
                Case "*"c
                    sb.Append("\2a")
                Case "("c
                    sb.Append("\28")
                Case ")"c
                    sb.Append("\29")
                Case ChrW(0)
                    sb.Append("\00")
                Case Else
                    sb.Append(ch)
            End Select
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Binds with the process's own credentials. FindOne returns only the first match when several
    ''' objects share the name. A returnValue other than the two handled leaves the result empty.
    ''' </summary>
    Public Shared Function GetObjectDistinguishedName(ByVal objectCls As objectClass, ByVal returnValue As returnType, ByVal objectName As String, ByVal LdapDomain As String) As String
        ' Retrieves the LDAP of a user
        ':objectCls - can be either User, Group, or Computer depending on the object being searched for
        ':returnValue - What type of return object is expected? can either be - a DN ("LDAP://cn=1 Some User,ou=UsersOU,dc=machine") or a GUID ("176b15b9-bc62-4e7a-ad22-50102a6c4329")
        ':objectName - This is the object we are searching for, for object class User - either display name (cn) or sAMAccountName can be passed in (list sequentially), for classes Computer and Group only the display name (cn) works
        ':LdapDomain - This is the FQDN of the corporate domain (Example: local.corp.example) which will be searched (Example #1)

        Dim resultString As String = String.Empty
        Dim searchString As String = "LDAP://" & LdapDomain
        Dim entryToSearch As System.DirectoryServices.DirectoryEntry = New System.DirectoryServices.DirectoryEntry(searchString)
        Dim entry As DirectoryEntry
        Dim searcher As System.DirectoryServices.DirectorySearcher = New System.DirectoryServices.DirectorySearcher(entryToSearch)
        Dim filterName As String = EscapeLdapFilterValue(objectName)
        'Set the LDAP Query String based on if Active Directory User, Computer or Group 
        Select Case objectCls
            Case objectClass.user
                searcher.Filter = "(&(objectClass=user)(|(cn=" & filterName & ")(sAMAccountName=" & filterName & ")))"
            Case objectClass.group
                searcher.Filter = "(&(objectClass=group)(|(cn=" & filterName & ")(dn=" & filterName & ")))"
            Case objectClass.computer
                searcher.Filter = "(&(objectClass=computer)(|(cn=" & filterName & ")(dn=" & filterName & ")))"
        End Select

        'Perform AD Search
        Dim result As System.DirectoryServices.SearchResult = searcher.FindOne
        If result Is Nothing Then
            ' "Not found" is reported as a NullReferenceException, so callers must catch that type
            ' to handle a missing object.
            Throw New NullReferenceException("unable to locate the distinguishedName for the object " & objectName & " in the " & LdapDomain & " domain")
        End If

        entry = result.GetDirectoryEntry

        'Determine return value. If distinguishedName, return the LDAP DN prefixed with "LDAP://".
        If returnValue.Equals(returnType.distinguishedName) Then
            resultString = "LDAP://" + entry.Properties("distinguishedName").Value.ToString
        End If

        'If return value is GUID 
        If returnValue.Equals(returnType.ObjectGUID) Then
            resultString = entry.Guid.ToString
        End If

        entryToSearch.Close()
        entryToSearch.Dispose()
        searcher.Dispose()

        Return resultString
    End Function

    Public Shared Function ConvertDNtoGUID(ByVal objectDN As String) As Guid
        ' Qualifier is the object DN format "LDAP://cn=user, ou=test,dc=domainn"
        ' This get the object guid from the DN
        Dim thisEntry As New DirectoryEntry(objectDN)
        Return thisEntry.Guid
    End Function

    ''' <summary>
    ''' ToByteArray gives the 16 bytes in the order the objectGUID attribute stores them. Each byte
    ''' becomes "\xx", giving a 48-character value usable in an (objectGUID=...) filter. A string
    ''' that is not a GUID makes the Guid constructor throw.
    ''' </summary>
    Public Shared Function ConvertGuidToOctectString(ByVal objectGuid As String) As String
        Dim thisObjectGuid As New Guid(objectGuid)
        Dim byteGuid() As Byte = thisObjectGuid.ToByteArray()
        Dim queryGuid As String = ""
        For Each byteChar As Byte In byteGuid
            queryGuid += "\" & byteChar.ToString("x2")
        Next
        Return queryGuid
    End Function

    Public Shared Function ConvertGuidToOctectString(ByVal objectGuid As Guid) As String
        Return ConvertGuidToOctectString(objectGuid.ToString)
    End Function

    Public Shared Function ConvertGuidToDn(ByVal GUID As String) As String
        ' Qualifier is the Object GUID
        Dim dirObject As DirectoryEntry
        dirObject = New DirectoryEntry("LDAP://<GUID=" & GUID & ">")
        Return dirObject.Properties("distinguishedName").Value.ToString
    End Function

    Public Shared Function ConvertGuidToDn(ByVal GUID As Guid) As String
        Return ConvertGuidToDn(GUID.ToString)
    End Function
#End Region

#Region "User Authentication and Resource Autorization "
    Public Shared Function Authenticate(ByVal domain As String, ByVal userName As String, ByVal password As String) As Boolean
        ' Recieves a domain, username and password and returns a boolean result.
        Dim myResult As Boolean = False
        Try
            Dim objDE As DirectoryEntry = New DirectoryEntry("LDAP://" + domain, userName, password)
            Dim oNative As Object = objDE.NativeObject
            myResult = True
        Catch ex As System.Runtime.InteropServices.COMException
        End Try
        Return myResult
    End Function

    ''' <summary>
    ''' Lists the groups in the current Windows token as "DOMAIN\Name". Translate throws for a group
    ''' that cannot be mapped to an account name.
    ''' </summary>
    Public Shared Function Groups() As ArrayList
        ' Gets the Active Directory Groups that the current user is a member of
        Dim returnArray As New ArrayList
        For Each username As Security.Principal.IdentityReference In Security.Principal.WindowsIdentity.GetCurrent.Groups
            returnArray.Add(username.Translate(GetType(Security.Principal.NTAccount)).ToString)
        Next
        Return returnArray
    End Function

    Public Shared Function Groups(ByVal userDn As String, ByVal recursive As Boolean) As ArrayList
        ' Enumerate the user's group membership.
        Dim thisGroupCollection As New ArrayList
        Return AttributeValuesMultiString("memberOf", userDn, thisGroupCollection, recursive)
    End Function
#End Region

End Class

<Serializable()> Public Class ADException
    Inherits Exception
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Serializable exceptions need this constructor to be rebuilt when they cross a serialization
    ''' boundary.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
