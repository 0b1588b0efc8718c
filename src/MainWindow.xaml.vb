' Lets the user start and stop a separate watcher program that lives in this application's folder,
' and shows whether that program is running. Starting launches the executable and adds a per-user
' Run registry value so that it starts again at logon. Stopping kills every process with that name
' and removes the value. Each action ends in CheckStatus, which also runs on load and switches
' between two panels depending on whether such a process exists.
Imports Microsoft.Win32

Class MainWindow
    Private Const cWatcherName As String = "DvdpRebootWatcher"
    Private Const cRegistryRun As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    Private Sub StopWatching()
        Try
            ' GetProcessesByName matches the name without the .exe extension, so every running
            ' instance is killed, not only one started from this window.
            Dim Processes() As Process = System.Diagnostics.Process.GetProcessesByName(cWatcherName)
            For Each proc As Process In Processes
                proc.Kill()
            Next
            Dim key = Registry.CurrentUser.OpenSubKey(cRegistryRun, True)
            ' The value is deleted only when it is present, because DeleteValue throws for a
            ' missing name.
            If key.GetValueNames.Contains(cWatcherName) = True Then
                key.DeleteValue(cWatcherName)
            End If
            key.Close()
            ' Wait to let Process Killed
            System.Threading.Thread.Sleep(100)
            ' CheckStatus looks the process up by name again, so it runs last to show the state
            ' after the kill.
            CheckStatus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
    Private Sub StartWatching()
        Try
            Dim StrFolder As String = My.Application.Info.DirectoryPath
            ' If the executable is missing, Process.Start throws, so the registry value is never
            ' written and the error goes to ShowError.
            Process.Start($"{StrFolder}\{cWatcherName}.exe")
            Dim key = Registry.CurrentUser.OpenSubKey(cRegistryRun, True)
            ' An existing value is left as it is, even if it points to another path.
            If key.GetValueNames.Contains(cWatcherName) = False Then
                key.SetValue(cWatcherName, $"{StrFolder}\{cWatcherName}.exe")
            End If
            key.Close()
            CheckStatus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub CheckStatus()
        Try
            Dim Processes() As Process = System.Diagnostics.Process.GetProcessesByName(cWatcherName)
            ' Any count above zero shows the active panel.
            If Processes.Count > 0 Then
                spActive.Visibility = Visibility.Visible
                spInactive.Visibility = Visibility.Collapsed
            Else
                spActive.Visibility = Visibility.Collapsed
                spInactive.Visibility = Visibility.Visible
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        CheckStatus()
    End Sub

    Private Sub txtActionStart_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles txtActionStart.MouseUp
        StartWatching()
    End Sub

    Private Sub txtActionStopp_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles txtActionStopp.MouseUp
        StopWatching()
    End Sub

    Private Sub mnuClose_Click(sender As Object, e As RoutedEventArgs) Handles mnuClose.Click
        Close()
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim fAbout As New winAbout()
        fAbout.ShowDialog()

    End Sub
End Class
