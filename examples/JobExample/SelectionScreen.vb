''' <summary>
''' Selection job: worker (shared parameter), place from a drop-down over
''' PlaceMaster.dat, kind by radio buttons, item code looked up in ItemMaster.dat and counted up,
''' quantity. Each record goes to __data_SelectionJob.dat; after the quantity, focus goes back to
''' the item and the item and quantity are reset.
''' </summary>
Public Class SelectionScreen
    Inherits BtScreen

    ''' <summary>
    ''' Holds one instance per screen. The constructor appends its columns and then calls
    ''' CreateLogFormatInfo.
    ''' </summary>
    Private ReadOnly _dataFormat As New BtDataFormatControl("SelectionJob", "selection.csv", False, 0, 0)

    Public Sub New()
        InitializeComponent()

        ' These components are initialized only after InitializeComponent has wired their
        ' controls. The focus controller receives the Controls and BtComponents collections that
        ' were filled there, so keep this order.
        Me.BtRadioButtonGroup_Kind.Initialize()
        Me.BtInputItemCountControl_Item.Initialize()
        Me.BtFocusTransitionController_Quantity.Initialize(Me.Controls, Me.BtComponents)

        ' Columns are added in record order: worker, place, kind, item code, item name, quantity.
        ' BtLookUpBox_Item is added twice, with index 0 for the code and 1 for the name.
        ' WriteRecord also reads its name with GetLogData(1).
        _dataFormat.AddLogItem(New LogItemScreenData("作業者", "JobExample", Me.Name, Me.BtTextBox_Worker, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("場所", "JobExample", Me.Name, Me.BtDropDownBox_Place, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("区分", "JobExample", Me.Name, Me.BtRadioButtonGroup_Kind, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("品目", "JobExample", Me.Name, Me.BtLookUpBox_Item, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("品名", "JobExample", Me.Name, Me.BtLookUpBox_Item, False, False, 1))
        _dataFormat.AddLogItem(New LogItemScreenData("数量", "JobExample", Me.Name, Me.BtInputItemCountControl_Item, False, False, 0))
        _dataFormat.CreateLogFormatInfo()
        ErrorManager.GetError()
    End Sub

    ''' <summary>The job's record format, for the tests.</summary>
    Public ReadOnly Property DataFormat As BtDataFormatControl
        Get
            ' Returns the same instance on every call, so the caller sees the columns built in the
            ' constructor.
            Return _dataFormat
        End Get
    End Property

    Private Sub InitializeComponent()
        Me.BtLabel_Title = New BtLabel()
        Me.BtLabel_WorkerCaption = New BtLabel()
        Me.BtTextBox_Worker = New BtTextBox()
        Me.BtLabel_PlaceCaption = New BtLabel()
        Me.BtDropDownBox_Place = New BtDropDownBox()
        Me.BtRadioButton_In = New BtRadioButton()
        Me.BtRadioButton_Out = New BtRadioButton()
        Me.BtRadioButton_Stock = New BtRadioButton()
        Me.BtRadioButtonGroup_Kind = New BtRadioButtonGroup()
        Me.BtLabel_ItemCaption = New BtLabel()
        Me.BtTextBox_Item = New BtTextBox()
        Me.BtLabel_ItemName = New BtLabel()
        Me.BtLookUpBox_Item = New BtLookUpBox()
        Me.BtLabel_QuantityCaption = New BtLabel()
        Me.BtTextBox_Quantity = New BtTextBox()
        Me.BtInputItemCountControl_Item = New BtInputItemCountControl()
        Me.BtFocusTransitionController_Quantity = New BtFocusTransitionController()
        Me.BtLabel_Status = New BtLabel()
        Me.SuspendLayout()
        '
        'BtLabel_Title
        '
        Me.BtLabel_Title.Name = "BtLabel_Title"
        Me.BtLabel_Title.Location = New Point(0, 0)
        Me.BtLabel_Title.Size = New Size(240, 24)
        Me.BtLabel_Title.InitialText = "入出庫"
        Me.BtLabel_Title.Alignment = StringAlignment.Center
        Me.BtLabel_Title.ForeColor = Color.White
        Me.BtLabel_Title.BackColor = Color.FromArgb(0, 128, 192)
        Me.BtLabel_Title.Font = New Font("Droid Sans Fallback", 12.0!, FontStyle.Regular)
        Me.BtLabel_Title.TabIndex = 0
        '
        'BtLabel_WorkerCaption, BtTextBox_Worker: kept for every screen and record
        '
        SetCaption(Me.BtLabel_WorkerCaption, "BtLabel_WorkerCaption", "作業者", 30)
        Me.BtTextBox_Worker.Name = "BtTextBox_Worker"
        Me.BtTextBox_Worker.Location = New Point(55, 30)
        Me.BtTextBox_Worker.Size = New Size(180, 24)
        Me.BtTextBox_Worker.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Worker.IsShared = True
        Me.BtTextBox_Worker.SharedParameterKey = "Worker"
        Me.BtTextBox_Worker.SharedParameterClearTiming = SharedParameterClearTiming.None
        Me.BtTextBox_Worker.TabIndex = 1
        '
        'BtLabel_PlaceCaption, BtDropDownBox_Place
        '
        SetCaption(Me.BtLabel_PlaceCaption, "BtLabel_PlaceCaption", "場所", 58)
        Me.BtDropDownBox_Place.Name = "BtDropDownBox_Place"
        Me.BtDropDownBox_Place.DropDownStyle = ComboBoxStyle.DropDownList
        Me.BtDropDownBox_Place.Location = New Point(55, 58)
        Me.BtDropDownBox_Place.Size = New Size(180, 24)
        Me.BtDropDownBox_Place.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtDropDownBox_Place.MasterFileName = "PlaceMaster.dat"
        Me.BtDropDownBox_Place.StorageDestination = StorageDestination.Drive1
        Me.BtDropDownBox_Place.InitialValueIndex = 0
        Me.BtDropDownBox_Place.TabIndex = 2
        '
        'BtRadioButton_In, _Out, _Stock and their group: logged as 1, 2, 3
        '
        SetRadioButton(Me.BtRadioButton_In, "BtRadioButton_In", "入庫", 5, 3)
        SetRadioButton(Me.BtRadioButton_Out, "BtRadioButton_Out", "出庫", 82, 4)
        SetRadioButton(Me.BtRadioButton_Stock, "BtRadioButton_Stock", "棚卸", 159, 5)
        Me.BtRadioButtonGroup_Kind.Name = "BtRadioButtonGroup_Kind"
        Me.BtRadioButtonGroup_Kind.RadioButtonItem1 = Me.BtRadioButton_In
        Me.BtRadioButtonGroup_Kind.RadioButtonItem2 = Me.BtRadioButton_Out
        Me.BtRadioButtonGroup_Kind.RadioButtonItem3 = Me.BtRadioButton_Stock
        Me.BtRadioButtonGroup_Kind.InitialCheckedItemNumber = 1
        '
        'BtLabel_ItemCaption, BtTextBox_Item, BtLabel_ItemName and their lookup
        '
        SetCaption(Me.BtLabel_ItemCaption, "BtLabel_ItemCaption", "品目", 114)
        Me.BtTextBox_Item.Name = "BtTextBox_Item"
        Me.BtTextBox_Item.Location = New Point(55, 114)
        Me.BtTextBox_Item.Size = New Size(180, 24)
        Me.BtTextBox_Item.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Item.IsEmptyProhibited = True
        Me.BtTextBox_Item.TabIndex = 6
        Me.BtLabel_ItemName.Name = "BtLabel_ItemName"
        Me.BtLabel_ItemName.Location = New Point(55, 140)
        Me.BtLabel_ItemName.Size = New Size(180, 24)
        Me.BtLabel_ItemName.BorderStyle = BorderStyle.FixedSingle
        Me.BtLabel_ItemName.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtLabel_ItemName.TabIndex = 7
        Me.BtLookUpBox_Item.Name = "BtLookUpBox_Item"
        Me.BtLookUpBox_Item.InputTextBoxToolSettings = Me.BtTextBox_Item
        Me.BtLookUpBox_Item.ReplacementLabelSettings = Me.BtLabel_ItemName
        Me.BtLookUpBox_Item.IsDisplayedSeparatelyInputAndReplacement = True
        Me.BtLookUpBox_Item.ShowNotFoundMasterDataError = True
        Me.BtLookUpBox_Item.MasterFileName = "ItemMaster.dat"
        Me.BtLookUpBox_Item.StorageDestination = StorageDestination.Drive1
        '
        'BtLabel_QuantityCaption, BtTextBox_Quantity and the count-up over the item
        '
        SetCaption(Me.BtLabel_QuantityCaption, "BtLabel_QuantityCaption", "数量", 168)
        Me.BtTextBox_Quantity.Name = "BtTextBox_Quantity"
        Me.BtTextBox_Quantity.Location = New Point(55, 168)
        Me.BtTextBox_Quantity.Size = New Size(80, 24)
        Me.BtTextBox_Quantity.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Quantity.InputMode = InputMode.ScanAndKeyNumeric
        Me.BtTextBox_Quantity.Minimum = 1D
        Me.BtTextBox_Quantity.Maximum = 9999D
        Me.BtTextBox_Quantity.IsEmptyProhibited = True
        Me.BtTextBox_Quantity.TabIndex = 8
        Me.BtInputItemCountControl_Item.Name = "BtInputItemCountControl_Item"
        Me.BtInputItemCountControl_Item.InputItemTool = Me.BtTextBox_Item
        Me.BtInputItemCountControl_Item.FirstInputQuantity = Me.BtTextBox_Quantity
        Me.BtInputItemCountControl_Item.FirstInputQuantityUnit = 1
        Me.BtInputItemCountControl_Item.QuantityEntryType = QuantityEntryType.SingleInput
        '
        'BtFocusTransitionController_Quantity: after the quantity, back to the item
        '
        Me.BtFocusTransitionController_Quantity.TransitionSource = Me.BtTextBox_Quantity
        Me.BtFocusTransitionController_Quantity.TransitionDestination = Me.BtTextBox_Item
        Me.BtFocusTransitionController_Quantity.TransitionCount = 0
        '
        'BtLabel_Status
        '
        Me.BtLabel_Status.Name = "BtLabel_Status"
        Me.BtLabel_Status.Location = New Point(5, 200)
        Me.BtLabel_Status.Size = New Size(230, 50)
        Me.BtLabel_Status.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        Me.BtLabel_Status.TabIndex = 9
        '
        'SelectionScreen
        '
        Me.Controls.Add(Me.BtLabel_Title)
        Me.Controls.Add(Me.BtLabel_WorkerCaption)
        Me.Controls.Add(Me.BtTextBox_Worker)
        Me.Controls.Add(Me.BtLabel_PlaceCaption)
        Me.Controls.Add(Me.BtDropDownBox_Place)
        Me.Controls.Add(Me.BtRadioButton_In)
        Me.Controls.Add(Me.BtRadioButton_Out)
        Me.Controls.Add(Me.BtRadioButton_Stock)
        Me.Controls.Add(Me.BtLabel_ItemCaption)
        Me.Controls.Add(Me.BtTextBox_Item)
        Me.Controls.Add(Me.BtLabel_ItemName)
        Me.Controls.Add(Me.BtLabel_QuantityCaption)
        Me.Controls.Add(Me.BtTextBox_Quantity)
        Me.Controls.Add(Me.BtLabel_Status)
        Me.BtComponents.Add(Me.BtRadioButtonGroup_Kind)
        Me.BtComponents.Add(Me.BtLookUpBox_Item)
        Me.BtComponents.Add(Me.BtInputItemCountControl_Item)
        Me.BtComponents.Add(Me.BtFocusTransitionController_Quantity)
        Me.Name = "SelectionScreen"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Captions sit at x=5 and are 48 wide, ending at 53. Each input at x=55 therefore starts two
    ''' pixels to the right.
    ''' </summary>
    Private Shared Sub SetCaption(ByVal label As BtLabel, ByVal name As String, ByVal text As String, ByVal top As Integer)
        label.Name = name
        label.Location = New Point(5, top)
        label.Size = New Size(48, 24)
        label.InitialText = text
        label.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' All three buttons share y=86. Lefts of 5, 82 and 159 with width 75 leave a 2-pixel gap
    ''' between them (5+75=80, 82+75=157). Tab indexes 3 to 5 fall between place (2) and item (6).
    ''' </summary>
    Private Shared Sub SetRadioButton(ByVal button As BtRadioButton, ByVal name As String, ByVal text As String, ByVal left As Integer, ByVal tabIndex As Integer)
        button.Name = name
        button.Text = text
        button.Location = New Point(left, 86)
        button.Size = New Size(75, 24)
        button.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        button.TabIndex = tabIndex
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to these fields. Assigning a new object to
    ''' one of them moves its handlers to that object.
    ''' </summary>
    Friend WithEvents BtLabel_Title As BtLabel
    Friend WithEvents BtLabel_WorkerCaption As BtLabel
    Friend WithEvents BtTextBox_Worker As BtTextBox
    Friend WithEvents BtLabel_PlaceCaption As BtLabel
    Friend WithEvents BtDropDownBox_Place As BtDropDownBox
    Friend WithEvents BtRadioButton_In As BtRadioButton
    Friend WithEvents BtRadioButton_Out As BtRadioButton
    Friend WithEvents BtRadioButton_Stock As BtRadioButton
    Friend WithEvents BtRadioButtonGroup_Kind As BtRadioButtonGroup
    Friend WithEvents BtLabel_ItemCaption As BtLabel
    Friend WithEvents BtTextBox_Item As BtTextBox
    Friend WithEvents BtLabel_ItemName As BtLabel
    Friend WithEvents BtLookUpBox_Item As BtLookUpBox
    Friend WithEvents BtLabel_QuantityCaption As BtLabel
    Friend WithEvents BtTextBox_Quantity As BtTextBox
    Friend WithEvents BtInputItemCountControl_Item As BtInputItemCountControl
    Friend WithEvents BtFocusTransitionController_Quantity As BtFocusTransitionController
    Friend WithEvents BtLabel_Status As BtLabel

    ''' <summary>Shared values come back whenever the screen is shown.</summary>
    Public Overrides Sub OnShown()
        ' Runs on every show. The worker value stored under the key Worker therefore reappears
        ' even after another screen changed it.
        Me.UpdateSharedParameter()
        Me.UpdateSharedParameterInputTool()
    End Sub

    Private Sub BtTextBox_Item_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtTextBox_Item.DataInput
        ' The handler passes e on, so whatever the lookup sets on it decides whether the item
        ' entry is accepted.
        Me.BtLookUpBox_Item.ReplaceInput(e)
    End Sub

    Private Sub BtTextBox_Quantity_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtTextBox_Quantity.DataInput
        ' One of two paths that end a record; the other is the count control's OutputLogEvent.
        ' Both go through WriteRecord, so they share the same status text and refusal handling.
        e.Result = WriteRecord()
    End Sub

    Private Sub BtInputItemCountControl_Item_OutputLogEvent(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtInputItemCountControl_Item.OutputLogEvent
        ' The record is written when the count control raises its log event. The result goes into
        ' e.Result just as for a typed quantity.
        e.Result = WriteRecord()
    End Sub

    Private Sub BtRadioButtonGroup_Kind_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtRadioButtonGroup_Kind.DataInput
        ' Shows the kind's logged value as soon as a radio button is chosen, before any record is
        ' written.
        Me.BtLabel_Status.Text = "区分: " & Me.BtRadioButtonGroup_Kind.GetLogData(0)
    End Sub

    ''' <summary>Writes one record; a refusal is shown and keeps the input where it is.</summary>
    Private Function WriteRecord() As Boolean
        ' Only IsSuccess is checked. On failure the pending error text is shown and False is
        ' returned, and the callers pass that into e.Result.
        If Not _dataFormat.WriteJobData().IsSuccess Then
            MessageUtility.ShowMessage(ErrorManager.GetError())
            Return False
        End If
        ' Built only after a successful write, from each tool's logged values. The lookup uses
        ' index 1, so the status shows the item name rather than its code.
        Me.BtLabel_Status.Text = String.Format("記録: {0} {1} {2} x{3}", Me.BtDropDownBox_Place.GetLogData(0),
            Me.BtRadioButtonGroup_Kind.GetLogData(0), Me.BtLookUpBox_Item.GetLogData(1), Me.BtInputItemCountControl_Item.GetLogData(0))
        Return True
    End Function

End Class
