' Builds the byte payload for the LR1 from an ordered list of Lr1DataItem objects, each of which
' is given a rising LogItemId as it is added. GetOutputData first validates the screen-bound
' items, then formats every item and joins the results with a separator in variable-length mode.
' It also fills in an optional send-size item from the measured data and cuts the text at 7680
' bytes. The result is encoded as Shift_JIS.
Imports System.Text

Public Class BtLr1OutputDataControl

    ''' <summary>
    ''' 7680 bytes, measured with StringUtility.GetByteCount, is the limit that both the size
    ''' calculation and the final string are held to.
    ''' </summary>
    Private Const MAX_SIZE_OUTPUTDATA As Integer = 1024 * 7 + 512
    Private Const INVALID_SIZEDATA_INDEX As Integer = -1

    Private ReadOnly _outputTerminalData As App.Enums.Lr1Output
    Private _nextLogItemId As Integer = 0

    Private ReadOnly _dataItems As New List(Of Lr1DataItem)

    Private _recordType As App.Enums.DataLength = App.Enums.DataLength.Variable
    Private _separatorType As App.Enums.LogSeparatorType = App.Enums.LogSeparatorType.Comma

    Public ReadOnly Property OutputTerminalData As App.Enums.Lr1Output
        Get
            Return _outputTerminalData
        End Get
    End Property

    Public Property RecordType As App.Enums.DataLength
        Get
            Return _recordType
        End Get
        Set(value As App.Enums.DataLength)
            _recordType = value
        End Set
    End Property

    Public Property SeparatorType As App.Enums.LogSeparatorType
        Get
            Return _separatorType
        End Get
        Set(value As App.Enums.LogSeparatorType)
            _separatorType = value
        End Set
    End Property

    Public Sub New(outputTerminalData As App.Enums.Lr1Output)
        _outputTerminalData = outputTerminalData
    End Sub

    Public Sub AddLogItem(item As Lr1DataItem)
        ' Ids keep rising after RemoveLogItem, so they are not reused; only RemoveLogItemAll
        ' resets the counter to 0.
        item.LogItemId = _nextLogItemId
        _dataItems.Add(item)
        _nextLogItemId += 1
    End Sub

    Public Sub RemoveLogItem(index As Integer)
        ' An index at or past the end is ignored here, and GetLogItem returns Nothing for one.
        If _dataItems.Count <= index Then
            Return
        End If
        _dataItems.RemoveAt(index)
    End Sub

    Public Sub RemoveLogItemAll()
        _dataItems.Clear()
        _nextLogItemId = 0
    End Sub

    Public Function GetLogItem(index As Integer) As Lr1DataItem
        If _dataItems.Count <= index Then
            Return Nothing
        End If
        Return _dataItems(index)
    End Function


    Public Function GetOutputData() As Byte()
        ' No items give an empty array with no error; a failed check gives an empty array plus an
        ' error meaning the data is invalid and the input should be checked.
        If _dataItems.Count() = 0 Then
            Return New Byte() {}
        End If

        If Not CheckOutputLogTarget() Then
            ErrorManager.SetError("データが不正です。入力データを確認してください。")
            Return New Byte() {}
        End If

        Dim separator As String = GetSeparator()
        Dim outputDataList As List(Of OutputDataInfo) = GetOutputDataList(separator)
        Dim outputData As String = GetOutputString(outputDataList, separator)

        Return GetOutputByteArray(outputData)
    End Function

    Private Function CheckOutputLogTarget() As Boolean
        Dim result As Boolean = True
        Dim savedDisableMessage As Boolean = MessageUtility.DisableMessage
        ' Messages are silenced while the items validate themselves, and the caller's previous
        ' setting is restored afterwards.
        MessageUtility.DisableMessage = True
        For i As Integer = 0 To _dataItems.Count - 1
            ' Only screen-bound items are checked; the loop stops at the first failed
            ' CheckValidInput or at any error already pending in ErrorManager.
            Dim dataItemScreen As Lr1DataItemScreenData = TryCast(_dataItems(i), Lr1DataItemScreenData)
            If IsNothing(dataItemScreen) Then
                Continue For
            End If

            Dim logItemControl As ILogItemControl = dataItemScreen.LogItemControl
            Dim dataIndex As Integer = _dataItems(i).LogDataIndex
            Dim formattedData As String = _dataItems(i).LogData

            If ErrorManager.GetError <> Nothing Then
                result = False
                Exit For
            End If

            If Not logItemControl.CheckValidInput(formattedData, dataIndex) Then
                result = False
                Exit For
            End If
        Next
        MessageUtility.DisableMessage = savedDisableMessage
        Return result
    End Function

    Private Function GetSeparator() As String
        Dim separator As String = [String].Empty
        ' Fixed-length records are joined with no separator.
        If RecordType = App.Enums.DataLength.Variable Then
            separator = OutputDataUtility.GetSeparatorString(SeparatorType)
        End If
        Return separator
    End Function

    Private Function GetSizeDataIndex() As Integer
        Dim sizeDataIndex As Integer = INVALID_SIZEDATA_INDEX

        For i As Integer = 0 To _dataItems.Count - 1
            ' Only the first size item's index is kept; every size item is skipped when the output
            ' entries are built, so later size items produce nothing.
            If TypeOf _dataItems(i) Is Lr1DataItemSendDataSize AndAlso sizeDataIndex = INVALID_SIZEDATA_INDEX Then
                sizeDataIndex = i
            End If
        Next
        Return sizeDataIndex
    End Function

    Private Function GetOutputDataList(separator As String) As List(Of OutputDataInfo)
        Dim result As New List(Of OutputDataInfo)

        Dim sizeDataIndex As Integer = GetSizeDataIndex()

        Dim limitSizeTargetData As String = [String].Empty
        Dim sizeTargetData As String = [String].Empty
        For i As Integer = 0 To _dataItems.Count - 1
            If TypeOf _dataItems(i) Is Lr1DataItemSendDataSize Then
                Continue For
            End If

            Dim data As String = _dataItems(i).GetOutputData(_recordType)
            Dim fixedFormattedData As String = _dataItems(i).GetFixedFormattedData(_recordType, data)
            Dim formattedData As String = _dataItems(i).GetFormattedData(_recordType, data)

            ' Each entry keeps its original item index, which GetOutputString uses to reach that
            ' item's formatting methods.
            result.Add(New OutputDataInfo(i, data))

            '出力可能サイズ未満の間だけサイズ計算の対象にする
            If MAX_SIZE_OUTPUTDATA > StringUtility.GetByteCount(limitSizeTargetData) Then
                ' The enclosing limit check runs before appending, so the item that first crosses
                ' 7680 bytes is still counted; this test keeps a separator from going before the
                ' first output entry, even when item 0 is the size item.
                If 0 <> i AndAlso 1 < result.Count Then
                    sizeTargetData &= separator
                End If

                '文字長取得用
                sizeTargetData &= formattedData

                '行数取得用
                limitSizeTargetData &= fixedFormattedData
            End If
        Next

        ' Because size items were skipped, sizeDataIndex is also the right list position: items A,
        ' size, B give entries A and B, and inserting at 1 yields A, size, B.
        Dim sendDataSize As String = GetSendDataSize(limitSizeTargetData, sizeTargetData, sizeDataIndex)
        If IsNothing(sendDataSize) Then
            Return result
        End If

        '出力データのサイズデータをセットする
        result.Insert(sizeDataIndex, New OutputDataInfo(sizeDataIndex, sendDataSize))
        Return result
    End Function

    Private Function GetSendDataSize(limitSizeTargetData As String, sizeTargetData As String, sizeDataIndex As Integer) As String
        If sizeDataIndex = INVALID_SIZEDATA_INDEX Then
            Return Nothing
        End If

        Dim dataSizeItem As Lr1DataItemSendDataSize = TryCast(_dataItems(sizeDataIndex), Lr1DataItemSendDataSize)
        If IsNothing(dataSizeItem) Then
            Return Nothing
        End If

        Dim targetByteCount As Integer = StringUtility.GetByteCount(sizeTargetData)
        Dim limitSizeTargetByteCount As Integer = StringUtility.GetByteCount(limitSizeTargetData)
        Dim dataSizeByteCount As Integer = dataSizeItem.MaxDigit(_recordType, MAX_SIZE_OUTPUTDATA)
        ' If the fixed-format bytes plus the size field's own width exceed 7680, the excess comes
        ' off the reported size; 7700 bytes with a 4-digit field is 24 over, so the size drops by
        ' 24.
        If MAX_SIZE_OUTPUTDATA < (limitSizeTargetByteCount + dataSizeByteCount) Then
            targetByteCount -= (limitSizeTargetByteCount + dataSizeByteCount - MAX_SIZE_OUTPUTDATA)
        End If
        ' DataSize is set before GetOutputData, so the returned text carries the computed count.
        dataSizeItem.DataSize = targetByteCount

        Return dataSizeItem.GetOutputData(_recordType)
    End Function

    Private Function GetOutputString(outputDataList As List(Of OutputDataInfo), separator As String) As String
        Dim result As String = [String].Empty
        Dim totalByteCount As Integer = 0
        For i As Integer = 0 To outputDataList.Count - 1
            Dim outputDataInfo As OutputDataInfo = outputDataList(i)
            Dim outputData As String = outputDataInfo.OutputData
            Dim formattedDataNoSeparator As String = _dataItems(outputDataInfo.ItemIndex).GetFixedFormattedData(_recordType, outputData)
            ' The running total counts fixed-formatted bytes only, without separators.
            Dim formattedDataNoSeparatorByteCount As Integer = StringUtility.GetByteCount(formattedDataNoSeparator)
            totalByteCount += formattedDataNoSeparatorByteCount

            If MAX_SIZE_OUTPUTDATA < totalByteCount Then
                ' This is the part of the item that still fits: with 7600 bytes before it and a
                ' 100-byte item, the total reaches 7700 and 80 bytes are kept.
                Dim subtractionByteCount As Integer = formattedDataNoSeparatorByteCount - (totalByteCount - MAX_SIZE_OUTPUTDATA)
                ' When nothing of the item fits, it is dropped and output ends.
                If 0 >= subtractionByteCount Then
                    Exit For

                End If
                If RecordType = App.Enums.DataLength.Variable AndAlso 0 <> i Then
                    result &= separator
                End If
                Dim limitedData As String = StringUtility.SubstringByte(formattedDataNoSeparator, 0, subtractionByteCount)
                ' In variable mode the cut text is formatted again into its variable-length form;
                ' fixed mode keeps the cut fixed-format text.
                If _recordType = App.Enums.DataLength.Variable Then
                    limitedData = _dataItems(outputDataInfo.ItemIndex).GetFormattedData(_recordType, limitedData)
                End If
                result &= limitedData
                Exit For
            End If

            If RecordType = App.Enums.DataLength.Variable AndAlso 0 <> i Then
                result &= separator
            End If

            result &= _dataItems(outputDataInfo.ItemIndex).GetFormattedData(_recordType, outputData)
        Next

        Return result
    End Function

    Private Function GetOutputByteArray(outputData As String) As Byte()
        Dim result As New List(Of Byte)()
        ' Shift_JIS can use more than one byte per character, so the array length can differ from
        ' the string length.
        result.AddRange(Encoding.GetEncoding("shift_jis").GetBytes(outputData))
        Return result.ToArray()
    End Function


    ''' <summary>
    ''' Pairs an item's output text with its index in _dataItems; the size item's entry is inserted
    ''' only after the other entries are built.
    ''' </summary>
    Public Class OutputDataInfo
        Private ReadOnly _itemIndex As Integer
        Private ReadOnly _outputData As String

        Public ReadOnly Property ItemIndex As Integer
            Get
                Return _itemIndex
            End Get
        End Property

        Public ReadOnly Property OutputData As String
            Get
                Return _outputData
            End Get
        End Property

        Public Sub New(itemIndex As Integer, outputData As String)
            _itemIndex = itemIndex
            _outputData = outputData
        End Sub
    End Class
End Class
