' Wraps a SyncUserCollection as a scheduled action. The collection's StartSync becomes the
' action's work, and the collection's completion event copies its last error onto the action. The
' action's ID and name are read from and written to the collection's TemplateHeader. Two actions
' compare equal when the base comparison holds and their template headers are equal. A collection
' must be set before the ID or name setters or the equality check are used.
Imports HelperLibrary.ScheduleEngine

Public Class ADScheduleAction
#Region " ADScheduleAction "


    Inherits ScheduleAction
    Implements IEquatable(Of ADScheduleAction)

    Private Const typeStrField As String = "AD Schedule Action"

#Region " Unique Fields to the AD Schedule Action "

    Private _SyncUserCollection As SyncUserCollection
    Public Property SyncUserCollection() As SyncUserCollection
        Get
            Return Me._SyncUserCollection
        End Get
        Set(ByVal value As SyncUserCollection)
            Me._SyncUserCollection = value
        End Set
    End Property

#End Region


#Region " Constructors "
    Public Sub New()
        Me.SyncUserCollection = Nothing
        Me.Enabled = True
    End Sub

    Public Sub New(ByVal SyncUserCollection As [SyncUserCollection])
        Me.Enabled = True
        Me.SyncUserCollection = SyncUserCollection
        Me.ActionWork = AddressOf SyncUserCollection.StartSync
        ' The handler is attached through the property, so it must come after the collection is
        ' assigned.
        AddHandler Me.SyncUserCollection.SynchronizationCompleted, AddressOf Sync_Completed
    End Sub
#End Region

#Region " Overides and Shadow Specific "

    Protected Sub Sync_Completed(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs when the collection finishes syncing, so Error holds the LastError of the most
        ' recent run.
        Me.Error = Me.SyncUserCollection.LastError
    End Sub

    Public Overrides Property ActionID() As Integer
        Get
            If Me.SyncUserCollection IsNot Nothing Then
                Return Me.SyncUserCollection.TemplateHeader.OrganizationSys
            Else
                ' With no collection, the action reports -1 as its ID.
                Return -1
            End If
        End Get
        Set(ByVal value As Integer)
            ' The setter reads through the collection, so it needs one to be assigned.
            Me.SyncUserCollection.TemplateHeader.OrganizationSys = value
        End Set
    End Property

    Public Overrides Property ActionName() As String
        Get
            If Me.SyncUserCollection IsNot Nothing Then
                Return Me.SyncUserCollection.TemplateHeader.OrgName
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            Me.SyncUserCollection.TemplateHeader.OrgName = value
        End Set
    End Property

    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return typeStrField
        End Get
    End Property

#End Region

#Region " Equality "

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        Dim iatsa As ADScheduleAction = TryCast(obj, ADScheduleAction)

        If obj Is Nothing Then
            Return False
        End If

        If iatsa IsNot Nothing Then
            Return ADScheduleActionEquals(iatsa)
        Else
            ' Objects that are not an ADScheduleAction fall back to the base comparison.
            Return MyBase.Equals(obj)
        End If

    End Function
    Public Overloads Function ADScheduleActionEquals(ByVal other As ADScheduleAction) As Boolean
        If other Is Nothing Then
            Return False
        End If

        ' Both actions must hold a collection, because each one's TemplateHeader is read here.
        If MyBase.Equals(other) AndAlso _
           Me.SyncUserCollection.TemplateHeader.Equals(other.SyncUserCollection.TemplateHeader) Then
           Return True
        Else
            Return False
        End If
    End Function

    Private Function IEquatableADScheduleAction_Equals(ByVal other As ADScheduleAction) As Boolean Implements IEquatable(Of ADScheduleAction).Equals
        Return ADScheduleActionEquals(other)
    End Function
#End Region

#End Region
End Class
