''' <summary>The web service's methods against the test database (settings in this project's App.config).</summary>
Public Class ServiceTests
    Private ReadOnly web As New Service
    ''' <summary>
    ''' Set once in the constructor; xUnit's new instance per test gives each test its own
    ''' organization, status and user.
    ''' </summary>
    Private ReadOnly org As Long
    Private ReadOnly user As Long
    Private ReadOnly status As Long

    Public Sub New()
        ' The picture test expects files under this folder, so it is created before any test runs.
        Directory.CreateDirectory("/tmp/evtario-test-pictures")
        org = Scalar("INSERT INTO Organizations (OrganizationName, OrganizationKey) VALUES ('Web Org', 'right-key') RETURNING OrganizationSys")
        status = Scalar("INSERT INTO Statuses (OrganizationSys, Status) VALUES (@p0, 'Out to lunch') RETURNING StatusSys", org)
        Dim contact As Long = Scalar("INSERT INTO Contacts (OrganizationSys, FirstName, LastName) VALUES (@p0, 'Ann', 'Lee') RETURNING ContactSys", org)
        user = Scalar("INSERT INTO Users (ContactSys, UserName) VALUES (@p0, 'ann') RETURNING UserSys", contact)
    End Sub

    ''' <summary>Fixture SQL with its values as parameters @p0, @p1, ..., through the web service's own call.</summary>
    Private Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Long
        ' Select's index overload numbers the parameters in order, so the nth value becomes @p<n>.
        Dim parameters As SqlClient.SqlParameter() = values.Select(Function(v, i) New SqlClient.SqlParameter("@p" & i, v)).ToArray()
        ' Returns the first column of the first row, converted to Long.
        Return Convert.ToInt64(web.WebServiceSQLLoadData(sql, parameters).Tables(0).Rows(0)(0))
    End Function

    ''' <summary>A 320 x 480 greyscale image of stripes; seed changes their spacing and phase.</summary>
    Private Shared Function Fingerprint(ByVal seed As Integer) As Byte()
        Dim image(320 * 480 - 1) As Byte
        For y As Integer = 0 To 479
            For x As Integer = 0 To 319
                ' Sin stays between -1 and 1, so each pixel lies between 7 and 247 and fits in a
                ' Byte. For seed 1 the argument is (4x + 2y)/25 + 1.
                image(y * 320 + x) = CByte(127 + 120 * Math.Sin((x * (3 + seed) + y * (seed Mod 4 + 1)) / 25.0 + seed))
            Next
        Next
        Return image
    End Function

    <Fact>
    Public Sub AUsersStatusIsGivenOnlyForTheRightKeyAndFollowsAnUpdate()
        ' A wrong organization key gives Nothing rather than data.
        Assert.Null(web.GetUserStatus(org, "wrong-key", user))
        Assert.Null(web.GetUsers(org, "wrong-key"))

        ' The date and time go in as separate strings and come back combined in ReturningDate.
        Assert.True(web.UpdateUserStatus(org, "right-key", user, user, status, "2026-12-20", "10:30", "back after lunch"))

        Dim row As DataRow = web.GetUserStatus(org, "right-key", user).Tables(0).Rows(0)
        Assert.Equal("Out to lunch", row("Status"))
        Assert.Equal("back after lunch", row("Comment"))
        Assert.Equal(New Date(2026, 12, 20, 10, 30, 0), row("ReturningDate"))
        Assert.Equal("ann", web.GetUsers(org, "right-key").Tables(0).Rows(0)("UserName"))
        Assert.Equal("Out to lunch", web.GetStatuses(org, "right-key").Tables(0).Rows(0)("Status"))
        Assert.Single(web.GetStatusesArrayTable(org, "right-key"))

        Assert.True(web.UpdateUserStatus(org, "right-key", user, user, status, "", "", "working from home"))
        ' Empty date and time strings are stored as 1 January 1900.
        Assert.Equal(New Date(1900, 1, 1), web.GetUserStatus(org, "right-key", user).Tables(0).Rows(0)("ReturningDate"))
    End Sub

    <Fact>
    Public Sub EncryptedSqlComesBackAsEncryptedDataSetXml()
        Dim cipher As New TripleDES
        ' The SQL travels encrypted, and the answer is DataSet XML encrypted the same way, so the
        ' same TripleDES instance decrypts it.
        Dim answer As Byte() = web.SQLLoadData(cipher.Encrypt("SELECT OrganizationName FROM Organizations ORDER BY OrganizationSys DESC LIMIT 1"))

        Dim ds As New DataSet
        ds.ReadXml(New StringReader(cipher.Decrypt(answer)))
        ' The column comes back in lowercase, so the row is read as "organizationname".
        Assert.Equal("Web Org", ds.Tables(0).Rows(0)("organizationname"))
        Assert.True(web.SQLRunCommand(cipher.Encrypt("UPDATE Organizations SET OrganizationName = 'Renamed' WHERE OrganizationName = 'Web Org'")))
        ' A command against a missing table gives False rather than an exception.
        Assert.False(web.SQLRunCommand(cipher.Encrypt("UPDATE NoSuchTable SET x = 1")))
    End Sub

    <Fact>
    Public Sub PicturesAreUploadedDownloadedAndDeleted()
        Dim name As String = Guid.NewGuid().ToString("N") & ".png"
        Dim picture As Byte() = {137, 80, 78, 71, 1, 2, 3}

        Assert.True(web.UploadPicture(picture, name))
        Assert.Equal(picture, web.DownloadPicture(name))
        Assert.True(web.DeletePicture(name))
        Assert.False(File.Exists(Path.Combine("/tmp/evtario-test-pictures", name)))
    End Sub

    <Fact>
    Public Sub AnEnrolledFingerIsVerifiedAndIdentifiedAndAnotherIsNot()
        ' Three bytes are not an image, and the quality check answers -1.
        Assert.Equal(-1, web.CheckImageQuality({1, 2, 3}))
        Assert.True(web.CheckImageQuality(Fingerprint(1)) > 0)

        Assert.True(web.Enroll(CInt(user), CInt(org), Fingerprint(1), Fingerprint(2), Fingerprint(3)))
        Assert.True(web.IsFingerPrintEnrolled(CInt(user), CInt(org)))
        Assert.Equal(3, web.GetUserFingerPrintImages(CInt(user), CInt(org)).Length)

        ' The enrolled second image scores 100, and an image with a different seed must score
        ' lower.
        Dim same As Integer = web.Verify(CInt(user), CInt(org), Fingerprint(2))
        Dim other As Integer = web.Verify(CInt(user), CInt(org), Fingerprint(7))
        Assert.Equal(100, same)
        Assert.True(other < same)
        ' With a threshold of 90, an enrolled image identifies the user and an unenrolled one
        ' gives -1.
        Assert.Equal(CInt(user), web.Identify(CInt(org), Fingerprint(3), 90))
        Assert.Equal(-1, web.Identify(CInt(org), Fingerprint(7), 90))

        Assert.True(web.RemoveEnrollment(CInt(user), CInt(org)))
        Assert.False(web.IsFingerPrintEnrolled(CInt(user), CInt(org)))
    End Sub
End Class
