' Defines serializable data-contract counterparts of template and sync-user objects so they can
' cross a service boundary. DCTemplateHeader is filled from a TemplateHeader field by field,
' turning each TemplateLine into a DCTemplateLine. ExportToTemplateHeader reverses that copy into
' a new or supplied TemplateHeader. DCSyncUser carries only a user's first and last name.
Imports RenriVio, System
Imports System.Runtime.Serialization

<DataContractAttribute()>
Public Class DCTemplateLine
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Both values are stored as given, with no checks.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal itemType As Integer)
        Me.Path = path
        Me.ItemType = itemType
    End Sub

    <DataMemberAttribute()> Public Path As String
    <DataMemberAttribute()> Public ItemType As Integer
End Class

<DataContractAttribute()>
Public Class DCSyncUser
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only the two name fields are copied, so no other SyncUser data reaches the contract.
    ''' </summary>
    Public Sub New(ByVal user As SyncUser)

        Me.FirstName = user.FirstName
        Me.LastName = user.LastName

    End Sub
    <DataMemberAttribute()> Public FirstName As String
    <DataMemberAttribute()> Public LastName As String

End Class

<DataContractAttribute()>
Public Class DCTemplateHeader

    Public Sub New()

    End Sub


    Public Sub New(ByVal templateHeader As TemplateHeader)
        MyBase.New()

        Me.Filter = templateHeader.Filter
        Me.HasTemplate = templateHeader.HasTemplate
        Me.Intranet = templateHeader.Intranet
        Me.LicenseKey = templateHeader.LicenseKey
        Me.LoadTemplate = templateHeader.LoadTemplate
        Me.MaxUsers = templateHeader.MaxUsers
        Me.OrganizationSys = templateHeader.OrganizationSys
        Me.PrimaryOrganizationSys = templateHeader.PrimaryOrganizationSys
        Me.OrgName = templateHeader.OrgName
        Me.ScheduleSys = templateHeader.ScheduleSys
        Me.TemplateDate = templateHeader.TemplateDate

        ' Clearing first makes the contract's list hold exactly the source's lines, in the
        ' source's order.
        Me.Lines.Clear()
        For Each line As TemplateLine In templateHeader.Lines
            Me.Lines.Add(New DCTemplateLine(line.Path, line.itemType))
        Next

    End Sub


    ''' <summary>
    ''' Creates an empty TemplateHeader and delegates to the overload below, so both exports copy
    ''' the same fields.
    ''' </summary>
    Public Function ExportToTemplateHeader() As TemplateHeader

        Dim new_template As New TemplateHeader

        Call ExportToTemplateHeader(new_template)

        Return new_template

    End Function

    Public Function ExportToTemplateHeader(ByRef template As TemplateHeader)

        With template

            .Filter = Me.Filter
            .HasTemplate = Me.HasTemplate
            .Intranet = Me.Intranet
            .LicenseKey = Me.LicenseKey
            .LoadTemplate = Me.LoadTemplate
            .MaxUsers = Me.MaxUsers
            .OrganizationSys = Me.OrganizationSys
            .PrimaryOrganizationSys = Me.PrimaryOrganizationSys
            .OrgName = Me.OrgName
            .ScheduleSys = Me.ScheduleSys
            .TemplateDate = Me.TemplateDate

        End With

        ' The target's existing lines are replaced, not merged: a template holding 3 lines,
        ' exported into from a contract with 2, ends with just those 2.
        template.Lines.Clear()

        For Each line As DCTemplateLine In Me.Lines
            template.Lines.Add(New TemplateLine(line.Path, line.ItemType))
        Next

        Return template

    End Function

    ''' <summary>
    ''' These initial values apply only to instances made with New, because DataContractSerializer
    ''' runs no field initializers. A deserialized header therefore holds only what was sent.
    ''' </summary>
    <DataMemberAttribute()> Public OrganizationSys As Integer = -1
    <DataMemberAttribute()> Public Intranet As Integer = 0
    <DataMemberAttribute()> Public ScheduleSys As Integer = -1
    <DataMemberAttribute()> Public PrimaryOrganizationSys As Integer = -1
    <DataMemberAttribute()> Public Filter As String = "(&(objectClass=user)(objectClass=person))"
    <DataMemberAttribute()> Public OrgName As String = String.Empty
    <DataMemberAttribute()> Public LicenseKey As String
    <DataMemberAttribute()> Public Lines As List(Of DCTemplateLine) = New List(Of DCTemplateLine)()
    ''' <summary>
    ''' Holds the moment of construction until a constructor or the caller overwrites it.
    ''' </summary>
    <DataMemberAttribute()> Public TemplateDate As Date = Date.Now()
    <DataMemberAttribute()> Public LoadTemplate As Boolean = False
    <DataMemberAttribute()> Public HasTemplate As Boolean = True
    <DataMemberAttribute()> Public MaxUsers As System.Nullable(Of Integer) = Nothing
End Class
