Imports System.Windows

''' <summary>
''' Selects profiles in DVD Profiler without HTTPJolie.
''' </summary>
Public Class clsProfiler

    ''' <summary>
    ''' Without the plug-in there is no channel into DVD Profiler, so the profile ID goes on the
    ''' clipboard, ready to paste into DVD Profiler's search.
    ''' </summary>
    Public Shared Sub SelectProfile(ProfileID As String)
        Clipboard.SetText(ProfileID)
    End Sub

End Class
