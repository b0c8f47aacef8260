''' <summary>
''' One credit of a profile. A Structure, so adding a variable to a list adds a copy.
''' </summary>
Public Structure CredStruct
    Public Id As String
    Public Title As String
    Public CollectionNumber As String
    Public FullName As String
    Public BirthYear As String
    Public CredName As String
End Structure
