' Stand-in for the host's updates component, HP.SupportAssistant.AppUpdates, a program of the host
' that can't be had here. It holds only what TSUpdatesLauncher calls, and prints each call on
' standard output instead of checking for updates.
Public Class AppUpdates
    Public Sub setAppUpdates(ByVal appId As String, ByVal titles As String())
        Console.WriteLine("setAppUpdates(" + appId + ", " + String.Join(", ", titles) + ")")
    End Sub
End Class
