Imports System.IO
Imports System.Reflection
Imports JobExample

''' <summary>
''' Selection controls as the example's SelectionScreen and DisplayScreen join them:
''' drop-down and lookup over htdat masters, radio buttons, count-up, focus transition, stopwatch,
''' picture, labels and a shared parameter; and the rules they rest on.
''' </summary>
Public Class SelectionControlTests

    ''' <summary>
    ''' MakeMaster writes every master under this folder, while the controls under test are given
    ''' only the bare file name, so this is where those files have to be found.
    ''' </summary>
    Private Const DRIVE1 As String = "\FlashDisk\BT_FILES\drv1\"
    ''' <summary>
    ''' This is the message the tests expect when a key has no matching row. The NoSuchMaster case
    ''' expects it too, where the master file does not exist at all.
    ''' </summary>
    Private Const NOT_FOUND As String = "一致するデータが見つかりませんでした。"

    ''' <summary>
    ''' WndProc is protected, so it is fetched once by reflection and shared by every Press call to
    ''' hand a message straight to a control.
    ''' </summary>
    Private Shared ReadOnly WndProcMethod As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)

#Region " Helpers "

    ''' <summary>A master file with its htdat table (field1 code, field2 name), made with DbAccess.</summary>
    Private Shared Sub MakeMaster(fileName As String, ParamArray rows As String())
        Dim path As String = DRIVE1 & fileName
        ' CreateDirectory does nothing when the folder already exists, so every call can make sure
        ' of it.
        Directory.CreateDirectory(DRIVE1)
        DbAccess.Close(path)
        ' File.Delete does nothing when the file is missing, so a first run and each rebuild of
        ' the same master (LookUpTest.dat is rebuilt per case) both start from a fresh table.
        File.Delete(path)
        ' There are two text columns: field1 holds the code and field2 the name. The lookups and
        ' drop-downs are checked against this shape.
        DbAccess.CreateTable(path, "htdat", {New FieldTypePair("field1", "text"), New FieldTypePair("field2", "text")})
        For Each row As String In rows
            ' Each row is "code,name" and only the first two parts are used. For example,
            ' "4901,りんご" gives field1 4901 and field2 りんご, so any text after a second comma would
            ' be lost.
            Dim parts As String() = row.Split(","c)
            DbAccess.InsertRecord(path, "htdat", {New FieldValuePair("field1", parts(0)), New FieldValuePair("field2", parts(1))})
        Next
        ' The master is closed again before a control under test opens it. The assert then fails
        ' if any of the DbAccess calls above left an error behind.
        DbAccess.Close(path)
        Assert.Null(ErrorManager.GetError())
    End Sub

    ''' <summary>The masters as the README makes them.</summary>
    Private Shared Sub MakeExampleMasters()
        MakeMaster("ItemMaster.dat", "4901,りんご", "4902,みかん", "4903,ぶどう")
        ' Place codes are two digits with a leading zero, which is why the drop-down and the
        ' records carry "02" and not "2".
        MakeMaster("PlaceMaster.dat", "01,第1倉庫", "02,第2倉庫", "03,店頭")
    End Sub

    ''' <summary>The focused control under parent, or Nothing.</summary>
    Private Shared Function FocusedControl(parent As Control) As Control
        ' The search is depth-first: a focused child is returned as it is, otherwise its own
        ' children are searched, and the first hit ends the whole search.
        For Each child As Control In parent.Controls
            Dim found As Control = If(child.Focused, child, FocusedControl(child))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>A key pressed and released on the focused control, as the message loop hands it over.</summary>
    Private Shared Sub Press(form As Form, key As Keys)
        ' &H100 and &H101 are the Windows key-down and key-up messages. Each is sent to whichever
        ' control has focus at that moment, so a key-down that moves focus sends its key-up to the
        ' new control.
        For Each messageId As Integer In {&H100, &H101}
            Dim target As Control = FocusedControl(form)
            ' A message box opened by the key-down takes the key-up.
            If messageId = &H101 AndAlso target Is Nothing Then Exit For
            ' A missing target on key-down means nothing on the form has focus, and the test stops
            ' here.
            Assert.NotNull(target)
            ' The message carries the key code in wParam, and lParam is zero.
            Dim msg As Message = Message.Create(target.Handle, messageId, New IntPtr(CInt(key)), IntPtr.Zero)
            ' As in the real message loop, PreProcessControlMessage first lets the control and its
            ' parents take the key as a dialog or command key, such as Enter or an arrow. Only a
            ' message they do not report as processed reaches WndProc.
            If target.PreProcessControlMessage(msg) <> PreProcessControlState.MessageProcessed Then
                WndProcMethod.Invoke(target, New Object() {msg})
            End If
            ' DoEvents lets work posted by the key, such as focus moves and invoked callbacks, run
            ' before the next message or assertion.
            Application.DoEvents()
        Next
    End Sub

    Private Shared Function ShowScreen(Of T As BtScreen)(form As ExampleJobForm) As T
        ' Single throws unless the form has exactly one screen of type T. The screen is then shown
        ' by its position in Screens.
        Dim screen As T = form.Screens.OfType(Of T)().Single()
        form.ShowJobScreen(form.Screens.IndexOf(screen))
        Application.DoEvents()
        Return screen
    End Function

    Private Shared Function ReadRecords(format As BtDataFormatControl) As String()
        ' Every row of JobData is read from the log database of the given data format, with no
        ' columns or condition given.
        Dim table As DataTable = DbAccess.SelectValues(format.PathWindowsLogDataBase, "JobData", Nothing, Nothing)
        ' Columns 1 to 6 are joined with commas and column 0 is skipped. So "SATO,02,3,4901,りんご,3"
        ' reads as worker, place code, kind, item code, item name and quantity.
        Return table.Rows.Cast(Of DataRow)().Select(Function(row) String.Join(",", Enumerable.Range(1, 6).Select(Function(i) row(i).ToString()))).ToArray()
    End Function

