' Dialog reporting a failed search, showing the given message and the search text.
Imports System.Windows

Public Class winSearchFail

    Public Sub New(Message As String, SearchArg As String)
        InitializeComponent()
        txtMessage.Text = Message
        txtArg.Text = SearchArg
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
