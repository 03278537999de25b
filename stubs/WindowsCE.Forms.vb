' Stands in for Microsoft.WindowsCE.Forms of the .NET Compact Framework on the desktop: MessageWindow,
' Message and LogFont with its enums. A MessageWindow owns a hidden control created on the thread
' that makes it (the UI thread), so messages the device posts (848 scan done, 835 cradle, 854 wake-up,
' 833 power) reach its WndProc on that thread.
' Note: Mono's Font.FromLogFont(Object) accepts only System.Drawing's own LOGFONT, so it refuses
' LogFont (InvalidCastException); on .NET Framework LogFont's LOGFONT layout is accepted.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Microsoft.WindowsCE.Forms

    ''' <summary>A window message.</summary>
    Public Structure Message
        Public Property HWnd As IntPtr
        Public Property Msg As Integer
        Public Property WParam As IntPtr
        Public Property LParam As IntPtr
        Public Property Result As IntPtr

        Public Shared Function Create(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Message
            Dim m As New Message()
            m.HWnd = hWnd
            m.Msg = msg
            m.WParam = wParam
            m.LParam = lParam
            Return m
        End Function
    End Structure

    ''' <summary>A window that receives messages in WndProc.</summary>
    Public Class MessageWindow

        Private Const CB_SHOWDROPDOWN As Integer = &H14F

        Private Shared ReadOnly _windows As New List(Of MessageWindow)

        Private ReadOnly _receiver As Receiver

        Public Sub New()
            _receiver = New Receiver()
            _receiver.CreateWindow()
            SyncLock _windows
                _windows.Add(Me)
            End SyncLock
            Bt.ScanLib.ScanFeed.EnsureStarted()
        End Sub

        Public ReadOnly Property Hwnd As IntPtr
            Get
                Return _receiver.Handle
            End Get
        End Property

        Protected Overridable Sub WndProc(ByRef m As Message)
        End Sub

        ''' <summary>
        ''' Sends the message now: to a MessageWindow's WndProc, or does what the message does to the control
        ''' owning the handle (CB_SHOWDROPDOWN opens or closes a ComboBox).
        ''' </summary>
        Public Shared Sub SendMessage(ByRef m As Message)
            Dim target As MessageWindow = Nothing
            Dim hWnd As IntPtr = m.HWnd
            SyncLock _windows
                target = _windows.Find(Function(w) w.Hwnd = hWnd)
            End SyncLock
            If target IsNot Nothing Then
                target.WndProc(m)
                Return
            End If

            Dim combo As ComboBox = TryCast(System.Windows.Forms.Control.FromHandle(m.HWnd), ComboBox)
            If m.Msg = CB_SHOWDROPDOWN AndAlso combo IsNot Nothing Then
                combo.DroppedDown = (m.WParam <> IntPtr.Zero)
                m.Result = New IntPtr(1)
            End If
        End Sub

        ''' <summary>
        ''' Posts a message to every MessageWindow: it is handled later on the window's thread. When
        ''' beforeDeliver is given it runs first on that thread, and False drops the message.
        ''' </summary>
        Friend Shared Sub PostToAll(ByVal msg As Integer, ByVal wParam As Integer, ByVal beforeDeliver As Func(Of Boolean))
            Dim targets As MessageWindow()
            SyncLock _windows
                targets = _windows.ToArray()
            End SyncLock
            If targets.Length = 0 Then Return
            targets(0)._receiver.BeginInvoke(New MethodInvoker(
                Sub()
                    If beforeDeliver IsNot Nothing AndAlso Not beforeDeliver() Then Return
                    For Each w As MessageWindow In targets
                        Dim m As Message = Message.Create(w.Hwnd, msg, New IntPtr(wParam), IntPtr.Zero)
                        w.WndProc(m)
                    Next
                End Sub))
        End Sub

        ''' <summary>Hidden control giving the window its handle and thread.</summary>
        Private Class Receiver
            Inherits System.Windows.Forms.Control

            Public Sub CreateWindow()
                CreateHandle()
            End Sub
        End Class

    End Class

    Public Enum LogFontWeight As Integer
        Regular = 400
        Bold = 700
    End Enum

    Public Enum LogFontQuality As Byte
        AntiAliased = 4
        ClearType = 5
    End Enum

    Public Enum LogFontCharSet As Byte
        [Default] = 1
    End Enum

    ''' <summary>Font description with LOGFONT's sequential layout.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Class LogFont
        Public Height As Integer
        Private Width As Integer
        Private Escapement As Integer
        Private Orientation As Integer
        Public Weight As LogFontWeight
        Private Italic As Byte
        Private Underline As Byte
        Private StrikeOut As Byte
        Public CharSet As LogFontCharSet
        Private OutPrecision As Byte
        Private ClipPrecision As Byte
        Public Quality As LogFontQuality
        Private PitchAndFamily As Byte
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public FaceName As String
    End Class

End Namespace
