' Stand-in for the terminal SDK's Bluetooth and serial-over-Bluetooth calls (Bt.CommLib.Bluetooth,
' Bt.CommLib.BiCom) talking to the Bluetooth output unit. Inquiry lists the units named by
' BT_LR1_UNITS ("name=addr;name2=addr2", a name may be empty); connect and disconnect keep the link
' state; btBiComSend appends header + data + terminator to <addr>.dat in BT_LR1_OUT_DIR
' (default /tmp/bt_lr1).
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Bt.CommLib

    Public NotInheritable Class Bluetooth
        Private Const ERR_NOT_OPEN As Integer = -1
        Private Const ERR_NO_RESULT As Integer = -2

        Friend Shared IsOpen As Boolean
        Private Shared _found As New List(Of LibDef.BT_BLUETOOTH_TARGET)

        ''' <summary>The units this machine can reach, from BT_LR1_UNITS.</summary>
        Friend Shared Function Units() As List(Of LibDef.BT_BLUETOOTH_TARGET)
            Dim list As New List(Of LibDef.BT_BLUETOOTH_TARGET)
            Dim setting As String = Environment.GetEnvironmentVariable("BT_LR1_UNITS")
            If String.IsNullOrEmpty(setting) Then Return list
            For Each entry As String In setting.Split(";"c)
                Dim pair() As String = entry.Split("="c)
                If pair.Length = 2 AndAlso pair(1).Trim().Length > 0 Then
                    list.Add(New LibDef.BT_BLUETOOTH_TARGET With {.name = pair(0).Trim(), .addr = pair(1).Trim()})
                End If
            Next
            Return list
        End Function

        Public Shared Function btBluetoothOpen() As Integer
            IsOpen = True
            Return 0
        End Function

        ''' <summary>Closing the radio drops any serial link.</summary>
        Public Shared Function btBluetoothClose() As Integer
            IsOpen = False
            BiCom.ConnectedAddress = Nothing
            Return 0
        End Function

        ''' <summary>Lists the reachable units; lastIndex gets the index of the last one.</summary>
        Public Shared Function btBluetoothInquiry(ByRef lastIndex As UInteger) As Integer
            If Not IsOpen Then Return ERR_NOT_OPEN
            _found = Units()
            lastIndex = CUInt(Math.Max(0, _found.Count - 1))
            Return 0
        End Function

        Public Shared Function btBluetoothCancelInquiry() As Integer
            ' The body is empty and always returns 0. Inquiry here finishes at once inside
            ' btBluetoothInquiry, so there is never a search running to cancel, unlike a radio
            ' inquiry on the terminal.
            Return 0
        End Function

        Public Shared Function btBluetoothGetInquiryResult(index As UInteger, ByRef target As LibDef.BT_BLUETOOTH_TARGET) As Integer
            If index >= CUInt(_found.Count) Then Return ERR_NO_RESULT
            target = _found(CInt(index))
            Return 0
        End Function
    End Class

    Public NotInheritable Class BiCom
        Private Const ERR_ALREADY_CONNECTED As Integer = -280
        Private Const ERR_NOT_CONNECTED As Integer = -281
        Private Const ERR_NOT_OPEN As Integer = -1
        Private Const ERR_NO_UNIT As Integer = -2
        Private Const ERR_PARAM As Integer = -3
        Private Const ERR_IO As Integer = -4

        Friend Shared ConnectedAddress As String
        Private Shared _header As String = String.Empty
        Private Shared _terminator As String = String.Empty

        Private Shared Function OutputFile(address As String) As String
            Dim dir As String = Environment.GetEnvironmentVariable("BT_LR1_OUT_DIR")
            If String.IsNullOrEmpty(dir) Then dir = "/tmp/bt_lr1"
            Directory.CreateDirectory(dir)
            Return Path.Combine(dir, address & ".dat")
        End Function

        ''' <summary>Connects to the unit with target.addr if it is reachable (listed in BT_LR1_UNITS).</summary>
        Public Shared Function btBiComConnect(target As LibDef.BT_BLUETOOTH_TARGET, timeout As UInteger) As Integer
            ' The timeout argument is ignored. The unit is found or not at once from BT_LR1_UNITS,
            ' with no wait for a radio link.
            If Not Bluetooth.IsOpen Then Return ERR_NOT_OPEN
            If ConnectedAddress IsNot Nothing Then Return ERR_ALREADY_CONNECTED
            For Each unit As LibDef.BT_BLUETOOTH_TARGET In Bluetooth.Units()
                If String.Equals(unit.addr, target.addr, StringComparison.OrdinalIgnoreCase) Then
                    ConnectedAddress = unit.addr
                    Return 0
                End If
            Next
            Return ERR_NO_UNIT
        End Function

        Public Shared Function btBiComDisconnect() As Integer
            If ConnectedAddress Is Nothing Then Return ERR_NOT_CONNECTED
            ConnectedAddress = Nothing
            Return 0
        End Function

        ''' <summary>Property 1 is the header, 2 the terminator, each a BSTR of byte-valued characters.</summary>
        Public Shared Function btBiComSetProperty(kind As Integer, value As IntPtr) As Integer
            Dim text As String = If(value = IntPtr.Zero, String.Empty, Marshal.PtrToStringBSTR(value))
            Select Case kind
                Case 1
                    _header = text
                Case 2
                    _terminator = text
                Case Else
                    Return ERR_PARAM
            End Select
            Return 0
        End Function

        ''' <summary>Sends length bytes from data to the connected unit, framed by header and terminator.</summary>
        Public Shared Function btBiComSend(data As IntPtr, length As UInteger, status As UInteger) As Integer
            ' The status argument is ignored, and the data goes to a file rather than over a
            ' serial link.
            If ConnectedAddress Is Nothing Then Return ERR_NOT_CONNECTED
            Dim body(CInt(length) - 1) As Byte
            If length > 0UI Then
                If data = IntPtr.Zero Then Return ERR_PARAM
                Marshal.Copy(data, body, 0, body.Length)
            End If
            Try
                Using stream As New FileStream(OutputFile(ConnectedAddress), FileMode.Append, FileAccess.Write)
                    Dim header() As Byte = ToBytes(_header)
                    Dim terminator() As Byte = ToBytes(_terminator)
                    stream.Write(header, 0, header.Length)
                    stream.Write(body, 0, body.Length)
                    stream.Write(terminator, 0, terminator.Length)
                End Using
                Return 0
            Catch ex As IOException
                Return ERR_IO
            Catch ex As UnauthorizedAccessException
                Return ERR_IO
            End Try
        End Function

        Private Shared Function ToBytes(text As String) As Byte()
            Dim bytes(text.Length - 1) As Byte
            For i As Integer = 0 To text.Length - 1
                bytes(i) = CByte(AscW(text(i)) And &HFF)
            Next
            Return bytes
        End Function
    End Class

End Namespace
