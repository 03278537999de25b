''' <summary>
''' Search view: an item code looked up in drive 1's items.db table htdat (see README)
''' shows the item's name and price; a scanned code is split into its parts by range and by AI.
''' </summary>
Public Class SearchScreen
    Inherits BtScreen

    ''' <summary>
    ''' Serves as the field1 condition of MasterSearch. Its DataInput starts the lookup.
    ''' </summary>
    Public WithEvents CodeBox As BtTextBox
    Public NameLabel As BtLabel
    Public PriceLabel As BtLabel
    ''' <summary>
    ''' Serves as the whole-code condition of Extract. Its DataInput splits the code into the maker,
    ''' product and lot labels.
    ''' </summary>
    Public WithEvents LabelCodeBox As BtTextBox
    Public MakerLabel As BtLabel
    Public ProductLabel As BtLabel
    Public LotLabel As BtLabel
    ''' <summary>
    ''' Searches the local items.db on drive 1. It fills NameLabel from field2 and PriceLabel from
    ''' field3.
    ''' </summary>
    Public MasterSearch As BtSearchViewMasterControl
    Public Extract As BtSearchViewExtractControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.CodeBox = New BtTextBox()
        Me.NameLabel = New BtLabel()
        Me.PriceLabel = New BtLabel()
        Me.LabelCodeBox = New BtTextBox()
        Me.MakerLabel = New BtLabel()
        Me.ProductLabel = New BtLabel()
        Me.LotLabel = New BtLabel()
        Me.MasterSearch = New BtSearchViewMasterControl()
        Me.Extract = New BtSearchViewExtractControl()
        Me.SuspendLayout()
        Me.Place("商品コード", Me.CodeBox, "CodeBox", 8)
        Me.CodeBox.TabIndex = 0
        Me.Place("品名", Me.NameLabel, "NameLabel", 36)
        Me.Place("単価", Me.PriceLabel, "PriceLabel", 64)
        Me.Place("ラベル", Me.LabelCodeBox, "LabelCodeBox", 108)
        Me.LabelCodeBox.TabIndex = 1
        Me.Place("メーカー", Me.MakerLabel, "MakerLabel", 136)
        Me.Place("商品(01)", Me.ProductLabel, "ProductLabel", 164)
        Me.Place("ロット(10)", Me.LotLabel, "LotLabel", 192)
        Dim nameItem As New SearchViewDisplayItem("field2", Me.NameLabel, 0)
        Dim priceItem As New SearchViewDisplayItem("field3", Me.PriceLabel, 0)
        Me.MasterSearch.Initialize(New List(Of SearchViewConditionItem) From {New SearchViewConditionItem("field1", Me.CodeBox)},
                                   New List(Of SearchViewDisplayItem) From {nameItem, priceItem},
                                   StorageDestination.Drive1, "items.db", True, DataLocation.Local)
        ' A GS1 label code: the maker in bytes 4-10, the product after AI (01), the lot after AI (10).
        Dim makerItem As New SearchViewDisplayItem(String.Empty, Me.MakerLabel, 0) With {.OutputRangeType = OutputRangeType.Range, .OutputRangeStart = 4, .OutputRangeEnd = 10}
        Dim productItem As New SearchViewDisplayItem(String.Empty, Me.ProductLabel, 0) With {.OutputRangeType = OutputRangeType.Ai, .OutputAiType = "01"}
        Dim lotItem As New SearchViewDisplayItem(String.Empty, Me.LotLabel, 0) With {.OutputRangeType = OutputRangeType.Ai, .OutputAiType = "10"}
        Me.Extract.Initialize(New SearchViewConditionItem(String.Empty, Me.LabelCodeBox), New List(Of SearchViewDisplayItem) From {makerItem, productItem, lotItem})
        Me.BtComponents.Add(Me.MasterSearch)
        Me.BtComponents.Add(Me.Extract)
        Me.Name = "SearchScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Puts a caption at x=4 and the control at x=90 on the same row. For example, top 36 places
    ''' "品名" and NameLabel side by side, each 24 high.
    ''' </summary>
    Private Sub Place(ByVal caption As String, ByVal control As Control, ByVal name As String, ByVal top As Integer)
        Me.Controls.Add(New Label() With {.Text = caption, .Location = New Point(4, top), .Size = New Size(84, 24)})
        control.Name = name
        control.Location = New Point(90, top)
        control.Size = New Size(140, 24)
        Me.Controls.Add(control)
    End Sub

    ''' <summary>
    ''' A message left by the lookup refuses the entry, so the code box keeps the focus.
    ''' </summary>
    Private Sub CodeBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles CodeBox.DataInput
        Me.MasterSearch.Execute()
        ShowError(e)
    End Sub

    ''' <summary>
    ''' The same rule as the code box applies to messages from the extraction.
    ''' </summary>
    Private Sub LabelCodeBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles LabelCodeBox.DataInput
        Me.Extract.Execute()
        ShowError(e)
    End Sub

    ''' <summary>A search's message is shown and keeps the focus where it is.</summary>
    Private Shared Sub ShowError(ByVal e As DataInputEventArgs)
        Dim message As String = ErrorManager.GetError()
        If message <> Nothing Then
            MessageUtility.ShowMessage(message)
            e.Result = False
        End If
    End Sub

End Class
