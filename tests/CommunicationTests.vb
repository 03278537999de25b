Imports System.IO
Imports System.Text
Imports JobExample

''' <summary>
''' Communication jobs through the example against the stand-ins, then the rules they
''' rest on: the real-time request contract (record quoting, batches, results in batches), the WLAN
''' status, retries, and the LR1 record layout. Each test points the stand-ins at fresh folders.
''' </summary>
Public Class CommunicationTests
    Implements IDisposable

    ''' <summary>
    ''' Every path the tests write under the temp folder hangs off this root, and the constructor
    ''' deletes the whole tree before each test, so no file survives from one test to the next.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bt_comm_tests")
    Private Shared ReadOnly HostDir As String = Path.Combine(Root, "host")
    ''' <summary>
    ''' The host database and the items database share the rq folder, which the constructor creates
    ''' through HostDb's directory so both files can be made there.
    ''' </summary>
    Private Shared ReadOnly HostDb As String = Path.Combine(Root, "rq", "host.db")
    Private Shared ReadOnly HostItems As String = Path.Combine(Root, "rq", "items.db")
    Private Shared ReadOnly Lr1Dir As String = Path.Combine(Root, "lr1")
    ''' <summary>
    ''' Drive 1 is a fixed terminal path outside Root, so files written there are not cleared by the
    ''' constructor and must be put back by the test that writes them.
    ''' </summary>
    Private Shared ReadOnly Drive1 As String = "\FlashDisk\BT_FILES\drv1\"
    ''' <summary>
    ''' The communication error log sits in the application directory, not under Root, so the
    ''' constructor deletes it separately and each test counts log lines from an empty file.
    ''' </summary>
    Private Shared ReadOnly ErrorLog As String = PathUtility.Combine(PathUtility.GetApplicationDirectory(), "_log_CommunicationError.txt")

    ''' <summary>Closes each communication error dialog as it comes up, counting them.</summary>
    Private WithEvents _dialogCloser As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Each test gets a new class instance, so this count starts at zero in every test and the
    ''' asserted dialog counts are per test.
    ''' </summary>
    Private _errorDialogs As Integer

    ''' <summary>
    ''' Per-test setup: every database handle is closed first so the folder tree can be deleted,
    ''' then the folders and environment settings are recreated from scratch.
    ''' </summary>
    Public Sub New()
        DbAccess.CloseAll()
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        Directory.CreateDirectory(HostDir)
        Directory.CreateDirectory(Path.GetDirectoryName(HostDb))
        Environment.SetEnvironmentVariable("BT_HOST_DIR", HostDir)
        Environment.SetEnvironmentVariable("BT_RQ_DB", HostDb)
        ' Each entry is a name and an address joined by "="; the first entry has an empty name,
        ' which the LR1 test relies on when it checks which units answer a search.
        Environment.SetEnvironmentVariable("BT_LR1_UNITS", "=0011AABBCC01;BT_BLUE_COMM_UNIT=0011AABBCC02;phone=0011AABBCC03")
        Environment.SetEnvironmentVariable("BT_LR1_OUT_DIR", Lr1Dir)
        ' A changed setting is taken at the next call: the WLAN starts closed and no request is enabled.
        Environment.SetEnvironmentVariable("BT_WLAN_STATUS", "")
        ' The status is read once while the setting is empty, before it is set to "0"; the value
        ' passed in is a literal, so nothing is read back here.
        Bt.CommLib.Wlan.btWLANGetStatus(0UI)
        Environment.SetEnvironmentVariable("BT_WLAN_STATUS", "0")
        ' The real-time connection is reached through a shared method, so a connection left open
        ' by an earlier test is dropped before this one starts.
        RealTimeConnectionController.Disconnect()
        File.Delete(ErrorLog)
        ' Messages stay disabled for the whole test and are turned back on in Dispose.
        MessageUtility.DisableMessage = True
        ' The timer runs until Dispose, so every communication error dialog shown during a test is
        ' closed and counted, however many come up.
        _dialogCloser.Start()
    End Sub

    ''' <summary>
    ''' Teardown undoes the constructor in reverse: the timer stops, messages come back, and both
    ''' pending error states are read and dropped so the next test's first check does not see this
    ''' test's error.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _dialogCloser.Stop()
        MessageUtility.DisableMessage = False
        ErrorManager.GetError()
        ErrorManager.GetCommunicationError()
        DbAccess.CloseAll()
    End Sub

    ''' <summary>
    ''' The open dialogs are copied to a list first, because closing a form removes it from
    ''' Application.OpenForms and would change the collection during the loop.
    ''' </summary>
    Private Sub DialogCloser_Tick(sender As Object, e As EventArgs) Handles _dialogCloser.Tick
        For Each dialog In Application.OpenForms.OfType(Of BtCommunicationErrorDialog_1)().ToList()
            dialog.Close()
            _errorDialogs += 1
        Next
    End Sub

    ''' <summary>Makes a table (all text columns) with its rows in an SQLite file through DbAccess.</summary>
    Private Shared Sub MakeTable(file As String, table As String, columns As String(), ParamArray rows As String()())
        ' A column spec is a name, optionally followed by a space and a type; "code text unique"
        ' gives the column "code" with type "text unique", while "code" alone gets "text".
        DbAccess.CreateTable(file, table, columns.Select(Function(c) New FieldTypePair(c.Split(" "c)(0), If(c.Contains(" "), c.Substring(c.IndexOf(" "c) + 1), "text"))))
        For Each row In rows
            ' Values are matched to columns by position, so every row must have at least as many
            ' values as there are columns.
            DbAccess.InsertRecord(file, table, columns.Select(Function(c, i) New FieldValuePair(c.Split(" "c)(0), row(i))).ToList())
        Next
        ' Any error from the create or the inserts fails the test here, before the table is used.
        Assert.Null(ErrorManager.GetError())
        ' The file is closed so later code can open it again or delete it, as the real-time test
        ' does with the host database.
        DbAccess.Close(file)
    End Sub

    ''' <summary>
    ''' Each row comes back as its values joined by "|", so a row ("A1", "apple") reads "A1|apple";
    ''' tests compare these strings or cut them apart again.
    ''' </summary>
    Private Shared Function Rows(file As String, table As String) As String()
        Using result = DbAccess.SelectValues(file, table, Nothing, Nothing)
            Dim lines = result.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) v.ToString()))).ToArray()
            ' The file is closed before returning, while the table is still held by the Using
            ' block.
            DbAccess.Close(file)
            Return lines
        End Using
    End Function

    ''' <summary>
    ''' EnterData runs only when the display check passes, because AndAlso short-circuits; the
    ''' result is True only if both steps succeed.
    ''' </summary>
    Private Shared Function Enter(box As BtTextBox, text As String) As Boolean
        box.Text = text
        Return box.CheckAndFixDisplayText() AndAlso box.EnterData()
    End Function

