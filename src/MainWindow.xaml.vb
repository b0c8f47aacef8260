' Loads a Profiler XML export, finds people who appear under more than one name, and lists the
' linked names in a grid. mnuOpen_Click hands the file to a ProData object, whose completion
' handler stores the profiles in g_Dict and calls Run, which starts m_Bgw. The worker normalizes
' names, picks full-name/credited-as pairs into m_NamesToCheck and calls AggregateNames, which
' fills m_CredList and groups the names in m_MultiList. On completion, each group backed by more
' than one credit becomes a row in m_DataTable. Double-clicking a row shows its credits per
' profile, and Ctrl+F and F3 search the Names column.
Imports Microsoft.VisualBasic.ApplicationServices
Imports ProfilerData
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports CommonNames2
Imports Microsoft.Win32
Imports System.Windows.Threading

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    ''' <summary>
    ''' Credits window created by the latest double-click on a grid row; it is owned by this window
    ''' and shown modally.
    ''' </summary>
    Private CredWindow As winCredits

    ''' <summary>
    ''' Runs the name check off the UI thread. Its progress values -1 and -2 are signals to reset
    ''' the progress bar rather than counts.
    ''' </summary>
    Private WithEvents m_Bgw As New BackgroundWorker
    ''' <summary>
    ''' One record per actor or crew credit whose full name is a key of m_NamesToCheck or whose
    ''' credited-as name is one of its values. AggregateNames fills it, and NumberOfHits reads it
    ''' when the grid rows are built.
    ''' </summary>
    Private m_CredList As New List(Of CredStruct)
    ''' <summary>
    ''' Has two columns, Names at index 0 and Common at index 1. The grid handlers read the cells by
    ''' these indexes, so the column order matters.
    ''' </summary>
    Private m_DataTable As DataTable
    ''' <summary>
    ''' Maps a normalized full name to the first credited-as name seen for it. Only names with a
    ''' credited-as name that differs from the full name are added.
    ''' </summary>
    Private m_FullNames As SortedList(Of String, String)

    ''' <summary>
    ''' Title list from the last completed load.
    ''' </summary>
    Private m_List As ProData.TitleID()
    ' Dictionary, containing Actornames with Profiles
    Private m_MultiList As New SortedList(Of String, List(Of String))

    ''' <summary>
    ''' Full name to credited-as pairs that DoWork selects for aggregation. Run clears it before
    ''' each pass.
    ''' </summary>
    Private m_NamesToCheck As New SortedList(Of String, String)
    Private m_objData As ProData
    ''' <summary>
    ''' Text from the last confirmed search dialog. An empty value stops SearchNext from searching.
    ''' </summary>
    Private m_SearchArg As String = String.Empty
    ''' <summary>
    ''' One-shot timer that hides the "Not found" message again.
    ''' </summary>
    Private WithEvents m_SearchTimer As New DispatcherTimer

