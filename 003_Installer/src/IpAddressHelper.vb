' Finds the local machine's first IPv4 address by resolving its own host name, and yields an empty
' string when none is listed or the lookup throws.
Imports System.Net
Imports System.Net.Sockets


Public Class IpAddressHelper
    Public Shared Function GetIpAddress() As String
        Try
            Dim strAddress As String = String.Empty

            Dim nic As IPAddress() = Dns.GetHostEntry(Dns.GetHostName()).AddressList

            ' IPv6 entries are skipped, and the first IPv4 entry wins.
            For Each ip As IPAddress In nic
                If ip.AddressFamily = AddressFamily.InterNetwork Then
                    strAddress = ip.ToString()
                    Exit For   'ループ終了
                End If
            Next
            Return strAddress
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
End Class
