Imports System.IO
Imports System.Reflection

''' <summary>
''' The program's own jobs from its top menu: settings, date and time, the Start
''' button, exit and the password lock; then the rules they rest on.
''' </summary>
Public Class ProgramJobTests

    ''' <summary>
    ''' Keyword of the top menu's password lock. ALockIsAFileInDriveOneNamedAfterItsKeyword shows
    ''' that a keyword K is kept as the file __K.hld in drive 1.
    ''' </summary>
    Private Const MENU_LOCK As String = "HTApplication_BtTopMenuWindowForm"
    ''' <summary>
    ''' The message expected whenever a box or check refuses a value as out of range.
    ''' </summary>
    Private Const OUT_OF_RANGE As String = "範囲外の数値です。"

#Region " Helpers "

    ''' <summary>Text typed into a box and ended with Enter.</summary>
    Private Shared Sub TypeIn(box As Control, text As String)
        box.Text = text
        ' Enter runs the box's own end-of-input handling, which is where range checks post their
        ' message.
        Press(box, Keys.Enter)
    End Sub

    ''' <summary>Runs an action once on a (modal) form of type T as soon as it shows.</summary>
    Private NotInheritable Class WhenShown(Of T As Form)
        Implements IDisposable

        ''' <summary>
        ''' Set once the action has been run, so a test can assert that the modal form actually
        ''' appeared.
        ''' </summary>
        Public Done As Boolean
        Private ReadOnly _action As Action(Of T)
        ''' <summary>
        ''' Timer ticks are dispatched by whatever message loop is running, including a modal form's
        ''' loop, so Drive runs while the test is blocked inside PerformClick or Show.
        ''' </summary>
        Private ReadOnly _timer As New Timer With {.Interval = 50}

        Public Sub New(action As Action(Of T))
            _action = action
            AddHandler _timer.Tick, AddressOf Drive
            _timer.Start()
        End Sub

        Private Sub Drive(sender As Object, e As EventArgs)
            ' Only a visible form is taken, so a form that has been constructed but not yet shown
            ' is skipped until a later tick.
            Dim target As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
            If target Is Nothing Then Return
            ' The timer is stopped before the action so it runs only once, even if the action
            ' pumps messages through Press or DoEvents that would let another tick in.
            _timer.Stop()
            Done = True
            _action(target)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing the timer also ends polling when the form never appeared.
            _timer.Dispose()
        End Sub
    End Class

    ''' <summary>The device settings the settings screen touches, read so a test can put them back.</summary>
    Private NotInheritable Class DeviceSettings
        ''' <summary>
        ''' Field initializers read every value when the object is created, which is at the start of
        ''' each test before it changes anything.
        ''' </summary>
        Private ReadOnly _level As Integer = SystemParameterUtility.GetBackLightLevelWhenNormal()
        Private ReadOnly _time As Integer = SystemParameterUtility.GetBackLightTime()
        Private ReadOnly _autoOff As Integer = SystemParameterUtility.GetAutoPowerOffTime()
        Private ReadOnly _scan As Integer = SystemParameterUtility.GetBuzzerLevelWhenScanningSucceed()
        Private ReadOnly _key As Integer = SystemParameterUtility.GetOperationSoundSettings()

        Public Sub Restore()
            SystemParameterUtility.SetBackLightLevel(_level)
            SystemParameterUtility.SetBackLightTime(_time)
            SystemParameterUtility.SetAutoPowerOffTime(_autoOff)
            SystemParameterUtility.SetScanningSuccessSoundLevel(_scan)
            SystemParameterUtility.SetScanningErrorSoundLevel(_scan)
            SystemParameterUtility.SetOperationSoundLevel(_key)
            ' Clears any error the restoring setters left, so it does not leak into the next test.
            ErrorManager.GetError()
        End Sub
    End Class

    ''' <summary>Disposes a form unless the code closed it (closing a shown form disposes it).</summary>
    Private Shared Sub DisposeOpen(form As Form)
        If Not form.IsDisposed Then form.Dispose()
    End Sub

    Private Shared Function ShowSettings() As BtEnvironmentSettingsForm
        Dim form As New BtEnvironmentSettingsForm()
        form.Show()
        ' DoEvents lets the newly shown form handle its pending messages, so its boxes hold the
        ' device values before a test reads them.
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>What the settings screen shows: backlight, its time, auto-off, scan sound, key sound.</summary>
    Private Shared Function Shown(form As Form) As String()
        ' The order matters to callers: index 2 is the auto-off minutes, read by
        ' AutoOffShowsMinutesOfTheDevicesSeconds.
        Return New String() {Find(Of BtDropDownBox)(form, "BtDropDownBoxBacklight").Text,
                             Find(Of BtTextBox)(form, "_btTextBoxBackLighttime").Text,
                             Find(Of BtTextBox)(form, "_btTextBoxAutoPowerOffTime").Text,
                             Find(Of BtDropDownBox)(form, "BtDropDownBoxScanningSound").Text,
                             Find(Of BtDropDownBox)(form, "BtDropDownBoxKeyTouchSound").Text}
    End Function

    Private Shared Function IniSection(name As String) As String
        Dim text As String = File.ReadAllText("/FlashDisk/Windows/ReadOutTransaction.ini")
        ' The section runs from its "[name]" header to the next '[' after it, or to the end of the
        ' file. A missing section gives start -1, and Substring then throws
        ' ArgumentOutOfRangeException.
        Dim start As Integer = text.IndexOf("[" & name & "]")
        Dim [end] As Integer = text.IndexOf("["c, start + 1)
        Return If([end] < 0, text.Substring(start), text.Substring(start, [end] - start))
    End Function

    Private Shared Sub SetBacklight(normal As UInteger, standby As UInteger)
        Dim backlight As New Bt.LibDef.BT_LCD_BACKLIGHT()
        ' The current backlight structure is read first and only its normal and standby levels are
        ' changed, so every other field is written back as it was.
        Bt.SysLib.Device.btGetLCDBacklight(1UI, backlight)
        backlight.dwNormal = normal
        backlight.dwStandby = standby
        Bt.SysLib.Device.btSetLCDBacklight(1UI, backlight)
    End Sub

    ''' <summary>Date and time set through the dialog's boxes and OK (F4).</summary>
    Private Shared Sub SetDateAndTime(dateText As String, hour As String, minute As String)
        Dim dialog As New DateAndTimeSettingDialog()
        Try
            dialog.Show()
            Application.DoEvents()
            Find(Of BtInputDateBox)(dialog, "_inputDateBox").Text = dateText
            Find(Of BtTextBox)(dialog, "_hourTextBox").Text = hour
            Find(Of BtTextBox)(dialog, "_minuteTextBox").Text = minute
            ' F4 is OK: it applies the values and closes the dialog, and a closed shown form is
            ' disposed, which the assertion checks.
            Press(dialog, Keys.F4)
            Assert.True(dialog.IsDisposed)
        Finally
            ' Handles the case where the assertion failed and the dialog is still open.
            DisposeOpen(dialog)
        End Try
    End Sub

