''' <summary>
''' One cast or crew member of a profile.
''' </summary>
Public Class clsPerson
    ''' <summary>
    ''' First, middle and last name joined by single spaces, empty parts left out.
    ''' </summary>
    Public Property FullName As String
    ''' <summary>
    ''' String.Empty when the export gives none.
    ''' </summary>
    Public Property CreditedAs As String
    ''' <summary>
    ''' 0 when the export gives none.
    ''' </summary>
    Public Property BirthYear As Integer
End Class
