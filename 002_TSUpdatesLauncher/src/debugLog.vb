Imports System.IO

Public Class debugLog
    Private Shared debugFlagRegkey As Microsoft.Win32.RegistryKey  'holds the HKLM regkey with the debug flag.
    Private Shared logFile As StreamWriter
    Private Shared _isDebug As Boolean = False
    Public Shared appDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\" + Application.CompanyName + "\" + Application.ProductName
    ' Function: Set the regpath to where the debug flag is set.
    ' in: string - reg path value
    '
    Shared WriteOnly Property debugFlagRegkeyPath As String
        Set(ByVal value As String)
            Try
                ' Open writable first so the isDebug setter can store the flag. If that throws,
                ' fall back to read-only so the flag can still be read.
                debugFlagRegkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(value, True)
            Catch ex As Exception   'try to read value in case of security lockdown 
                Try
                    debugFlagRegkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(value, False)
                Catch ex2 As Exception
                End Try
            End Try
            If Not (debugFlagRegkey Is Nothing) Then
                ' GetValue returns an Object that is converted to Boolean. A stored "True" or
                ' "False" works, and a missing value means off.
                _isDebug = debugFlagRegkey.GetValue("debug", "False")
            End If
        End Set
    End Property

    ' Function: Set the debug state of the module and write into reg
    '
    Shared Property isDebug() As Boolean
        Set(ByVal value As Boolean)
            _isDebug = value

            If Not debugFlagRegkey Is Nothing Then      'try to set debug value in registry
                Try
                    ' Stored as text, which the path setter converts back. A key opened read-only
                    ' makes this throw, and the error is ignored.
                    debugFlagRegkey.SetValue("debug", _isDebug.ToString())
                Catch ex As Exception
                End Try
            End If
        End Set
        Get
            Return _isDebug
        End Get
    End Property

    ' Function: prints out the message to the log file.
    '
    ' in: message
    Shared Sub debugMessage(ByVal msg As String, Optional ByVal popup As Boolean = False)
        If Not _isDebug Then
            Exit Sub
        End If

        If popup = True Then
            MsgBox(msg, MsgBoxStyle.Exclamation)
        End If
        If logFile Is Nothing Then
            Try
                Dim logFilePath As String = appDataFolder + "\logs"
                If Not Directory.Exists(logFilePath) Then
                    Directory.CreateDirectory(logFilePath)
                End If
                logFile = New StreamWriter(logFilePath + "\" + Application.ProductName + ".log", True)
            Catch e As Exception
                ' If the folder or file cannot be created, the message is dropped without notice.
                Exit Sub
            End Try
        End If

        logFile.WriteLine(CStr(Now()) + ": " + msg)
        ' Each message reopens, writes and closes the file in append mode. Every line reaches disk
        ' at once, and no handle is held between calls.
        logFile.Close()
        logFile = Nothing
    End Sub
End Class
