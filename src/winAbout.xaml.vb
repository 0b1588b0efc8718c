''' <summary>
''' On load, fills the About window with the product name and version, and shows an update line only
''' when clsUpdate.CheckUpdate returns a non-empty version.
''' </summary>
Class winAbout
    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtName.Text = My.Application.Info.ProductName
        txtVersion.Text = $"Version {My.Application.Info.Version}"
        Dim NewVersion As String = clsUpdate.CheckUpdate()
        If NewVersion <> "" Then
            txtUpdate.Text = $"Version {NewVersion} is available"
        End If
    End Sub
End Class
