Imports CommonNames2
Imports Xunit

Public Class CommonNamesTests

    <Fact>
    Public Sub GetCommonNameGivesEachMatchingLine()
        Dim names As New clsCommonNames
        ' LoadNames reads CommonNames.txt from the test run's base directory and throws when the
        ' file is missing.
        names.LoadNames()
        ' The query is trimmed and compared ignoring case, but the result keeps the name as the
        ' file writes it.
        Assert.Equal({"Anna Lee|1964"}, names.GetCommonName("  anna LEE "))
        ' Two people share the name, each with their own birth year.
        Assert.Equal({"Michael Smith|1950", "Michael Smith|1972"}, names.GetCommonName("Michael Smith"))
        Assert.Empty(names.GetCommonName("Nobody Known"))
    End Sub

    <Fact>
    Public Sub GetLinksGivesTheNonEmptyLinks()
        Dim names As New clsCommonNames
        names.LoadNames()
        Assert.Equal({"https://forum.example/threads/michael-smith.101/page-LAST#LASTPOST",
                      "https://forum.example/threads/michael-smith.102/page-LAST#LASTPOST"}, names.GetLinks("michael smith"))
        ' GetLinks drops empty links, so a name with only linkless lines also gives an empty list.
        Assert.Empty(names.GetLinks("Maria Garcia"))
    End Sub

End Class
