Imports System.IO
Imports System.Net

''' <summary>
''' Talks to HTTPJolie, DVD Profiler's HTTP plug-in, at the address and port in clsSettings.
''' </summary>
Public Class clsJolie

    ''' <summary>
    ''' HTTPJolie's version, or 0.0 when it does not answer with one within a few seconds.
    ''' </summary>
    Public Shared Function Ping() As Version
        Try
            Return Version.Parse(GetText("version").Trim)
        Catch ex As Exception
            Return New Version(0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Makes DVD Profiler select the profile. A failure throws to the caller.
    ''' </summary>
    Public Shared Sub SelectProfile(ProfileID As String)
        GetText("select?id=" & Uri.EscapeDataString(ProfileID))
    End Sub

    Private Shared Function GetText(PathAndQuery As String) As String
        Dim request As WebRequest = WebRequest.Create($"http://{clsSettings.IpAddress}:{clsSettings.PortNum}/{PathAndQuery}")
        request.Timeout = 3000
        Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

End Class
