''' <summary>
''' Keeps one Bluetooth device address as a single row in a small table at a fixed path on the flash
''' disk: field1 holds the key "Address" and field2 holds the address text. GetBdAddress reads that
''' row. SetBdAddress calls CreateTable before each write and then inserts or updates the row, and
''' ClearBdAddress drops the whole table. Failures are reported through ErrorManager rather than
''' thrown.
''' </summary>
Public Class BtLr1BdAddressManager
    Private Const DB_NAME As String = "BtLr1BdAddress.dat"
    Private Const TABLE_NAME As String = "BtLr1BdAddress"
    Private Const FIELD_NAME_TYPE As String = "field1"
    Private Const FIELD_NAME_DISPLAY_VALUE As String = "field2"
    Private Const FIELD_KEY As String = "Address"

    Public Shared Function GetBdAddress() As String
        Dim fieldValuePairsForSelect As New List(Of FieldValuePair)
        fieldValuePairsForSelect.Add(New FieldValuePair(FIELD_NAME_TYPE, FIELD_KEY))
        Dim address As String = DbAccess.SelectValue(GetDbPath, TABLE_NAME, FIELD_NAME_DISPLAY_VALUE, fieldValuePairsForSelect, False, App.Enums.FilteringMatchType.ExactMatch)
        ' Any error pending in ErrorManager after the select gives an empty string, so an empty
        ' result can mean either no stored address or a failed read.
        If ErrorManager.GetError() <> Nothing Then Return ""

        If String.IsNullOrEmpty(address) Then Return ""
        Return address
    End Function

    Public Shared Sub SetBdAddress(address As String)
        Dim fieldTypePairs As List(Of FieldTypePair) = GetTableItemTypes()
        DbAccess.CreateTable(GetDbPath, TABLE_NAME, fieldTypePairs)
        If ErrorManager.GetError() <> Nothing Then
            ' Each failed step replaces the pending error with one generic message meaning that
            ' updating shared parameters failed.
            ErrorManager.SetError("共有パラメーターの更新に失敗しました。")
            Exit Sub
        End If

        Dim fieldValuePairsForSelect As New List(Of FieldValuePair)
        fieldValuePairsForSelect.Add(New FieldValuePair(FIELD_NAME_TYPE, FIELD_KEY))
        ' The row count for the key decides between insert and update; because field1 is the
        ' primary key, the count is 0 or 1.
        Dim recordCount As Integer = DbAccess.SelectCount(GetDbPath, TABLE_NAME, fieldValuePairsForSelect, False, App.Enums.FilteringMatchType.ExactMatch)
        If ErrorManager.GetError() <> Nothing Then
            ErrorManager.SetError("共有パラメーターの更新に失敗しました。")
            Exit Sub
        End If

        If recordCount = 0 Then
            Dim fieldValuePairs As New List(Of FieldValuePair)
            fieldValuePairs.Add(New FieldValuePair(FIELD_NAME_TYPE, FIELD_KEY))
            fieldValuePairs.Add(New FieldValuePair(FIELD_NAME_DISPLAY_VALUE, address))
            DbAccess.InsertRecord(GetDbPath, TABLE_NAME, fieldValuePairs, False)
        Else
            Dim fieldNameAndValue As New List(Of FieldValuePair)
            fieldNameAndValue.Add(New FieldValuePair(FIELD_NAME_DISPLAY_VALUE, address))
            DbAccess.UpdateValue(GetDbPath, TABLE_NAME, fieldNameAndValue, fieldValuePairsForSelect, False)
        End If
        ' A failed insert or update is reported with the same generic message as the earlier
        ' steps.
        If ErrorManager.GetError() <> Nothing Then
            ErrorManager.SetError("共有パラメーターの更新に失敗しました。")
            Exit Sub
        End If
    End Sub

    Private Shared Function GetTableItemTypes() As List(Of FieldTypePair)
        Dim fieldTypePairs As New List(Of FieldTypePair)
        fieldTypePairs.Add(New FieldTypePair(FIELD_NAME_TYPE, "text primary key"))
        fieldTypePairs.Add(New FieldTypePair(FIELD_NAME_DISPLAY_VALUE, "text"))
        Return fieldTypePairs
    End Function

    Public Shared Sub ClearBdAddress()
        DbAccess.DropTable(GetDbPath, TABLE_NAME)
    End Sub

    Private Shared Function GetDbPath() As String
        Return PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME)
    End Function
End Class
