' Stand-in for the terminal SDK's communication library (Bt.CommLib): WLAN, USB port mode, network
' adapter address and file transfer (KProtocol2). The host PC side of file transfer is a folder on
' this machine named by BT_HOST_DIR (default /tmp/bt_host); the host is reachable while that folder
' exists. BT_WLAN_STATUS sets the WLAN status (default 0, closed; the program reads 2, 4 and 5 as
' out of reach); a new value of the setting is taken at the next call.
' RQMgr is in Bt.CommLib.RQMgr.vb, Bluetooth and BiCom in Bt.CommLib.Bluetooth.vb.
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Namespace Bt.CommLib

    ''' <summary>WLAN: 0 = closed; btWLANOpen makes it 1 (open and connected).</summary>
    Public NotInheritable Class Wlan
        Friend Const STATUS_CLOSED As UInteger = 0UI
        Friend Const STATUS_CONNECTED As UInteger = 1UI
        Private Shared _status As UInteger = STATUS_CLOSED
        Private Shared _setting As String

        ''' <summary>The status, after taking a changed BT_WLAN_STATUS.</summary>
        Private Shared Function Status() As UInteger
            Dim text As String = Environment.GetEnvironmentVariable("BT_WLAN_STATUS")
            If text <> _setting Then
                _setting = text
                If Not UInteger.TryParse(text, _status) Then _status = STATUS_CLOSED
            End If
            Return _status
        End Function

        Friend Shared ReadOnly Property IsConnected As Boolean
            Get
                Return Status() = STATUS_CONNECTED
            End Get
        End Property

        Public Shared Function btWLANGetStatus(ByRef status As UInteger) As Integer
            status = Wlan.Status()
            Return 0
        End Function

        Public Shared Function btWLANOpen() As Integer
            Status()
            _status = STATUS_CONNECTED
            Return 0
        End Function
    End Class

    ''' <summary>USB port: btUSBOpen sets the mode (2 = LAN, 3 = serial) that btUSBGetSetting reads back.</summary>
    Public NotInheritable Class Usb
        Private Shared _type As Integer
        Private Shared _mode As UInteger
        Private Shared _speed As UInteger

        Public Shared Function btUSBGetSetting(ByRef type As Integer, ByRef mode As UInteger, ByRef speed As UInteger) As Integer
            type = _type
            mode = _mode
            speed = _speed
            Return 0
        End Function

        Public Shared Function btUSBOpen(mode As UInteger, speed As UInteger) As Integer
            If mode <> 2UI AndAlso mode <> 3UI Then Return -1
            _type = 1
            _mode = mode
            _speed = speed
            Return 0
        End Function
    End Class

    Public NotInheritable Class Utility
        ''' <summary>Writes this machine's first IPv4 address (else its loopback) into a BT_NETADPT_IPADDR_PARAM.</summary>
        Public Shared Function btGetNetworkAdapter(adapter As Integer, kind As Integer, param As IntPtr) As Integer
            If param = IntPtr.Zero Then Return -1
            Dim found As String = Nothing
            Dim loopback As String = Nothing
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If nic.OperationalStatus <> OperationalStatus.Up AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then Continue For
                For Each info As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                    If info.Address.AddressFamily <> AddressFamily.InterNetwork Then Continue For
                    If Net.IPAddress.IsLoopback(info.Address) Then
                        If loopback Is Nothing Then loopback = info.Address.ToString()
                    ElseIf found Is Nothing Then
                        found = info.Address.ToString()
                    End If
                Next
            Next
            If found Is Nothing Then found = loopback
            If found Is Nothing Then Return -1
            Marshal.StructureToPtr(New LibDef.BT_NETADPT_IPADDR_PARAM With {.ipaddress = found}, param, False)
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' File transfer with the host PC. The host side is the folder BT_HOST_DIR: PutFile copies a local
    ''' file into it under the remote name, GetFile copies a file out of it.
    ''' </summary>
    Public NotInheritable Class KProtocol2
        Private Const ERR_PARAM As Integer = -1
        Private Const ERR_NOT_CONNECTED As Integer = -2
        Private Const ERR_HOST_UNREACHABLE As Integer = -3
        Private Const ERR_FILE_NOT_FOUND As Integer = -4
        Private Const ERR_IO As Integer = -5

        Private Shared _device As UInteger
        Private Shared _connected As Boolean

        Friend Shared Function HostDirectory() As String
            Dim dir As String = Environment.GetEnvironmentVariable("BT_HOST_DIR")
            If String.IsNullOrEmpty(dir) Then dir = "/tmp/bt_host"
            Return dir
        End Function

        Private Shared Function HostPath(remoteName As String) As String
            Return Path.Combine(HostDirectory(), remoteName.Replace("\"c, "/"c).TrimStart("/"c))
        End Function

        Public Shared Function btComm2SetDev(device As UInteger) As Integer
            If device <> 5UI AndAlso device <> 6UI Then Return ERR_PARAM
            _device = device
            Return 0
        End Function

        Public Shared Function btComm2Connect(timeout As UInteger) As Integer
            If _device = 0UI Then Return ERR_PARAM
            If Not Directory.Exists(HostDirectory()) Then Return ERR_HOST_UNREACHABLE
            _connected = True
            Return 0
        End Function

        Public Shared Function btComm2Disconnect(timeout As UInteger) As Integer
            _connected = False
            Return 0
        End Function

        Public Shared Function btComm2Cancel() As Integer
            _connected = False
            Return 0
        End Function

        Public Shared Function btComm2PutFile(localFile As StringBuilder, remoteFile As StringBuilder, timeout As UInteger) As Integer
            Return Copy(FileLib.SQLite.MapPath(localFile.ToString()), HostPath(remoteFile.ToString()))
        End Function

        Public Shared Function btComm2GetFile(remoteFile As StringBuilder, localFile As StringBuilder, timeout As UInteger) As Integer
            Return Copy(HostPath(remoteFile.ToString()), FileLib.SQLite.MapPath(localFile.ToString()))
        End Function

        Private Shared Function Copy(source As String, destination As String) As Integer
            If Not _connected Then Return ERR_NOT_CONNECTED
            If Not Directory.Exists(HostDirectory()) Then
                _connected = False
                Return ERR_HOST_UNREACHABLE
            End If
            If Not File.Exists(source) Then Return ERR_FILE_NOT_FOUND
            Try
                File.Copy(source, destination, True)
                Return 0
            Catch ex As IOException
                Return ERR_IO
            Catch ex As UnauthorizedAccessException
                Return ERR_IO
            End Try
        End Function
    End Class

End Namespace
