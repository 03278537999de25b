' Implements a screen that searches for nearby Bluetooth devices, lets the user pick or type a
' device address, and connects to or disconnects from it through a shared connection controller. A
' search fills a one-column table of addresses and copies the first result into the address text
' box. Selecting or tapping a row also copies that row's address into the text box. Connect reads
' the text box, then asks whether to save the address if it differs from the stored one. The
' controller must be assigned before the screen is shown, because the handlers use it without a
' null check.
Imports System.Collections.Generic

''' <summary>
''' LR1接続確認画面
''' </summary>
Partial Public Class BtLr1ConnectionConfirmScreen
    Inherits BtScreen

    ''' <summary>
    ''' LR1接続確認画面のコンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' 検索件数
    ''' </summary>
    Private Const SEARCH_MAX As Integer = 3

    ''' <summary>
    ''' 接続先検索結果テーブルのカラム数
    ''' </summary>
    Private Const SEARCH_RESULT_TABLE_COLUMN_MAX As Integer = 1
    ''' <summary>
    ''' Zero-based index of the address column, which is the only column the table builds
    ''' (SEARCH_RESULT_TABLE_COLUMN_MAX is 1).
    ''' </summary>
    Private Const SEARCH_RESULT_COLUMN_ADDRESS_INDEX As Integer = 0

    '''--------------------------------------------------------------------
    ' コントロール
    '''--------------------------------------------------------------------
    ''' <summary>
    ''' 検索ボタン
    ''' </summary>
    Private WithEvents _searchButton As BtButton

    ''' <summary>
    ''' 検索ボタン
    ''' </summary>
    Public Property SearchButton() As BtButton
        Get
            Return _searchButton
        End Get
        Set(ByVal value As BtButton)
            _searchButton = value
        End Set
    End Property

    ''' <summary>
    ''' 検索結果テーブルビュー
    ''' </summary>
    Private WithEvents _searchResultTableView As BtTableView
    Public Property SearchResultTableView() As BtTableView
        Get
            Return _searchResultTableView
        End Get
        Set(ByVal value As BtTableView)
            _searchResultTableView = value
        End Set
    End Property

    ''' <summary>
    ''' 接続先アドレス入力
    ''' </summary>
    Private WithEvents _bdAddressTextBox As BtLr1BdAddressTextBox
    Public Property BdAddressTextBox() As BtLr1BdAddressTextBox
        Get
            Return _bdAddressTextBox
        End Get
        Set(ByVal value As BtLr1BdAddressTextBox)
            _bdAddressTextBox = value
        End Set
    End Property

    ''' <summary>
    ''' 接続ボタン
    ''' </summary>
    Private WithEvents _connectButton As BtButton
    Public Property ConnectButton() As BtButton
        Get
            Return _connectButton
        End Get
        Set(ByVal value As BtButton)
            _connectButton = value
        End Set
    End Property

    ''' <summary>
    ''' 切断ボタン
    ''' </summary>
    Private WithEvents _disconnectButton As BtButton
    Public Property DisconnectButton() As BtButton
        Get
            Return _disconnectButton
        End Get
        Set(ByVal value As BtButton)
            _disconnectButton = value
        End Set
    End Property

    ''' <summary>
    ''' 接続結果ラベル
    ''' </summary>
    Private WithEvents _connectionResultLabel As BtLabel
    Public Property ConnectionResultLabel() As BtLabel
        Get
            Return _connectionResultLabel
        End Get
        Set(ByVal value As BtLabel)
            _connectionResultLabel = value
            ' A null assignment is stored as is and the flag step is skipped, so the label can be
            ' cleared without an exception.
            If IsNothing(_connectionResultLabel) Then
                Return
            End If
            ' 画面固定ラベル
            _connectionResultLabel.IsPartOfControl = True
        End Set
    End Property

    ''' <summary>
    ''' LR1接続コントローラ
    ''' </summary>
    Private _btLr1ConnectionController As BtLr1ConnectionController = Nothing
    ''' <summary>
    ''' Subclasses supply the controller through this property. OnShown, search, connect and
    ''' disconnect all dereference the field directly, so it must be set before any of them runs.
    ''' </summary>
    Protected Property BtLr1ConnectionController() As BtLr1ConnectionController
        Get
            Return _btLr1ConnectionController
        End Get
        Set(ByVal value As BtLr1ConnectionController)
            _btLr1ConnectionController = value
        End Set
    End Property

    ''' <summary>
    ''' 画面表示を初期化する
    ''' </summary>
    Public Overrides Sub OnShown()
        ' 検索結果を初期化する
        UpdateSearchResult(New List(Of BluetoothDevice))

        ' 接続ラベルを初期化する
        UpdateConnectionStateLabelCore()
    End Sub

    ''' <summary>
    ''' 切断する
    ''' </summary>
    Protected Sub Disconnect()
        ' 切断
        _btLr1ConnectionController.Disconnect()
        ErrorManager.GetCommunicationError()
    End Sub

    ''' <summary>
    ''' 接続状態を更新する
    ''' </summary>
    Protected Sub UpdateConnectionStateLabel()
        If IsNothing(_connectionResultLabel) Then
            Return
        End If
        ' Control.Invoke runs the update synchronously on the thread that owns the control, so
        ' callers on other threads can refresh the label. The null check is needed because the
        ' core routine writes to the label without checking it.
        Invoke(New System.Action(AddressOf UpdateConnectionStateLabelCore))
    End Sub

    ''' <summary>
    ''' 接続状態を更新する
    ''' </summary>
    Private Sub UpdateConnectionStateLabelCore()
        ' Shows "未接続" unless the controller reports IsConnecting. OnShown calls this directly, so
        ' the label and controller must already be assigned at that point.
        Dim state As String = "未接続"
        If _btLr1ConnectionController.IsConnecting Then
            state = "接続中"
        End If
        _connectionResultLabel.Text = state
    End Sub

    ''' <summary>
    ''' 検索結果を更新する
    ''' </summary>
    ''' <param name="results">検索結果</param>
    Private Sub UpdateSearchResult(ByVal results As IEnumerable(Of BluetoothDevice))
        If IsNothing(_searchResultTableView) Then
            Return
        End If
        ' Replaces the whole data source rather than appending, so each search discards earlier
        ' rows. OnShown passes an empty list, which leaves a table with its column but no rows.
        _searchResultTableView.OriginalDataSource = CreateSearchResultTable(results)
        _searchResultTableView.UpdateData(True)
    End Sub

    ''' <summary>
    ''' 検索結果テーブルを作成する
    ''' </summary>
    ''' <param name="results">検索結果</param>
    Private Function CreateSearchResultTable(ByVal results As IEnumerable(Of BluetoothDevice)) As DataTable
        Dim table As DataTable = New DataTable()
        Dim column As DataColumn = Nothing
        ' Builds SEARCH_RESULT_TABLE_COLUMN_MAX string columns, which is one column here, so index
        ' 0 matches SEARCH_RESULT_COLUMN_ADDRESS_INDEX.
        For i As Integer = 0 To SEARCH_RESULT_TABLE_COLUMN_MAX - 1 Step 1
            column = table.Columns.Add()
            column.DataType = GetType(String)
        Next
        Dim result As BluetoothDevice
        For Each result In results
            ' Each device becomes one row holding only its BdAddress. Three devices give three
            ' rows, in the order the controller returned them.
            table.Rows.Add(result.BdAddress)
        Next
        Return table
    End Function

    ''' <summary>
    ''' 選択アドレスを表示
    ''' </summary>
    Private Sub DisplaySelectedBdAddress()
        If IsNothing(_searchResultTableView) Then
            Return
        End If
        Try
            Dim bdAddress As String
            Dim rowIndex As Integer = _searchResultTableView.CurrentRowIndex
            ' A negative index means no row is current, and the text box keeps its current text.
            If rowIndex < 0 Then Return
            ' Any exception from reading the cell is caught below and leaves the text box
            ' unchanged.
            bdAddress = CType(_searchResultTableView.GetCellData(SEARCH_RESULT_COLUMN_ADDRESS_INDEX, rowIndex), String)
            _bdAddressTextBox.Text = bdAddress
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' 検索ボタンクリック時
    ''' </summary>
    ''' <param name="sender">イベント送信元オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    Private Sub SearchButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles _searchButton.Click
        ' 接続するデバイスを検索する
        Dim searchResults As List(Of BluetoothDevice) = _btLr1ConnectionController.Search(SEARCH_MAX)
        ' 通信エラー確認
        Dim communicationError As Boolean = ErrorManager.GetCommunicationError()

        ' The error text is read after the communication flag. In VB, a string compared with
        ' Nothing is compared as an empty string, so both a null and an empty message skip the
        ' dialog.
        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If
        ' 通信が正常 または 中止であるなら
        If Not communicationError _
        And Not _btLr1ConnectionController.IsCanceled Then
            ' 検索結果を更新する
            UpdateSearchResult(searchResults)
            ' Runs only when the search had no communication error and was not canceled. For
            ' example, with three devices found, the table shows three rows and the text box gets
            ' the first row's address. With zero devices, the text box is left as it was.
            If 0 < searchResults.Count() Then
                _bdAddressTextBox.Text = searchResults(0).BdAddress
            End If
        End If
    End Sub

    ''' <summary>
    ''' テーブルのカレントセルが変わった時
    ''' </summary>
    ''' <param name="sender">イベント送信元オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    Private Sub SearchResultTableView_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles _searchResultTableView.CurrentCellChanged
        ' Keyboard or programmatic moves of the current cell copy the address in the same way a
        ' tap does.
        DisplaySelectedBdAddress()
    End Sub

    ''' <summary>
    ''' テーブルのセル入力が行われた時
    ''' </summary>
    ''' <param name="sender">イベント送信元オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    Private Sub SearchResultTableView_DataInput(ByVal sender As Object, ByVal e As EventArgs) _
        Handles _searchResultTableView.DataInput
        ' Cell input is routed through the same copy, so the text box follows the row the grid
        ' considers current.
        DisplaySelectedBdAddress()
    End Sub

    ''' <summary>
    ''' クリックされた時
    ''' </summary>
    ''' <param name="sender">イベント送信元オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    Private Sub SearchResultTableView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles _searchResultTableView.MouseDown
        Dim hti As DataGrid.HitTestInfo
        hti = _searchResultTableView.HitTest(e.X, e.Y)
        ' Only a tap on a cell copies its row's address. Header or empty-area taps leave the text
        ' box alone. The tapped column is not the data column: a row number may be shown first.
        If hti.Type = DataGrid.HitTestType.Cell Then
            _bdAddressTextBox.Text = CType(_searchResultTableView.GetCellData(SEARCH_RESULT_COLUMN_ADDRESS_INDEX, hti.Row), String)
        End If
    End Sub

    ''' <summary>
    ''' 接続ボタンがクリックされた時
    ''' </summary>
    ''' <param name="sender">イベント送信元オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    Private Sub ConnectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles _connectButton.Click
        ' Without the text box there is no address to connect to, so the click does nothing.
        If IsNothing(_bdAddressTextBox) Then
            Return
        End If
        ' 入力された通信先アドレスを取得
        Dim connectionDestination As String = _bdAddressTextBox.Text
        ' 接続
        Dim canceled As Boolean = _btLr1ConnectionController.Connect(connectionDestination)
        Dim communicationError As Boolean = ErrorManager.GetCommunicationError()
        ' The save prompt is allowed only when the connection neither failed nor was canceled.
        Dim showsMessage As Boolean = Not communicationError And Not canceled

        ' A canceled connect exits before the stored address is read or compared.
        If canceled Then
            Return
        End If
        ' The comparison ignores letter case. For example, "ab12" and "AB12" count as the same
        ' address and give no prompt, while "AB13" against a saved "AB12" does prompt.
        Dim connectionDestinationUpperCase = connectionDestination.ToUpper()
        Dim savedDestinationUpperCase = BtLr1BdAddressManager.GetBdAddress().ToUpper()
        If showsMessage AndAlso connectionDestinationUpperCase <> savedDestinationUpperCase Then
            ' Yes is the default button, so confirming the dialog directly saves the new address.
            Dim dialogResult = MessageUtility.ShowMessage("接続先が変更されています。保存しますか？", String.Empty, _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Exclamation, _
                MessageBoxDefaultButton.Button1)
            If dialogResult = System.Windows.Forms.DialogResult.Yes Then
                ' Saves the address exactly as typed, not the upper-cased copy used for the
                ' comparison.
                BtLr1BdAddressManager.SetBdAddress(connectionDestination)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 切断ボタンがクリックされた時
    ''' </summary>
    ''' <param name="sender">イベント送信元オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    Private Sub DisconnectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles _disconnectButton.Click
        ' 切断
        Disconnect()
    End Sub

End Class
