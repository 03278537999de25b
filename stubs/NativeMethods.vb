' Stand-in for the Windows CE API calls (coredll.dll) that the program reaches through
' NativeMethods: keybd_event, ShowCaret/HideCaret, IsWindowEnabled and the named mutex calls.
' coredll.dll can't be had here, so each call does what it does on the device with what Mono
' offers: keys go to the focused control as key messages, the mutex is a lock file held with flock(2) from libc.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace App.Enums

    Public NotInheritable Class NativeMethods

        Private Const KEYEVENTF_KEYUP As Integer = 2
        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_KEYUP As Integer = &H101
        Private Const ERROR_ALREADY_EXISTS As Integer = 183
        Private Const O_RDWR As Integer = 2
        Private Const O_CREAT As Integer = &H40
        Private Const LOCK_EX As Integer = 2
        Private Const LOCK_NB As Integer = 4
        Private Const LOCK_UN As Integer = 8

        ''' <summary>押下中の修飾キー(Shift, Ctrl, Alt)</summary>
        Private Shared ReadOnly _heldModifiers As New HashSet(Of Byte)

        <DllImport("libc", EntryPoint:="open")>
        Private Shared Function LibcOpen(ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
        End Function

        <DllImport("libc", EntryPoint:="flock")>
        Private Shared Function LibcFlock(ByVal fd As Integer, ByVal operation As Integer) As Integer
        End Function

        <DllImport("libc", EntryPoint:="close")>
        Private Shared Function LibcClose(ByVal fd As Integer) As Integer
        End Function

        ''' <summary>
        ''' Synthesises a key stroke for the focused control. Shift (0x10), Ctrl (0x11) and Alt (0x12)
        ''' are held until their key-up. Alt with Down or Up opens or closes a focused combo box's
        ''' list, as the system does; any other key reaches the focused control as its key message.
        ''' </summary>
        Public Shared Sub keybd_event(ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
            Dim isKeyUp As Boolean = (dwFlags And KEYEVENTF_KEYUP) <> 0
            If bVk >= &H10 AndAlso bVk <= &H12 Then
                If isKeyUp Then
                    _heldModifiers.Remove(bVk)
                Else
                    _heldModifiers.Add(bVk)
                End If
                Return
            End If
            Dim target As Control = Nothing
            For Each openForm As Form In Application.OpenForms
                target = FindFocused(openForm)
                If target IsNot Nothing Then Exit For
            Next
            If target Is Nothing Then
                Return
            End If
            Dim comboBox As ComboBox = TryCast(target, ComboBox)
            If _heldModifiers.Contains(&H12) AndAlso comboBox IsNot Nothing AndAlso (bVk = Keys.Down OrElse bVk = Keys.Up) Then
                If Not isKeyUp Then
                    comboBox.DroppedDown = Not comboBox.DroppedDown
                End If
                Return
            End If
            Dim keyMessage As Message = Message.Create(target.Handle, If(isKeyUp, WM_KEYUP, WM_KEYDOWN), New IntPtr(bVk), IntPtr.Zero)
            Dim arguments As Object() = {keyMessage}
            GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, arguments)
        End Sub

        Private Shared Function FindFocused(ByVal parent As Control) As Control
            If parent.Focused Then
                Return parent
            End If
            For Each child As Control In parent.Controls
                Dim found As Control = FindFocused(child)
                If found IsNot Nothing Then
                    Return found
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The desktop edit control draws its own caret while focused.</summary>
        Public Shared Function ShowCaret(ByVal hWnd As IntPtr) As Boolean
            Return Control.FromHandle(hWnd) IsNot Nothing
        End Function

        ''' <summary>The desktop edit control hides its own caret when focus leaves.</summary>
        Public Shared Function HideCaret(ByVal hWnd As IntPtr) As Boolean
            Return Control.FromHandle(hWnd) IsNot Nothing
        End Function

        ''' <summary>
        ''' A window is enabled when its control is, and no modal dialog of another form is open
        ''' (Windows disables the owner while a dialog shows).
        ''' </summary>
        Public Shared Function IsWindowEnabled(ByVal hWnd As IntPtr) As Boolean
            Dim target As Control = Control.FromHandle(hWnd)
            If target Is Nothing OrElse Not target.Enabled Then
                Return False
            End If
            For Each openForm As Form In Application.OpenForms
                If openForm.Modal AndAlso openForm IsNot target AndAlso openForm.Visible Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Named mutex shared by every process of this machine: a lock file in the temp folder held
        ''' with flock. When another process holds it, the last error reads ERROR_ALREADY_EXISTS.
        ''' </summary>
        Public Shared Function CreateMutex(ByVal lpMutexAttributes As IntPtr, ByVal bInitialOwner As Boolean, ByVal lpName As String) As IntPtr
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), lpName & ".mutex")
            Dim fd As Integer = LibcOpen(path, O_RDWR Or O_CREAT, &H1B6)
            Dim lastError As Integer = 0
            If fd >= 0 AndAlso LibcFlock(fd, LOCK_EX Or LOCK_NB) <> 0 Then
                lastError = ERROR_ALREADY_EXISTS
            End If
            SetLastError(lastError)
            Return New IntPtr(fd)
        End Function

        Public Shared Function ReleaseMutex(ByVal hMutex As IntPtr) As Boolean
            Return LibcFlock(hMutex.ToInt32(), LOCK_UN) = 0
        End Function

        Public Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
            Return LibcClose(hObject.ToInt32()) = 0
        End Function

        ''' <summary>Sets what Marshal.GetLastWin32Error reads next (Mono keeps it per thread).</summary>
        Private Shared Sub SetLastError(ByVal errorCode As Integer)
            Dim setter As MethodInfo = GetType(Marshal).GetMethod("SetLastWin32Error", BindingFlags.NonPublic Or BindingFlags.Static)
            setter.Invoke(Nothing, New Object() {errorCode})
        End Sub

    End Class

End Namespace
