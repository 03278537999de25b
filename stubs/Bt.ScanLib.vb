' Stands in for the terminal SDK's scanner (Bt.ScanLib). The scanner's settings are kept in memory
' for the run (each property as the bytes of its value). Codes are fed by hand: every line appended
' to the feed file (environment variable BT_SCAN_FEED, default /tmp/bt_scan_feed.txt, UTF-8) is one
' read while scanning is enabled; the code is handed over as Shift_JIS bytes, as the device does,
' and message 848 (WParam 0 = read OK) goes to every MessageWindow.
'   4901234567894           one code, type CODE128
'   QRCODE:abc              the prefix names the type (a BT_SCAN_REPORT.BT_SCAN_TYPE_ suffix)
'   EAN13:4901234567894<TAB>CODE128:ABC     several codes in one read
'   #854   #835 5   #833 1  post that message (with that WParam) instead
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.WindowsCE.Forms

Namespace Bt.ScanLib

    ''' <summary>Scanning on/off and the codes of the last read.</summary>
    Public NotInheritable Class Control

        Private Sub New()
        End Sub

        Public Shared Function btScanEnable() As Integer
            ' Only a flag is set here and no scan engine is armed, unlike the device's call, which
            ' enables reading by the scanner.
            ScanFeed.Enabled = True
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btScanDisable() As Integer
            ScanFeed.Enabled = False
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>Number of codes in the last read.</summary>
        Public Shared Function btScanGetResultCount() As Integer
            If Not ScanFeed.Enabled Then Return LibDef.BT_SCANERR_NOTENABLE
            Return ScanFeed.Codes.Length
        End Function

        ''' <summary>Byte count of code index (0-based) of the last read; 0 when there is none.</summary>
        Public Shared Function btScanGetDataSize(ByVal index As UInteger) As Integer
            If Not ScanFeed.Enabled Then Return LibDef.BT_SCANERR_NOTENABLE
            Dim codes = ScanFeed.Codes
            If index >= codes.Length Then Return 0
            Return codes(CInt(index)).Data.Length
        End Function

        Public Shared Function btScanGetData(ByVal index As UInteger, ByVal data As Byte(),
                                             ByRef report As LibDef.BT_SCAN_REPORT,
                                             ByRef qrReport As LibDef.BT_SCAN_QR_REPORT) As Integer
            If Not ScanFeed.Enabled Then Return LibDef.BT_SCANERR_NOTENABLE
            Dim codes = ScanFeed.Codes
            If index >= codes.Length OrElse data Is Nothing Then Return ScanFeed.ERROR_PARAMETER
            Dim code = codes(CInt(index))
            Array.Copy(code.Data, data, Math.Min(code.Data.Length, data.Length))
            report.codetype = code.CodeType
            ' Every code is reported with composite 0 and a zeroed QR report, so this stub never
            ' reports a composite part or linked QR details, while the device fills these in for
            ' codes read that way.
            report.composite = 0
            qrReport = New LibDef.BT_SCAN_QR_REPORT()
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>Byte count of all codes of the last read together.</summary>
        Public Shared Function btScanGetStringSize() As Integer
            If Not ScanFeed.Enabled Then Return LibDef.BT_SCANERR_NOTENABLE
            Return ScanFeed.AllData().Length
        End Function

        ''' <summary>All codes of the last read together; codeType is the type of the last one.</summary>
        Public Shared Function btScanGetString(ByVal data As Byte(), ByRef codeType As UShort) As Integer
            If Not ScanFeed.Enabled Then Return LibDef.BT_SCANERR_NOTENABLE
            Dim codes = ScanFeed.Codes
            If codes.Length = 0 OrElse data Is Nothing Then Return ScanFeed.ERROR_PARAMETER
            Dim all As Byte() = ScanFeed.AllData()
            Array.Copy(all, data, Math.Min(all.Length, data.Length))
            codeType = CUShort(codes(codes.Length - 1).CodeType)
            Return LibDef.BT_ERROR_NONE
        End Function

    End Class

    ''' <summary>Scanner properties, kept per id as the bytes of their value.</summary>
    Public NotInheritable Class Setting

        Friend Const PROPERTY_READABLE_CODES As Integer = 3072
        Friend Const PROPERTY_TRIGGER_MODE As Integer = 4098
        Friend Const PROPERTY_BUZZER_SUCCESS As Integer = 4103
        Friend Const PROPERTY_BUZZER_SCAN_TIMEOUT As Integer = 4116
        Friend Const PROPERTY_BUZZER_DECODE_TIMEOUT As Integer = 4117
        Friend Const PROPERTY_BUZZER_DECODE_CANCEL As Integer = 4118

        Private Shared ReadOnly _sync As New Object()
        Private Shared ReadOnly _properties As New Dictionary(Of Integer, Byte())

        Private Sub New()
        End Sub

        Shared Sub New()
            ' The device's settings at power-on.
            PutInt(PROPERTY_READABLE_CODES, 49151)          ' every code type
            PutInt(PROPERTY_TRIGGER_MODE, 0)                ' auto off
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_INVERSE, 1 Or 4)    ' positive, not mirrored
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_READMODE, 1)        ' first code
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_SCAN_LIGHT_ILL_CONTRAL, 1)
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_EXT_LIGHT_CONTRAL, 7)
            PutStruct(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_EXT_LIGHT_SETVALUE,
                      New LibDef.BT_SCAN_EXT_LIGHT_BRIGHTNESS With {.BrightnessNormal = 128, .BrightnessMulti = 128,
                                                                   .BrightnessLow = 180, .Brightness3D = 80, .Area = 1})
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_SETTING_3D, 3)
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_LIVEVIEW, 1)
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_CONTRALDISTANCELED, 1)
            PutStruct(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_FULL_DECODE,
                      New LibDef.BT_SCAN_FD_SET_PARAM With {.codeset = New LibDef.BT_SCAN_FD_CODESET_PARAM(3) {}})
            PutInt(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_TYPESEPARATOR, 32)
            PutStruct(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_GS128_CODE_PARAM,
                      New LibDef.BT_CODESET_GS128 With {.min = 1, .max = 100, .separator = 32})
            PutStruct(LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_COMPOSITE, New LibDef.BT_CODESET_COMPOSITE With {.separator = 32})
            For Each id As Integer In BuzzerIds()
                PutStruct(id, New LibDef.BT_BUZZER_PARAM With {.dwOn = 100, .dwOff = 0, .dwCount = 1, .bTone = 1, .bVolume = 2})
            Next
            ' OCR (ids as OcrSettings passes them): enable, pattern, year digits, day, one-digit
            ' month/day, output pattern, output separator, format bits low and high.
            Dim ocrDefaults As Integer() = {1, 1, 3, 3, 1, 1, 0, -1, -1}
            For i As Integer = 0 To ocrDefaults.Length - 1
                PutInt(&H3100 + i, ocrDefaults(i))
            Next
        End Sub

        Public Shared Function btScanSetProperty(ByVal id As Integer, ByVal value As IntPtr) As Integer
            SyncLock _sync
                If value = IntPtr.Zero OrElse Not _properties.ContainsKey(id) Then Return ScanFeed.ERROR_PARAMETER
                Dim bytes(_properties(id).Length - 1) As Byte
                Marshal.Copy(value, bytes, 0, bytes.Length)
                _properties(id) = bytes
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btScanSetProperty(ByVal id As UInteger, ByVal value As IntPtr) As Integer
            Return btScanSetProperty(CInt(id), value)
        End Function

        Public Shared Function btScanGetProperty(ByVal id As Integer, ByVal value As IntPtr) As Integer
            SyncLock _sync
                If value = IntPtr.Zero OrElse Not _properties.ContainsKey(id) Then Return ScanFeed.ERROR_PARAMETER
                Dim bytes As Byte() = _properties(id)
                Marshal.Copy(bytes, 0, value, bytes.Length)
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btScanGetProperty(ByVal id As UInteger, ByVal value As IntPtr) As Integer
            Return btScanGetProperty(CInt(id), value)
        End Function

        ''' <summary>
        ''' Applies a scanner settings INI file: sections buzzer_success, buzzer_scan_timeout,
        ''' buzzer_decode_timeout and buzzer_decode_cancel, keys ontime, offtime, count, tone, volume.
        ''' </summary>
        Public Shared Function btScanLoadConfig(ByVal file As StringBuilder) As Integer
            Dim sections As Dictionary(Of String, Dictionary(Of String, String))
            Try
                sections = Bt.FileLib.Ini.ReadFile(file.ToString())
            Catch ex As Exception
                Return ScanFeed.ERROR_PARAMETER
            End Try
            If sections Is Nothing Then Return ScanFeed.ERROR_PARAMETER

            Dim names As String() = {"buzzer_success", "buzzer_scan_timeout", "buzzer_decode_timeout", "buzzer_decode_cancel"}
            Dim ids As Integer() = BuzzerIds()
            SyncLock _sync
                For i As Integer = 0 To names.Length - 1
                    Dim keys As Dictionary(Of String, String) = Nothing
                    If Not sections.TryGetValue(names(i), keys) Then Continue For
                    Dim buzzer As LibDef.BT_BUZZER_PARAM = GetStruct(Of LibDef.BT_BUZZER_PARAM)(ids(i))
                    Dim text As String = Nothing
                    If keys.TryGetValue("ontime", text) Then buzzer.dwOn = UInteger.Parse(text)
                    If keys.TryGetValue("offtime", text) Then buzzer.dwOff = UInteger.Parse(text)
                    If keys.TryGetValue("count", text) Then buzzer.dwCount = UInteger.Parse(text)
                    If keys.TryGetValue("tone", text) Then buzzer.bTone = Byte.Parse(text)
                    If keys.TryGetValue("volume", text) Then buzzer.bVolume = Byte.Parse(text)
                    PutStruct(ids(i), buzzer)
                Next
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Private Shared Function BuzzerIds() As Integer()
            Return {PROPERTY_BUZZER_SUCCESS, PROPERTY_BUZZER_SCAN_TIMEOUT, PROPERTY_BUZZER_DECODE_TIMEOUT, PROPERTY_BUZZER_DECODE_CANCEL}
        End Function

        Private Shared Sub PutInt(ByVal id As Integer, ByVal value As Integer)
            _properties(id) = BitConverter.GetBytes(value)
        End Sub

        Private Shared Sub PutStruct(Of T)(ByVal id As Integer, ByVal value As T)
            Dim size As Integer = Marshal.SizeOf(GetType(T))
            Dim ptr As IntPtr = Marshal.AllocCoTaskMem(size)
            Try
                Marshal.StructureToPtr(value, ptr, False)
                Dim bytes(size - 1) As Byte
                Marshal.Copy(ptr, bytes, 0, size)
                _properties(id) = bytes
            Finally
                Marshal.FreeCoTaskMem(ptr)
            End Try
        End Sub

        Private Shared Function GetStruct(Of T)(ByVal id As Integer) As T
            Dim bytes As Byte() = _properties(id)
            Dim ptr As IntPtr = Marshal.AllocCoTaskMem(bytes.Length)
            Try
                Marshal.Copy(bytes, 0, ptr, bytes.Length)
                Return CType(Marshal.PtrToStructure(ptr, GetType(T)), T)
            Finally
                Marshal.FreeCoTaskMem(ptr)
            End Try
        End Function

    End Class

    ''' <summary>The resident scan service switch.</summary>
    Public NotInheritable Class Utility

        Private Shared _serviceEnable As Integer = 0

        Private Sub New()
        End Sub

        Public Shared Function btScanSetServiceEnable(ByVal enable As Integer) As Integer
            ' The value is only stored and read back, unlike the device's call, which switches the
            ' resident scan service.
            _serviceEnable = enable
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btScanGetServiceEnable(ByRef enable As Integer) As Integer
            enable = _serviceEnable
            Return LibDef.BT_ERROR_NONE
        End Function

    End Class

    ''' <summary>The hand feed standing in for the scan engine: polls the feed file and posts its lines.</summary>
    Friend NotInheritable Class ScanFeed

        Friend Const ERROR_PARAMETER As Integer = -1
        Private Const POLL_INTERVAL_MS As Integer = 200
        Private Const MSG_SCAN_DONE As Integer = 848

        Friend Class Code
            Friend CodeType As Integer
            Friend Data As Byte()
        End Class

        Private Shared ReadOnly _sync As New Object()
        Private Shared ReadOnly _pollLock As New Object()
        Private Shared _enabled As Boolean = False
        Private Shared _codes As Code() = New Code() {}
        Private Shared _timer As Timer
        Private Shared _path As String
        Private Shared _position As Long
        Private Shared _pending As String = String.Empty

        Friend Shared Property Enabled As Boolean
            Get
                SyncLock _sync
                    Return _enabled
                End SyncLock
            End Get
            Set(ByVal value As Boolean)
                SyncLock _sync
                    _enabled = value
                End SyncLock
            End Set
        End Property

        ''' <summary>The codes of the last read.</summary>
        Friend Shared ReadOnly Property Codes As Code()
            Get
                SyncLock _sync
                    Return _codes
                End SyncLock
            End Get
        End Property

        Friend Shared Function AllData() As Byte()
            Dim result As New List(Of Byte)
            For Each c As Code In Codes
                result.AddRange(c.Data)
            Next
            Return result.ToArray()
        End Function

        ''' <summary>Starts polling the feed file, from its current end.</summary>
        Friend Shared Sub EnsureStarted()
            SyncLock _sync
                If _timer IsNot Nothing Then Return
                _path = Environment.GetEnvironmentVariable("BT_SCAN_FEED")
                If String.IsNullOrEmpty(_path) Then _path = "/tmp/bt_scan_feed.txt"
                _position = If(File.Exists(_path), New FileInfo(_path).Length, 0)
                _timer = New Timer(AddressOf Poll, Nothing, POLL_INTERVAL_MS, POLL_INTERVAL_MS)
            End SyncLock
        End Sub

        Private Shared Sub Poll(ByVal state As Object)
            If Not Monitor.TryEnter(_pollLock) Then Return
            Try
                If Not File.Exists(_path) Then Return
                Dim bytes As Byte()
                Using stream As New FileStream(_path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                    ' A file made shorter was started afresh.
                    If stream.Length < _position Then
                        _position = 0
                        _pending = String.Empty
                    End If
                    If stream.Length = _position Then Return
                    stream.Seek(_position, SeekOrigin.Begin)
                    ReDim bytes(CInt(stream.Length - _position) - 1)
                    Dim read As Integer = stream.Read(bytes, 0, bytes.Length)
                    ReDim Preserve bytes(read - 1)
                    _position += read
                End Using
                ' Whole lines only; a line still being written waits for its end.
                Dim text As String = _pending & Encoding.UTF8.GetString(bytes)
                Dim lines As String() = text.Split(ControlChars.Lf)
                _pending = lines(lines.Length - 1)
                For i As Integer = 0 To lines.Length - 2
                    HandleLine(lines(i).TrimEnd(ControlChars.Cr))
                Next
            Catch ex As IOException
                ' The file is being replaced; the next poll reads it.
            Finally
                Monitor.Exit(_pollLock)
            End Try
        End Sub

        Private Shared Sub HandleLine(ByVal line As String)
            If line.Trim() = String.Empty Then Return
            If line.StartsWith("#") Then
                Dim parts As String() = line.Substring(1).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Dim msg As Integer
                Dim wParam As Integer = 0
                If parts.Length = 0 OrElse Not Integer.TryParse(parts(0), msg) Then Return
                If parts.Length > 1 AndAlso Not Integer.TryParse(parts(1), wParam) Then Return
                MessageWindow.PostToAll(msg, wParam, Nothing)
                Return
            End If

            Dim read As New List(Of Code)
            For Each part As String In line.Split(ControlChars.Tab)
                read.Add(ParseCode(part))
            Next
            Dim codes As Code() = read.ToArray()
            ' The read lands when the message is handled, so each message sees its own codes; a read
            ' while scanning is disabled is not taken.
            MessageWindow.PostToAll(MSG_SCAN_DONE, 0,
                Function()
                    SyncLock _sync
                        If Not _enabled Then Return False
                        _codes = codes
                        Return True
                    End SyncLock
                End Function)
        End Sub

        ''' <summary>"TYPE:text" with TYPE a BT_SCAN_TYPE_ suffix sets the type; otherwise CODE128.</summary>
        Private Shared Function ParseCode(ByVal part As String) As Code
            Dim code As New Code With {.CodeType = LibDef.BT_SCAN_REPORT.BT_SCAN_TYPE_CODE128}
            Dim colon As Integer = part.IndexOf(":"c)
            If colon > 0 Then
                Dim field = GetType(LibDef.BT_SCAN_REPORT).GetField("BT_SCAN_TYPE_" & part.Substring(0, colon).ToUpperInvariant())
                If field IsNot Nothing Then
                    code.CodeType = CInt(field.GetValue(Nothing))
                    part = part.Substring(colon + 1)
                End If
            End If
            code.Data = Encoding.GetEncoding("shift_jis").GetBytes(part)
            Return code
        End Function

    End Class

End Namespace