#End Region

#Region " The job: settings chosen from the top menu "

    <Fact>
    Public Sub SettingsChosenFromTheMenuReachTheDeviceAndShowWhenReopened()
        Dim before As New DeviceSettings()
        Try
            ' The menu must be initialized before it is shown, and the catcher collects every
            ' message raised while the settings form is open.
            Using catcher As New MessageCatcher(), menu As New BtTopMenuWindowForm()
                menu.Initialize()
                menu.Show()
                Application.DoEvents()
                Dim configuration = Find(Of BtButton)(menu, "BtMenuItem_Configuration")

                Using driver As New WhenShown(Of BtEnvironmentSettingsForm)(
                    Sub(form)
                        ' Inside the modal settings form, "200" goes over the time limit of 180
                        ' and posts the one out-of-range message; "60" is then accepted. Auto-off
                        ' "10" is in minutes. F4 saves and closes the form, which ends the modal
                        ' call.
                        Find(Of BtDropDownBox)(form, "BtDropDownBoxBacklight").SelectedItem = "最も明るい"
                        Dim time = Find(Of BtTextBox)(form, "_btTextBoxBackLighttime")
                        TypeIn(time, "200")
                        TypeIn(time, "60")
                        TypeIn(Find(Of BtTextBox)(form, "_btTextBoxAutoPowerOffTime"), "10")
                        Find(Of BtDropDownBox)(form, "BtDropDownBoxScanningSound").SelectedItem = "大"
                        Find(Of BtDropDownBox)(form, "BtDropDownBoxKeyTouchSound").SelectedItem = "小"
                        Press(form, Keys.F4)
                    End Sub)
                    ' PerformClick returns only after the settings form closes; Done confirms that
                    ' the driver found it and ran.
                    configuration.PerformClick()
                    Assert.True(driver.Done)
                End Using
                ' Exactly one message, from the refused 200; every other value was accepted.
                Assert.Equal(New String() {OUT_OF_RANGE}, catcher.Messages.ToArray())
                ' The brightest choice becomes level 8, and 10 minutes is stored as 600 seconds.
                ' The chosen scan and key sounds become levels 3 and 1.
                Assert.Equal(8, SystemParameterUtility.GetBackLightLevelWhenNormal())
                Assert.Equal(60, SystemParameterUtility.GetBackLightTime())
                Assert.Equal(600, SystemParameterUtility.GetAutoPowerOffTime())
                Assert.Equal(3, SystemParameterUtility.GetBuzzerLevelWhenScanningSucceed())
                Assert.Equal(1, SystemParameterUtility.GetOperationSoundSettings())
                ' The scan sound level is written to all four buzzer sections of the transaction
                ' ini file, each with ontime=100 and volume=3.
                For Each section In New String() {"buzzer_success", "buzzer_decode_cancel", "buzzer_scan_timeout", "buzzer_decode_timeout"}
                    Assert.Contains("ontime=100", IniSection(section))
                    Assert.Contains("volume=3", IniSection(section))
                Next

                Dim reopened As String() = Nothing
                Dim placed As Point
                ' The reopened form's values and position are captured before F1 cancels and
                ' closes it.
                Using driver As New WhenShown(Of BtEnvironmentSettingsForm)(
                    Sub(form)
                        reopened = Shown(form)
                        placed = form.Location
                        Press(form, Keys.F1)
                    End Sub)
                    configuration.PerformClick()
                End Using
                ' The form reads the device again: the 600 stored seconds come back as "10"
                ' minutes, and every choice shows as it was saved.
                Assert.Equal(New String() {"最も明るい", "60", "10", "大", "小"}, reopened)
                ' Reopened where the form places itself, not cascaded by the desktop.
                Assert.Equal(New Point(-1, -1), placed)
            End Using
        Finally
            ' Restored in Finally so a failure leaves the device as it was found.
            before.Restore()
        End Try
    End Sub

