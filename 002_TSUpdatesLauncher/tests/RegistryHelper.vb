' Tests share the registry, the log folder and the environment, so none run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module RegistryHelper
    Public Const SettingsPath As String = "Software\MellaDor\TouchSmart\UpdateAlerts"
    Public Const OemPath As String = "Software\Microsoft\Assistance\Client\1.0\Namespaces\OEM"

    Public Sub setValue(ByVal hive As RegistryKey, ByVal path As String, ByVal name As String, ByVal value As Object)
        Using key As RegistryKey = hive.CreateSubKey(path)
            key.SetValue(name, value)
        End Using
    End Sub

    ' Deletes the key with all it holds, then each parent that is left empty, up to Software.
    Public Sub removeKey(ByVal hive As RegistryKey, ByVal path As String)
        hive.DeleteSubKeyTree(path, False)
        path = path.Substring(0, path.LastIndexOf("\"))
        While path.Contains("\")
            Using key As RegistryKey = hive.OpenSubKey(path)
                If key Is Nothing OrElse key.SubKeyCount > 0 OrElse key.ValueCount > 0 Then Exit While
            End Using
            hive.DeleteSubKey(path, False)
            path = path.Substring(0, path.LastIndexOf("\"))
        End While
    End Sub

    Public Function newTempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