#End Region

    <Fact>
    Public Sub JobRecordsPlaceKindItemAndCountedQuantityAndKeepsTheWorker()
        MakeExampleMasters()
        ' The shared Worker value is cleared first, so the worker box cannot start with a value
        ' left by an earlier test.
        SharedParameterUtility.ClearSharedParameter("Worker")
        Using catcher As New MessageCatcher(), form As ExampleJobForm = ShowForm()
            Dim screen = ShowScreen(Of SelectionScreen)(form)
            ' JobData is emptied, so the record counts checked later hold only this test's
            ' records.
            DbAccess.ExecuteUpdateTypeSql(screen.DataFormat.PathWindowsLogDataBase, "DELETE FROM JobData")

            Dim worker = Find(Of BtTextBox)(screen, "BtTextBox_Worker")
            Dim place = Find(Of BtDropDownBox)(screen, "BtDropDownBox_Place")
            Dim kindIn = Find(Of BtRadioButton)(screen, "BtRadioButton_In")
            Dim kindOut = Find(Of BtRadioButton)(screen, "BtRadioButton_Out")
            Dim kindStock = Find(Of BtRadioButton)(screen, "BtRadioButton_Stock")
            Dim item = Find(Of BtTextBox)(screen, "BtTextBox_Item")
            Dim itemName = Find(Of BtLabel)(screen, "BtLabel_ItemName")
            Dim quantity = Find(Of BtTextBox)(screen, "BtTextBox_Quantity")
            Dim status = Find(Of BtLabel)(screen, "BtLabel_Status")

            ' Worker: a shared text box.
            Assert.True(worker.Focused, "worker focused")
            worker.Text = "SATO"
            Press(form, Keys.Enter)

            ' Place: Down and Up move on and back; Enter starts the choice, Down picks the second
            ' entry, Enter commits it.
            Assert.True(place.Focused, "place focused")
            Assert.Equal({"第1倉庫", "第2倉庫", "店頭"}, place.Items.Cast(Of String)())
            ' Down on the closed drop-down moves focus to the next control without changing the
            ' choice, and Up comes back, so the text stays at the first entry.
            Press(form, Keys.Down)
            Assert.True(kindIn.Focused, "kindIn focused")
            Press(form, Keys.Up)
            Assert.True(place.Focused, "place focused")
            Assert.Equal("第1倉庫", place.Text)
            ' The first Enter starts the choice, Down then moves inside the list rather than to
            ' the next control, and the second Enter commits the choice and moves on.
            Press(form, Keys.Enter)
            Press(form, Keys.Down)
            Press(form, Keys.Enter)
            Assert.Equal("第2倉庫", place.Text)

            ' Kind: Right then Enter chooses 出庫 (2); a click chooses 棚卸 (3).
            Assert.True(kindIn.Focused, "kindIn focused")
            ' Right moves between the buttons of the kind group, and Enter chooses the focused
            ' one. The status label then shows its item number, 2.
            Press(form, Keys.Right)
            Assert.True(kindOut.Focused, "kindOut focused")
            Press(form, Keys.Enter)
            Assert.Equal("区分: 2", status.Text)
            ' Each BtRadioButton holds an inner RadioButton named BaseRadioButton. It is focused
            ' before the click, as a tap would leave it.
            Dim stockButton = Find(Of RadioButton)(kindStock, "BaseRadioButton")
            stockButton.Focus()
            stockButton.PerformClick()
            Assert.Equal("区分: 3", status.Text)
            ' Choosing one button of the group unchecks the one chosen before.
            Assert.True(kindStock.Checked AndAlso Not kindOut.Checked)
            ' Down leaves the group for the item box.
            Press(form, Keys.Down)

            ' Item: looked up, quantity starts at 1; the same item again counts up.
            Assert.True(item.Focused, "item focused")
            ' Enter on the item runs the lookup: the name fills the label, the quantity starts at
            ' 1 and focus moves on to the quantity box.
            item.Text = "4901"
            Press(form, Keys.Enter)
            Assert.Equal("りんご", itemName.Text)
            Assert.Equal("1", quantity.Text)
            Assert.True(quantity.Focused, "quantity focused")
            ' Going back with Up and entering the same code again counts it up to 2 instead of
            ' starting over.
            Press(form, Keys.Up)
            Press(form, Keys.Enter)
            Assert.Equal("2", quantity.Text)

            ' Scanned in the quantity box: the same item counts up, a new item logs the last one.
            Scan("4901", Function() quantity.Text = "3")
            ' A different code logs the previous item with its count. The status shows place 02,
            ' kind 3, りんご x3, and the new item starts at 1.
            Scan("4903", Function() item.Text = "4903")
            Assert.Equal("ぶどう", itemName.Text)
            Assert.Equal("1", quantity.Text)
            Assert.Equal("記録: 02 3 りんご x3", status.Text)

            ' Quantity entered: recorded, focus back to the item, item and quantity reset.
            Press(form, Keys.Enter)
            Assert.True(item.Focused, "item focused")
            Assert.Equal("", item.Text)
            Assert.Equal("", itemName.Text)
            Assert.Equal("", quantity.Text)
            ' There are two records: the item scanned away with its count of 3, and the one just
            ' entered.
            Assert.Equal({"SATO,02,3,4901,りんご,3", "SATO,02,3,4903,ぶどう,1"}, ReadRecords(screen.DataFormat))

            ' An item left by Down without its lookup is refused empty before the write.
            item.Text = "4902"
            ' Down moves focus without Enter, so no lookup runs and the item name stays empty.
            Press(form, Keys.Down)
            Assert.True(quantity.Focused, "quantity focused")
            quantity.Text = "5"
            Press(form, Keys.Enter)
            ' The write is refused with one message and no record is added, so the count stays at
            ' 2.
            Assert.Equal({"品目のデータが不正です。入力データを確認してください。"}, catcher.Messages)
            Assert.Equal(2, ReadRecords(screen.DataFormat).Length)
            ' The messages, quantity and focus are reset, so the unknown-item case starts from a
            ' bare item box.
            catcher.Messages.Clear()
            quantity.Text = ""
            item.Focus()

            ' An unknown item is refused with its message; nothing is counted or recorded.
            item.Text = "9999"
            ' A code with no row is refused: the text is kept for correction, and nothing is
            ' counted or written.
            Press(form, Keys.Enter)
            Assert.Equal({NOT_FOUND}, catcher.Messages)
            Assert.Equal("9999", item.Text)
            Assert.Equal("", itemName.Text)
            Assert.Equal("", quantity.Text)
            Assert.Equal(2, ReadRecords(screen.DataFormat).Length)

            ' The worker is shown on the other screen and kept when this one is reset.
            Dim display = ShowScreen(Of DisplayScreen)(form)
            Assert.Equal("SATO", Find(Of BtSharedParameterLabel)(display, "BtSharedParameterLabel_Worker").Text)
            ' UpdateChildren resets the screen's controls, but the shared worker box keeps SATO.
            screen.UpdateChildren()
            Assert.Equal("SATO", worker.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DisplayShowsTerminalValuesAndPictureAndTimesWorkWithItsButtons()
        Dim picturePath As String = DRIVE1 & "sample.png"
        ' The 40 by 30 picture is made only when the file is missing, and later runs reuse it.
        If Not File.Exists(picturePath) Then
            Using picture As New Bitmap(40, 30), stream As New FileStream(picturePath, FileMode.Create)
                picture.Save(stream, Imaging.ImageFormat.Png)
            End Using
        End If
        Using form As ExampleJobForm = ShowForm()
            Dim screen = ShowScreen(Of DisplayScreen)(form)
            Dim startButton = Find(Of BtButton)(screen, "BtButton_Start")
            Dim clearButton = Find(Of BtButton)(screen, "BtButton_Clear")
            Dim startTime = Find(Of BtLabel)(screen, "BtLabel_Start")
            Dim stopTime = Find(Of BtLabel)(screen, "BtLabel_Stop")
            Dim elapsed = Find(Of BtLabel)(screen, "BtLabel_Elapsed")

            ' The invariant culture keeps "/" as the date separator, whatever the machine's
            ' culture.
            Assert.Equal(Today.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture), Find(Of BtSystemParameterLabel)(screen, "BtSystemParameterLabel_Date").Text)
            Assert.Matches("^\d\d:\d\d:\d\d$", Find(Of BtSystemParameterLabel)(screen, "BtSystemParameterLabel_Time").Text)
            ' The terminal id is expected from BT_TERMID, or "1" when that variable is not set.
            Assert.Equal(If(Environment.GetEnvironmentVariable("BT_TERMID"), "1"), Find(Of BtSystemParameterLabel)(screen, "BtSystemParameterLabel_TerminalId").Text)
            Assert.Equal(Environment.MachineName, Find(Of BtSystemParameterLabel)(screen, "BtSystemParameterLabel_TerminalName").Text)
            ' The bytes are read first, so the Bitmap used for comparison holds no lock on the
            ' picture file.
            Using expected As New Bitmap(New MemoryStream(File.ReadAllBytes(picturePath)))
                Assert.Equal(expected.Size, Find(Of BtPictureView)(screen, "BtPictureView_Sample").Image.Size)
            End Using

            ' Start, wait, stop: the start and stop times and the time between; Clear is off meanwhile.
            Assert.True(startButton.Focused, "start focused")
            ' Enter on Start shows the start time and turns Clear off while the watch runs.
            Press(form, Keys.Enter)
            Assert.False(clearButton.Enabled)
            Assert.Matches("^\d{1,2}:\d\d:\d\d$", startTime.Text)
            ' This waits 1.2 seconds with DoEvents rather than sleeping, so timers and painting
            ' keep running meanwhile.
            Dim until As Date = Date.Now.AddMilliseconds(1200)
            Do While Date.Now < until
                Application.DoEvents()
            Loop
            Press(form, Keys.Enter)
            Assert.True(clearButton.Enabled)
            ' The 1.2-second wait shows as 00:00:01.
            Assert.Equal("00:00:01", elapsed.Text)
            ' The labels show whole seconds, so the gap between them may read 2. For example, a
            ' start at 10:00:00.9 and a stop at 10:00:02.1 show as 10:00:00 and 10:00:02, hence
            ' the range 1 to 2.
            Assert.InRange((DateTime.Parse(stopTime.Text) - DateTime.Parse(startTime.Text)).TotalSeconds, 1, 2)

            ' Clear: back to zero.
            Press(form, Keys.Down)
            Assert.True(clearButton.Focused, "clear focused")
            Press(form, Keys.Enter)
            ' All three times return to zero.
            Assert.Equal({"00:00:00", "00:00:00", "00:00:00"}, {startTime.Text, stopTime.Text, elapsed.Text})
        End Using
    End Sub

