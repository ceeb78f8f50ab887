''' <summary>
''' Runs the built launcher under mono as a separate process, with windir pointing at a temp folder
''' so the launcher looks for its updates assembly in a fake GAC there. One test puts the stub
''' assembly in that GAC and a search title in the registry, then expects the stub's printed call.
''' The other leaves the GAC empty, turns debug on and expects an error line in the shared log under
''' CommonApplicationData.
''' </summary>
Public Class LaunchTests : Implements IDisposable
    Private ReadOnly windir As String = newTempFolder()
    ''' <summary>
    ''' This is a fixed machine-wide path, not a temp folder, so leftovers would leak between runs
    ''' unless Dispose removes them.
    ''' </summary>
    Private ReadOnly logFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TSUpdatesLauncher", "TSUpdatesLauncher")

    ' Starts the built launcher as a user does, with windir pointing at the test's folder.
    Private Function runLauncher() As String
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TSUpdatesLauncher.exe")
        ' The exe path is quoted so that a base directory containing spaces stays one argument.
        Dim info As New ProcessStartInfo("mono", """" + exe + """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("windir") = windir
        ' Lets mono resolve Windows-style paths, with backslashes and mixed case, inside the
        ' launcher.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using launcher As Process = Process.Start(info)
            ' Standard output is read to the end before waiting, so a full pipe can't block the
            ' child while the test waits for it to exit.
            Dim output As String = launcher.StandardOutput.ReadToEnd()
            launcher.WaitForExit()
            Assert.Equal(0, launcher.ExitCode)
            Return output
        End Using
    End Function

    <Fact>
    Public Sub launchCallsUpdatesComponentWithSearchTitle()
        ' Mirrors the GAC layout of assembly name and version folder beneath windir.
        Dim gacFolder As String = Path.Combine(windir, "assembly", "GAC_MSIL", "HP.SupportAssistant", "1.0.0.0")
        Directory.CreateDirectory(gacFolder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HP.SupportAssistant.dll"), Path.Combine(gacFolder, "HP.SupportAssistant.dll"))
        setValue(Registry.LocalMachine, SettingsPath, "searchTitle", "Launch test title")

        ' The stub prints the app id followed by the titles joined with ", ", so this expects app
        ' id 1 and the registry title as the only title.
        Assert.Contains("setAppUpdates(1, Launch test title)", runLauncher())
    End Sub

    <Fact>
    Public Sub missingGacFolderCallsNothingAndLogsWithDebugOn()
        setValue(Registry.LocalMachine, OemPath, "debug", "True")

        Assert.DoesNotContain("setAppUpdates", runLauncher())
        Dim log As String = File.ReadAllText(Path.Combine(logFolder, "logs", "TSUpdatesLauncher.log"))
        Assert.Contains(": loadHPSAUpdatesObjFromGAC: error getting hpsa obj = ", log)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        removeKey(Registry.LocalMachine, SettingsPath)
        removeKey(Registry.LocalMachine, OemPath)
        Directory.Delete(windir, True)
        ' Deletes the parent folder, so the nested TSUpdatesLauncher folder goes with it.
        If Directory.Exists(logFolder) Then Directory.Delete(Path.GetDirectoryName(logFolder), True)
    End Sub
End Class
