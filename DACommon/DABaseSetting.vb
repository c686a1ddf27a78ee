Imports Microsoft.Win32
Imports HelperLibrary

Public NotInheritable Class DABaseSetting
    Shared daEnc As New DAEncryption

    ''' <summary>
    ''' Cached Registry. ENABLE THIS VALUE DURING TESTS ON LIVE SETTINGS.
    ''' </summary>
    Shared cachedReg As New MapArrayList(Of String, Object)
    Private Shared useCache As Boolean = True

    ''' <summary>
    ''' Get or sets whether cache is enabled.
    ''' </summary>
    Public Shared Property IsCaching() As Boolean
        Get
            Return useCache
        End Get
        Set(ByVal value As Boolean)
            useCache = value
            If value = False Then
                cachedReg.Clear()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clear setting cache.
    ''' </summary>
    Public Shared Sub ClearCache()
        cachedReg.Clear()
    End Sub

    ''' <summary>
    ''' Get Setting Value and caches it for better performance.
    ''' </summary>
    ''' <param name="keyName">Directory path in the form of HKEY_LOCAL_MACHINE\SOFTWARE\Company\Product</param>
    ''' <param name="valueName">Name of the value.</param>
    ''' <param name="defaultValue">Default value of the setting.</param>
    ''' <param name="useEncryption">Must be true whether illegal characters must be encrypted.</param>
    ''' <returns>Value from setting.</returns>
    ''' <remarks>The encrypted values cannot be cached on list</remarks>
    Public Shared Function GetValue(ByVal keyName As String, _
                                    ByVal valueName As String, _
                                    ByVal defaultValue As Object, _
                                    Optional ByVal useEncryption As Boolean = False) As Object


        Dim cacheKey As String = keyName & "\" & valueName
        Dim cachedIndex As Integer = -1

        If useCache Then
            cachedIndex = cachedReg.BinarySearch(cacheKey)
        End If

        Dim value As Object
        If cachedIndex < 0 Then
            value = Registry.GetValue(keyName, valueName, defaultValue)
        Else
            ' get Cached value
            value = cachedReg(cachedIndex).Value
        End If


        If value Is Nothing Then
            Return defaultValue
        End If

        If useEncryption AndAlso cachedIndex < 0 Then
            Dim bValue As Byte() = TryCast(value, Byte())
            If bValue IsNot Nothing AndAlso bValue.Length > 0 Then
                value = daEnc.Decrypt(bValue)
            Else
                value = defaultValue
            End If
        End If


        If useCache AndAlso cachedIndex < 0 Then
            cachedReg.Add(New MapItem(Of String, Object)(cacheKey, value))
            cachedReg.Sort()
        End If

        Return value

    End Function

    ''' <summary>
    ''' Sets value to setting.
    ''' </summary>
    ''' <param name="keyName">Directory path in the form of HKEY_LOCAL_MACHINE\SOFTWARE\Company\Product</param>
    ''' <param name="valueName">Name of the value.</param>
    ''' <param name="value">Data to be set to setting.</param>
    ''' <param name="valueKind">Kind of value to set.</param>
    ''' <param name="useEncryption">Must be true whether illegal characters must be encrypted.</param>
    Public Shared Sub SetValue(ByVal keyName As String, ByVal valueName As String, ByVal value As Object, _
                               ByVal valueKind As RegistryValueKind, Optional ByVal useEncryption As Boolean = False)
        If useCache Then
            Dim cacheKey As String = keyName & "\" & valueName
            Dim cachedIndex As Integer = cachedReg.BinarySearch(cacheKey)

            If cachedIndex < 0 Then
                cachedReg.Add(New MapItem(Of String, Object)(cacheKey, value))
                cachedReg.Sort()
            Else
                cachedReg(cachedIndex).Value = value
            End If
        End If


        If useEncryption Then
            Dim encValue() As Byte = daEnc.Encrypt(Convert.ToString(value))
            Registry.SetValue(keyName, valueName, encValue, RegistryValueKind.Binary)
        Else
            Registry.SetValue(keyName, valueName, value, valueKind)
        End If
    End Sub

End Class
