' Holds the state of one chat connection. DataMember fields form the WCF data contract, while
' ping, pong, encryption, block, header and extension fields stay in memory only.
' AdjustTruncatedReceivedData turns arbitrary chunks of received text into whole MSG_STRING
' blocks, and sessions compare by SocketID.
Imports System.Runtime.Serialization

<DataContract([Namespace]:="http://www.sytaria.example")> _
Public Class UserChatSession
    Implements IComparable, IComparer

    <DataMember()> Public SocketID As Guid
    <DataMember()> Public DateConnected As Date
    <DataMember()> Public LastChatMessageDate As Date
    Public ReceivedPongDate As Date
    Public SentPingDate As Date

    Public HasHeaderAndFooter As Boolean = True

    Public IsEncrypted As Boolean
    Public IsBlocked As Boolean

    ''' <summary>
    ''' Represnts the LoginID.
    ''' </summary>
    ''' <remarks></remarks>
    <DataMember()> Public UserName As String
    <DataMember()> Public FullName As String
    <DataMember()> Public ContactSys As Integer
    <DataMember()> Public OrganizationSys As Integer
    <DataMember()> Public OrganizationName As String

    <DataMember()> Public IP As String
    <DataMember()> Public HostName As String
    <DataMember()> Public Port As Integer
    Public Ext As String

    ''' <summary>
    ''' Represents the last received Data before the MSG_STRING is generated.
    ''' </summary>
    ''' <remarks></remarks>
    Protected TruncatedReceivedData As String

    ''' <summary>
    ''' For example, pending "&lt;MSG_STRING&gt;a" plus input "b&lt;/MSG_STRING&gt;&lt;MSG" returns
    ''' "&lt;MSG_STRING&gt;ab&lt;/MSG_STRING&gt;" and keeps "&lt;MSG" pending; input with no closing
    ''' tag is kept whole and String.Empty is returned.
    ''' </summary>
    Function AdjustTruncatedReceivedData(ByVal rawMsgs As String) As String
        ' Empty input returns at once, leaving pending data untouched.
        If String.IsNullOrEmpty(rawMsgs) Then
            Return rawMsgs
        End If

        Dim sp As Integer
        Dim currentData As String

        ' String.Format treats a Nothing buffer as empty text.
        currentData = String.Format("{0}{1}", TruncatedReceivedData, rawMsgs)

        ' LastIndexOf makes every complete block come back in one string; only the text after the
        ' last closing tag waits for more data.
        sp = currentData.LastIndexOf("</MSG_STRING>")
        If sp < 0 Then
            TruncatedReceivedData = currentData
            Return String.Empty
        Else
            sp = sp + "</MSG_STRING>".Length
            If sp >= currentData.Length Then
                TruncatedReceivedData = Nothing
                Return currentData
            Else
                TruncatedReceivedData = currentData.Substring(sp)
                Return currentData.Substring(0, sp)
            End If
        End If
    End Function

    <DataMember()> Public ChatVersion As Version = New Version(1, 0)
    <DataMember()> Public AppVersion As Version = New Version()
    <DataMember()> Public AppName As String = String.Empty

    <DataMember()> Public Tag As Object

    Public Sub New()

    End Sub

    Public Sub New(ByVal sckID As Guid)
        Me.New()
        Me.SocketID = sckID
    End Sub

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return Me.Compare(Me, obj)
    End Function

    ''' <summary>
    ''' Nothing sorts before any session; a non-null argument that is not a UserChatSession makes
    ''' CType throw.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        If x Is Nothing Then
            If y Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else
            If y Is Nothing Then
                Return 1
            End If
        End If

        Return CType(x, UserChatSession).SocketID.CompareTo(CType(y, UserChatSession).SocketID)
    End Function

End Class
