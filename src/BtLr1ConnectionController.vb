' Drives the LR1 Bluetooth unit through the Bluetooth and BiCom calls of Bt.CommLib, covering
' device search, connect, send, disconnect and setting the data header and terminator. Connect,
' Send and Search each claim a busy flag shared by all instances, hand their worker to a modal
' TransmittingForm, and release the flag once the dialog closes. Cancel, reached through
' IConnectionCanceller, sets a flag that the retry and result loops check between steps, and it
' also aborts a running inquiry. Failures are written to a Bluetooth error log file and reported
' through ErrorManager instead of being thrown.
Imports Bt.CommLib
Imports Bt.LibDef
Imports System.Globalization

Public Class BtLr1ConnectionController
    Implements IConnectionCanceller

    ''' <summary>
    ''' A device whose reported name is neither this value nor empty is rejected during a search
    ''' before any test connection.
    ''' </summary>
    Private Const BT_LR1_MACHINE_NAME As String = "BT_BLUE_COMM_UNIT"
    Private Const LOG_FILE_NAME As String = "_log_BluetoothError.txt"

    Private ReadOnly _bdAddress As String
    Private ReadOnly _retry As Integer
    Private ReadOnly _timeout As Integer
    Private ReadOnly _tryConnectAndDisconnect As Boolean
    Private ReadOnly _isPrimaryBdAddressInDb As Boolean '設定から接続するかどうか

    ''' <summary>
    ''' Set only while btBluetoothInquiry runs, so Cancel knows whether there is an inquiry to
    ''' abort.
    ''' </summary>
    Private _isSearching As Boolean
    ''' <summary>
    ''' ShowConnectionForm clears this before each operation and Cancel sets it; worker loops read
    ''' it at the top of each iteration, and Connect and Send return it.
    ''' </summary>
    Private _isCanceled As Boolean

#Region "Event Declare"
    Public Delegate Sub Lr1ConnectingChangedEventHandler()

    Public Event Lr1ConnectingChanged As Lr1ConnectingChangedEventHandler
    Private _isConnecting As Boolean = False

#End Region

#Region "Simultaneous Operation Control"

    Private Shared ReadOnly _connectSyncObject As New Object()
    ''' <summary>
    ''' Shared by all instances, so only one search, connect or send runs in the process at a time,
    ''' whichever controller starts it.
    ''' </summary>
    Private Shared _isTransmitting As Boolean
    ''' <summary>
    ''' Marks that this instance owns the shared flag, so FinishTransmitting on an instance whose
    ''' StartTransmitting failed leaves the running operation's flag alone.
    ''' </summary>
    Private _isEnabled As Boolean

#End Region

    Public ReadOnly Property IsCanceled() As Boolean
        Get
            Return _isCanceled
        End Get
    End Property

    Public Property IsConnecting() As Boolean
        Get
            Return _isConnecting
        End Get
        Private Set(value As Boolean)
            _isConnecting = value
            ' The event is raised on every assignment, even when the value does not change.
            RaiseEvent Lr1ConnectingChanged()
        End Set
    End Property

    Public Shared ReadOnly Property IsTransmitting() As Boolean
        Get
            SyncLock _connectSyncObject
                Return _isTransmitting
            End SyncLock
        End Get
    End Property

    Public Sub New(retry As Integer, timeout As Integer, tryConnectAndDisconnect As Boolean, Optional isPrimaryBdAddressInDb As Boolean = True)
        _retry = retry
        _timeout = timeout
        _tryConnectAndDisconnect = tryConnectAndDisconnect

        _isPrimaryBdAddressInDb = isPrimaryBdAddressInDb
    End Sub

#Region "Simultaneous Operation Control"

    Private Function StartTransmitting() As Boolean
        SyncLock _connectSyncObject
            ' The test and the set happen inside one lock, so two callers cannot both claim the
            ' flag.
            If _isTransmitting Then
                Return False
            End If

            _isTransmitting = True
            _isEnabled = True
            Return True
        End SyncLock
    End Function

    Private Sub FinishTransmitting()
        If Not _isEnabled Then Return

        SyncLock _connectSyncObject
            _isTransmitting = False
            _isEnabled = False
        End SyncLock
    End Sub