#End Region

#Region " Rules: settings conversions and limits "

    ''' <summary>
    ''' With standby 1, normal 2, 5 and 9 fall in the three bands. With standby 5, the lowest band
    ''' is not offered and normal 7 shows as the top band.
    ''' </summary>
    <Theory>
    <InlineData(2UI, 1UI, "普通", "普通,明るい,最も明るい")>
    <InlineData(5UI, 1UI, "明るい", "普通,明るい,最も明るい")>
    <InlineData(9UI, 1UI, "最も明るい", "普通,明るい,最も明るい")>
    <InlineData(7UI, 5UI, "最も明るい", "明るい,最も明るい")>
    Public Sub BacklightLevelsShowInThreeBandsNoneBelowStandby(normal As UInteger, standby As UInteger, text As String, items As String)
        Dim before As New DeviceSettings()
        Try
            SetBacklight(normal, standby)
            Using form = ShowSettings()
                Dim box = Find(Of BtDropDownBox)(form, "BtDropDownBoxBacklight")
                Assert.Equal(text, box.Text)
                Assert.Equal(items, String.Join(",", box.Items.Cast(Of String)()))
            End Using
        Finally
            ' Setting 6 and 1 first restores the standby level, because DeviceSettings.Restore
            ' sets only the normal level.
            SetBacklight(6UI, 1UI)
            before.Restore()
        End Try
    End Sub

    <Theory>
    <InlineData(300UI, "5")>
    <InlineData(90UI, "2")>
    <InlineData(150UI, "2")>
    Public Sub AutoOffShowsMinutesOfTheDevicesSeconds(seconds As UInteger, minutes As String)
        Dim before As New DeviceSettings()
        Try
            Bt.SysLib.Power.btSetAutoPowerOFF(seconds)
            Using form = ShowSettings()
                Assert.Equal(minutes, Shown(form)(2))
            End Using
        Finally
            before.Restore()
        End Try
    End Sub

    <Fact>
    Public Sub SoundLevelZeroTurnsTheSoundOffAndKeepsItsVolume()
        Dim before As New DeviceSettings()
        Try
            ErrorManager.GetError()
            ' Level 2 and then 0: the level reads 0 and the ini section holds ontime=0, but its
            ' volume stays 2, so turning the sound off keeps the last volume.
            SystemParameterUtility.SetScanningSuccessSoundLevel(2)
            SystemParameterUtility.SetScanningSuccessSoundLevel(0)
            Assert.Equal(0, SystemParameterUtility.GetBuzzerLevelWhenScanningSucceed())
            Assert.Contains("ontime=0", IniSection("buzzer_success"))
            Assert.Contains("volume=2", IniSection("buzzer_success"))

            ' The key sound goes 3 → 0 → 3 and reads back each time, so a level of 0 does not stop
            ' the sound from being turned on again.
            SystemParameterUtility.SetOperationSoundLevel(3)
            SystemParameterUtility.SetOperationSoundLevel(0)
            Assert.Equal(0, SystemParameterUtility.GetOperationSoundSettings())
            SystemParameterUtility.SetOperationSoundLevel(3)
            Assert.Equal(3, SystemParameterUtility.GetOperationSoundSettings())
            Assert.Null(ErrorManager.GetError())
        Finally
            before.Restore()
        End Try
    End Sub

    <Fact>
    Public Sub TimesOutOfRangeAreRefusedWithTheMessageAndNothingIsWritten()
        Dim before As New DeviceSettings()
        Try
            Dim timeBefore As Integer = SystemParameterUtility.GetBackLightTime()
            Dim autoOffBefore As Integer = SystemParameterUtility.GetAutoPowerOffTime()
            Using catcher As New MessageCatcher(), form = ShowSettings()
                Dim time = Find(Of BtTextBox)(form, "_btTextBoxBackLighttime")
                Dim autoOff = Find(Of BtTextBox)(form, "_btTextBoxAutoPowerOffTime")
                ' The backlight time accepts up to 180 and auto-off up to 60. Each refused check
                ' posts one message, giving two.
                Assert.False(time.CheckValidInput("181"))
                Assert.True(time.CheckValidInput("180"))
                Assert.False(autoOff.CheckValidInput("61"))
                Assert.True(autoOff.CheckValidInput("60"))
                Assert.Equal(New String() {OUT_OF_RANGE, OUT_OF_RANGE}, catcher.Messages.ToArray())

                ' OK with a refused value writes nothing and keeps the screen open.
                time.Text = "181"
                autoOff.Text = "1"
                Press(form, Keys.F4)
                Assert.Equal(3, catcher.Messages.Count)
                Assert.False(form.IsDisposed)
                Assert.Equal(timeBefore, SystemParameterUtility.GetBackLightTime())
                Assert.Equal(autoOffBefore, SystemParameterUtility.GetAutoPowerOffTime())
            End Using
        Finally
            before.Restore()
        End Try
    End Sub

    <Fact>
    Public Sub CancelWritesNothing()
        Dim before As New DeviceSettings()
        Try
            Dim autoOff As Integer = SystemParameterUtility.GetAutoPowerOffTime()
            Dim time As Integer = SystemParameterUtility.GetBackLightTime()
            Dim form = ShowSettings()
            Try
                ' Both values are valid, so F1 on its own decides that nothing is written; it
                ' closes and disposes the form.
                TypeIn(Find(Of BtTextBox)(form, "_btTextBoxAutoPowerOffTime"), "59")
                TypeIn(Find(Of BtTextBox)(form, "_btTextBoxBackLighttime"), "179")
                Press(form, Keys.F1)
                Assert.True(form.IsDisposed)
            Finally
                DisposeOpen(form)
            End Try
            ' Values read before the form opened still stand after the cancel.
            Assert.Equal(autoOff, SystemParameterUtility.GetAutoPowerOffTime())
            Assert.Equal(time, SystemParameterUtility.GetBackLightTime())
        Finally
            before.Restore()
        End Try
    End Sub

