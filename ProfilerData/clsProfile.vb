''' <summary>
''' One DVD element of the collection export.
''' </summary>
Public Class clsProfile
    Public Property ID As String
    ''' <summary>
    ''' As written in the file; empty where the profile has none.
    ''' </summary>
    Public Property CollectionNumber As String
    Public Property Title As String
    Public Property Actors As New List(Of clsPerson)
    Public Property Credits As New List(Of clsPerson)
End Class