#Region " Rules "

    ''' <summary>
    ''' Separately decides whether a match fills the replacement label (True) or replaces the box
    ''' text (False). On a miss, showError decides between refusing the key with the message and
    ''' accepting it silently. A missing master behaves as a miss.
    ''' </summary>
    <Theory>
    <InlineData("LookUpTest.dat", "4902", True, True, True, "みかん", "4902", "")>
    <InlineData("LookUpTest.dat", "4902", False, True, True, "", "みかん", "")>
    <InlineData("LookUpTest.dat", "9999", True, True, False, "", "9999", NOT_FOUND)>
    <InlineData("LookUpTest.dat", "9999", True, False, True, "", "9999", "")>
    <InlineData("NoSuchMaster.dat", "4902", True, True, False, "", "4902", NOT_FOUND)>
    Public Sub LookUpShowsTheMatchedValueOrRefusesTheKey(master As String, key As String, separately As Boolean, showError As Boolean,
                                                         accepted As Boolean, label As String, box As String, message As String)
        MakeMaster("LookUpTest.dat", "4901,りんご", "4902,みかん")
        Using catcher As New MessageCatcher(), input As New BtTextBox With {.Text = key}, replacement As New BtLabel(),
              lookUp As New BtLookUpBox With {.Name = "Item", .MasterFileName = master, .IsDisplayedSeparatelyInputAndReplacement = separately,
                                              .ShowNotFoundMasterDataError = showError, .InputTextBoxToolSettings = input, .ReplacementLabelSettings = replacement}
            ' ReplaceInput is called directly, and e.Result carries whether the key was accepted.
            Dim e As New DataInputEventArgs()
            lookUp.ReplaceInput(e)
            Assert.Equal(accepted, e.Result)
            Assert.Equal(label, replacement.Text)
            Assert.Equal(box, input.Text)
            ' Log item 0 is the key as typed. Item 1 is the matched name, and empty on any miss,
            ' even an accepted one.
            Assert.Equal(key, lookUp.GetLogData(0))
            Assert.Equal(If(accepted AndAlso key = "4902", "みかん", ""), lookUp.GetLogData(1))
            ' The log names are the control's Name followed by _SearchKey and _SearchResult.
            Assert.Equal({"Item_SearchKey", "Item_SearchResult"}, {lookUp.GetControlName(0), lookUp.GetControlName(1)})
            ' Each case expects either no message or exactly the one given.
            Assert.Equal(If(message = "", New String() {}, {message}), catcher.Messages)
        End Using
    End Sub

    ''' <summary>A shared lookup whose DataInput runs the lookup stores the key just entered and its result.</summary>
    <Fact>
    Public Sub SharedLookUpStoresTheKeyAndResultOfThisInput()
        MakeMaster("LookUpTest.dat", "4901,りんご", "4902,みかん")
        Using input As New BtTextBox(), replacement As New BtLabel(),
              lookUp As New BtLookUpBox With {.Name = "Item", .MasterFileName = "LookUpTest.dat", .IsDisplayedSeparatelyInputAndReplacement = True,
                                              .InputTextBoxToolSettings = input, .ReplacementLabelSettings = replacement,
                                              .IsShared = True, .SharedParameterKey = "LookUpItem"}
            ' DataInput is wired to ReplaceInput, and EnterData on the input box raises it.
            AddHandler lookUp.DataInput, Sub(sender, e) lookUp.ReplaceInput(e)
            Try
                For Each key In {"4901", "4902"}
                    input.Text = key
                    Assert.True(input.EnterData())
                    ' The log value is the key of this very input, 4901 and then 4902, and not one
                    ' from an earlier input.
                    Assert.Equal(key, SharedParameterUtility.GetSharedLogParameter("LookUpItem"))
                Next
                ' The shared value is the result of the last lookup.
                Assert.Equal("みかん", SharedParameterUtility.GetSharedParameter("LookUpItem"))
            Finally
                ' The shared key is cleared even on failure, so other tests never see it.
                SharedParameterUtility.ClearSharedParameter("LookUpItem")
            End Try
        End Using
    End Sub

    <Theory>
    <InlineData(0, "第1倉庫", "01")>
    <InlineData(2, "店頭", "03")>
    <InlineData(3, "", "")>
    Public Sub DropDownListsTheMasterAndLogsTheCodeOfTheChoice(initialIndex As Integer, text As String, code As String)
        MakeMaster("DropDownTest.dat", "01,第1倉庫", "02,第2倉庫", "03,店頭")
        ' The drop-down is built with the DropDownList style, and Reset loads the master names and
        ' applies InitialValueIndex.
        Using box As New BtDropDownBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .MasterFileName = "DropDownTest.dat", .InitialValueIndex = initialIndex}
            box.Reset()
            Assert.Equal({"第1倉庫", "第2倉庫", "店頭"}, box.Items.Cast(Of String)())
            ' Index 3 is past the last of three entries, so nothing is chosen and both the text
            ' and the log are empty.
            Assert.Equal(text, box.Text)
            ' The log holds the code from field1, not the name on show.
            Assert.Equal(code, box.GetLogData(0))
        End Using
    End Sub

    ''' <summary>Buttons set as items 1, 3 and 8: each logs its item number.</summary>
    <Theory>
    <InlineData(1, -1, "1")>
    <InlineData(8, -1, "8")>
    <InlineData(5, -1, "1")>
    <InlineData(1, 1, "3")>
    <InlineData(1, 2, "8")>
    Public Sub RadioGroupLogsTheItemNumberOfTheChoice(initialItem As Integer, clicked As Integer, logged As String)
        Using first As New BtRadioButton(), third As New BtRadioButton(), eighth As New BtRadioButton(),
              group As New BtRadioButtonGroup With {.RadioButtonItem1 = first, .RadioButtonItem3 = third, .RadioButtonItem8 = eighth, .InitialCheckedItemNumber = initialItem}
            group.Initialize()
            Dim inputs As Integer = 0
            ' The handler is attached after Initialize, so only the click can be counted.
            AddHandler group.DataInput, Sub(sender, e) inputs += 1
            If clicked >= 0 Then
                ' Clicked indexes the array {first, third, eighth}, so clicked 1 is the button set
                ' as item 3, which logs "3".
                Find(Of RadioButton)({first, third, eighth}(clicked), "BaseRadioButton").PerformClick()
            End If
            Assert.Equal(logged, group.GetLogData(0))
            Assert.Equal(If(clicked >= 0, 1, 0), inputs)
            ' After initializing and clicking, exactly one button of the group is checked.
            Assert.Equal(1, {first, third, eighth}.Count(Function(button) button.Checked))
        End Using
    End Sub

    ''' <summary>T: the request went to the destination and reset it; N: focus went on as usual.</summary>
    <Theory>
    <InlineData(0, "TTT")>
    <InlineData(1, "NNN")>
    <InlineData(2, "TNT")>
    <InlineData(3, "TTN")>
    Public Sub FocusTransitionReroutesAndResetsUpToItsCount(count As Integer, expected As String)
        ' The tab order is destination, source, following, so a transit that is not rerouted lands
        ' on following.
        Using form As New Form(), destination As New BtTextBox With {.TabIndex = 0}, source As New BtTextBox With {.TabIndex = 1},
              following As New BtTextBox With {.TabIndex = 2},
              controller As New BtFocusTransitionController With {.TransitionSource = source, .TransitionDestination = destination, .TransitionCount = count}
            form.Controls.AddRange({destination, source, following})
            form.Show()
            controller.Initialize(form.Controls, New BtComponentContainer())
            Dim result As String = String.Empty
            For i As Integer = 1 To 3
                ' The destination is set to "x" before each transit, so a reset shows as empty
                ' text.
                destination.Text = "x"
                source.Focus()
                source.TransitFocus()
                Application.DoEvents()
                ' A "?" marks an outcome that is neither a reroute with reset nor a plain move on.
                result &= If(destination.Focused AndAlso destination.Text = "", "T", If(following.Focused AndAlso destination.Text = "x", "N", "?"))
            Next
            Assert.Equal(expected, result)
        End Using
    End Sub

    <Theory>
    <InlineData(ImageDisplaySize.Original, 100, 50, 100, 50)>
    <InlineData(ImageDisplaySize.Uniform, 100, 50, 80, 40)>
    <InlineData(ImageDisplaySize.Uniform, 50, 100, 40, 80)>
    <InlineData(ImageDisplaySize.Fill, 100, 50, 80, 80)>
    Public Sub PictureIsDrawnAtItsDisplaySize(size As ImageDisplaySize, width As Integer, height As Integer, drawnWidth As Integer, drawnHeight As Integer)
        Using picture As New Bitmap(width, height), view As New BtPictureView With {.Size = New Size(80, 80)}
            ' The view is 80 by 80 with a margin of 0. Original keeps the picture size, even when
            ' larger than the view. Uniform scales by the smaller ratio, so 100 by 50 times 0.8
            ' gives 80 by 40. Fill stretches to 80 by 80.
            Assert.Equal(New Rectangle(0, 0, drawnWidth, drawnHeight), DrawUtility.GetImageDisplaySizeRectangle(size, picture, view, 0))
        End Using
    End Sub

    <Theory>
    <InlineData(Nothing, "（未設定）")>
    <InlineData("SATO", "SATO")>
    Public Sub SharedParameterLabelShowsTheStoredValue(stored As String, shown As String)
        ' The key is cleared first, so the Nothing case really finds no stored value.
        SharedParameterUtility.ClearSharedParameter("LabelTest")
        If stored IsNot Nothing Then
            ' The same text is passed as both the shown value and the logged value.
            SharedParameterUtility.UpdateSharedParameter("LabelTest", stored, stored)
        End If
        Using label As New BtSharedParameterLabel With {.SharedParameterKey = "LabelTest"}
            label.Reset()
            ' With nothing stored, the label shows its placeholder text while its log value stays
            ' empty.
            Assert.Equal(shown, label.Text)
            Assert.Equal(If(stored, ""), label.GetLogData(0))
        End Using
    End Sub

    <Fact>
    Public Sub StopWatchLogsItsTimesUnderItsName()
        Using watch As New BtStopWatch With {.Name = "Work"}
            ' Before any Start, both times log as 00:00:00.
            Assert.Equal({"00:00:00", "00:00:00"}, {watch.GetLogData(StopwatchData.StartTime), watch.GetLogData(StopwatchData.EndTime)})
            Assert.Equal({"Work_StartTime", "Work_EndTime", "Work_DifferentialTime"},
                         {watch.GetControlName(StopwatchData.StartTime), watch.GetControlName(StopwatchData.EndTime), watch.GetControlName(StopwatchData.DifferentialTime)})
            watch.Start()
            ' The second Start ends the timing: the end time is now set as well. With both calls
            ' in the same second, the difference is zero.
            watch.Start()
            Assert.Matches("^\d\d:\d\d:\d\d$", watch.GetLogData(StopwatchData.StartTime))
            Assert.Matches("^\d\d:\d\d:\d\d$", watch.GetLogData(StopwatchData.EndTime))
            Assert.Equal("00:00:00", watch.GetLogData(StopwatchData.DifferentialTime))
            watch.Clear()
            Assert.Equal("00:00:00", watch.GetLogData(StopwatchData.StartTime))

            ' Times are the terminal's clock.
            Try
                ' The terminal's clock is set to 01:02:03. The check allows the seconds to move on
                ' before Start reads it.
                TerminalClock.TimeOfDay = New Date(1, 1, 1, 1, 2, 3)
                watch.Start()
                Assert.StartsWith("01:02:0", watch.GetLogData(StopwatchData.StartTime))
                ' A day or more logs the 23:59:59 the label stops at, not the wrapped hours.
                TerminalClock.Today = TerminalClock.Today.AddDays(1)
                Assert.Equal("23:59:59", watch.GetLogData(StopwatchData.DifferentialTime))
                watch.Clear()
            Finally
                ' Both parts of the terminal's clock are put back to now, even when an assert
                ' fails.
                TerminalClock.Today = DateTime.Now
                TerminalClock.TimeOfDay = DateTime.Now
            End Try
        End Using
    End Sub

#End Region

End Class