#Region "Menu Events"
    ''' <summary>
    ''' Open the file selection dialog
    ''' </summary>
    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
        ' Menus stay disabled until m_Bgw_RunWorkerCompleted turns them back on. The search items
        ' are only enabled there if at least one row was added.
        Try
            Dim ofDialog As New OpenFileDialog()
            With ofDialog
                .Filter = "Profiler exports (*.xml)|*.xml"
                .FilterIndex = 0
                .Title = "Select exported collection"
            End With
            Dim Result As Boolean? = ofDialog.ShowDialog()
            ' ShowDialog returns a nullable Boolean. A dialog closed without a choice gives
            ' Nothing, which If treats as False, so only a confirmed file is loaded.
            If Result Then
                ' Clear datatable
                m_DataTable.Clear()
                mnuMain.IsEnabled = False
                mnuSearch.IsEnabled = False
                mnuSearchNext.IsEnabled = False
                ' A new ProData is made for each load. Its handlers are attached before Load, so
                ' its progress and completion events reach this window.
                m_objData = New ProData
                ' While the XML loads, the bar works in percent. Run later changes the maximum to
                ' the profile count.
                pbarLoad.Maximum = 100
                m_NamesToCheck.Clear()
                m_MultiList.Clear()
                AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
                AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkerCompleted
                mnuShowProcessing.Header = "Loading the xml file"
                pbarLoad.Value = 0
                m_objData.Load(ofDialog.FileName, String.Empty)
            End If
            ofDialog = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Update the progress bar
    ''' </summary>
    Private Sub objData_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Try
            ' For example, 42 shows "Processing 42%".
            mnuShowProcessing.Header = $"Processing {e.ProgressPercentage}%"
            pbarLoad.Value = e.ProgressPercentage
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Loading is completed. Do the names check
    ''' </summary>
    Private Sub objData_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            ' g_Dict and m_List are taken even when the load was cancelled, and Run is called in
            ' both cases. So the name check always runs on whatever dictionary ProData exposes.
            g_Dict = m_objData.ProfilerDictionary
            m_List = m_objData.TitleList
            If e.Cancelled Then
                mnuShowProcessing.Header = "Aborted!"
            Else
                mnuShowProcessing.Header = $"{g_Dict.Count } profiles loaded."
                pbarLoad.Value = 100
            End If
            Run()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Process the real Name-check
    ''' </summary>
    Public Function NormalizeName(input As String) As String
        ' Null or whitespace input returns an empty string, and whitespace is not trimmed from
        ' other input.
        Dim newString As String = String.Empty
        Try
            If Not String.IsNullOrWhiteSpace(input) Then
                ' The whole string is lowercased first, so only the first letter of each word ends
                ' up uppercase.
                Dim inputArray = input.ToLower.ToCharArray
                Dim NewWord As Boolean = True
                For i As Integer = 0 To inputArray.Length - 1

                    ' A letter is capitalized only when it starts a word. A word starts at the
                    ' beginning of the string or after a space, hyphen, apostrophe, period,
                    ' opening parenthesis or double quote.
                    If Char.IsLetter(inputArray(i)) Then
                        If NewWord Then
                            inputArray(i) = Char.ToUpper(inputArray(i))
                            NewWord = False
                        End If
                    Else
                        If inputArray(i) = " "c OrElse inputArray(i) = "-"c OrElse inputArray(i) = "'"c OrElse inputArray(i) = "."c OrElse inputArray(i) = "("c OrElse inputArray(i) = """"c Then
                            NewWord = True
                        Else
                            ' Any other non-letter, such as a digit or comma, keeps the next
                            ' letter lowercase. For example, "jean-CLAUDE o'brien (jr.)" becomes
                            ' "Jean-Claude O'Brien (Jr.)", while "mc2x" becomes "Mc2x".
                            NewWord = False
                        End If
                    End If
                Next
                newString = New String(inputArray)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return newString
    End Function


    ''' <summary>
    ''' Merges the matching credits into one entry per profile Id and passes the entries to the
    ''' credits window in the key order of the SortedList.
    ''' </summary>
    Private Sub AggregateCredits(credWindow As winCredits, slist As List(Of CredStruct))
        Try
            Dim credList As New SortedList(Of String, CredStruct)
            For Each credProf In slist
                Dim key As String = credProf.Id
                If Not credList.ContainsKey(key) Then
                    ' The first record for an Id supplies the title, collection number, full name
                    ' and birth year. Later records for the same Id only add credited-as names.
                    Dim newCred As New CredStruct With {
                        .Id = credProf.Id,
                        .Title = credProf.Title,
                        .CollectionNumber = credProf.CollectionNumber,
                        .FullName = credProf.FullName,
                        .BirthYear = credProf.BirthYear,
                        .CredName = credProf.CredName
                    }
                    credList.Add(key, newCred)
                Else
                    Dim existingCred As CredStruct = credList(key)
                    ' This is a substring test. An empty name is always contained, so it is
                    ' skipped, and "Bob" is skipped if "Bobby" is already there. For example, "J.
                    ' Smith" followed by "Jack Smith" gives "J. Smith, Jack Smith".
                    If Not existingCred.CredName.Contains(credProf.CredName) Then
                        ' A stored empty name is replaced outright, so the list never starts with
                        ' ", ".
                        If existingCred.CredName = String.Empty Then
                            existingCred.CredName = credProf.CredName
                        Else
                            existingCred.CredName = $"{existingCred.CredName}, {credProf.CredName}"
                        End If
                        ' The merged record is stored back under the same Id, so later credits for
                        ' this profile are compared against the combined string.
                        credList.Item(key) = existingCred
                    End If
                End If
            Next

            For Each cred In credList.Values
                credWindow.AddCredit(cred)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Runs on the worker thread as part of DoWork, so its progress is reported through m_Bgw.
    ''' </summary>
    Private Sub AggregateNames()
        Try
            Dim j As Integer
            ' Only m_CredList is cleared here. m_MultiList is cleared in mnuOpen_Click, so groups
            ' are rebuilt only after a new file is opened.
            m_CredList.Clear()
            j = 0
            For Each profile In g_Dict.Values
                j += 1
                ' Reports the number of profiles done after every 10 profiles.
                If j Mod 10 = 0 Then
                    m_Bgw.ReportProgress(j)
                End If
                For Each actor In profile.Actors
                    ' Credits with no credited-as name are never collected here.
                    If actor.CreditedAs <> String.Empty Then
                        ' m_NamesToCheck is a dictionary with name as key and credname as value
                        ' Write all records for the specified name or credname
                        If m_NamesToCheck.ContainsKey(actor.FullName) Or m_NamesToCheck.ContainsValue(actor.CreditedAs) Then
                            Dim newRec As New CredStruct With {
                                .Id = profile.ID,
                                .CollectionNumber = profile.CollectionNumber,
                                .Title = profile.Title,
                                .FullName = NormalizeName(actor.FullName),
                                .BirthYear = actor.BirthYear.ToString,
                                .CredName = NormalizeName(actor.CreditedAs)
                            }
                            ' A birth year of 0 is shown as empty.
                            If newRec.BirthYear = "0" Then newRec.BirthYear = String.Empty
                            ' And add it to the collection
                            m_CredList.Add(newRec)
                        End If
                    End If
                Next actor
                For Each credit In profile.Credits
                    If credit.CreditedAs <> String.Empty Then
                        If m_NamesToCheck.ContainsKey(credit.FullName) Or m_NamesToCheck.ContainsValue(credit.CreditedAs) Then

                            Dim newRec As New CredStruct With {
                                .Id = profile.ID,
                                .CollectionNumber = profile.CollectionNumber,
                                .Title = profile.Title,
                                .FullName = NormalizeName(credit.FullName),
                                .BirthYear = credit.BirthYear.ToString,
                                .CredName = NormalizeName(credit.CreditedAs)
                            }
                            If newRec.BirthYear = "0" Then newRec.BirthYear = String.Empty
                            m_CredList.Add(newRec)
                        End If
                    End If
                Next credit
            Next profile
            ' -1 tells the progress handler to rescale the bar to m_CredList.Count for the
            ' grouping phase.
            m_Bgw.ReportProgress(-1)
            j = 0
            For Each Rec In m_CredList
                j += 1
                If j Mod 10 = 0 Then
                    m_Bgw.ReportProgress(j)
                End If
                Dim Found As Boolean = False
                ' Each record joins the first group, in key order, that holds either of its names.
                ' The missing name is appended, and nothing changes if the group already holds
                ' both. For example, records (A, B) and then (B, C) give one group [A, B, C]. A
                ' record joins at most one group, and groups are never merged.
                For Each List In m_MultiList.Values
                    If List.Contains(Rec.FullName) AndAlso List.Contains(Rec.CredName) Then
                        Found = True
                        Exit For
                    End If
                    If List.Contains(Rec.FullName) Then
                        List.Add(Rec.CredName)
                        Found = True
                        Exit For
                    End If
                    If List.Contains(Rec.CredName) Then
                        List.Add(Rec.FullName)
                        Found = True
                        Exit For
                    End If
                Next List
                If Not Found Then
                    Dim newList As New List(Of String)
                    newList.Add(Rec.FullName)
                    newList.Add(Rec.CredName)
                    ' A group's key is always its first element. A full name that is already a key
                    ' is therefore found in the loop above, so this Add cannot hit a duplicate
                    ' key.
                    m_MultiList.Add(Rec.FullName, newList)
                End If
            Next Rec

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuCopyWindow_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCopyWindow.Click
        Try
            ' Ignores the click when no row is selected.
            If (grdNames.SelectedIndex >= 0) AndAlso grdNames.SelectedItem IsNot Nothing Then
                ' Get the creditname which is selected

                Dim SelectedText As String = CType(CType(grdNames.SelectedItem, DataRowView).Row(0), String)
                ' Column 0 holds the joined names, for example "A / B / C".
                Dim NameCopy As New winNameCopy(SelectedText)
                NameCopy.ShowDialog()

            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try


    End Sub

    Private Sub cmnuCredAs_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCredAs.Click
        Try
            ' Column 1 holds the common name. The menu item is only visible when SelectionChanged
            ' found a value that is not empty and does not start with "(".
            Dim CredAs As String = CType(CType(grdNames.SelectedItem, DataRowView).Row(1), String)
            ' Only the first link from GetLinks is opened, with "LAST#LASTPOST" replaced by "1".
            ' An empty result throws, and ShowError reports it.
            System.Diagnostics.Process.Start(g_CName.GetLinks(CredAs)(0).Replace("LAST#LASTPOST", "1"))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up each name in g_CName and keeps the distinct parts before the first "|".
    ''' </summary>
    Private Function GetCommonName(ComNameList As List(Of String)) As String
        Dim Result As String = String.Empty
        Try
            Dim namelist As New List(Of String)
            For Each item In ComNameList
                Dim entries As List(Of String) = g_CName.GetCommonName(item)
                For Each entry In entries
                    Dim Subentry As String = entry.Split("|"c)(0)
                    If Not namelist.Contains(Subentry) Then
                        namelist.Add(Subentry)
                    End If
                Next
            Next
            ' Exactly one distinct entry is returned as it is. More than one gives a marker that
            ' starts with "(", which SelectionChanged uses to hide cmnuCredAs. No entries give an
            ' empty string.
            If namelist.Count = 1 Then
                Result = namelist(0)
            Else
                If namelist.Count > 1 Then
                    Result = "(More than 1 possible´)"
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Result
    End Function

    Private Sub grdNames_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles grdNames.MouseDoubleClick
        Try
            If grdNames.SelectedIndex < 0 Then
                Exit Sub
            End If
            ' Get the name, convert it to a list
            Dim ComNameList = New List(Of String)
            Dim ComparisonName As String = CType(grdNames.SelectedItem, DataRowView)(0).ToString
            ' Splitting on "/" and trimming reverses the " / " join used when the row was built.
            For Each name As String In ComparisonName.Split("/"c)
                ComNameList.Add(name.Trim)
            Next
            CredWindow = New winCredits(ComparisonName)
            CredWindow.Owner = Me
            ' Get the profiles
            Dim cred As New CredStruct
            Dim credList As New List(Of CredStruct)
            ' Scans every actor and crew credit again, including those with an empty credited-as
            ' name. A credit is kept when its normalized full or credited-as name matches a name
            ' in the row exactly, case included.
            For Each prof In g_Dict.Values
                For Each actor In prof.Actors
                    cred.Id = prof.ID
                    cred.CollectionNumber = prof.CollectionNumber
                    cred.Title = prof.Title
                    cred.FullName = NormalizeName(actor.FullName)

                    cred.BirthYear = actor.BirthYear.ToString
                    cred.CredName = NormalizeName(actor.CreditedAs)
                    ' A birth year of 0 is shown as empty, the same as in AggregateNames.
                    If cred.BirthYear = "0" Then cred.BirthYear = String.Empty
                    If ComNameList.Contains(cred.FullName) Or ComNameList.Contains(cred.CredName) Then
                        credList.Add(cred)
                    End If
                Next actor
                For Each credit In prof.Credits
                    cred.Id = prof.ID
                    cred.CollectionNumber = prof.CollectionNumber
                    cred.Title = prof.Title
                    cred.FullName = NormalizeName(credit.FullName)
                    cred.BirthYear = credit.BirthYear.ToString
                    cred.CredName = NormalizeName(credit.CreditedAs)
                    If cred.BirthYear = "0" Then cred.BirthYear = String.Empty
                    If ComNameList.Contains(cred.FullName) Or ComNameList.Contains(cred.CredName) Then
                        credList.Add(cred)
                    End If
                Next credit
            Next prof
            ' Merges the matches per profile before the modal window opens.
            AggregateCredits(CredWindow, credList)
            CredWindow.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub grdNames_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles grdNames.SelectionChanged
        Try
            If grdNames.SelectedIndex >= 0 Then
                ' The row just added to the selection is read. Its Common column decides whether
                ' the credited-as link menu item is offered.
                Dim CredName As String = CType(CType(e.AddedItems(0), DataRowView).Row(1), String)
                If CredName <> String.Empty AndAlso Not CredName.StartsWith("(") Then
                    cmnuCredAs.Visibility = Visibility.Visible
                Else
                    cmnuCredAs.Visibility = Visibility.Collapsed
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub InitializeTable()
        Try
            ' Columns created by name alone hold strings. This has to run before any file is
            ' opened, because mnuOpen_Click clears the table.
            m_DataTable = New DataTable
            Dim ColName As New DataColumn("Names")
            Dim ColCommon As New DataColumn("Common")
            m_DataTable.Columns.Add(ColName)
            m_DataTable.Columns.Add(ColCommon)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        Try
            ' Also runs when mnuExit_Click closes the window.
            clsSettings.Save()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Try
            ' Shortcuts only work on the first tab. The menu handlers are called directly with
            ' Nothing event arguments, which they do not read.
            If tabMain.SelectedIndex = 0 Then
                If e.Key = Key.F3 Then
                    mnuSearchNext_Click(mnuSearchNext, Nothing)
                Else
                    If My.Computer.Keyboard.CtrlKeyDown AndAlso e.Key = Key.F Then
                        mnuSearch_Click(mnuSearch, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            clsSettings.Load()
            ' When Ping returns version 0.0, UseHttpJolie is switched off after the settings are
            ' loaded.
            If clsJolie.Ping() = New Version(0, 0) Then
                clsSettings.UseHttpJolie = False
            End If
            ' The table must exist before any file is opened or any search is run.
            InitializeTable()
            g_CName.LoadNames()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#Region "Menu functionality for title and name"
    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Try
            Dim aboutwindow As New winAbout()
            aboutwindow.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
        Try
            Dim helpFile As String = Path.Combine(My.Application.Info.DirectoryPath, "NameCheck.chm")
            ' Does nothing when NameCheck.chm is missing next to the executable.
            If File.Exists(helpFile) Then
                System.Diagnostics.Process.Start(helpFile)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuJolie_Click(sender As Object, e As RoutedEventArgs) Handles mnuJolie.Click
        Try
            Dim jolieOptions As New winJolieSettings()
            jolieOptions.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuSearchNext_Click(sender As Object, e As RoutedEventArgs) Handles mnuSearchNext.Click
        ' SearchNext catches its own errors, so this handler has no Try block.
        If Not SearchNext() Then
            SearchFailed()
        End If
    End Sub

    Private Sub mnuSearch_Click(sender As Object, e As RoutedEventArgs) Handles mnuSearch.Click
        Try
            Dim searchWindow As New winSearch()
            searchWindow.Owner = Me
            Dim result = searchWindow.ShowDialog()
            ' OK starts a fresh search from the first row. Cancel clears m_SearchArg, which turns
            ' F3 off.
            If result Then
                m_SearchArg = searchWindow.SearchArg
                If Not Search(m_SearchArg, 0) Then
                    ' Not found, start at the beginning
                    SearchFailed()
                End If
            Else
                m_SearchArg = String.Empty
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "bgw methods"
    ''' <summary>
    ''' Stap 2: Normalize the names
    ''' </summary>
    Private Sub m_Bgw_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_Bgw.DoWork
        Try
            ' Names and credas for actor/credit
            Dim namesList As New SortedList(Of String, String)
            ' Built fresh on each run, while namesList is local. Together they record each alias
            ' pairing in both directions.
            m_FullNames = New SortedList(Of String, String)
            Dim i As Integer = 0
            For Each Profile In g_Dict.Values
                i += 1
                If i Mod 10 = 0 Then
                    m_Bgw.ReportProgress(i)
                End If
                For Each Actor In Profile.Actors
                    ' The normalized full name is written back into the profile objects in g_Dict,
                    ' so AggregateNames and the double-click scan see normalized names. CreditedAs
                    ' is only normalized in a local variable.
                    Actor.FullName = NormalizeName(Actor.FullName)
                    Dim CredAs = NormalizeName(Actor.CreditedAs.Trim)
                    ' Change the string into string-empty...
                    If CredAs.ToLower = Actor.FullName.ToLower Then CredAs = String.Empty
                    If CredAs <> String.Empty Then
                        ' Fill the namelist. Names at the same position in the list/dictionaries match.
                        If Not namesList.ContainsKey(CredAs) Then
                            ' namesList maps a credited-as name to the first full name seen for
                            ' it. Only the first pairing per key is kept in each list.
                            namesList.Add(CredAs, Actor.FullName.Trim)
                        End If
                        If Not m_FullNames.ContainsKey(Actor.FullName.Trim) Then
                            m_FullNames.Add(Actor.FullName.Trim, CredAs)
                        End If
                    End If
                Next
                For Each credit In Profile.Credits
                    Dim CredAs = NormalizeName(credit.CreditedAs.Trim)
                    credit.FullName = NormalizeName(credit.FullName)
                    If CredAs.ToLower = credit.FullName.ToLower Then CredAs = String.Empty
                    If CredAs <> String.Empty Then
                        If Not namesList.ContainsKey(CredAs) Then
                            namesList.Add(CredAs, credit.FullName.Trim)
                        End If
                        If Not m_FullNames.ContainsKey(credit.FullName.Trim) Then
                            m_FullNames.Add(credit.FullName.Trim, CredAs)
                        End If

                    End If
                Next
            Next
            ' -2 tells the progress handler to rescale the bar to m_FullNames.Count for the
            ' selection pass.
            m_Bgw.ReportProgress(-2)
            i = 0
            For Each name As String In m_FullNames.Keys
                i += 1
                If i Mod 10 = 0 Then
                    m_Bgw.ReportProgress(i)
                End If
                Dim credName As String = m_FullNames(name)
                ' AndAlso binds tighter than OrElse. credName comes from m_FullNames, so the first
                ' test reduces to "the alias is itself the full name of someone with an alias".
                ' The second test is "this full name is someone else's alias and also a full name
                ' in namesList". For example, A credited as B and B credited as C select A by the
                ' first test and B by the second.
                If m_FullNames.ContainsValue(credName) AndAlso namesList.ContainsValue(credName) OrElse m_FullNames.ContainsValue(name) AndAlso namesList.ContainsValue(name) Then
                    If Not m_NamesToCheck.ContainsKey(name) Then
                        m_NamesToCheck.Add(name, credName)
                    End If
                End If
            Next
            ' When no pairs qualify, aggregation is skipped, and the completion handler adds rows
            ' only from whatever m_MultiList holds.
            If m_NamesToCheck.Count > 0 Then
                ' Go through all profiles and all actors
                ' Stap 3: Aggregate names
                AggregateNames()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ' Update the progress bar
    ' -1: For the name check
    ' -2: For the name aggregation
    Private Sub m_Bgw_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles m_Bgw.ProgressChanged
        Try
            Dim progress = e.ProgressPercentage
            If progress = -1 Then
                ' Rescales the bar for the grouping loop in AggregateNames.
                pbarLoad.Maximum = m_CredList.Count
                pbarLoad.Value = 0
                Exit Sub
            End If
            If progress = -2 Then
                pbarLoad.Maximum = m_FullNames.Count
                pbarLoad.Value = 0
                Exit Sub
            End If
            ' Counts arrive in steps of 10.
            pbarLoad.Value = progress
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Name check is completed
    ''' </summary>
    Private Sub m_Bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_Bgw.RunWorkerCompleted
        Try
            For Each List In m_MultiList.Values
                ' Only groups matched by at least two collected credit records become rows.
                If NumberOfHits(List, m_CredList) > 1 Then
                    ' For example, the group [A, B, C] is shown as "A / B / C".
                    Dim ResultString = String.Join(" / ", List.ToArray)
                    Dim CommonName As String = GetCommonName(List)
                    Dim NewRow As DataRow
                    NewRow = m_DataTable.NewRow
                    NewRow("Names") = ResultString
                    NewRow("Common") = CommonName
                    m_DataTable.Rows.Add(NewRow)
                    mnuSearch.IsEnabled = True
                    mnuSearchNext.IsEnabled = True
                End If
            Next
            ' The grid is rebound after each run, and the bar is filled to its maximum.
            grdNames.ItemsSource = m_DataTable.DefaultView
            pbarLoad.Value = pbarLoad.Maximum
            mnuMain.IsEnabled = True
            CredAsCheck.Start()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Hide the message that a search term was not found.
    ''' </summary>
    Private Sub m_SearchTimer_Tick(sender As Object, e As EventArgs) Handles m_SearchTimer.Tick
        ' Stopping on the first tick makes the timer fire only once per SearchFailed call.
        m_SearchTimer.Stop()
        txtStatus.Text = String.Empty
        txtStatus.Visibility = Visibility.Collapsed
    End Sub

    Private Function NumberOfHits(nameList As List(Of String), credList As List(Of CredStruct)) As Integer
        NumberOfHits = 0
        Try
            For Each item As CredStruct In credList
                ' A record that matches on both names is still counted once.
                If nameList.Contains(item.FullName) OrElse nameList.Contains(item.CredName) Then
                    NumberOfHits += 1
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

    Private Sub Run()
        Try
            ' Clears the previous results before the worker starts. m_MultiList is not cleared
            ' here.
            m_DataTable.Clear()
            m_NamesToCheck.Clear()
            pbarLoad.Value = 0
            ' Matches the first DoWork pass, which reports the number of profiles processed.
            pbarLoad.Maximum = g_Dict.Count
            m_Bgw.WorkerReportsProgress = True
            ' RunWorkerAsync throws InvalidOperationException if the worker is still busy, and the
            ' Catch reports it.
            m_Bgw.RunWorkerAsync()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Function Search(Name As String, StartIndex As Integer) As Boolean
        Search = False
        Try
            ' Compares column 0 with m_SearchArg as a case-insensitive substring, from StartIndex
            ' downward. There is no wrap-around, so it returns False when no later row matches.
            For i = StartIndex To grdNames.Items.Count - 1
                Dim row = CType(grdNames.Items(i), DataRowView)
                If row(0).ToString.ToLower.Contains(m_SearchArg.ToLower) Then
                    grdNames.SelectedItem = row
                    grdNames.ScrollIntoView(row)
                    Search = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Function

    Private Sub SearchFailed()
        Try
            txtStatus.Text = "Not found"
            txtStatus.Visibility = Visibility.Visible
            ' The "Not found" message disappears after two seconds.
            m_SearchTimer.Interval = New TimeSpan(0, 0, 2)
            m_SearchTimer.Start()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Function SearchNext() As Boolean
        Dim result As Boolean = False
        Try
            ' Needs a selected row and a stored search text. For example, with row 4 selected the
            ' search resumes at row 5, so each F3 press moves further down.
            If grdNames.SelectedIndex > -1 AndAlso m_SearchArg <> String.Empty Then
                result = Search(m_SearchArg, grdNames.SelectedIndex + 1)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return result
    End Function

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        ' Closing raises MainWindow_Closing, which saves the settings.
        Me.Close()
    End Sub

End Class
