''' <summary>
''' Registry settings, in the Mono registry folder that the test command names (MONO_REGISTRY_PATH).
''' </summary>
Public Class SettingsTests
    ''' <summary>
    ''' Both tests write under this key, and the cache test also writes a sibling key named with
    ''' "-Two" appended.
    ''' </summary>
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\Settings Test"

    <Fact>
    Public Sub DBSettingsAreSavedAndReadBackWithTheirPasswordEncrypted()
        Dim settings As New DACommonSettings(Root)
        Dim changed As Boolean
        ' The lambda captures the local, so the assertion below shows whether SetDBSettings raised
        ' the event before returning.
        AddHandler settings.DBSettingsChanged, Sub(sender, e) changed = True

        settings.SetDBSettings("db.local", "TestDB", "tester", "se'cret")
        ' Clearing the cache makes the getters below read back what was written rather than values
        ' held in memory.
        DACommonSettings.ClearCache()

        Assert.True(changed)
        Assert.Equal("db.local", settings.DBServer)
        Assert.Equal("TestDB", settings.DBName)
        Assert.Equal("tester", settings.DBUsername)
        Assert.Equal("se'cret", settings.DBPassword)
        Dim stored As Byte() = TryCast(Registry.GetValue(Root, "DBPassword", Nothing), Byte())
        Assert.NotNull(stored)
        ' The stored value must be bytes, and its UTF-8 text must not contain the plain password.
        Assert.DoesNotContain("se'cret", System.Text.Encoding.UTF8.GetString(stored))
        Assert.Contains("Initial Catalog=TestDB", DataAccess.ConnectionString)
    End Sub

    <Fact>
    Public Sub CachedValueStaysUntilTheCacheIsCleared()
        Registry.SetValue(Root, "CacheProbe", "first")
        DABaseSetting.ClearCache()
        Assert.Equal("first", DABaseSetting.GetValue(Root, "CacheProbe", "none"))

        Registry.SetValue(Root, "CacheProbe", "second")
        ' The registry now holds "second", yet the cached "first" is still returned until
        ' ClearCache.
        Assert.Equal("first", DABaseSetting.GetValue(Root, "CacheProbe", "none"))

        DABaseSetting.ClearCache()
        Assert.Equal("second", DABaseSetting.GetValue(Root, "CacheProbe", "none"))

        ' The same value name under another key is its own setting.
        Registry.SetValue(Root & "-Two", "CacheProbe", "other")
        Assert.Equal("other", DABaseSetting.GetValue(Root & "-Two", "CacheProbe", "none"))
    End Sub
End Class
