' Shows a table of titles where a given name appears, one row per credit. The caller builds the
' window with the display name and calls AddCredit for each credit. The column set created in the
' Initialized handler must already exist by then, because rows are written by column name. Loaded
' binds the grid to the table. Double-click opens the row's profile through clsJolie or
' clsProfiler, depending on clsSettings.UseHttpJolie.
Imports System.Windows
Imports System.Windows.Input

Public Class winCredits
    Private m_DataTable As New DataTable

    Public Sub New(DisplayName As String)
        InitializeComponent()
        Me.Title = String.Format("Titles with {0} in Name or Credited-As", DisplayName)
    End Sub

    ''' <summary>
    ''' A value that does not fit its column, such as a non-numeric collection number for the Int32
    ''' "Coll-num", throws. The error is shown and that credit is left out.
    ''' </summary>
    Friend Sub AddCredit(Credit As CredStruct)
        Try
            Dim DataRow = m_DataTable.NewRow
            DataRow("ID") = Credit.Id
            DataRow("Coll-num") = Credit.CollectionNumber
            DataRow("Title") = Credit.Title
            DataRow("Name") = Credit.FullName
            DataRow("BirthYear") = Credit.BirthYear
            DataRow("CreditedAs") = Credit.CredName
            m_DataTable.Rows.Add(DataRow)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub winCredits_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try 'Define the datatable
            ' All other columns use the default string type.
            Dim typeInt32 = System.Type.GetType("System.Int32")

            With m_DataTable
                .Columns.Add(New DataColumn("ID"))
                .Columns.Add(New DataColumn("Coll-num", typeInt32)) 'This column will be sorted numerically
                .Columns.Add(New DataColumn("Title"))
                .Columns.Add(New DataColumn("Name"))
                .Columns.Add(New DataColumn("BirthYear"))
                .Columns.Add(New DataColumn("CreditedAs"))
            End With
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub winCredits_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            grdCredits.ItemsSource = m_DataTable.DefaultView 'link datagrid to datatable
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub grdCredits_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles grdCredits.MouseDoubleClick
        Try
            If grdCredits.SelectedItem Is Nothing Then Return
            ' Row(0) is the ID column only because it is added first, so reordering the columns
            ' would change what gets selected.
            Dim PID As String = CType(grdCredits.SelectedItem, DataRowView).Row(0)
            If clsSettings.UseHttpJolie Then
                clsJolie.SelectProfile(PID)
            Else
                clsProfiler.SelectProfile(PID)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub winCredits_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' KeyUp on the window catches Escape wherever focus is.
        If e.Key = Key.Escape Then Me.Close()
    End Sub

    Private Sub grdCredits_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles grdCredits.PreviewMouseWheel
        Try
            ' The wheel is redirected to the outer svMain at a third of the delta. A one-notch
            ' roll up with Delta 120 lowers the offset by 40, scrolling up.
            Me.svMain.ScrollToVerticalOffset(Me.svMain.VerticalOffset - (e.Delta / 3))
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
End Class