#End Region

#Region " Rules: the terminal's date and time "

    <Fact>
    Public Sub DateAndTimeGoToTheTerminalClockWithinItsBounds()
        Try
            ' Hour and minute are typed without leading zeros; the device reports "07:08", and
            ' reopening the dialog shows "7" and "8" again.
            SetDateAndTime("2030/05/06", "7", "8")
            Assert.Equal("2030/05/06", SystemParameterUtility.GetSystemParameter(SystemParameterType.SystemDate))
            Assert.Equal("07:08", SystemParameterUtility.GetSystemParameter(SystemParameterType.SystemTime).Substring(0, 5))
            Using dialog As New DateAndTimeSettingDialog()
                dialog.Show()
                Application.DoEvents()
                Assert.Equal("2030/05/06", Find(Of BtInputDateBox)(dialog, "_inputDateBox").Text)
                Assert.Equal("7", Find(Of BtTextBox)(dialog, "_hourTextBox").Text)
                Assert.Equal("8", Find(Of BtTextBox)(dialog, "_minuteTextBox").Text)
            End Using

            ' Dates outside the clock's range are clamped: 2100/01/01 becomes 2079/12/31 and
            ' 1970/01/01 becomes 1980/01/01, while the hour is kept at 9.
            SetDateAndTime("2100/01/01", "9", "0")
            Assert.Equal("2079/12/31", SystemParameterUtility.GetSystemParameter(SystemParameterType.SystemDate))
            SetDateAndTime("1970/01/01", "9", "0")
            Assert.Equal("1980/01/01", SystemParameterUtility.GetSystemParameter(SystemParameterType.SystemDate))
            Assert.Equal(9, SystemParameterUtility.GetCurrentSystemTime().Hours)
        Finally
            ' Puts the terminal clock back on the host's current date and time for later tests.
            TerminalClock.Today = DateTime.Now
            TerminalClock.TimeOfDay = DateTime.Now
        End Try
    End Sub

    <Fact>
    Public Sub AnHourOrMinuteOutsideTheDayIsRefused()
        Using catcher As New MessageCatcher(), dialog As New DateAndTimeSettingDialog()
            dialog.Show()
            Application.DoEvents()
            ' Hour 24 and minute 60 are each refused on Enter, one message each.
            TypeIn(Find(Of BtTextBox)(dialog, "_hourTextBox"), "24")
            TypeIn(Find(Of BtTextBox)(dialog, "_minuteTextBox"), "60")
            Assert.Equal(New String() {OUT_OF_RANGE, OUT_OF_RANGE}, catcher.Messages.ToArray())
        End Using
    End Sub

