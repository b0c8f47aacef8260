' Checks whether a newer release of a program is listed in a remote version file. Each CheckUpdate
' overload reduces its input to a program name and a three-part version, then calls the string
' overload. That overload downloads the list into the shared dictionary, looks up the name and
' compares the versions numerically. An empty result means no update or a failure.
Imports System.Net
Imports System.IO

Public Class clsUpdate

    ''' <summary>
    ''' Maps program name to version. It is rebuilt on every check, and NewExists reads it
    ''' afterwards.
    ''' </summary>
    Private Shared dict As Dictionary(Of String, String)
    Private Const VersionFile As String = "http://updates.example/Versions.txt"

    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String
        ' Returns the version number if a newer version exists.
        Try
            If Not NetworkInformation.NetworkInterface.GetIsNetworkAvailable Then Return String.Empty
            If Not BuildDictionary() Then Return String.Empty
            If Not dict.ContainsKey(ProgName) Then Return String.Empty
            ' Strings that differ but are numerically equal, like 1.4.1 and 1.4.01, go on to
            ' NewExists, which returns False.
            If dict(ProgName) = CurrentVersion Then Return String.Empty
            Dim newVersion As String = dict(ProgName)
            ' A listed version older than the current one also gives an empty result, so no
            ' downgrade is offered.
            If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty
            Return newVersion
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    Public Shared Function CheckUpdate(assembly As Reflection.Assembly) As String
        ' assembly.FullName
        ' --> NameCheck, Version=1.4.1.0, Culture=neutral, PublicKeyToken=null
        Dim parts1() As String = assembly.FullName.Split(CChar(","))
        Dim programName As String = parts1(0)
        ' --> Version=1.4.1.0
        Dim parts2() As String = parts1(1).Split(CChar("="))
        ' --> 1.4.1.0
        Dim parts3() As String = parts2(1).Split(CChar("."))
        ' --> { "1", "4", "1", "0" }
        Dim progVersion As String = String.Join(".", {parts3(0), parts3(1), parts3(2)})
        Return CheckUpdate(programName, progVersion)
    End Function

    Public Shared Function CheckUpdate() As String
        Dim progVersion As String
        With My.Application.Info.Version
            progVersion = $"{.Major}.{.Minor}.{.Build}"
        End With
        Return CheckUpdate(My.Application.Info.ProductName, progVersion)
    End Function

    Private Shared Function BuildDictionary() As Boolean
        Dim ret As Boolean = False
        Try
            dict = New Dictionary(Of String, String)
            Dim client As New WebClient
            Dim vstream As Stream
            Try
                client.Headers.Add("User-Agent: Other")
                vstream = client.OpenRead(VersionFile)
            Catch ex As Exception
                ' A failed download returns False without showing the error dialog.
                Return False
            End Try
            Using VReader As New StreamReader(vstream)
                Do While VReader.Peek >= 0
                    ' Splits on whitespace. Only lines with exactly two fields are kept, and a
                    ' repeated name makes Add throw, which ends the read.
                    Dim parts() As String = VReader.ReadLine().Split
                    If parts.Count = 2 Then
                        dict.Add(parts(0), parts(1))
                        ret = True
                    End If
                Loop
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    Private Shared Function NewExists(ProgName As String, currentVersion As String) As Boolean
        Try
            Dim CurParts() As String = currentVersion.Split(".")
            Dim newParts() As String = dict(ProgName).Split(".")
            ' Compares major, minor, then build as integers. For example, current 1.4.1 against
            ' listed 1.10.0 gives 4 < 10, so the result is True. A non-numeric or missing part
            ' throws and ends in False.
            If CInt(CurParts(0)) > CInt(newParts(0)) Then Return False
            If CInt(CurParts(0)) < CInt(newParts(0)) Then Return True
            If CInt(CurParts(1)) > CInt(newParts(1)) Then Return False
            If CInt(CurParts(1)) < CInt(newParts(1)) Then Return True
            If CInt(CurParts(2)) > CInt(newParts(2)) Then Return False
            If CInt(CurParts(2)) < CInt(newParts(2)) Then Return True
            ' Version are equal.
            Return False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return False
    End Function

End Class
