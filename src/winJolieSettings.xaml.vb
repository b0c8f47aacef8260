' Edits the HTTPJolie connection settings held in clsSettings through a dialog. Loading copies the
' stored values into the controls, and checking the Jolie box runs its Checked handler, which
' pings the service and enables the address fields only when a non-zero version comes back. OK
' validates the text fields and writes all four values back to clsSettings before closing with a
' True result. Cancel closes with False and saves nothing.
Imports System.Windows
Imports System.Windows.Media

Public Class winJolieSettings

    Private Sub btnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        Try
            Dim ErrorList As New List(Of String)
            Dim TempIP As Net.IPAddress = Nothing
            If Net.IPAddress.TryParse(txtIpAddress.Text, TempIP) = False Then ErrorList.Add("Invalid IP Address")
            If IsNumeric(txtPortNum.Text) = False Then ErrorList.Add("Port number must be numeric")
            If ErrorList.Count = 0 Then
                clsSettings.IpAddress = txtIpAddress.Text
                ' IsNumeric accepts text that CInt then rounds or cannot fit. For example, "12.5"
                ' is stored as 12, and a value too large for Integer throws here and is reported
                ' by the Catch.
                clsSettings.PortNum = CInt(txtPortNum.Text)
                clsSettings.UseHttpJolie = chkUseJolie.IsChecked.Value
                clsSettings.UseLocalIP = chkUseLocalIP.IsChecked.Value
                DialogResult = True
            Else
                MessageBox.Show(String.Format("Error: {0}", String.Join(", ", ErrorList.ToArray)))
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkUseJolie.Checked
        Try
            ' A Ping result of version 0.0 is treated as no answer. The box is then unchecked
            ' again, which runs the Unchecked handler and greys out the fields.
            If clsJolie.Ping() <> New System.Version(0, 0) Then
                tbIpAddress.Foreground = Brushes.Black
                tbPortNum.Foreground = Brushes.Black
                txtIpAddress.IsEnabled = True
                txtPortNum.IsEnabled = True
                chkUseLocalIP.IsEnabled = True
            Else
                MessageBox.Show("HTTPJolie cannot be enabled")
                chkUseJolie.IsChecked = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkUseJolie.Unchecked
        Try
            tbIpAddress.Foreground = Brushes.Gray
            tbPortNum.Foreground = Brushes.Gray
            txtIpAddress.IsEnabled = False
            txtPortNum.IsEnabled = False
            chkUseLocalIP.IsEnabled = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winJolieSettings_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            chkUseJolie.IsChecked = clsSettings.UseHttpJolie
            chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
            txtIpAddress.Text = clsSettings.IpAddress
            txtPortNum.Text = clsSettings.PortNum.ToString
            ' Setting chkUseLocalIP above runs its Checked handler and fills in the local address.
            ' The stored address assigned just after overwrites that, so the local address has to
            ' be applied again here.
            If chkUseLocalIP.IsChecked Then txtIpAddress.Text = clsSettings.GetIpAddress()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseLocalIP_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkUseLocalIP.Checked
        txtIpAddress.Text = clsSettings.GetIpAddress()
    End Sub
End Class
