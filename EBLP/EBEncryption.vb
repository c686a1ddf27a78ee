''' <summary>
''' The licence check. No key is valid here: ValidateKeyEx refuses every key, as the caller
''' refuses an empty one.
''' </summary>
Public Class EBEncryption

    Public Function ValidateKeyEx(ByVal licenseKey As String, ByVal organizationSys As Integer, ByVal primaryOrganizationSys As Integer) As EBApplicationSecurity
        Throw New ExpiredException(String.Format("Invalid LicenseKey for organization {0}.", organizationSys))
    End Function
End Class

''' <summary>What a valid licence grants.</summary>
Public Class EBApplicationSecurity
    ''' <summary>Most users the licence allows; Nothing for no limit.</summary>
    Public Property IMaxUsers As Integer?
End Class

''' <summary>A licence that is missing, invalid or past its date.</summary>
Public Class ExpiredException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
