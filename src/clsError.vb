''' <summary>
''' Shows an exception in a winError dialog and blocks until the user closes it.
''' </summary>
Public Class clsError

    Public Shared Sub ShowError(ex As Exception)
        Dim winErr As New winError(ex)
        winErr.ShowDialog()
    End Sub

End Class
