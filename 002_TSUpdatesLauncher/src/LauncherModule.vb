''' <summary>
''' Reads a debug flag and update settings from the registry, then finds an assembly by scanning two
''' folder levels under the shared assembly cache for a DLL whose path contains a fixed substring.
''' It loads that assembly by reflection, creates a named type, and calls its setAppUpdates method
''' with "1" and a one-element array holding the configured search title. loadHPSAUpdatesObjFromGAC
''' stores the method in a module field, so it must run before the call. Every failure is caught and
''' only logged when debugging is on.
''' </summary>
Module LauncherModule
    Private setAppUpdatesMethod As System.Reflection.MethodInfo
    Private updateSettingsObj As UpdateSettings

    <STAThread()>
    Public Sub main()
        ' Setting this path opens the key and reads the debug flag, so it must come before any
        ' isDebug check.
        debugLog.debugFlagRegkeyPath = "Software\Microsoft\Assistance\Client\1.0\Namespaces\OEM"
        If debugLog.isDebug() Then
            debugLog.debugMessage("============Begin " + Application.ProductName + " v" + Application.ProductVersion + "============")
        End If

        ' Construction reads searchTitle from the registry and keeps the default if the value is
        ' absent.
        updateSettingsObj = New UpdateSettings()
        Dim hpsaUpdateObj As Object = loadHPSAUpdatesObjFromGAC()
        If Not hpsaUpdateObj Is Nothing Then
            Try
                Dim strArr(0) As String
                strArr(0) = updateSettingsObj.searchTitle
                ' Nothing when the type has no public method of that name, and then no call is
                ' made.
                If Not setAppUpdatesMethod Is Nothing Then
                    If debugLog.isDebug() Then
                        debugLog.debugMessage("about to call setAppUpdates")
                    End If
                    ' If the target's parameter count or types differ, Invoke throws and the catch
                    ' below logs it.
                    setAppUpdatesMethod.Invoke(hpsaUpdateObj, New Object() {"1", strArr})
                End If
            Catch e As Exception
                If debugLog.isDebug() Then
                    debugLog.debugMessage("Error running executeAppUpdatesStatus(): " + e.Message)
                End If
            End Try
        End If
    End Sub

    Private Function loadHPSAUpdatesObjFromGAC() As Object
        Dim HPSAUpdates As Object = Nothing

        Try
            ' If the path lookup returned "", LoadFrom throws and the function returns Nothing.
            Dim loadedAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(getHPSAAssembly())
            ' Passing False makes a missing type return Nothing instead of throwing.
            Dim loadedType As Type = loadedAssembly.GetType("HP.SupportAssistant.AppUpdates", False)
            If Not loadedType Is Nothing Then
                HPSAUpdates = Activator.CreateInstance(loadedType)
            End If
            If Not HPSAUpdates Is Nothing Then             'if the updates obj has been instantiated
                setAppUpdatesMethod = HPSAUpdates.GetType().GetMethod("setAppUpdates")
            End If
            Return HPSAUpdates
        Catch e As Exception
            If debugLog.isDebug() Then
                debugLog.debugMessage("loadHPSAUpdatesObjFromGAC: error getting hpsa obj = " + e.Message)
            End If
        End Try
        Return Nothing
    End Function

    ' Function: Get the support assistant assembly path
    '  no in, returns string. null string if there was an error.
    '
    Private Function getHPSAAssembly() As String
        Try
            Dim gacPath As String = Environment.ExpandEnvironmentVariables("%windir%\assembly\GAC_MSIL")
            ' support assistant assemblies are in the gac. Get the subdirectories in GAC_MSIL
            Dim gacFolders As String() = System.IO.Directory.GetDirectories(gacPath)
            For Each folder In gacFolders
                Dim gacSubFolders As String() = System.IO.Directory.GetDirectories(folder)
                For Each subFolder In gacSubFolders
                    Dim gacAssemblies As String() = System.IO.Directory.GetFiles(subFolder, "*.dll")
                    For Each assembly In gacAssemblies
                        ' The match is case-sensitive and checks the whole path, and the first hit
                        ' in enumeration order is returned.
                        If assembly.Contains("HP.SupportAssistant") Then
                            Return assembly
                        End If
                    Next
                Next
            Next
            ' The same empty string comes back when nothing matches and when the directory scan
            ' throws.
            Return ""
        Catch e As Exception
            Return ""
        End Try
    End Function
End Module
