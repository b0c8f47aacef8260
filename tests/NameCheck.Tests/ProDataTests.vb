Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports ProfilerData
Imports Xunit

Public Class ProDataTests

    ''' <summary>
    ''' Runs each posted event at once on the worker thread, so the events keep their order and
    ''' need no test thread to run them while it waits.
    ''' </summary>
    Private Class InlineContext
        Inherits SynchronizationContext
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            d(state)
        End Sub
    End Class

    ''' <summary>
    ''' Loads the file as MainWindow does, with handlers attached before Load, and waits for the end.
    ''' </summary>
    Private Shared Function LoadExport(Data As ProData, FileName As String, CollectionType As String, Progress As List(Of Integer)) As RunWorkerCompletedEventArgs
        Dim result As RunWorkerCompletedEventArgs = Nothing
        Dim completed As New ManualResetEventSlim
        AddHandler Data.ProgressChanged, Sub(sender, e) Progress.Add(e.ProgressPercentage)
        AddHandler Data.RunWorkerCompleted, Sub(sender, e)
                                                result = e
                                                completed.Set()
                                            End Sub
        Dim previous As SynchronizationContext = SynchronizationContext.Current
        SynchronizationContext.SetSynchronizationContext(New InlineContext)
        Try
            Data.Load(FileName, CollectionType)
        Finally
            SynchronizationContext.SetSynchronizationContext(previous)
        End Try
        Assert.True(completed.Wait(TimeSpan.FromSeconds(30)))
        Return result
    End Function

    <Fact>
    Public Sub LoadReadsTheProfilesOfTheExport()
        Dim data As New ProData
        Dim progress As New List(Of Integer)
        Assert.Null(LoadExport(data, "collection.xml", String.Empty, progress).Error)

        ' The profile of a repeated ID is dropped; the first stays.
        Assert.Equal({"0012345678901.4", "0712345678901.4"}, data.ProfilerDictionary.Keys)
        Dim first As clsProfile = data.ProfilerDictionary("0712345678901.4")
        Assert.Equal("First Film", first.Title)
        Assert.Equal("12", first.CollectionNumber)
        Assert.Equal({"Michael J. Smith", "Anna Lee"}, first.Actors.Select(Function(p) p.FullName))
        Assert.Equal({"Mike Smith", ""}, first.Actors.Select(Function(p) p.CreditedAs))
        Assert.Equal({1950, 0}, first.Actors.Select(Function(p) p.BirthYear))
        Assert.Equal("Bob Brown", Assert.Single(first.Credits).CreditedAs)

        ' Attributes left out of the export read as empty; dividers are no people.
        Dim second As clsProfile = data.ProfilerDictionary("0012345678901.4")
        Assert.Equal(String.Empty, second.CollectionNumber)
        Dim actor As clsPerson = Assert.Single(second.Actors)
        Assert.Equal(("Madonna", "", 0), (actor.FullName, actor.CreditedAs, actor.BirthYear))
        Assert.Empty(second.Credits)

        ' TitleList keeps the file order, not the order of the IDs.
        Assert.Equal({"First Film", "Second Film"}, data.TitleList.Select(Function(t) t.Title))
        Assert.Equal("0712345678901.4", data.TitleList(0).ID)
        Assert.Equal(100, progress.Last)
    End Sub

    <Fact>
    Public Sub LoadKeepsOnlyTheGivenCollectionType()
        Dim data As New ProData
        LoadExport(data, "collection.xml", "Wish List", New List(Of Integer))
        Assert.Equal("Second Film", Assert.Single(data.ProfilerDictionary.Values).Title)
        Assert.Equal("0012345678901.4", Assert.Single(data.TitleList).ID)
    End Sub

    <Fact>
    Public Sub AFileThatCannotBeReadEndsWithTheError()
        Dim missing As New ProData
        Assert.IsType(Of FileNotFoundException)(LoadExport(missing, "missing.xml", String.Empty, New List(Of Integer)).Error)
        Assert.Empty(missing.ProfilerDictionary)

        ' An export cut off after two profiles keeps those two.
        Dim text As String = File.ReadAllText("collection.xml")
        Dim cut As String = Path.GetTempFileName()
        File.WriteAllText(cut, text.Substring(0, text.LastIndexOf("<DVD>")))
        Dim cutData As New ProData
        Assert.NotNull(LoadExport(cutData, cut, String.Empty, New List(Of Integer)).Error)
        Assert.Equal(2, cutData.ProfilerDictionary.Count)
        File.Delete(cut)
    End Sub

End Class