#Region " Jobs "

    <Fact>
    Public Sub FileTransferJobSendsTheDataFileReceivesMastersAndLogsAFailure()
        Using form = ShowForm()
            Dim format = JobDataScreen.DataFormat
            Dim jobScreen = form.Screens.OfType(Of JobDataScreen)().Single()
            ' The local job table is emptied first so the send below finds only the one record
            ' this test writes.
            DbAccess.DeleteRecord(format.PathWindowsLogDataBase, format.TableName, New List(Of FieldValuePair), False)
            Find(Of BtTextBox)(jobScreen, "BtTextBox_Code").Text = "A100"
            Find(Of BtTextBox)(jobScreen, "BtTextBox_Quantity").Text = "3"
            Assert.True(format.WriteJobData().IsSuccess)
            Dim screen = form.Screens.OfType(Of CommScreen)().Single()

            screen.SendDataFiles()
            Assert.StartsWith("送信: 1件", screen.ResultLabel.Text)
            ' The leading column of each host row is dropped and the next two are kept, so a host
            ' row whose second and third values are A100 and 3 compares as "A100|3".
            Assert.Equal({"A100|3"}, Rows(Path.Combine(HostDir, format.DataBaseName), format.TableName).Select(Function(r) String.Join("|", r.Split("|"c).Skip(1).Take(2))).ToArray())
            ' A successful send leaves the local table empty, which is why the second send reports
            ' zero.
            Assert.Equal(0, DbAccess.SelectCount(format.PathWindowsLogDataBase, format.TableName, Nothing, False, FilteringMatchType.ExactMatch))
            screen.SendDataFiles()
            Assert.StartsWith("送信: 0件", screen.ResultLabel.Text)

            ' Drive 1's masters are put back afterwards, so later tests and runs read real ones.
            Dim kept = CommScreen.MasterFiles.ToDictionary(Function(name) name, Function(name) If(File.Exists(Drive1 & name), File.ReadAllBytes(Drive1 & name), Nothing))
            Try
                For Each name In CommScreen.MasterFiles
                    ' Each master gets distinct content naming it, so the assertions below can
                    ' tell which file landed where.
                    File.WriteAllText(Path.Combine(HostDir, name), "master " & name)
                Next
                screen.ReceiveMasterFiles()
                Assert.StartsWith("受信: 2件", screen.ResultLabel.Text)
                Assert.Equal("master items.db", File.ReadAllText(Drive1 & "items.db"))
                Assert.Equal("master check.pkdat", File.ReadAllText(Drive1 & "check.pkdat"))
            Finally
                For Each pair In kept
                    If pair.Value Is Nothing Then File.Delete(Drive1 & pair.Key) Else File.WriteAllBytes(Drive1 & pair.Key, pair.Value)
                Next
            End Try

            ' No host: three attempts (two retries) logged, the error dialog shown, nothing received.
            Directory.Delete(HostDir, True)
            ' With the host folder gone, the receive cannot connect and must report zero and show
            ' the dialog once.
            screen.ReceiveMasterFiles()
            Assert.StartsWith("受信: 0件", screen.ResultLabel.Text)
            Assert.Equal(1, _errorDialogs)
            ' Each log line ends with a tab and the failing call with its code, so only the
            ' connect failures are counted here.
            Assert.Equal(3, File.ReadAllLines(ErrorLog).Count(Function(l) l.EndsWith(vbTab & "Connect(-3)")))
        End Using
    End Sub

    <Fact>
    Public Sub TransferMessagesWhenThereIsNothingToSendOrReceive()
        Dim sender As New BtSendDataFileControl(TransmissionRouteType.Lan, 0, 1000)
        ' With True, an empty list returns Nothing and leaves a message; with False, the later
        ' empty receive leaves none.
        Assert.Null(sender.Execute(New List(Of TransferFileNamePair), True))
        sender.Close()
        Assert.Equal("送信するデータがありません。", ErrorManager.GetError())
        Dim receiver As New BtReceiveMasterFileControl(TransmissionRouteType.Lan, 0, 1000)
        Assert.Null(receiver.Execute(Nothing, True))
        receiver.Close()
        Assert.Equal("取得するマスターファイルがありません。", ErrorManager.GetError())
        Assert.Null(receiver.Execute(Nothing, False))
        receiver.Close()
        Assert.Null(ErrorManager.GetError())
    End Sub

    ''' <summary>The real-time host: rtdata and rtcheck for the screens' records, pkmaster, and items.db's htdat.</summary>
    Private Shared Sub MakeHost()
        MakeTable(HostDb, "rtdata", {"code", "qty", "date"})
        MakeTable(HostDb, "rtcheck", {"voucher", "item", "qty"})
        ' Voucher V1 has two items and V2 has one, which is what the receive and check tests below
        ' expect in the fetched master.
        MakeTable(HostDb, "pkmaster", {"voucher", "item", "qty", "done"}, {"V1", "A1", "2", "0"}, {"V1", "A2", "1", "0"}, {"V2", "B1", "3", "0"})
        ' field1 is the code looked up, and field2 and field3 are what the real-time screen shows
        ' as name and price.
        MakeTable(HostItems, "htdat", {"field1", "field2", "field3"}, {"4901", "りんご", "120"}, {"4902", "みかん", "80"})
    End Sub

    <Fact>
    Public Sub RealTimeJobLooksUpWritesToTheHostKeepsRecordsWhenOutOfReachAndShowsHistory()
        MakeHost()
        Using form = ShowForm()
            Dim screen = form.Screens.OfType(Of RealTimeScreen)().Single()
            Dim format = RealTimeScreen.DataFormat
            DbAccess.DeleteRecord(format.PathWindowsLogDataBase, format.TableName, New List(Of FieldValuePair), False)

            ' Entering a code the host holds returns True and fills the name and price from htdat.
            Assert.True(Enter(screen.CodeBox, "4901"))
            Assert.Equal({"りんご", "120"}, {screen.NameLabel.Text, screen.PriceLabel.Text})
            ' The quantity entry finishes the record; the status line, not the return value, shows
            ' that it reached the host.
            Assert.False(Enter(screen.QuantityBox, "2"))
            Assert.StartsWith("ホストに記録: 4901 x2", screen.StatusLabel.Text)

            ' WLAN out of reach: the record stays on the terminal and the error dialog comes up.
            Environment.SetEnvironmentVariable("BT_WLAN_STATUS", "2")
            ' The code is set without Enter, so no lookup is made while the host is out of reach.
            screen.CodeBox.Text = "4902"
            Assert.False(Enter(screen.QuantityBox, "5"))
            Assert.StartsWith("端末に保存: 4902 x5", screen.StatusLabel.Text)
            ' The unsent count is the number of records kept on the terminal, one here.
            Assert.Equal("1", screen.UnsentLabel.Text)
            Assert.Equal(1, _errorDialogs)

            ' Back in reach (closed, opened by the request): the kept record goes first.
            Environment.SetEnvironmentVariable("BT_WLAN_STATUS", "0")
            screen.CodeBox.Text = "4901"
            Assert.False(Enter(screen.QuantityBox, "1"))
            Assert.Equal("0", screen.UnsentLabel.Text)
            ' The last column of each host row is cut off, so only code and quantity are compared,
            ' in the order they reached the host.
            Assert.Equal({"4901|2", "4902|5", "4901|1"}, Rows(HostDb, "rtdata").Select(Function(r) r.Substring(0, r.LastIndexOf("|"c))).ToArray())

            Dim history = form.Screens.OfType(Of RealTimeHistoryScreen)().Single()
            form.ShowJobScreen(form.Screens.IndexOf(history))
            ' The history shows the newest record first: of three records, the first shown has
            ' code 4901 and quantity 1, which is the last one sent.
            Assert.Equal("(1/3)", history.RecordLabel.Text)
            Assert.Equal("4901", history.RecordTable.OriginalDataSource.Rows(0)(1))
            Assert.Equal("1", history.RecordTable.OriginalDataSource.Rows(1)(1))

            ' A code the host lacks is refused; no host at all shows the error dialog.
            Assert.False(Enter(screen.CodeBox, "4999"))
            File.Delete(HostDb)
            ' Without a host the code entry is still accepted, but the name stays empty and a
            ' second error dialog is counted.
            Assert.True(Enter(screen.CodeBox, "4901"))
            Assert.Equal("", screen.NameLabel.Text)
            Assert.Equal(2, _errorDialogs)
        End Using
    End Sub

    <Fact>
    Public Sub RealTimeMasterCheckFetchesAVoucherSendsItsChecksAndTheReceiveListFetchesSeveral()
        MakeHost()
        ' Handles are closed so the kept-record file and the real-time master can be deleted, and
        ' the test starts without either.
        DbAccess.CloseAll()
        File.Delete(PathUtility.Combine(Drive1, "__data_RealTimeCheck.dat"))
        File.Delete(BtMasterCheckUtility.GetRealTimeMasterFilePath())
        Using form = ShowForm()
            Dim receive = form.Screens.OfType(Of RealTimeReceiveScreen)().Single()
            ' Two vouchers are put on the receive list, so one F1 must fetch the items of both.
            Enter(receive.VoucherBox, "V2")
            Enter(receive.VoucherBox, "V1")
            ' Out of reach, the receive asks nothing of the host and shows the error dialog.
            Environment.SetEnvironmentVariable("BT_WLAN_STATUS", "4")
            ' F1 starts the receive; with status 4 it fails before any request and shows the first
            ' dialog.
            receive.KeyAssignedAction(New KeyEventArgs(Keys.F1))
            Assert.Equal(1, _errorDialogs)
            Environment.SetEnvironmentVariable("BT_WLAN_STATUS", "0")
            receive.KeyAssignedAction(New KeyEventArgs(Keys.F1))
            Assert.Null(ErrorManager.GetError())
            Dim master = BtMasterCheckUtility.GetRealTimeMasterFilePath()
            ' The master's rows are cut to voucher and item and sorted, so the fetched order does
            ' not matter.
            Assert.Equal({"V1|A1", "V1|A2", "V2|B1"}, Rows(master, "pkdat").Select(Function(r) String.Join("|", r.Split("|"c).Take(2))).OrderBy(Function(r) r).ToArray())

            Dim screen = form.Screens.OfType(Of RealTimeCheckScreen)().Single()
            Assert.True(Enter(screen.VoucherBox, "V1"))
            ' Item A1 of V1 has quantity 2 in pkmaster, which is the remaining count shown.
            Assert.True(Enter(screen.ItemBox, "A1"))
            Assert.Equal("2", screen.RemainingLabel.Text)
            ' B1 belongs to V2, so it is refused under V1, and V9 is refused because no fetched
            ' voucher has that name.
            Assert.False(Enter(screen.ItemBox, "B1"))
            Assert.False(Enter(screen.VoucherBox, "V9"))

            ' Checked records go to the host and count as sent; out of reach, one is kept here and
            ' goes with the next record, still counted.
            Dim kept = PathUtility.Combine(Drive1, "__data_RealTimeCheck.dat")
            ' V2 has one item, B1 with quantity 3, so three checks of quantity 1 bring the
            ' remaining count from 3 to 0.
            Assert.True(Enter(screen.VoucherBox, "V2"))
            ' The second pass runs out of reach: its record is kept on the terminal yet counted,
            ' so remaining drops to 1; the third pass sends the kept record and then its own.
            For Each status In {"0", "2", "0"}
                Environment.SetEnvironmentVariable("BT_WLAN_STATUS", status)
                Assert.True(Enter(screen.ItemBox, "B1"))
                Enter(screen.QuantityBox, "1")
                If status = "2" Then
                    Assert.Single(Rows(kept, "JobData"))
                    Assert.Equal("1", screen.RemainingLabel.Text)
                End If
            Next
            ' Two dialogs: one from the failed receive earlier and one from the check made out of
            ' reach.
            Assert.Equal(2, _errorDialogs)
            Assert.Equal({"V2|B1|1", "V2|B1|1", "V2|B1|1"}, Rows(HostDb, "rtcheck"))
            Assert.Empty(Rows(kept, "JobData"))
            Assert.Equal("0", screen.RemainingLabel.Text)
        End Using
    End Sub

    <Fact>
    Public Sub WlanConnectOpensAClosedWlan()
        Using form = ShowForm()
            Dim screen = form.Screens.OfType(Of RealTimeScreen)().Single()
            ' F1 on the real-time screen opens the WLAN; the status read afterwards is 1, where
            ' the constructor left it at 0.
            screen.KeyAssignedAction(New KeyEventArgs(Keys.F1))
            Assert.Equal("無線LAN: 接続", screen.StatusLabel.Text)
            Dim status As UInteger
            Bt.CommLib.Wlan.btWLANGetStatus(status)
            Assert.Equal(1UI, status)
        End Using
    End Sub

    <Fact>
    Public Sub Lr1JobSearchesConnectsSavesTheAddressSendsAndDisconnects()
        ' The saved address starts empty, so connecting with any address counts as a change and
        ' asks to save.
        BtLr1BdAddressManager.ClearBdAddress()
        Using form = ShowForm()
            Dim screen = form.Screens.OfType(Of Lr1Screen)().Single()
            form.ShowJobScreen(form.Screens.IndexOf(screen))
            Assert.Equal("未接続", screen.ConnectionResultLabel.Text)

            ' Units with an empty name or the unit's name answer; "phone" is not listed.
            screen.SearchButton.PerformClick()
            ' The results follow the order of BT_LR1_UNITS, and the first address found is put in
            ' the box.
            Assert.Equal({"0011AABBCC01", "0011AABBCC02"}, screen.SearchResultTableView.OriginalDataSource.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToArray())
            Assert.Equal("0011AABBCC01", screen.BdAddressTextBox.Text)

            ' A tap on an address (shown after the row number) puts it in the box, also when tapped again.
            Dim cell = screen.SearchResultTableView.GetCellBounds(1, 1)
            For tap = 1 To 2
                ' OnMouseDown is protected, so it is called through reflection, with a point two
                ' pixels inside the cell; the second pass checks that a repeated tap still fills
                ' the box.
                GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(screen.SearchResultTableView, {New MouseEventArgs(MouseButtons.Left, 1, cell.X + 2, cell.Y + 2, 0)})
                Assert.Equal("0011AABBCC02", screen.BdAddressTextBox.Text)
            Next
            screen.BdAddressTextBox.Text = "0011AABBCC01"

            ' A changed address asks to save it (the default answer, Yes, saves it).
            screen.ConnectButton.PerformClick()
            ' Pending messages are processed so the connection label is updated before it is read.
            Application.DoEvents()
            Assert.Equal("接続中", screen.ConnectionResultLabel.Text)
            Assert.Equal("0011AABBCC01", BtLr1BdAddressManager.GetBdAddress())

            Assert.True(Enter(screen.DataBox, "ABC"))
            ' The size 7 counts "LR1,ABC": the three-byte ID, one separator and the three data
            ' bytes.
            Assert.Equal("送信: 7,LR1,ABC", screen.SentLabel.Text)
            ' The unit receives the record framed by the STX and ETX control characters, encoded
            ' as ASCII.
            Assert.Equal(Encoding.ASCII.GetBytes(ChrW(2) & "7,LR1,ABC" & ChrW(3)), File.ReadAllBytes(Path.Combine(Lr1Dir, "0011AABBCC01.dat")))

            screen.DisconnectButton.PerformClick()
            Application.DoEvents()
            Assert.Equal("未接続", screen.ConnectionResultLabel.Text)

            ' An unknown unit: the connect fails and is logged, nothing is saved.
            screen.BdAddressTextBox.Text = "0011AABBCC09"
            screen.ConnectButton.PerformClick()
            Assert.Equal("未接続", screen.ConnectionResultLabel.Text)
            Assert.Equal("0011AABBCC01", BtLr1BdAddressManager.GetBdAddress())
            Assert.EndsWith(vbTab & "Connect(-2)", File.ReadAllLines(PathUtility.Combine(PathUtility.GetApplicationDirectory(), "_log_BluetoothError.txt"))(0))
        End Using
    End Sub

#End Region

#Region " Real-time request contract "

    ''' <summary>
    ''' Terms come in threes: field index, value and match type; a count not divisible by three
    ''' makes the loop read past the end of the array.
    ''' </summary>
    Private Shared Function Conditions(isOr As Boolean, ParamArray terms As Object()) As ConditionCollection
        Dim collection As New ConditionCollection(isOr)
        For i As Integer = 0 To terms.Length - 1 Step 3
            collection.AddCondition(CInt(terms(i)), CStr(terms(i + 1)), CType(terms(i + 2), FilteringMatchType))
        Next
        Return collection
    End Function

    <Fact>
    Public Sub RecordsAreQuotedOnTheWayOutAndParsedOnTheWayBack()
        MakeTable(HostDb, "t", {"a", "b", "c"})
        Dim values = {"say ""hi""", "a,b", ""}
        ' Call is needed to use a method of a New expression as a statement.
        Call New RealTimeConnectionController().SendJobData("t", values.Select(Function(v, i) New FieldValuePair("f" & i, v)).ToList())
        Assert.False(ErrorManager.GetCommunicationError())
        ' The quote, the comma and the empty value all arrive unchanged in the host table.
        Assert.Equal({"say ""hi""|a,b|"}, Rows(HostDb, "t"))
        ' Fields are asked for in the order 1 then 0, and the result names its columns by
        ' position, field1 then field2, not by source index.
        Using result = New RealTimeConnectionController().SelectMultiple(String.Empty, "t", New List(Of Integer) From {1, 0}, Nothing, -1)
            Assert.Equal({"field1", "field2"}, result.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray())
            Assert.Equal({"a,b", "say ""hi"""}, result.Rows(0).ItemArray.Cast(Of String)().ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SelectsMatchByConditionsOrGroupsAndLimitsAndCount()
        MakeTable(HostDb, "t", {"code", "name"}, {"A1", "apple"}, {"A2", "apricot"}, {"B1", "banana"}, {"B2", "pineapple"})
        Dim controller As New RealTimeConnectionController()
        Dim codes = Function(table As DataTable) table.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToArray()
        ' Forward match on the name: apple and apricot start with "ap", pineapple does not.
        Using result = controller.SelectMultiple("", "t", Nothing, New List(Of ConditionCollection) From {Conditions(False, 1, "ap", FilteringMatchType.ForwardMatch)}, -1)
            Assert.Equal({"A1", "A2"}, codes(result))
        End Using
        ' With OR, names ending in "apple" give A1 and B2, and the code condition adds B1, all in
        ' table order.
        Using result = controller.SelectMultiple("", "t", Nothing, New List(Of ConditionCollection) From {Conditions(True, 1, "apple", FilteringMatchType.BackwardMatch, 0, "B1", FilteringMatchType.ExactMatch)}, -1)
            Assert.Equal({"A1", "B1", "B2"}, codes(result))
        End Using
        ' Two collections must both hold: only banana contains "an", and B1 is among the codes
        ' allowed, so one row is left.
        Using result = controller.SelectMultiple("", "t", Nothing, New List(Of ConditionCollection) From {Conditions(False, 1, "an", FilteringMatchType.PartialMatch), Conditions(True, 0, "A1", FilteringMatchType.ExactMatch, 0, "B1", FilteringMatchType.ExactMatch)}, -1)
            Assert.Equal({"B1"}, codes(result))
        End Using
        ' The limit keeps the first three rows in table order.
        Using result = controller.SelectMultiple("", "t", Nothing, Nothing, 3)
            Assert.Equal({"A1", "A2", "B1"}, codes(result))
        End Using
        Dim count = controller.SelectCount("", "t", Nothing, New List(Of ConditionCollection) From {Conditions(False, 0, "A", FilteringMatchType.ForwardMatch)})
        ' Codes A1 and A2 start with "A", so the count is 2 and the highest matching record ID is
        ' 2.
        Assert.Equal({2, 2}, {count.Count, count.MaxRecordId})
        ' SELECT_ONE counts back from the newest record up to the given ID.
        Using result = controller.SelectOne("", "t", Nothing, Nothing, 3, 1)
            Assert.Equal({"A2"}, codes(result))
        End Using
    End Sub

    <Fact>
    Public Sub ResultsOfManyRecordsArriveInBatchesAndAllReachTheTable()
        ' One hundred rows are enough to come back in several batches, and the assert checks both
        ' that none are lost and that their order is kept.
        MakeTable(HostDb, "t", {"n"}, Enumerable.Range(1, 100).Select(Function(i) {i.ToString()}).ToArray())
        Using result = New RealTimeConnectionController().SelectMultiple("", "t", Nothing, Nothing, -1)
            Assert.Equal(Enumerable.Range(1, 100).Select(Function(i) i.ToString()).ToArray(), result.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' Kept records go in batches of up to 36 records and 30000 bytes before the new one; a batch the
    ''' host refuses stops the rest, and SentLocalDataMaxRowId names the last record that arrived.
    ''' </summary>
    <Theory>
    <InlineData(10, 36)>
    <InlineData(998, 30)>
    Public Sub KeptRecordsGoInBatchesAndARefusedBatchStopsTheRest(size As Integer, batch As Integer)
        Dim format As New BtDataFormatControl("CommBatch", "commbatch", False, 0, 0)
        Using box As New BtTextBox With {.Name = "Code"}
            format.AddLogItem(New LogItemScreenData("コード", "Job", "Screen", box, False, False, 0))
            DbAccess.CloseAll()
            File.Delete(format.PathWindowsLogDataBase)
            format.CreateLogFormatInfo()
            For i As Integer = 1 To 40
                ' Codes 01 to 40 are padded with x to the given size; at size 10, 36 records make
                ' 360 bytes, so the record limit cuts the batch, while at 998, 30 records make
                ' 29,940 bytes and a 31st would pass 30,000.
                box.Text = i.ToString("D2").PadRight(size, "x"c)
                Assert.True(format.WriteJobData().IsSuccess)
            Next
            ' The host refuses record 38 (its code is taken), so the batch holding it fails.
            MakeTable(HostDb, "commbatch", {"code text unique"}, {"38".PadRight(size, "x"c)})
            format.OutputDestination = DataLocation.Remote
            box.Text = "new"
            Dim result = format.WriteJobData()
            Assert.False(result.IsSuccess)
            Assert.True(ErrorManager.GetCommunicationError())
            Assert.Equal(batch, result.SentDataMaxRowId)
            ' The host holds the accepted batch plus the one row made here.
            Assert.Equal(batch + 1, Rows(HostDb, "commbatch").Length)
            format.DeleteJobData(result.SentDataMaxRowId)
            ' Deleting up to the last accepted record leaves the rest on the terminal: 4 at size
            ' 10, 10 at size 998.
            Assert.Equal(40 - batch, DbAccess.SelectCount(format.PathWindowsLogDataBase, format.TableName, Nothing, False, FilteringMatchType.ExactMatch))
        End Using
    End Sub

    <Fact>
    Public Sub WlanStatusTwoFourOrFiveStopsEveryRealTimeJobBeforeAnyRequest()
        MakeHost()
        ' Each of these statuses must fail both the master fetch and the remote search.
        For Each status In {"2", "4", "5"}
            Environment.SetEnvironmentVariable("BT_WLAN_STATUS", status)
            Dim info As New UserMasterDataInformation() With {.UserMasterTableName = "pkmaster", .VoucherFieldIndex = 0}
            BtMasterCheckUtility.UpdateMasterFileByRealTime(CommunicationErrorDisplayMode.Always, New List(Of String) From {"V1"}, info, PathUtility.Combine(Drive1, "__data_CommWlan.dat"), True)
            Assert.True(ErrorManager.GetCommunicationError())
            Dim search As New BtSearchViewMasterControl()
            Using box As New BtTextBox With {.Text = "4901"}, label As New BtLabel()
                search.Initialize(New List(Of SearchViewConditionItem) From {New SearchViewConditionItem("field1", box)}, New List(Of SearchViewDisplayItem) From {New SearchViewDisplayItem("field2", label, 0)}, StorageDestination.Drive1, "items.db", True, DataLocation.Remote)
                search.Execute()
                Assert.True(ErrorManager.GetCommunicationError())
                ' The remote search fails, so the label stays empty.
                Assert.Equal("", label.Text)
            End Using
            Dim enabled, opt As Integer
            Bt.CommLib.RQMgr.btRQGetEnable(enabled, opt)
            ' The request is never enabled, which shows the jobs stop before any request is made.
            Assert.Equal(0, enabled)
        Next
        ' Closed (0) is opened by the request itself, and the same calls then reach the host.
        Environment.SetEnvironmentVariable("BT_WLAN_STATUS", "0")
        BtMasterCheckUtility.UpdateMasterFileByRealTime(CommunicationErrorDisplayMode.Always, New List(Of String) From {"V1"}, New UserMasterDataInformation() With {.UserMasterTableName = "pkmaster", .VoucherFieldIndex = 0}, PathUtility.Combine(Drive1, "__data_CommWlan.dat"), True)
        Assert.False(ErrorManager.GetCommunicationError())
        ' The connection opened by the last request is closed so it does not carry over.
        RealTimeConnectionController.Disconnect()
    End Sub

#End Region

#Region " Retries and the LR1 record "

    <Fact>
    Public Sub TransfersTryOnceMoreForEachRetryAndLogEachFailure()
        Dim controller As New TransmissionController()
        ' Nothing has been started yet, so this connect fails, and it writes no log line, as the
        ' log assert below shows.
        Assert.False(controller.Connect(TransmissionRouteType.Lan, 1000, 2))
        Assert.True(controller.StartTransmitting())
        ' A second start fails, and so does a start from a new controller, so only one transfer
        ' can be started at a time, across instances.
        Assert.False(controller.StartTransmitting())
        Assert.False(New TransmissionController().StartTransmitting())
        Assert.True(controller.Connect(TransmissionRouteType.Lan, 1000, 2))
        ' Retry 1 makes two failed puts, and retry 0 one failed get, each logged.
        Assert.False(controller.PutFile(New TransferFileNamePair("1:nofile.dat", "nofile.dat"), 1000, 1))
        Assert.False(controller.GetFile(New TransferFileNamePair("1:nofile.dat", "nofile.dat"), 1000, 0))
        controller.Disconnect(1000, 0)
        Directory.Delete(HostDir)
        ' Retry 3 means four attempts, each logged as Connect(-3).
        Assert.False(controller.Connect(TransmissionRouteType.UsbCom, 1000, 3))
        controller.FinishTransmitting()
        ' Each line is cut to the text after its last tab and reversed, so the array runs from
        ' oldest to newest.
        Dim logged = File.ReadAllLines(ErrorLog).Select(Function(l) l.Substring(l.LastIndexOf(vbTab) + 1)).Reverse().ToArray()
        Assert.Equal({"PutFile(-4)", "PutFile(-4)", "GetFile(-4)", "Connect(-3)", "Connect(-3)", "Connect(-3)", "Connect(-3)"}, logged)
        ' The log keeps the newest 100 lines, newest first.
        For i As Integer = 1 To 120
            TransmissionLogUtility.WriteLog("_log_CommunicationError.txt", "line" & i)
        Next
        Dim lines = File.ReadAllLines(ErrorLog)
        Assert.Equal(100, lines.Length)
        ' After 120 writes only 100 lines remain, and the first line is the last one written.
        Assert.EndsWith(vbTab & "line120", lines(0))
    End Sub

    Private Shared Function Record(control As BtLr1OutputDataControl) As String
        Dim bytes = control.GetOutputData()
        Assert.Null(ErrorManager.GetError())
        ' Records are decoded as Shift JIS, the encoding the LR1 output uses here.
        Return Encoding.GetEncoding("shift_jis").GetString(bytes)
    End Function

    <Fact>
    Public Sub Lr1RecordCountsItsSizeSeparatesQuotesAndPads()
        ' The box text holds one quote, which tests the doubling when quotes are turned on.
        Using box As New BtTextBox With {.Text = "A""B"}
            Dim control As New BtLr1OutputDataControl(Lr1Output.None)
            control.AddLogItem(New Lr1DataItemSendDataSize())
            control.AddLogItem(New Lr1DataItemFixedString("ID", "LR1"))
            control.AddLogItem(New Lr1DataItemScreenData("Job", "Screen", box, False, False, 0))
            ' The size counts the bytes after it (separators and quotes included, its own not).
            Assert.Equal("7,LR1,A""B", Record(control))
            control.GetLogItem(2).OutputDoubleQuotation = True
            ' Quoting doubles the inner quote and wraps the value, "A""B" at six bytes, so the
            ' size becomes 3 + 1 + 6 = 10.
            Assert.Equal("10,LR1,""A""""B""", Record(control))
            control.SeparatorType = LogSeparatorType.Tab
            ' A tab is one byte like the comma, so the size stays 10.
            Assert.Equal("10" & vbTab & "LR1" & vbTab & """A""""B""", Record(control))

            ' Fixed length: each item padded to its digits, no separators, no quotes.
            control.RecordType = DataLength.Fixed
            control.GetLogItem(0).OutputDigit = 4
            control.GetLogItem(0).PaddingType = LogPaddingType.Zero
            control.GetLogItem(1).OutputDigit = 5
            control.GetLogItem(1).DataAlignType = DataAlign.Left
            control.GetLogItem(2).OutputDigit = 2
            ' Now "LR1  " (5 bytes) plus "A"" (cut to 2) make the size 7, zero-padded to four
            ' digits; quoting is not applied in fixed records.
            Assert.Equal("0007LR1  A""", Record(control))
        End Using
    End Sub

    <Fact>
    Public Sub Lr1RecordIsCutAt7680BytesOfData()
        Using box As New BtTextBox With {.Text = New String("X"c, 8000)}
            Dim control As New BtLr1OutputDataControl(Lr1Output.None)
            control.AddLogItem(New Lr1DataItemSendDataSize())
            control.AddLogItem(New Lr1DataItemFixedString("ID", "LR1"))
            control.AddLogItem(New Lr1DataItemScreenData("Job", "Screen", box, False, False, 0))
            ' The 8000 characters are cut to fit rather than the record being refused.
            Dim text = Record(control)
            ' 4 + 3 + 7673 bytes of data make 7680; the two separators come on top.
            Assert.Equal("7677,LR1," & New String("X"c, 7673), text)
        End Using
    End Sub

#End Region

End Class