#End Region

#Region " Rules: Start button, exit and its key chord "

    <Fact>
    Public Sub StartWithoutItsScriptShowsTheFailure()
        Using catcher As New MessageCatcher()
            ' No script by this name exists on drive 1, so no execution form stays current and
            ' exactly one failure message is shown.
            BtExecuteApplicationForm.ShowExecuteApplicationForm(StorageDestination.Drive1, "NoSuchScript.sb3", Nothing)
            Assert.Null(BtExecuteApplicationForm.CurrentExecuteApplicationForm)
            Assert.Equal(New String() {"外部アプリの実行に失敗しました。"}, catcher.Messages.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub OnlyF1F2F3EnterInARowOrYesEndsTheProgramAndRestoresTheKeys()
        ' An arbitrary key mask, set before the menu opens, which the menu must put back when the
        ' program ends.
        Const KEYS_BEFORE As UInteger = &HFFUI
        Try
            Bt.SysLib.Device.btSetKeyEnable(KEYS_BEFORE)
            Dim menu As New BtTopMenuWindowForm()
            ' The catcher answers No, so the exit question that the Exit button raises does not
            ' end the program.
            Using catcher As New MessageCatcher(DialogResult.No)
                menu.Initialize()
                menu.Show()
                Application.DoEvents()
                ' Set true first so that ending the program is seen as the change to False.
                EntryPoint.IsContinue = True

                ' None of these sequences is F1, F2, F3 and Enter in a row: they are in the wrong
                ' order, or end in F4. None of them may end the program.
                For Each key In New Keys() {Keys.F1, Keys.F2, Keys.Enter, Keys.F2, Keys.F1, Keys.F3, Keys.Enter, Keys.F1, Keys.F2, Keys.F3, Keys.F4}
                    Press(menu, key)
                Next
                Find(Of BtButton)(menu, "BtButton_Exit").PerformClick()
                Assert.Equal(New String() {"終了しますか？"}, catcher.Messages.ToArray())
                Assert.True(EntryPoint.IsContinue)
                Assert.True(menu.Visible)
                ' While the menu is open, every key bit is enabled (UInteger.MaxValue), not the
                ' mask set beforehand.
                Dim enabledKeys As UInteger
                Bt.SysLib.Device.btGetKeyEnable(enabledKeys)
                Assert.Equal(UInteger.MaxValue, enabledKeys)

                ' A stray key followed by F1, F2, F3 and Enter ends the program: IsContinue falls
                ' to False, the menu is closed or hidden, and the key mask returns to &HFF.
                For Each key In New Keys() {Keys.A, Keys.F1, Keys.F2, Keys.F3, Keys.Enter}
                    Press(menu, key)
                Next
                Assert.False(EntryPoint.IsContinue)
                Assert.True(menu.IsDisposed OrElse Not menu.Visible)
                Bt.SysLib.Device.btGetKeyEnable(enabledKeys)
                Assert.Equal(KEYS_BEFORE, enabledKeys)
            End Using
            DisposeOpen(menu)
        Finally
            ' Enables every key for later tests even if an assertion failed.
            Bt.SysLib.Device.btSetKeyEnable(UInteger.MaxValue)
            Application.DoEvents()
        End Try
    End Sub

#End Region

#Region " Rules: the password lock "

    <Fact>
    Public Sub ALockIsAFileInDriveOneNamedAfterItsKeyword()
        Const KEYWORD As String = "ProgramJobTests"
        Dim file As String = "/FlashDisk/BT_FILES/drv1/__" & KEYWORD & ".hld"
        ' Lock creates the file and IsLocked reports it; Unlock removes it.
        LockUtility.Lock(KEYWORD)
        Assert.True(IO.File.Exists(file))
        Assert.True(LockUtility.IsLocked(KEYWORD))
        LockUtility.Unlock(KEYWORD)
        Assert.False(IO.File.Exists(file))
        Assert.False(LockUtility.IsLocked(KEYWORD))
        ' A second Unlock, with no file left, must complete without throwing for the test to pass.
        LockUtility.Unlock(KEYWORD)
    End Sub

    <Fact>
    Public Sub ALockedMenuAsksForThePasswordFirstAndRefusesAWrongOne()
        Try
            Using catcher As New MessageCatcher(), menu As New BtTopMenuWindowForm()
                ' The lock is set before Initialize, so the menu finds it and shows the password
                ' window when it is shown.
                menu.SetPasswordLock()
                Assert.True(LockUtility.IsLocked(MENU_LOCK))
                menu.Initialize()
                Dim leftInBox As String = Nothing
                Using driver As New WhenShown(Of BtPasswordWindow)(
                    Sub(window)
                        Dim box = Find(Of BtTextBox)(window, "_textBoxInput")
                        box.Text = "wrong"
                        ' The key handler is called directly with Enter so that the wrong password
                        ' is checked at once.
                        box.BaseTextBox_KeyDown(box, New KeyEventArgs(Keys.Enter))
                        Application.DoEvents()
                        ' A wrong password clears the box and keeps the window visible; the test
                        ' then closes the window itself.
                        leftInBox = box.Text
                        Assert.True(window.Visible)
                        window.Close()
                    End Sub)
                    menu.Show()
                    Assert.True(driver.Done)
                End Using
                ' Exactly one message, for the wrong password, and after the window closes
                ' IsLocked reports False for the menu keyword.
                Assert.Equal(New String() {"パスワードが違います。"}, catcher.Messages.ToArray())
                Assert.Equal(String.Empty, leftInBox)
                Assert.False(LockUtility.IsLocked(MENU_LOCK))
            End Using
        Finally
            ' Removes the lock file in Finally in case an assertion failed before the lock was
            ' cleared.
            LockUtility.Unlock(MENU_LOCK)
        End Try
    End Sub

#End Region

End Class
