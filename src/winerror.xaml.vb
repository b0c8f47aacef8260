' Shows an exception together with the product, version, time and OS, and can send these details
' as a pre-filled mailto message. The email button reads the text boxes that Loaded filled in, so
' it depends on Loaded having run.
Imports System.Text
Imports System.Windows

Public Class winError
    Dim m_Ex As Exception

    Sub New(ex As Exception)
        InitializeComponent()
        m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Fylla i information om programmet och vad som har hänt.
        With My.Application.Info
            txtProgram.Text = .ProductName
            txtVersion.Text = String.Format("{0}.{1}.{2}", .Version.Major, .Version.Minor, .Version.Build)
        End With
        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        ' Splitting on CR alone leaves each later row starting with its LF, so the kept rows still
        ' break into lines. The first row is always kept, and it appears twice if it also contains
        ' ".vb:".
        Dim Rows() As String = ErrorText.Split(vbCr)
        Dim s As New StringBuilder
        s.Append(Rows(0))
        For Each line In Rows
            If line.Contains(".vb:") Then
                s.Append(line)
            End If
        Next
        Return s.ToString
    End Function

    Private Sub btnEmail_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim MailAdress As String = "support@mail.example"
            Dim MailSubject As String = String.Format("Error in {0}", txtProgram.Text)
            ' The LF characters left by the filter are turned into encoded line breaks so they
            ' survive in the mailto body.
            Dim MailBody As String = String.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}", _
                                                   txtProgram.Text, txtVersion.Text, txtTime.Text, txtOS.Text, txtError.Text.Replace(vbLf, "%0D%0A"))
            Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", MailAdress, MailSubject, MailBody))
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            ' The window closes whether or not the mail client could be started.
            Me.Close()
        End Try
    End Sub
End Class