#End Region
#Region "Public Methods"

    Public Function Connect() As Boolean
        ' When another operation is running, this returns True without connecting, which is the
        ' same value a cancelled connect returns.
        If Not StartTransmitting() Then Return True

        ' This overload reads the stored address on each call and passes True, so an already
        ' connected unit is disconnected and reconnected whatever the constructor was given.
        ShowConnectionForm(Sub() ConnectCore(True, BtLr1BdAddressManager.GetBdAddress()), "LR1接続", "接続中")

        FinishTransmitting()
        ' The result reports cancellation, not success; connection failures surface through
        ' ErrorManager.
        Return _isCanceled
    End Function

    Public Function Connect(connectingTarget As [String]) As Boolean
        If Not StartTransmitting() Then Return True

        ShowConnectionForm(Sub() ConnectCore(True, connectingTarget), "LR1接続", "接続中")

        FinishTransmitting()
        Return _isCanceled
    End Function


    Private Function ConnectCore(tryConnectAndDisconnect As Boolean, bdAddress As [String]) As Boolean
        Try
            ' Any open code other than 0 and -200 is logged and ends the call before any connect
            ' is tried.
            Dim retVal As Integer = Bluetooth.btBluetoothOpen()
            If retVal <> 0 AndAlso retVal <> -200 Then '-200:省略形式でオープン成功(リモートCTSを無視してCOM通信可能に設定)
                WriteErrorLog("Open(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
                ErrorManager.SetCommunicationError()
                Return False
            End If

            Dim target As New BT_BLUETOOTH_TARGET()
            target.name = [String].Empty
            target.addr = bdAddress
            ' The loop makes _retry + 1 attempts, so a retry of 2 tries three times and a negative
            ' retry tries none.
            For i As Integer = 0 To _retry
                If _isCanceled Then Exit For

                retVal = BiCom.btBiComConnect(target, GetTimeoutMillisecond())
                If retVal = 0 Then
                    IsConnecting = True
                    Return True
                End If

                ' With tryConnectAndDisconnect, a -280 result drops the old link and tries one
                ' extra connect within the same attempt; if that connect fails, the loop goes on
                ' to the next attempt.
                If retVal = -280 Then
                    'すでに接続されている
                    If tryConnectAndDisconnect Then
                        BiCom.btBiComDisconnect()

                        retVal = BiCom.btBiComConnect(target, GetTimeoutMillisecond())
                        If retVal = 0 Then
                            IsConnecting = True
                            Return True
                        End If
                    Else
                        '「切断・再接続」を行わないときは、
                        '接続前にLR1が接続されている→接続が失敗になってしまう(このときもエラーを表示しない)
                        '一度サスペンドしてから起動して操作を行ったときを想定。
                        IsConnecting = True
                        Return True
                    End If
                End If
            Next
            ' Reached after all attempts fail or after a cancel; Bluetooth is closed here, and
            ' only when nothing was cancelled is the code of the last attempt logged.
            IsConnecting = False
            Bluetooth.btBluetoothClose()

            If Not _isCanceled Then
                WriteErrorLog("Connect(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
                ErrorManager.SetCommunicationError()
            End If
            Return False
        Catch ex As Exception
            WriteErrorLog("Connect(" & ex.Message & ")")
            ErrorManager.SetCommunicationError()
            Return False
        End Try
    End Function

    Public Sub Disconnect()
        DisconnectCore()
    End Sub

    Private Sub DisconnectCore()
        Try
            ' IsConnecting is cleared whatever the disconnect returns, and the Finally closes
            ' Bluetooth even when the call throws.
            Dim retVal As Integer = BiCom.btBiComDisconnect()
            IsConnecting = False
            If retVal <> 0 AndAlso retVal <> -281 Then '未接続時もエラー出さないようにする。
                WriteErrorLog("Disconnect(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
                ErrorManager.SetCommunicationError()
            End If
        Catch ex As Exception
            WriteErrorLog("Disconnect(" & ex.Message & ")")
            ErrorManager.SetCommunicationError()
        Finally
            Bluetooth.btBluetoothClose()
        End Try


    End Sub

    Public Function Send(data() As Byte, status As Integer) As Boolean
        If Not StartTransmitting() Then Return True

        ShowConnectionForm(Sub() SendCore(data, status), "LR1データ出力", "送信中")

        FinishTransmitting()
        Return _isCanceled
    End Function

    Private Function SendCore(data() As Byte, status As Integer) As Boolean

        Try
            ' The connect uses the constructor's reconnect setting and the stored address; a
            ' failed connect returns False with the error already set by ConnectCore.
            If Not ConnectCore(_tryConnectAndDisconnect, BtLr1BdAddressManager.GetBdAddress()) Then Return False

            Dim sendDataPointer As IntPtr = Nothing
            ' Data that is Nothing or empty leaves the pointer at zero and sends a length of 0;
            ' otherwise the bytes are copied into unmanaged memory that the Finally releases.
            If Not IsNothing(data) AndAlso 0 < data.Length Then
                sendDataPointer = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(data(0)) * data.Length)
                Runtime.InteropServices.Marshal.Copy(data, 0, sendDataPointer, data.Length)
            End If

            Dim retVal As Integer
            Dim result As Boolean
            Try
                ' Sends get _retry + 1 attempts like connects and stop at the first 0 code or at a
                ' cancel.
                For i As Integer = 0 To _retry
                    If _isCanceled Then Exit For

                    retVal = BiCom.btBiComSend(sendDataPointer, CType(If(IsNothing(data), 0, data.Length), UInteger), CType(status, UInteger))
                    If retVal = 0 Then
                        result = True
                        Exit For
                    End If
                Next
            Finally
                If Not IsNothing(sendDataPointer) Then Runtime.InteropServices.Marshal.FreeCoTaskMem(sendDataPointer)

                ' With tryConnectAndDisconnect, each send is a full connect, send and disconnect;
                ' without it, the link stays open for later sends.
                If _tryConnectAndDisconnect Then DisconnectCore()
            End Try
            If Not result AndAlso Not _isCanceled Then
                WriteErrorLog("Send(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
                ErrorManager.SetCommunicationError()
            End If
            Return result
        Catch ex As Exception
            WriteErrorLog("Send(" & ex.Message & ")")
            ErrorManager.SetCommunicationError()
            Return False
        End Try
    End Function

    Public Function Search(searchMax As Integer) As List(Of BluetoothDevice)
        ' Returns an empty list when another transfer is running, as a search with no units found
        ' does.
        If Not StartTransmitting() Then Return New List(Of BluetoothDevice)

        Dim result As New List(Of BluetoothDevice)
        ' SearchCore returns Nothing on every path, so the list it fills in place is the only
        ' output.
        ShowConnectionForm(Sub() SearchCore(searchMax, result), "LR1接続", "検索中")

        FinishTransmitting()
        Return result
    End Function

    Public Sub Cancel() Implements IConnectionCanceller.Cancel
        ' The flag is set without locking, and a connect or send call already in progress is not
        ' interrupted; only an inquiry is aborted directly.
        _isCanceled = True
        If _isSearching Then
            Bluetooth.btBluetoothCancelInquiry()
        End If
    End Sub

#End Region
#Region "Private Methods"

    Private Function SearchCore(searchMax As Integer, result As List(Of BluetoothDevice)) As Object
        Try
            Dim searchTime As UInteger
            Dim target As New BT_BLUETOOTH_TARGET()
            Dim retVal As Integer

            Try
                retVal = Bluetooth.btBluetoothOpen()
                ' This is the same open check as in ConnectCore, but a failure here also sets a
                ' message meaning that connecting to the LR1 failed.
                If retVal <> 0 And retVal <> -200 Then '-200:省略形式でオープン成功(リモートCTSを無視してCOM通信可能に設定)
                    WriteErrorLog("Open(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
                    ErrorManager.SetCommunicationError()
                    ErrorManager.SetError("LR1との接続に失敗しました。")
                    Return Nothing
                End If

                ' searchTime starts at 0 and is passed to the inquiry; the result loop below then
                ' reads indices 0 through whatever value it holds after the call.
                searchTime = 0
                _isSearching = True
                retVal = Bluetooth.btBluetoothInquiry(searchTime)
                _isSearching = False

                If retVal <> 0 AndAlso retVal <> -203 Then
                    WriteErrorLog("Inquiry(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
                    ErrorManager.SetCommunicationError()
                    ErrorManager.SetError("LR1との接続に失敗しました。")
                    Return Nothing
                End If

                ' Any BiCom link is dropped here, before IsBtLr1 opens and closes its own test
                ' connection to each candidate.
                BiCom.btBiComDisconnect()

                For j As UInteger = 0 To searchTime
                    If _isCanceled Then Exit For

                    target = New BT_BLUETOOTH_TARGET()
                    retVal = Bluetooth.btBluetoothGetInquiryResult(j, target)
                    If retVal = 0 Then

                        If IsBtLr1(target) Then
                            result.Add(New BluetoothDevice(target.addr))
                            ' Stops once searchMax units are found; a searchMax of 1 or less stops
                            ' after the first unit.
                            If searchMax <= result.Count Then Exit For
                        End If
                    End If
                Next
                ' An empty list without a cancel sets a message meaning nothing was found; a
                ' cancelled search leaves no error.
                If result.Count = 0 AndAlso Not _isCanceled Then
                    ErrorManager.SetError("見つかりませんでした。")
                End If
            Catch ex As Exception
                If Not _isCanceled Then
                    ErrorManager.SetCommunicationError()
                    ErrorManager.SetError("LR1との接続に失敗しました。")
                End If
                Return Nothing
            End Try
        Finally
            ' The Finally closes Bluetooth and clears IsConnecting on every path, including the
            ' early returns above.
            Bluetooth.btBluetoothClose()
            IsConnecting = False
        End Try

        Return Nothing
    End Function

    Private Function IsBtLr1(target As BT_BLUETOOTH_TARGET) As Boolean
        If IsNothing(target) Then Return False
        ' An empty name passes this check, so unnamed devices are still probed; a unit counts as
        ' an LR1 only if a test connection within the timeout succeeds, and that connection is
        ' closed at once.
        If target.name <> BT_LR1_MACHINE_NAME AndAlso Not [String].IsNullOrEmpty(target.name) Then Return False

        Dim result As Integer = BiCom.btBiComConnect(target, GetTimeoutMillisecond())
        If result = 0 Then
            BiCom.btBiComDisconnect()
        End If
        Return (result = 0)
    End Function

    Private Sub ShowConnectionForm(action As Action, title As String, infomation As String)
        ' The cancel flag is cleared before the dialog opens, so a cancel from the previous
        ' operation does not carry into this one.
        ResetCancel()

        ' The worker action is handed to TransmittingForm with this controller as the canceller,
        ' and ShowDialog blocks until the form closes; the form's error message and
        ' communication-error flag are then copied into ErrorManager.
        Using form As New TransmittingForm(action, Me)
            form.Location = LayoutUtility.CalculateDisplayLocation(form.Size)
            form.Text = title
            form.InfomationLabelText = infomation
            form.ShowDialog()
            If Not IsNothing(form.ErrorMessage) Then
                ErrorManager.SetError(form.ErrorMessage)
            End If

            If form.CommunicationError Then
                ErrorManager.SetCommunicationError()
            End If
        End Using
    End Sub

#End Region
#Region "Utilities"

    Private Sub ResetCancel()
        _isCanceled = False
    End Sub

    Private Function GetTimeoutMillisecond() As UInteger
        ' Converts seconds to milliseconds: a timeout of 5 gives 5000.
        Return CType(_timeout * 1000, UInteger)
    End Function

    Private Shared Sub WriteErrorLog(log As String)
        TransmissionLogUtility.WriteLog(LOG_FILE_NAME, log)
    End Sub

#End Region
#Region "LR1 Setting"

    ''' <summary>
    ''' Header and terminator arrive as hex text, for example "0D0A" for carriage return and line
    ''' feed, and are written to BiCom properties 1 and 2; a nonzero result is only logged, not
    ''' reported through ErrorManager.
    ''' </summary>
    Public Shared Sub SetLr1HeaderTerminator(header As String, terminator As String)
        SetDataHeader(header)
        SetDataTerminator(terminator)
    End Sub

    Private Shared Sub SetDataHeader(header As String)
        Dim headerPointer As IntPtr
        Try
            Dim headerAsHex As String = DecodeHexString(header)
            headerPointer = Runtime.InteropServices.Marshal.StringToBSTR(headerAsHex)

            Dim retVal As Integer = BiCom.btBiComSetProperty(1, headerPointer)
            If retVal <> 0 Then
                WriteErrorLog("SetPropertyHeader(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
            End If
        Finally
            ' The BSTR is freed in the Finally on both paths; invalid hex text throws from
            ' DecodeHexString and the exception reaches the caller.
            Runtime.InteropServices.Marshal.FreeBSTR(headerPointer)
        End Try
    End Sub

    Private Shared Sub SetDataTerminator(terminator As String)
        Dim terminatorPointer As IntPtr
        Try
            Dim terminatorAsHex As String = DecodeHexString(terminator)
            terminatorPointer = Runtime.InteropServices.Marshal.StringToBSTR(terminatorAsHex)

            Dim retVal As Integer = BiCom.btBiComSetProperty(2, terminatorPointer)
            If retVal <> 0 Then
                WriteErrorLog("SetPropertyTerminator(" & retVal.ToString(CultureInfo.InvariantCulture) & ")")
            End If
        Finally
            Runtime.InteropServices.Marshal.FreeBSTR(terminatorPointer)
        End Try
    End Sub

    Private Shared Function DecodeHexString(hexString As String) As String
        If [String].IsNullOrEmpty(hexString) Then Return [String].Empty

        ' Pairs are taken from the start and an odd trailing character is dropped, so "0D0" yields
        ' one byte and a one-character input yields an empty string.
        Dim hexPairs() As String = New [String](hexString.Length \ 2 - 1) {}

        For i As Integer = 0 To hexPairs.Length - 1
            hexPairs(i) = CStr(hexString.Chars(i * 2)) & hexString.Chars(i * 2 + 1)
        Next

        Dim valueArray(hexPairs.Length - 1) As Byte

        For index As Integer = 0 To hexPairs.Length - 1
            valueArray(index) = Convert.ToByte(hexPairs(index), 16)
        Next

        Return System.Text.Encoding.ASCII.GetString(valueArray, 0, valueArray.Length)
    End Function

#End Region
End Class
