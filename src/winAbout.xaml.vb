Imports System.Reflection
Imports System.Windows

Public Class winAbout
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub hlink_RequestNavigate(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate
        Try
            ' Any failure to start the URL is shown, and e.Handled is then left unset.
            Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Dim dteCompiled As Date = New IO.FileInfo(Assembly.GetExecutingAssembly.Location).LastWriteTime 'Get datetime dll was last written
            Me.txtProgram.Text = My.Application.Info.ProductName 'Load application details
            With My.Application.Info.Version
                ' Only Major, Minor and Build are shown. Version 3.2.14 gives "Version 3.2.14"
                ' followed by the short date of the assembly file's last write time.
                Me.txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", .Major, .Minor, .Build, dteCompiled.ToShortDateString)
            End With
            Me.txtCopyright.Text = My.Application.Info.Copyright

            Dim CheckVer As String = CheckUpdate() 'Get latest version
            ' An empty result shows the up-to-date border; any other text is shown as the
            ' available version.
            If CheckVer = String.Empty Then 'No update
                Me.brdCurrent.Visibility = Windows.Visibility.Visible
            Else
                Me.brdNewVersion.Visibility = Windows.Visibility.Visible 'Update available
                Me.txtNewVer.Text = String.Format("Version {0} is available.", CheckVer)
            End If

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
End Class
