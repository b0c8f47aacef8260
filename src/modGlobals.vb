Module modGlobals
    ''' <summary>
    ''' The profiles of the loaded export by ID.
    ''' </summary>
    Public g_Dict As SortedList(Of String, ProfilerData.clsProfile)
    Public g_CName As New CommonNames2.clsCommonNames
End Module
