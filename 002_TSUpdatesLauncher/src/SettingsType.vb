''' <summary>
''' Base for registry-backed settings. The same path is read under both the machine and user hives.
''' </summary>
Public Class SettingsType
    ' registry location indicating which branded apps are to be launched/updated/examined.
    Public Enabled As Boolean = True      ' used by upd and ademod and other apps to disable update/adm
    Public appId As String = ""         ' This is the ID string (a GUID at this time)
    Public simulateNotification As Boolean = False
    Public messagePriority As String = "Medium"
    Public context As String = ""

    Private regKeyPath As String = ""  ' The system key path to where app/asset configuration is stored
    Protected errStr As String = ""             ' error string holds any exceptions
    Protected settingsKeyLM As Microsoft.Win32.RegistryKey = Nothing
    Protected settingsKeyCU As Microsoft.Win32.RegistryKey = Nothing

    Public ReadOnly Property SettingsRegPath() As String
        Get
            Return regKeyPath   ' this property is set privately

        End Get
    End Property

    ' Function: indicates if the assetKey errors are set
    '  out: boolean true if string values are in errStr
    '
    Public ReadOnly Property hasErrors() As Boolean
        Get
            If errStr = "" Then     ' if the string is empty there are no errors
                Return False
            Else
                Return True
            End If
        End Get
        
    End Property

    ' Function: gets the errors string which resets the error string to empty
    '
    ' out: a string of concactinated error values.
    Public ReadOnly Property errors() As String
        Get
            ' Reading the errors clears them, so hasErrors is false afterwards.
            Dim tmp As String = errStr
            errStr = ""
            Return tmp
        End Get
    End Property

    ' Function: Default constructor for derived classes
    '
    Public Sub New(ByVal regKey As String)

        ' set the regkey params and check for problems
        regKeyPath = regKey

        Try     ' get the LM reg keys to the product and guid keys
            ' A missing key returns Nothing rather than throwing, which leaves the defaults in
            ' place.
            settingsKeyLM = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKeyPath, False)
        Catch ex As Exception
            errStr = errStr + "error getting LM settingsKey to read: " + ex.Message
        End Try
        Try     ' get the CU reg keys to the general and app versions
            settingsKeyCU = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regKeyPath, False)
        Catch ex As Exception
            errStr = errStr + "error getting CU settingsKey to read: " + ex.Message
        End Try

        Try     ' read all the LM and CU info from reg
            If Not settingsKeyLM Is Nothing Then
                ' Values convert on assignment, so a string "False" or a DWORD 0 both work. An
                ' unconvertible value throws and skips every later read in this block, including
                ' the user read.
                Enabled = settingsKeyLM.GetValue("Enabled", Enabled)
                simulateNotification = settingsKeyLM.GetValue("simulateNotification", simulateNotification)
            End If
            If Not settingsKeyCU Is Nothing Then
                ' over write with CU value
                Enabled = settingsKeyCU.GetValue("Enabled", Enabled)
            End If
        Catch ex As Exception
            errStr = errStr + "error getting settings values from registry: " + ex.Message
        End Try
    End Sub

    ' Function: saves the CU registry values
    ' 
    ' out: error string array will have errors if individual reg writes fail.
    '
    Public Function saveSettings() As Boolean

        Try     ' open the CU reg keys to the general and products keys
            ' The key from the constructor is read-only, so it is closed and reopened for writing.
            If Not settingsKeyCU Is Nothing Then settingsKeyCU.Close()
            settingsKeyCU = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regKeyPath, True)
        Catch ex As Exception
            errStr = errStr + "error getting settingsKey to write: " + ex.Message
        End Try

        Try
            If settingsKeyCU Is Nothing Then    ' if no key, REG create
                ' Creates any missing parent keys and returns the key writable.
                settingsKeyCU = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(regKeyPath)
            End If

            If Not settingsKeyCU Is Nothing Then
                ' A Boolean is stored as the text "True" or "False", which the constructor
                ' converts back.
                settingsKeyCU.SetValue("Enabled", Enabled)
            End If
        Catch ex As Exception
            errStr = errStr + "error saving settings values into registry: " + ex.Message
            ' If the writable open above failed, the closed read-only key stays in place, the
            ' write throws, and the method returns False.
            Return False
        End Try
        Return True
    End Function
End Class
