Public Class UpdateSettings : Inherits SettingsType
    ' registry location indicating which branded apps are to be launched/updated/examined.
    Public optInAlerted As Boolean = False              ' true if the user has been alerted to opt into the homeworld apps.
    Public lastCheck As String = ""                 ' Last time this was checked.

    ' Updates settings
    Public coreContentTypeIdRangeMin As Integer = 1118            ' The core content type range's min value for applications
    Public coreContentTypeIdRangeMax As Integer = 1120            ' The core content type range's max value for applications
    Public searchTitle As String = "TouchSmart"
    Public coreUpdateTitle As String = "TouchSmart Application update"


    ' Function: Default constructor for derived classes
    '
    Public Sub New()
        ' The base constructor opens both keys and reads Enabled before the fields below are read.
        MyBase.New("Software\MellaDor\TouchSmart\UpdateAlerts\")

        ' These overwrite the base defaults and are never read from the registry.
        appId = "EEE1C64A-AA3E-4172-8DA0-E767566886CD"
        messagePriority = "High"
        context = "updates"
        Try
            If Not settingsKeyLM Is Nothing Then
                ' The range and both titles come only from the machine key. Per-user values are
                ' ignored.
                coreContentTypeIdRangeMin = settingsKeyLM.GetValue("coreContentTypeIdRangeMin", coreContentTypeIdRangeMin)
                coreContentTypeIdRangeMax = settingsKeyLM.GetValue("coreContentTypeIdRangeMax", coreContentTypeIdRangeMax)
                ' The launcher passes this title to the update component.
                searchTitle = settingsKeyLM.GetValue("searchTitle", searchTitle)
                coreUpdateTitle = settingsKeyLM.GetValue("coreUpdateTitle", coreUpdateTitle)
            End If
            If Not settingsKeyCU Is Nothing Then
                optInAlerted = settingsKeyCU.GetValue("optInAlerted", optInAlerted)
                ' Defaults to empty whatever the field held before.
                lastCheck = settingsKeyCU.GetValue("lastCheck", "")
            End If
        Catch ex As Exception
            errStr = errStr + "error getting settings values from registry: " + vbCrLf + ex.Message
        End Try
    End Sub

    ' Function: saves the CU registry values
    ' out: error string array will have errors if individual reg writes fail.
    '
    Public Overloads Function saveSettings() As Boolean
        ' The base save opens or creates the writable user key reused here. If it fails, these
        ' values are not written.
        If MyBase.saveSettings() = True Then
            Try
                If Not settingsKeyCU Is Nothing Then
                    settingsKeyCU.SetValue("optInAlerted", optInAlerted)
                    settingsKeyCU.SetValue("lastCheck", lastCheck)
                End If
            Catch ex As Exception
                errStr = errStr + "error saving settings values into registry: " + ex.Message
                Return False
            End Try
        Else
            Return False
        End If
        Return True
    End Function
End Class
