''' <summary>
''' Shows an error to the user.
''' </summary>
Public Class clsError
    Public Shared Sub ShowError(ex As Exception)
        MessageBox.Show(ex.Message, "DvdpRebootGuard", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub
End Class
