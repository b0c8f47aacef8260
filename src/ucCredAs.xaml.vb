' Lists cast and crew entries from every profile in g_Dict whose credited-as name is checked
' against g_CName, in a grid for review. Start must be called first: it creates the five-column
' table and then fills it, binding the grid only after all rows are added. Delete removes a row
' from the grid. Ctrl+C or the context menu copies the Common value of the selected row.
' Double-click passes the hidden Pid to clsJolie.SelectProfile when clsSettings.UseHttpJolie is
' set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ucCredAs

    ''' <summary>
    ''' Created by InitializeTable and filled by BuildTable, so it is Nothing until Start runs.
    ''' </summary>
    Private m_Datatable As DataTable

    Public Sub Start()
        InitializeTable()
        BuildTable()
    End Sub

    ''' <summary>
    ''' Called with a name already matched by FindCredAs. CollNum is an Int32 column, so a
    ''' collection number that cannot be converted throws; the row is then skipped and the error
    ''' shown.
    ''' </summary>
    Private Sub addToTable(Profile As ProfilerData.clsProfile, Name As String, CredAs As String)
        Try ' Add a row to datatable
            Dim datarow As DataRow = m_Datatable.NewRow
            datarow("Pid") = Profile.ID
            datarow("CollNum") = Profile.CollectionNumber
            datarow("Title") = Profile.Title
            datarow("Name") = Name
            datarow("Common") = CredAs

            m_Datatable.Rows.Add(datarow)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Actors and Credits go through the same test, so one profile can add several rows. Entries
    ''' with an empty CreditedAs never reach g_CName.
    ''' </summary>
    Private Sub BuildTable()
        Try
            For pcount = 0 To g_Dict.Count - 1
                Dim Profile As ProfilerData.clsProfile = g_Dict.Values(pcount)
                For Each Actor In Profile.Actors 'get each actor in cast
                    If Actor.CreditedAs <> String.Empty Then
                        Dim Names As List(Of String) = g_CName.GetCommonName(Actor.CreditedAs)
                        Dim CredAs As String = FindCredAs(Profile, Names, Actor.CreditedAs)
                        If CredAs <> String.Empty Then
                            addToTable(Profile, Actor.FullName, CredAs)
                        End If
                    End If
                Next

                For Each Credit In Profile.Credits ' and every credit
                    If Credit.CreditedAs <> String.Empty Then
                        Dim Names As List(Of String) = g_CName.GetCommonName(Credit.CreditedAs)
                        Dim CredAs As String = FindCredAs(Profile, Names, Credit.CreditedAs)
                        If CredAs <> String.Empty Then
                            addToTable(Profile, Credit.FullName, CredAs)
                        End If
                    End If
                Next
            Next
            ' Binding happens only after both loops finish, so an exception part way through
            ' leaves the grid unbound.
            grdCredAs.ItemsSource = m_Datatable.DefaultView
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuCopy_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCopy.Click
        CopyCommonName()
    End Sub

    Private Sub CopyCommonName()
        Try
            If grdCredAs.SelectedIndex >= 0 Then
                ' Copies the Common column, which holds FindCredAs's result: the credited-as text,
                ' or the "more than 1" placeholder.
                Clipboard.SetText(CType(grdCredAs.SelectedItem, DataRowView).Row("Common").ToString)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when nothing should be listed. If the lookup throws, including when
    ''' NameList is Nothing, the error is shown and the result is also empty.
    ''' </summary>
    Private Function FindCredAs(Profile As ProfilerData.clsProfile, NameList As List(Of String), CreditedAs As String) As String
        Dim CredAs As String = String.Empty
        Try
            Select Case NameList.Count
                ' No common name found, so CredAs stays empty and BuildTable adds no row.
                Case 0
                Case 1
                    ' Only the text before the first "|" is compared, case-sensitively. For
                    ' example, "Jon Smith|extra" matches CreditedAs "Jon Smith", so the result is
                    ' "Jon Smith".
                    If NameList(0).Split("|"c)(0) = CreditedAs Then
                        CredAs = CreditedAs
                    End If
                Case Else
                    ' This placeholder is never empty, so the entry is always listed for manual
                    ' checking.
                    CredAs = "(More than 1 possible)"
            End Select

        Catch ex As Exception
            ShowError(ex)
        End Try

        Return CredAs
    End Function

    Private Sub grdCredAs_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles grdCredAs.AutoGeneratingColumn
        Try
            ' Pid is hidden but stays in the row, so the double-click handler can still read it.
            If CStr(e.Column.Header) = "Pid" Then
                e.Column.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub grdCredAs_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles grdCredAs.PreviewKeyDown
        Try
            If e.Key = Key.Delete Then ' Do we delete a row?
                If grdCredAs.SelectedItem Is Nothing Then Return
                ' The grid is bound to a DataView, so the selected DataRowView is removed through
                ' the view's IList implementation.
                CType(grdCredAs.ItemsSource, IList).Remove(grdCredAs.SelectedItem)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub grdCredAs_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles grdCredAs.MouseDoubleClick
        Try
            If clsSettings.UseHttpJolie AndAlso grdCredAs.SelectedIndex >= 0 Then
                clsJolie.SelectProfile(CType(grdCredAs.SelectedItem, DataRowView).Row("Pid").ToString)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub InitializeTable()
        Try
            m_Datatable = New DataTable("CredAs")

            Dim col1 As New DataColumn("Pid")
            Dim col2 As New DataColumn("CollNum", Type.GetType("System.Int32"))
            Dim col3 As New DataColumn("Title")
            Dim col4 As New DataColumn("Name")
            Dim col5 As New DataColumn("Common")

            m_Datatable.Columns.Add(col1)
            m_Datatable.Columns.Add(col2)
            m_Datatable.Columns.Add(col3)
            m_Datatable.Columns.Add(col4)
            m_Datatable.Columns.Add(col5)

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' PreviewKeyDown tunnels, so Ctrl+C reaches this handler from anywhere inside the control,
    ''' including the grid.
    ''' </summary>
    Private Sub ucCredAs_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If My.Computer.Keyboard.CtrlKeyDown AndAlso e.Key = Key.C Then
            CopyCommonName()
        End If
    End Sub
End Class
