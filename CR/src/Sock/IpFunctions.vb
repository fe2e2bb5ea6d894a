Imports System.Net.Sockets
Imports System.Net
Namespace Sock

''' <summary>
''' Shared helpers that turn a socket's IP endpoint into an integer, a string or an AddressPort.
''' Failure is reported as -1, 0, "" or Nothing, depending on the method.
''' </summary>
Public Class IpFunctions

    Public Shared Function GetIntAddress(ByVal ipaddress As String) As Integer
        Dim ipa As IPAddress = Nothing
        If System.Net.IPAddress.TryParse(ipaddress, ipa) Then
            Return BitConverter.ToInt32(ipa.GetAddressBytes, 0)
        End If
        Return -1
    End Function
    Public Shared Function GetIntAddress(ipep As IPEndPoint) As Integer
        Dim Addressbuff() As Byte = ipep.Address.GetAddressBytes
        ' Only 4-byte IPv4 addresses are converted; anything else gives -1.
        If Addressbuff.Length = 4 Then
            Return BitConverter.ToInt32(Addressbuff, 0)
        End If
        Return -1
    End Function
    ''' <summary>
    ''' An instance property on a class whose methods are all shared. It defaults to Version4 and
    ''' none of the methods here read it.
    ''' </summary>
    Public Property IPVersion As IPVersion = Sock.IPVersion.Version4
    ''' <summary>
    ''' Because GetIntAddress(IPEndPoint) is used, only IPv4 remotes convert; IPv6 and non-IP
    ''' endpoints both give -1.
    ''' </summary>
    Public Shared Function GetRemoteIntAddress(soc As Socket) As Integer
        Dim ipep As IPEndPoint = TryCast(soc.RemoteEndPoint, IPEndPoint)
        If Not ipep Is Nothing Then
            Return GetIntAddress(ipep)
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Only Version6 maps to InterNetworkV6. Every other value, including the default, maps to
    ''' InterNetwork.
    ''' </summary>
    Public Shared Function GetaddressFamily(Optional IPVersion As sock.IPVersion = Sock.IPVersion.Version4) As Sockets.AddressFamily
        If IPVersion = Sock.IPVersion.Version6 Then
            Return Sockets.AddressFamily.InterNetworkV6
        End If
        Return Sockets.AddressFamily.InterNetwork
    End Function
    ''' <summary>
    ''' Plain holder that GetHostdata fills with the host name, its DNS entry and that entry's
    ''' address list.
    ''' </summary>
    Public Class CurentHostData

        Public strHostName As String = ""
        Public aryLocalAddr() As System.Net.IPAddress
        Public ipEntry As IPHostEntry

    End Class
    Public Class AddressPort
        Public Sub New()
        End Sub
        Public Sub New(ipep As IPEndPoint)
            Prt = ipep.Port
            ' Reads the first four address bytes. The -1 defaults mean no endpoint was found.
            Address = BitConverter.ToInt32(ipep.Address.GetAddressBytes(), 0)
        End Sub
        Public Address As Integer = -1
        Public Prt As Integer = -1
    End Class
    ''' <summary>
    ''' Format is "address port N"; "" when there is no IP endpoint or an exception occurs.
    ''' </summary>
    Public Shared Function GetRemoteEndpointString(soc As Socket) As String
        Try
            Dim ipep As IPEndPoint = TryCast(soc.RemoteEndPoint, IPEndPoint)
            If ipep IsNot Nothing Then
                Return ipep.Address.ToString & " port " & ipep.Port
            End If
            Return ""
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Same format and failure rules as GetRemoteEndpointString, but for the socket's local side.
    ''' </summary>
    Public Shared Function GetLocaEndpointString(soc As Socket) As String
        Try
            Dim ipep As IPEndPoint = TryCast(soc.LocalEndPoint, IPEndPoint)
            If ipep IsNot Nothing Then
                Return ipep.Address.ToString & " port " & ipep.Port
            End If
            Return ""
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Address text only, with no port; "" when there is no IP endpoint or an exception occurs.
    ''' </summary>
    Public Shared Function GetIPAddress(soc As Socket) As String
        Try
            Dim ipep As IPEndPoint = TryCast(soc.RemoteEndPoint, IPEndPoint)
            If ipep IsNot Nothing Then
                Return ipep.Address.ToString
            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Always returns an object. When the remote is not an IPEndPoint, both fields stay -1. Unlike
    ''' the string methods, exceptions are not caught here.
    ''' </summary>
    Public Shared Function GetRemoteAddressPort(soc As Socket) As AddressPort
        Dim ipep As IPEndPoint = TryCast(soc.RemoteEndPoint, IPEndPoint)
        If ipep IsNot Nothing Then
            Return New AddressPort(ipep)
        End If
        Return New AddressPort

    End Function

    ''' <summary>
    '''  If the socket returns a Ipendpoint then remote ipaddress will be converted to integer.
    ''' </summary>
    ''' <param name="soc"></param>
    ''' <returns></returns>
    Public Shared Function GetRemoteIpInteger(soc As Socket) As Integer
        Dim ipep As IPEndPoint = TryCast(soc.RemoteEndPoint, IPEndPoint)
        If ipep IsNot Nothing Then
            ' No length check here, so an IPv6 address yields its first four bytes.
            Return BitConverter.ToInt32(ipep.Address.GetAddressBytes(), 0)
        End If
        Return -1
    End Function
    Public Shared Function GetRempoteIPV4IntWithReverse(soc As Socket) As Integer


        Try
            ' If the remote endpoint is not an IPEndPoint, TryCast yields Nothing and the .Address
            ' access throws. The catch below turns that into 0.
            Dim arybuff() As Byte = (TryCast(soc.RemoteEndPoint, IPEndPoint)).Address.GetAddressBytes
            If BitConverter.IsLittleEndian Then
                Array.Reverse(arybuff)
            End If
            Return BitConverter.ToInt32(arybuff, 0)
        Catch ex As Exception
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' String form of the reversing conversion. Text that Parse rejects returns 0, and so does the
    ''' address 0.0.0.0.
    ''' </summary>
    Public Shared Function GetRempoteIPV4IntWithReverse(ip_address As String) As Integer


        Try
            ' For an IPv6 address all 16 bytes are reversed, so the result comes from its last
            ' four bytes.
            Dim arybuff() As Byte = System.Net.IPAddress.Parse(ip_address).GetAddressBytes
            If BitConverter.IsLittleEndian Then
                Array.Reverse(arybuff)
            End If
            Return BitConverter.ToInt32(arybuff, 0)
        Catch ex As Exception
            Return 0
        End Try


    End Function

    Public Shared Function GetIP(soc As Socket) As IPAddress
        Try
            ' A non-IP or missing endpoint makes TryCast return Nothing, and the resulting
            ' exception is swallowed so that Nothing comes back.
            Return (TryCast(soc.RemoteEndPoint, IPEndPoint)).Address
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parse throws on invalid text, unlike GetIntAddress, which returns -1.
    ''' </summary>
    Public Shared Function FetchServerIP(ipadd As String) As System.Net.IPAddress
        Return System.Net.IPAddress.Parse(ipadd)

    End Function
    ''' <summary>
    ''' Returns Nothing if the host name or DNS lookup fails.
    ''' </summary>
    Public Shared Function GetHostdata() As CurentHostData
        Try
            ' The function name serves as the local variable being filled.
            GetHostdata = New CurentHostData
            GetHostdata.strHostName = System.Net.Dns.GetHostName()

            ' Resolves the machine's own name through DNS. AddressList may hold both IPv4 and IPv6
            ' entries.
            GetHostdata.ipEntry = System.Net.Dns.GetHostEntry(GetHostdata.strHostName)
            GetHostdata.aryLocalAddr = GetHostdata.ipEntry.AddressList
            Return GetHostdata
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
End Namespace
