' Shared helpers that read the address and port from a socket's endpoints and turn them into text
' or 32-bit integers for lookup keys and logging. There are two integer forms. Most methods pass
' the raw address bytes to BitConverter, which reads them in the machine's byte order.
' GetRempoteIPV4Int reverses the bytes first on little-endian machines, so the first octet becomes
' the most significant byte. Failure is reported as -1, 0, empty text or Nothing depending on the
' method. FetchServerIP and the AddressPort endpoint constructor can throw.
Namespace Sock
Public Class IPFunctions
    ''' <summary>
    ''' Filled by GetHostdata with the local host name, its DNS entry and that entry's address list.
    ''' </summary>
    Public Class CurentHostData
        Public strHostName As String = ""
        Public aryLocalAddr() As System.Net.IPAddress
        Public ipEntry As System.Net.IPHostEntry
    End Class

    Public Class AddressPort
        ''' <summary>
        ''' The -1 defaults mark an AddressPort that was made without an endpoint.
        ''' </summary>
        Public Address As Integer = -1
        Public Prt As Integer = -1
        Public Sub New()
        End Sub
        Public Sub New(ipep As System.Net.IPEndPoint)
            Prt = ipep.Port
            Address = BitConverter.ToInt32(ipep.Address.GetAddressBytes(), 0)
        End Sub
    End Class
    ''' <summary>
    ''' Return -1 on error
    ''' </summary>
    Public Shared Function GetIntAddress(ipaddress As String) As Integer
        Dim sipaddress As Net.IPAddress
        If Net.IPAddress.TryParse(ipaddress, sipaddress) Then
            Return BitConverter.ToInt32(sipaddress.GetAddressBytes, 0)
        Else
            Return -1
        End If
    End Function

    Public Shared Function GetIntAddress(ipep As Net.IPEndPoint) As Integer
        Dim addbytes() As Byte = ipep.Address.GetAddressBytes

        ' Only 4-byte (IPv4) addresses are converted; IPv6 addresses return -1.
        If (addbytes.Length = 4) Then
            Return BitConverter.ToInt32(addbytes, 0)
        Else
            Return -1
        End If
    End Function
    Public Property IPVersion As IPVersion = IPVersion.Version4

    ''' <summary>
    ''' A remote endpoint that is Nothing or is not an IPEndPoint gives -1.
    ''' </summary>
    Public Shared Function GetRemoteIntAddress(soc As Net.Sockets.Socket) As Integer
        Dim ipep As Net.IPEndPoint
        ipep = TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint)
        If ipep IsNot Nothing Then
            Return GetIntAddress(ipep)
        Else
            Return -1
        End If
    End Function
    Public Shared Function GetaddressFamily(Optional IPVersion As IPVersion = IPVersion.Version4) As Net.Sockets.AddressFamily
        ' Every value other than Version6 maps to InterNetwork.
        If (IPVersion = IPVersion.Version6) Then
            Return Net.Sockets.AddressFamily.InterNetworkV6
        Else
            Return Net.Sockets.AddressFamily.InterNetwork
        End If
    End Function
    ''' <summary>
    ''' Builds "remote endpoint A port P local endpoint B port Q", leaving out each part whose
    ''' endpoint is missing. Any exception reading the endpoints gives empty text.
    ''' </summary>
    Public Shared Function GetRemoteandLocalEndpointString(soc As Net.Sockets.Socket) As String
        Try
            Dim rv As String = ""
            Dim ipep As Net.IPEndPoint = TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint)
            If ipep IsNot Nothing Then
                rv = "remote endpoint " & ipep.Address.ToString & " port " & ipep.Port
            End If
            ipep = TryCast(soc.LocalEndPoint, System.Net.IPEndPoint)
            If ipep IsNot Nothing Then
                rv = rv & " local endpoint " & ipep.Address.ToString & " port " & ipep.Port
            End If
            Return rv

        Catch ex As Exception
        End Try
        Return ""
    End Function
    Public Shared Function GetRemoteEndpointString(soc As Net.Sockets.Socket) As String
        Try
            Dim ipep As Net.IPEndPoint = TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint)
            If ipep IsNot Nothing Then
                Return ipep.Address.ToString & " port " & ipep.Port
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Public Shared Function GetLocaEndpointString(soc As Net.Sockets.Socket) As String
        Try
            Dim ipep As Net.IPEndPoint = TryCast(soc.LocalEndPoint, System.Net.IPEndPoint)
            If ipep IsNot Nothing Then
                Return ipep.Address.ToString & " port " & ipep.Port
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns only the remote address text, without the port. SockServer's dictionary uses it as
    ''' the key for each client, and it is empty when the endpoint can't be read.
    ''' </summary>
    Public Shared Function GetIPAddress(soc As Net.Sockets.Socket) As String
        Try
            Dim ipep As Net.IPEndPoint = TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint)
            If ipep IsNot Nothing Then
                Return ipep.Address.ToString
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' With no remote IP endpoint, an AddressPort keeping its -1 defaults is returned.
    ''' </summary>
    Public Shared Function GetRemoteAddressPort(soc As Net.Sockets.Socket) As AddressPort
        Dim ipep As Net.IPEndPoint
        ipep = TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint)
        If ipep IsNot Nothing Then
            Return New AddressPort(ipep)
        Else
            Return New AddressPort
        End If
    End Function
    ''' <summary>
    ''' Returns -1 if error
    ''' values can be 0 on normal use
    ''' </summary>
    Public Shared Function GetRemoteIpInteger(soc As Net.Sockets.Socket) As Integer
        Dim ipep As Net.IPEndPoint
        ipep = TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint)
        If ipep IsNot Nothing Then
            ' Unlike GetIntAddress(IPEndPoint), there is no length check here, so an IPv6 address
            ' gives the value of its first four bytes.
            Return BitConverter.ToInt32(ipep.Address.GetAddressBytes, 0)
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Returns 0 if error
    ''' </summary>
    Public Shared Function GetRempoteIPV4Int(soc As Net.Sockets.Socket) As Integer
        Try
            Dim ba() As Byte
            ba = TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint).Address.GetAddressBytes
            If BitConverter.IsLittleEndian Then
                Array.Reverse(ba)
            End If
            Return BitConverter.ToInt32(ba, 0)
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Same ordering as the socket overload. Text that can't be parsed is caught and gives 0.
    ''' </summary>
    Public Shared Function GetRempoteIPV4Int(ip_address As String) As Integer
        Try
            Dim ba() As Byte
            ba = Net.IPAddress.Parse(ip_address).GetAddressBytes
            If BitConverter.IsLittleEndian Then
                Array.Reverse(ba)
            End If
            Return BitConverter.ToInt32(ba, 0)
        Catch ex As Exception
        End Try
        Return 0
    End Function

    Public Shared Function GetIP(soc As Net.Sockets.Socket) As Net.IPAddress
        Try
            ' Returns Nothing if the endpoint is missing or is not an IPEndPoint, because the
            ' member access throws and is caught.
            Return TryCast(soc.RemoteEndPoint, System.Net.IPEndPoint).Address
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function FetchServerIP(ipadd As String) As Net.IPAddress
        ' Unlike GetIntAddress(String), invalid text throws a FormatException to the caller.
        Return Net.IPAddress.Parse(ipadd)
    End Function

    ''' <summary>
    ''' Any DNS failure is caught and gives Nothing, so callers must check for it.
    ''' </summary>
    Public Shared Function GetHostdata() As CurentHostData
        Try
            Dim ch As New CurentHostData
            ch.strHostName = System.Net.Dns.GetHostName()
            ch.ipEntry = System.Net.Dns.GetHostEntry(ch.strHostName)
            ch.aryLocalAddr = ch.ipEntry.AddressList
            Return ch
        Catch ex As Exception

        End Try
        Return Nothing

    End Function

End Class
End Namespace
