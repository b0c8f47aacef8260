Imports System.IO
Imports System.Text

''' <summary>
''' The common-names list: CommonNames.txt in the program's folder, UTF-8, one person a line as
''' "Common name|Birth year|Link". The link holds "LAST#LASTPOST" where the page number goes.
''' </summary>
Public Class clsCommonNames

    Private Structure CommonName
        Public Name As String
        Public BirthYear As String
        Public Link As String
    End Structure

    Private m_Names As New List(Of CommonName)

    ''' <summary>
    ''' Reads the list, replacing the one read before. A missing file throws.
    ''' </summary>
    Public Sub LoadNames()
        Dim names As New List(Of CommonName)
        Dim fileName As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CommonNames.txt")
        For Each line In File.ReadAllLines(fileName, Encoding.UTF8)
            If line.Trim = String.Empty Then Continue For
            ' The padding gives a line without birth year or link empty fields.
            Dim parts() As String = (line & "||").Split("|"c)
            names.Add(New CommonName With {.Name = parts(0).Trim, .BirthYear = parts(1).Trim, .Link = parts(2).Trim})
        Next
        m_Names = names
    End Sub

    ''' <summary>
    ''' "Common name|Birth year" for each line whose common name equals Name, ignoring case and
    ''' surrounding spaces, in file order.
    ''' </summary>
    Public Function GetCommonName(Name As String) As List(Of String)
        Return Matches(Name).Select(Function(entry) $"{entry.Name}|{entry.BirthYear}").ToList
    End Function

    ''' <summary>
    ''' The non-empty links of the lines that GetCommonName returns, in file order.
    ''' </summary>
    Public Function GetLinks(Name As String) As List(Of String)
        Return Matches(Name).Select(Function(entry) entry.Link).Where(Function(link) link <> String.Empty).ToList
    End Function

    Private Function Matches(Name As String) As IEnumerable(Of CommonName)
        Return m_Names.Where(Function(entry) String.Equals(entry.Name, Name.Trim, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
