' Splits a slash-separated name string into a list of separate names. The selected name is copied
' to the clipboard on double-click, on the Copy menu item or on Ctrl+C, and Escape closes the
' window.
Imports System.Windows

Public Class winNameCopy
    Dim m_NameString As String
    Sub New(NameString As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_NameString = NameString
    End Sub

    Private Sub winNameCopy_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' Each part is trimmed, so "A / B" lists "A" and "B". A string with no slash gives a
            ' single item.
            Dim ns() As String = m_NameString.Split("/"c)
            For Each n In ns
                lstNames.Items.Add(n.Trim)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub CopyName()
        Try
            ' Nothing is copied when no item is selected. The items are plain strings, so
            ' SelectedValue is the name text itself.
            If lstNames.SelectedIndex >= 0 Then Clipboard.SetText(lstNames.SelectedValue.ToString)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuCopy_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles mnuCopy.Click
        CopyName()
    End Sub

    Private Sub winNameCopy_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        Try
            If My.Computer.Keyboard.CtrlKeyDown AndAlso e.Key = Input.Key.C Then
                CopyName()
            ElseIf e.Key = Input.Key.Escape Then
                Me.Close()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstNames_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstNames.MouseDoubleClick
        CopyName()
    End Sub

End Class
