Imports System.ComponentModel
Imports System.IO
Imports System.Xml

''' <summary>
''' Reads a collection exported to XML on a background thread. ProgressChanged reports percentages
''' and RunWorkerCompleted ends the load, both on the thread that called Load.
''' </summary>
Public Class ProData
    Inherits BackgroundWorker

    Public Structure TitleID
        Public ID As String
        Public Title As String
    End Structure

    Private m_FileName As String
    Private m_CollectionType As String
    Private ReadOnly m_Titles As New List(Of TitleID)

    ''' <summary>
    ''' The loaded profiles by ID. After a failed load it holds those read before the failure.
    ''' </summary>
    Public ReadOnly Property ProfilerDictionary As New SortedList(Of String, clsProfile)

    ''' <summary>
    ''' ID and title of each loaded profile, in file order.
    ''' </summary>
    Public ReadOnly Property TitleList As TitleID()
        Get
            Return m_Titles.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Starts reading FileName. Only profiles whose CollectionType equals CollectionType are
    ''' loaded; String.Empty loads all.
    ''' </summary>
    Public Sub Load(FileName As String, CollectionType As String)
        m_FileName = FileName
        m_CollectionType = CollectionType
        WorkerReportsProgress = True
        RunWorkerAsync()
    End Sub

    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        ReportProgress(0)
        Dim percent As Integer = 0
        Using stream As New FileStream(m_FileName, FileMode.Open, FileAccess.Read), reader As XmlReader = XmlReader.Create(stream)
            reader.MoveToContent()
            reader.Read()
            Do Until reader.EOF
                If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "DVD" Then
                    ' ReadFrom leaves the reader on the node after the DVD element.
                    AddProfile(CType(XNode.ReadFrom(reader), XElement))
                    ' The position runs ahead of the reader by its buffer, so 100 is reported
                    ' once below, at the end.
                    Dim newPercent As Integer = CInt(Math.Min(99, stream.Position * 100 \ stream.Length))
                    If newPercent > percent Then
                        percent = newPercent
                        ReportProgress(percent)
                    End If
                Else
                    reader.Read()
                End If
            Loop
        End Using
        ReportProgress(100)
    End Sub

    Private Sub AddProfile(DVD As XElement)
        If m_CollectionType <> String.Empty AndAlso DVD.<CollectionType>.Value <> m_CollectionType Then Return
        Dim profile As New clsProfile With {
            .ID = DVD.<ID>.Value,
            .Title = DVD.<Title>.Value,
            .CollectionNumber = If(DVD.<CollectionNumber>.Value, String.Empty)
        }
        ' The first profile of an ID stays.
        If ProfilerDictionary.ContainsKey(profile.ID) Then Return
        ' Divider elements beside the people are no people and are not read.
        profile.Actors.AddRange(DVD.<Actors>.<Actor>.Select(AddressOf ReadPerson))
        profile.Credits.AddRange(DVD.<Credits>.<Credit>.Select(AddressOf ReadPerson))
        ProfilerDictionary.Add(profile.ID, profile)
        m_Titles.Add(New TitleID With {.ID = profile.ID, .Title = profile.Title})
    End Sub

    Private Function ReadPerson(Person As XElement) As clsPerson
        Dim parts = {Person.@FirstName, Person.@MiddleName, Person.@LastName}
        Dim birthYear As Integer
        Integer.TryParse(Person.@BirthYear, birthYear)
        Return New clsPerson With {
            .FullName = String.Join(" ", parts.Where(Function(part) Not String.IsNullOrEmpty(part))),
            .CreditedAs = If(Person.@CreditedAs, String.Empty),
            .BirthYear = birthYear
        }
    End Function

End Class
