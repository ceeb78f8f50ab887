''' <summary>
''' Checks that debugLog writes messages to a .log file under the logs subfolder of its app-data
''' folder only while its debug flag is on, and that switching the flag off writes "False" back to
''' the registry value it was read from.
''' </summary>
Public Class DebugLogTests : Implements IDisposable
    Private Const TestOemPath As String = "Software\TSUpdatesLauncherTests\OEM"
    Private ReadOnly folder As String = newTempFolder()

    <Fact>
    Public Sub messagesReachTheLogOnlyWithDebugOn()
        setValue(Registry.LocalMachine, TestOemPath, "debug", "True")
        debugLog.appDataFolder = folder
        debugLog.debugFlagRegkeyPath = TestOemPath
        ' The flag is expected to come from the "debug" value just written under the redirected
        ' key path.
        Assert.True(debugLog.isDebug)

        debugLog.debugMessage("logged with debug on")
        ' Assigning the flag is expected to persist it, which the registry check at the end
        ' confirms.
        debugLog.isDebug = False
        debugLog.debugMessage("dropped with debug off")

        ' Takes the first .log file found; indexing fails if nothing was written at all.
        Dim log As String = File.ReadAllText(Directory.GetFiles(Path.Combine(folder, "logs"), "*.log")(0))
        Assert.Contains(": logged with debug on", log)
        Assert.DoesNotContain("dropped with debug off", log)
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(TestOemPath)
            Assert.Equal("False", key.GetValue("debug"))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        removeKey(Registry.LocalMachine, TestOemPath)
        Directory.Delete(folder, True)
    End Sub
End Class
