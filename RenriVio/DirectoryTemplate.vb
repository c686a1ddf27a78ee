' Holds a header of settings (a filter string in LDAP syntax, several integer ids, a license key,
' a date and flags) together with a list of lines that each pair a path with an item type. Every
' equality interface ends in FilterTemplateEquals, and every ordering interface ends in the typed
' Compare. Both put Nothing before or apart from real instances. Clone builds an independent copy
' that FilterTemplateEquals treats as equal to its source.
Imports System.Collections.Generic
Imports FenteNia
Imports HelperLibrary
Imports HelperLibrary.GAL
Imports GlobalLibrary
Imports System.DirectoryServices

Public Class TemplateHeader
    Implements IComparable(Of TemplateHeader), System.Collections.IComparer, System.Collections.Generic.IComparer(Of TemplateHeader), System.IEquatable(Of TemplateHeader), System.Collections.IEqualityComparer,
    System.Collections.Generic.IEqualityComparer(Of TemplateHeader)


    Public Overrides Function Equals(obj As Object) As Boolean
        ' TryCast turns any other type into Nothing, which gives False, as Nothing does.
        Return FilterTemplateEquals(Me, TryCast(obj, TemplateHeader))
    End Function


    Public OrganizationSys As Integer = -1
    Public Intranet As Integer = 0
    Public ScheduleSys As Integer = -1
    Public PrimaryOrganizationSys As Integer = -1
    Public Filter As String = "(&(objectClass=user)(objectClass=person))"
    Public OrgName As String = System.String.Empty
    Public LicenseKey As String
    Public Lines As New ArrayList(Of TemplateLine)
    Public TemplateDate As Date = DateTime.Now
    Public LoadTemplate As Boolean = False
    Public HasTemplate As Boolean = True

    Public MaxUsers As Integer? = Nothing

    Public Function CompareTo(other As TemplateHeader) As Integer Implements IComparable(Of TemplateHeader).CompareTo
        Return Compare(Me, other)
    End Function
    ''' <summary>
    ''' Nothing sorts before any instance. Otherwise OrganizationSys is the only sort key, so
    ''' headers with OrganizationSys 3 and 7 give a negative result, and headers with equal ids
    ''' compare as 0 whatever their other fields.
    ''' </summary>
    Public Function Compare(x As TemplateHeader, y As TemplateHeader) As Integer Implements IComparer(Of TemplateHeader).Compare
        If x Is Nothing Then
            If y Is Nothing Then
                Return 0
            End If
            Return -1
        Else

            If y Is Nothing Then
                Return 1
            End If
        End If

        Return x.OrganizationSys.CompareTo(y.OrganizationSys)
    End Function
    ''' <summary>
    ''' Non-generic entry point used by untyped sorts. After the Nothing checks it forwards to the
    ''' typed Compare. It throws when either argument is not a TemplateHeader, so a collection
    ''' mixing types cannot be sorted with it.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        If x Is Nothing Then
            If y Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else

            If y Is Nothing Then
                Return 1
            Else
                If TypeOf x Is TemplateHeader AndAlso TypeOf y Is TemplateHeader Then
                    Return Compare(DirectCast(x, TemplateHeader), DirectCast(y, TemplateHeader))
                Else
                    Throw New System.Exception("Failed to compare two elements in the array.")
                End If

            End If
        End If

    End Function


    Public Function SyncUserEquals(other As TemplateHeader) As Boolean Implements IEquatable(Of TemplateHeader).Equals
        Return FilterTemplateEquals(Me, other)
    End Function
    ''' <summary>
    ''' Object.Equals with two non-Nothing arguments calls the overridden Equals above, so this path
    ''' also ends in FilterTemplateEquals.
    ''' </summary>
    Public Overloads Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer.Equals
        If x Is Nothing Then
            If y Is Nothing Then
                Return True
            Else
                Return False
            End If

        Else

            If y Is Nothing Then
                Return False
            End If


            If TypeOf x Is TemplateHeader AndAlso TypeOf y Is TemplateHeader Then
                Return [Object].Equals(DirectCast(x, TemplateHeader), DirectCast(y, TemplateHeader))
            Else
                Throw New System.Exception("Failed to compare two elements in the array.")
            End If


        End If
    End Function
    Public Overloads Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer.GetHashCode
        If obj Is Nothing Then
            Return 0
        End If
        Return obj.GetHashCode()
    End Function

    ''' <summary>
    ''' Only seven fields take part. Lines, OrgName, MaxUsers, HasTemplate and LoadTemplate are
    ''' ignored, so two headers with different lines still count as equal. TemplateDate starts as
    ''' the construction time, so two fresh instances match only once their dates are set to the
    ''' same value.
    ''' </summary>
    Public Overloads Function FilterTemplateEquals(x As TemplateHeader, y As TemplateHeader) As Boolean Implements IEqualityComparer(Of TemplateHeader).Equals
        If x Is Nothing Then
            If y Is Nothing Then
                Return True
            Else
                Return False
            End If
        Else

            If y Is Nothing Then
                Return False
            End If
        End If

        ' Values will be compared here. 
        If x.Filter = y.Filter AndAlso x.Intranet = y.Intranet AndAlso x.LicenseKey = y.LicenseKey AndAlso x.OrganizationSys = y.OrganizationSys AndAlso x.PrimaryOrganizationSys = y.PrimaryOrganizationSys AndAlso x.ScheduleSys = y.ScheduleSys AndAlso x.TemplateDate = y.TemplateDate Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Unlike the Object overload, this one has no Nothing check, so obj must not be Nothing.
    ''' </summary>
    Public Overloads Function FilterTemplateGetHashCode(obj As TemplateHeader) As Integer Implements IEqualityComparer(Of TemplateHeader).GetHashCode
        Return obj.GetHashCode()
    End Function
    ''' <summary>
    ''' Copies every header field, including TemplateDate, so the result is equal to its source
    ''' under FilterTemplateEquals. With cloneLines False the clone keeps the empty list its
    ''' constructor created.
    ''' </summary>
    Public Function Clone(Optional cloneLines As Boolean = True) As TemplateHeader

        Dim nt As New TemplateHeader()
        With nt
            .Filter = Filter
            .HasTemplate = HasTemplate
            .Intranet = Intranet
            .LicenseKey = LicenseKey
            .LoadTemplate = LoadTemplate
            .MaxUsers = MaxUsers
            .OrganizationSys = OrganizationSys
            .PrimaryOrganizationSys = PrimaryOrganizationSys
            .OrgName = OrgName
            .ScheduleSys = ScheduleSys
            .TemplateDate = TemplateDate
        End With

        ' Copy lines.
        If cloneLines Then
            ' Each line is rebuilt as a new TemplateLine with the same Path and ItemType. Changing
            ' a line in the clone therefore leaves the source's lines untouched.
            For Each item As TemplateLine In Lines
                nt.Lines.Add(New TemplateLine(item.Path, item.ItemType))
            Next
        End If

        Return nt
    End Function
End Class


Public Class TemplateLine


    Public Path As String
    Public ItemType As GlobalLibrary.Global.ADItemType



    ''' <summary>
    ''' Leaves Path as Nothing and ItemType at its default value until they are assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(path As String, itemType As GlobalLibrary.Global.ADItemType)
        Me.Path = path
        Me.ItemType = itemType
    End Sub

End Class
