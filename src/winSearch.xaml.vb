' Modal dialog that collects a search string; after ShowDialog returns True, the caller reads
' SearchArg.
Imports System.Windows

Public Class winSearch

    Public ReadOnly Property SearchArg As String
        Get
            Return txtSearch.Text
        End Get
    End Property

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        ' Clearing the box makes SearchArg empty after a cancel.
        txtSearch.Text = String.Empty
        Me.DialogResult = False
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnSearch.Click
        Me.DialogResult = True
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles txtSearch.TextChanged
        ' Whitespace-only input keeps Search disabled.
        btnSearch.IsEnabled = txtSearch.Text.Trim.Length > 0
    End Sub

    Private Sub winSearch_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Focuses the box so typing can start at once.
        txtSearch.Focus()
    End Sub

End Class
