Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The HTTPJolie settings, kept in Settings.xml in a NameCheck folder under the user's
''' application-data folder.
''' </summary>
Public Class clsSettings

    Public Shared UseHttpJolie As Boolean = False
    Public Shared UseLocalIP As Boolean = False
    Public Shared IpAddress As String = "127.0.0.1"
    Public Shared PortNum As Integer = 8080

    Private Shared ReadOnly SettingsFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "NameCheck", "Settings.xml")

    ''' <summary>
    ''' Without a settings file the defaults stay.
    ''' </summary>
    Public Shared Sub Load()
        If Not File.Exists(SettingsFile) Then Return
        Dim settings As XElement = XElement.Load(SettingsFile)
        UseHttpJolie = CBool(settings.<UseHttpJolie>.Value)
        UseLocalIP = CBool(settings.<UseLocalIP>.Value)
        IpAddress = settings.<IpAddress>.Value
        PortNum = CInt(settings.<PortNum>.Value)
    End Sub

    Public Shared Sub Save()
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile))
        Dim settings = <Settings>
                           <UseHttpJolie><%= UseHttpJolie %></UseHttpJolie>
                           <UseLocalIP><%= UseLocalIP %></UseLocalIP>
                           <IpAddress><%= IpAddress %></IpAddress>
                           <PortNum><%= PortNum %></PortNum>
                       </Settings>
        settings.Save(SettingsFile)
    End Sub

    ''' <summary>
    ''' This computer's first IPv4 address as text.
    ''' </summary>
    Public Shared Function GetIpAddress() As String
        Return Dns.GetHostAddresses(Dns.GetHostName()).FirstOrDefault(Function(address) address.AddressFamily = AddressFamily.InterNetwork)?.ToString
    End Function

End Class
