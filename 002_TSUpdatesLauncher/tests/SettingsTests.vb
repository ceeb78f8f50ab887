''' <summary>
''' Drives UpdateSettings against real keys at SettingsPath in both LocalMachine and CurrentUser. On
''' construction it reads machine values plus user values. saveSettings writes user values that a
''' fresh object reads back. A value that fails to parse leaves error text that is cleared once it
''' has been read. Every object is made through load, so Dispose can close its two private registry
''' keys by reflection before the keys are deleted.
''' </summary>
Public Class SettingsTests : Implements IDisposable
    ''' <summary>
    ''' Every object created by load, kept until Dispose.
    ''' </summary>
    Private ReadOnly loaded As New List(Of UpdateSettings)

    ' Reads the settings as the launcher does, keeping the object so that Dispose closes its keys:
    ' Mono would otherwise serve the next test the values of these open keys.
    Private Function load() As UpdateSettings
        loaded.Add(New UpdateSettings())
        Return loaded(loaded.Count - 1)
    End Function

    <Fact>
    Public Sub readsMachineValuesAndUserEnabledOverMachine()
        setValue(Registry.LocalMachine, SettingsPath, "Enabled", "True")
        setValue(Registry.LocalMachine, SettingsPath, "searchTitle", "Machine title")
        setValue(Registry.LocalMachine, SettingsPath, "coreUpdateTitle", "Machine update")
        setValue(Registry.LocalMachine, SettingsPath, "coreContentTypeIdRangeMin", 5)
        setValue(Registry.LocalMachine, SettingsPath, "coreContentTypeIdRangeMax", 9)
        ' The user value False must win over the machine value True.
        setValue(Registry.CurrentUser, SettingsPath, "Enabled", "False")
        ' The user title is set but the machine title is expected, so searchTitle is not taken
        ' from CurrentUser.
        setValue(Registry.CurrentUser, SettingsPath, "searchTitle", "User title")
        ' optInAlerted and lastCheck exist only under CurrentUser and are still expected to load.
        setValue(Registry.CurrentUser, SettingsPath, "optInAlerted", "True")
        setValue(Registry.CurrentUser, SettingsPath, "lastCheck", "yesterday")

        Dim settings As UpdateSettings = load()

        Assert.False(settings.Enabled)
        Assert.Equal("Machine title", settings.searchTitle)
        Assert.Equal("Machine update", settings.coreUpdateTitle)
        Assert.Equal(5, settings.coreContentTypeIdRangeMin)
        Assert.Equal(9, settings.coreContentTypeIdRangeMax)
        Assert.True(settings.optInAlerted)
        Assert.Equal("yesterday", settings.lastCheck)
        Assert.False(settings.hasErrors)
    End Sub

    <Fact>
    Public Sub saveSettingsWritesUserValuesThatReadBack()
        Dim settings As UpdateSettings = load()
        settings.Enabled = False
        settings.optInAlerted = True
        settings.lastCheck = "today"

        ' saveSettings reports success with True.
        Assert.True(settings.saveSettings())

        ' A second object reads the registry afresh, so the check covers what was stored, not
        ' values cached in memory.
        Dim reread As UpdateSettings = load()
        Assert.False(reread.Enabled)
        Assert.True(reread.optInAlerted)
        Assert.Equal("today", reread.lastCheck)
    End Sub

    <Fact>
    Public Sub errorsAreReturnedOnceThenCleared()
        ' The text can't parse as a Boolean, which should make loading record an error.
        setValue(Registry.LocalMachine, SettingsPath, "Enabled", "not a boolean")

        Dim settings As UpdateSettings = load()

        Assert.True(settings.hasErrors)
        Assert.Contains("error getting settings values from registry", settings.errors)
        ' Reading errors a second time gives an empty string, so the first read clears the text,
        ' and hasErrors then turns False.
        Assert.Equal("", settings.errors)
        Assert.False(settings.hasErrors)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each settings As UpdateSettings In loaded
            For Each field As String In {"settingsKeyLM", "settingsKeyCU"}
                ' The keys are private instance fields, hence the NonPublic and Instance binding
                ' flags.
                Dim key As RegistryKey = GetType(SettingsType).GetField(field, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(settings)
                ' A field may be Nothing when that object never opened the key.
                If key IsNot Nothing Then key.Close()
            Next
        Next
        ' Runs only after every key has been closed, so the next test reads the deleted state.
        removeKey(Registry.LocalMachine, SettingsPath)
        removeKey(Registry.CurrentUser, SettingsPath)
    End Sub
End Class
