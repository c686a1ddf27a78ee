' UserInfo holds one contact record: ids, names, phone, status and comment fields. Records are
' built singly by Create or in bulk from a DataTable by UserInfoFactory. XmlSerializer keeps
' UserSys, ContactSys, UserName, FirstName, LastName and UserNameSys, and skips every field marked
' XmlIgnore. The text helpers build on each other: GetDisplayName picks a name, ToString returns
' it, and Compare and CompareTo sort by that text, so ordering follows the same name rules and the
' online marker. GetToolTipText joins the display name with extension, status and GetComment.
Imports System.Xml.Serialization
Imports System.Drawing

Public Class UserInfo
    Implements IComparer
    Implements IComparable

    ''' <summary>
    ''' Backing field for UserNameSys; while it is Nothing the getter builds a value from UserName
    ''' and UserSys instead.
    ''' </summary>
    Private userNameSys_Renamed As String
    Public UserSys As Integer
    Public ContactSys As Integer
    Public UserName As String
    Public FirstName As String
    Public LastName As String

    <XmlIgnore()> _
    Public StatusSys As Integer
    <XmlIgnore()> _
    Public MobileCarrierSys As Integer
    <XmlIgnore()> _
    Public StatusTypeSys As Integer
    <XmlIgnore()> _
    Public GroupSys As Integer
    <XmlIgnore()> _
    Public Cell As String
    ''' <summary>
    ''' Starts as an empty string and keeps that value when the factory finds no Ext column or a
    ''' DBNull.
    ''' </summary>
    <XmlIgnore()> _
    Public Ext As String = String.Empty
    <XmlIgnore()> _
    Public Status As String
    <XmlIgnore()> _
    Public UpdatedByName As String
    <XmlIgnore()> _
    Public OriginalComment As String
    <XmlIgnore()> _
    Public StaticComment As String
    <XmlIgnore()> _
    Public EmailAddress As String
    <XmlIgnore()> _
    Public MyFriend As Boolean
    <XmlIgnore()> _
    Public ChatOnline As Boolean
    <XmlIgnore()> _
    Public ColorCode As Color?
    <XmlIgnore()> _
    Public Tag As Object
    ''' <summary>
    ''' A value of 1, the default, makes GetDisplayName show "First Last"; any other value shows
    ''' "Last, First".
    ''' </summary>
    <XmlIgnore()> _
    Public OrganizationSortOrder As Integer = 1

    ''' <summary>
    ''' Sets only ContactSys, FirstName and an explicit UserNameSys; chatName lands in FirstName, so
    ''' GetDisplayName shows it while LastName stays empty.
    ''' </summary>
    Public Shared Function Create(userNameSys As String, chatName As String, contactSys As Integer) As UserInfo
        Dim userInfo As New UserInfo
        userInfo.ContactSys = contactSys
        userInfo.FirstName = chatName
        userInfo.UserNameSys = userNameSys
        Return userInfo
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty array, for a null or row-less table. Each column index is
    ''' looked up once by name; a missing column gives -1 and its field is skipped. Tables with any
    ''' subset of these columns therefore work, and absent or DBNull values leave the field at its
    ''' default.
    ''' </summary>
    Public Shared Function UserInfoFactory(dt As DataTable) As UserInfo()
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return Nothing
        End If

        ' The array is sized exactly to the row count, and i advances once per row, so users(i)
        ' matches row order.
        Dim users As UserInfo() = New UserInfo(dt.Rows.Count - 1) {}

        Dim indexStatusSys = dt.Columns.IndexOf("StatusSys")
        Dim indexUserSys = dt.Columns.IndexOf("UserSys")
        Dim indexContactSys = dt.Columns.IndexOf("ContactSys")
        Dim indexMobileCarrierSys = dt.Columns.IndexOf("MobileCarrierSys")
        Dim indexStatusTypeSys = dt.Columns.IndexOf("StatusTypeSys")
        Dim indexUserName = dt.Columns.IndexOf("UserName")
        Dim indexFirstName = dt.Columns.IndexOf("FirstName")
        Dim indexLastName = dt.Columns.IndexOf("LastName")
        Dim indexCell = dt.Columns.IndexOf("Cell")
        Dim indexExt = dt.Columns.IndexOf("Ext")
        Dim indexStatus = dt.Columns.IndexOf("Status")
        Dim indexMyFriend = dt.Columns.IndexOf("MyFriend")
        ' The ChatStatus column feeds ChatOnline, not the Status field.
        Dim indexChatStatus = dt.Columns.IndexOf("ChatStatus")
        Dim indexOriginalComment = dt.Columns.IndexOf("OriginalComment")
        Dim indexStaticComment = dt.Columns.IndexOf("StaticComment")
        Dim indexUpdatedByName = dt.Columns.IndexOf("UpdatedByName")
        Dim indexColorCode As Integer = dt.Columns.IndexOf("ColorCode")
        Dim indexGroupSys As Integer = dt.Columns.IndexOf("GroupSys")
        Dim indexEmailAddress As Integer = dt.Columns.IndexOf("EmailAddress")
        Dim i As Integer = 0

        Dim row As DataRow
        For Each row In dt.Rows
            users(i) = New UserInfo
            ' Every guard tests the index first, so row(-1) is never read, then skips Nothing and
            ' DBNull before converting.
            If indexStatusSys >= 0 AndAlso row(indexStatusSys) IsNot Nothing AndAlso Not TypeOf row(indexStatusSys) Is DBNull Then
                users(i).StatusSys = Convert.ToInt32(row(indexStatusSys))
            End If
            If indexUserSys >= 0 AndAlso row(indexUserSys) IsNot Nothing AndAlso Not TypeOf row(indexUserSys) Is DBNull Then
                users(i).UserSys = Convert.ToInt32(row(indexUserSys))
            End If
            If indexContactSys >= 0 AndAlso row(indexContactSys) IsNot Nothing AndAlso Not TypeOf row(indexContactSys) Is DBNull Then
                users(i).ContactSys = Convert.ToInt32(row(indexContactSys))
            End If
            If indexMobileCarrierSys >= 0 AndAlso row(indexMobileCarrierSys) IsNot Nothing AndAlso Not TypeOf row(indexMobileCarrierSys) Is DBNull Then
                users(i).MobileCarrierSys = Convert.ToInt32(row(indexMobileCarrierSys))
            End If
            If indexStatusTypeSys >= 0 AndAlso row(indexStatusTypeSys) IsNot Nothing AndAlso Not TypeOf row(indexStatusTypeSys) Is DBNull Then
                users(i).StatusTypeSys = Convert.ToInt32(row(indexStatusTypeSys))
            End If
            If indexUserName >= 0 AndAlso row(indexUserName) IsNot Nothing AndAlso Not TypeOf row(indexUserName) Is DBNull Then
                users(i).UserName = Convert.ToString(row(indexUserName))
            End If
            If indexFirstName >= 0 AndAlso row(indexFirstName) IsNot Nothing AndAlso Not TypeOf row(indexFirstName) Is DBNull Then
                users(i).FirstName = Convert.ToString(row(indexFirstName))
            End If
            If indexLastName >= 0 AndAlso row(indexLastName) IsNot Nothing AndAlso Not TypeOf row(indexLastName) Is DBNull Then
                users(i).LastName = Convert.ToString(row(indexLastName))
            End If
            If indexCell >= 0 AndAlso row(indexCell) IsNot Nothing AndAlso Not TypeOf row(indexCell) Is DBNull Then
                users(i).Cell = Convert.ToString(row(indexCell))
            End If
            If indexExt >= 0 AndAlso row(indexExt) IsNot Nothing AndAlso Not TypeOf row(indexExt) Is DBNull Then
                users(i).Ext = Convert.ToString(row(indexExt))
            End If
            If indexStatus >= 0 AndAlso row(indexStatus) IsNot Nothing AndAlso Not TypeOf row(indexStatus) Is DBNull Then
                users(i).Status = Convert.ToString(row(indexStatus))
            End If
            If indexMyFriend >= 0 AndAlso row(indexMyFriend) IsNot Nothing AndAlso Not TypeOf row(indexMyFriend) Is DBNull Then
                ' Any positive number means True and zero or a negative means False; for example 2
                ' gives True and 0 gives False. ChatStatus below follows the same rule.
                If Convert.ToInt32(row(indexMyFriend)) > 0 Then
                    users(i).MyFriend = True
                Else
                    users(i).MyFriend = False
                End If
            End If
            If indexChatStatus >= 0 AndAlso row(indexChatStatus) IsNot Nothing AndAlso Not TypeOf row(indexChatStatus) Is DBNull Then
                If Convert.ToInt32(row(indexChatStatus)) > 0 Then
                    users(i).ChatOnline = True
                Else
                    users(i).ChatOnline = False
                End If
            End If
            If indexOriginalComment >= 0 AndAlso row(indexOriginalComment) IsNot Nothing AndAlso Not TypeOf row(indexOriginalComment) Is DBNull Then
                users(i).OriginalComment = Convert.ToString(row(indexOriginalComment))
            End If
            If indexStaticComment >= 0 AndAlso row(indexStaticComment) IsNot Nothing AndAlso Not TypeOf row(indexStaticComment) Is DBNull Then
                users(i).StaticComment = Convert.ToString(row(indexStaticComment))
            End If
            If indexUpdatedByName >= 0 AndAlso row(indexUpdatedByName) IsNot Nothing AndAlso Not TypeOf row(indexUpdatedByName) Is DBNull Then
                users(i).UpdatedByName = Convert.ToString(row(indexUpdatedByName))
            End If
            If indexColorCode >= 0 AndAlso row(indexColorCode) IsNot Nothing AndAlso Not TypeOf row(indexColorCode) Is DBNull Then
                ' The column's text goes through HelperLibrary.ExtendedGraphics.GetColorFromHex;
                ' without a usable value, ColorCode stays Nothing.
                users(i).ColorCode = HelperLibrary.ExtendedGraphics.GetColorFromHex(Convert.ToString(row(indexColorCode)))
            End If
            If indexGroupSys >= 0 AndAlso row(indexGroupSys) IsNot Nothing AndAlso Not TypeOf row(indexGroupSys) Is DBNull Then
                users(i).GroupSys = Convert.ToInt32(row(indexGroupSys))
            End If

            If indexEmailAddress >= 0 AndAlso row(indexEmailAddress) IsNot Nothing AndAlso Not TypeOf row(indexEmailAddress) Is DBNull Then
                users(i).EmailAddress = Convert.ToString(row(indexEmailAddress))
            End If
            i += 1
        Next

        Return users


    End Function

    ''' <summary>
    ''' Maps Nothing or DBNull to an empty Nullable(Of DateTime); any other value goes to
    ''' Convert.ToDateTime, which throws when it cannot convert.
    ''' </summary>
    Public Shared Function ConvertDT(dt As Object) As System.Nullable(Of DateTime)
        If dt Is Nothing OrElse TypeOf dt Is DBNull Then
            Return Nothing
        Else
            Return Convert.ToDateTime(dt)
        End If
    End Function

    ''' <summary>
    ''' Lines are joined with CRLF: display name, "Ext: x", "Status: y", then the comment. " by
    ''' name" is appended to the comment line only when UpdatedByName is set, so an empty comment
    ''' yields a line of just " by name".
    ''' </summary>
    Public Function GetToolTipText() As String
        Dim toolTipText As String = Me.GetDisplayName()
        toolTipText &= String.Format(vbCrLf & "Ext: {0}", Ext)
        toolTipText &= String.Format(vbCrLf & "Status: {0}", Status)
        toolTipText &= String.Format(vbCrLf & "{0}", GetComment())
        If Me.UpdatedByName IsNot Nothing Then
            toolTipText &= String.Format(" by {0}", Me.UpdatedByName)
        End If
        Return toolTipText
    End Function

    Public Function GetComment() As String
        ' Formatting turns a Nothing OriginalComment into "", so comment is never Nothing when
        ' Length is read below.
        Dim comment As String = String.Format("{0}", OriginalComment)
        If Not String.IsNullOrEmpty(StaticComment) Then
            If (comment.Length > 0) Then
                ' With both parts present, a space separates them: OriginalComment "Out" and
                ' StaticComment "desk" give "Out (desk)".
                comment &= String.Format("{0}({1})", " ", StaticComment)
            Else

                ' A Nothing format argument prints as empty, so a lone StaticComment "desk" gives
                ' "(desk)" with no leading space.
                comment &= String.Format("{0}({1})", Nothing, StaticComment)
            End If

        End If
        Return comment
    End Function

    ''' <summary>
    ''' Appends "*" when ChatOnline. If both names are empty it falls back to UserName, and if only
    ''' one is present it shows that one. With both present, order depends on OrganizationSortOrder:
    ''' FirstName "Ann" and LastName "Ray" give "Ann Ray" for order 1 and "Ray, Ann" otherwise.
    ''' </summary>
    Public Function GetDisplayName() As String
        Dim alias_ As String
        If ChatOnline Then
            alias_ = "*"
        Else
            alias_ = Nothing
        End If
        If FirstName Is Nothing OrElse FirstName.Length = 0 Then
            If LastName Is Nothing OrElse LastName.Length = 0 Then
                Return String.Format("{0}{1}", UserName, alias_)
            Else
                Return String.Format("{0}{1}", LastName, alias_)
            End If
        ElseIf LastName Is Nothing OrElse LastName.Length = 0 Then
            If FirstName Is Nothing OrElse FirstName.Length = 0 Then
                Return String.Format("{0}{1}", UserName, alias_)
            Else
                Return String.Format("{0}{1}", FirstName, alias_)
            End If
        Else
            If OrganizationSortOrder = 1 Then
                Return String.Format("{0} {1}{2}", FirstName, LastName, alias_)
            Else
                Return String.Format("{1}, {0}{2}", FirstName, LastName, alias_)
            End If
        End If

    End Function

    ''' <summary>
    ''' Ignores the online marker and OrganizationSortOrder; Trim drops the joining space when
    ''' either part is empty or Nothing.
    ''' </summary>
    Public Function GetChatName() As String
        Return String.Format("{0} {1}", FirstName, LastName).Trim()
    End Function

    ''' <summary>
    ''' Returns an empty or Nothing Cell unchanged. Otherwise it removes spaces, dashes and
    ''' parentheses, keeping other characters such as "+", and keeps at most the last ten
    ''' characters.
    ''' </summary>
    Public Function GetCellNumber() As String
        If String.IsNullOrEmpty(Cell) Then
            Return Cell
        Else
            Dim numbers As String() = Nothing
            Dim CS As String = ""

            numbers = Cell.Split(New Char() {" "c, "-"c, "("c, ")"c}, StringSplitOptions.RemoveEmptyEntries)
            If numbers Is Nothing Then
                Return Nothing
            End If

            ' A Cell made only of separators, such as "--", gives an empty string here.
            If numbers.Length = 0 Then
                Return CS
            End If
            Dim number As String
            For Each number In numbers
                CS += number
            Next
            ' For example, "+1 (555) 123-4567" joins to "+15551234567" (12 characters), and its
            ' last ten are "5551234567".
            If CS.Length > 10 Then
                Return CS.Substring(CS.Length - 10, 10)
            Else
                Return CS
            End If

        End If
    End Function

    ''' <summary>
    ''' The fallback joins UserName and UserSys with no separator: "jdoe" and 42 give "jdoe42".
    ''' Setting Nothing brings the fallback back.
    ''' </summary>
    Public Property UserNameSys As String
        Get
            If userNameSys_Renamed Is Nothing Then
                Return String.Format("{0}{1}", UserName, UserSys)
            Else
                Return userNameSys_Renamed
            End If
        End Get
        Set(value As String)
            userNameSys_Renamed = value
        End Set
    End Property

    ''' <summary>
    ''' This text is the sort key used by Compare and CompareTo, so a change to GetDisplayName
    ''' changes ordering too.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim displayName As String = GetDisplayName()
        If displayName Is Nothing Then
            Return ""
        End If
        Return displayName
    End Function

    ''' <summary>
    ''' Nothing sorts before any object, and two Nothing values are equal. Two UserInfo objects
    ''' compare by ToString using String.CompareTo, which is culture-sensitive, so "Ann*" and "Ann"
    ''' differ because of the online marker. Any other type pairing throws.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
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
                If TypeOf x Is UserInfo AndAlso TypeOf y Is UserInfo Then
                    Return CType(x, UserInfo).ToString().CompareTo(CType(y, UserInfo).ToString())
                Else
                    Throw New Exception("Invalid Comparing object of type '" & x.GetType().FullName & "' with object with type '" & y.GetType().FullName)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Passes Me as x, so a Nothing obj returns 1 and any non-UserInfo obj throws.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
        Return Compare(Me, obj)
    End Function
End Class
