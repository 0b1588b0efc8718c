''' <summary>
''' Shows an error to the user.
''' </summary>
Public Class clsError
    Public Shared Sub ShowError(ex As Exception)
        MessageBox.Show(ex.Message, My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub
End Class
