Imports System.Windows
Imports System.Windows.Navigation

Public Class winAbout
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub hlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs) Handles hlink.RequestNavigate
        Try
            ' Hands the link to the shell, and Handled stops WPF from trying to navigate itself.
            Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Set build date
            Dim fi As New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)

            txtProgram.Text = My.Application.Info.ProductName
            With My.Application.Info.Version
                ' The date shown is the executable's last write time on disk, read through
                ' FileInfo above.
                txtVersion.Text = $"Version {.Major}.{.Minor}.{.Build} {fi.LastWriteTime.ToShortDateString}"
            End With
            txtCopyright.Text = My.Application.Info.Copyright

            ' Check for updates
            Dim Update = clsUpdate.CheckUpdate()
            ' An empty result means no newer version; any other value is the version text to show.
            If Update = String.Empty Then
                brdCurrent.Visibility = Visibility.Visible
            Else
                brdNewVersion.Visibility = Visibility.Visible
                txtNewVer.Text = $"Version {Update} is available."
            End If


        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
