''' <summary>
''' 共有パラメータ
''' </summary>
''' <remarks></remarks>
Public Class SharedParameterUtility

#Region " 定数 "

    ''' <summary>データベース名</summary>
    Private Const DB_NAME As String = "SharedParameter.dat"

    ''' <summary>テーブル名</summary>
    Private Const TABLE_NAME As String = "SharedParameter"

    ''' <summary>フィールド名（用途）</summary>
    Private Const FIELD_NAME_TYPE As String = "field1"

    ''' <summary>フィールド名（実際に使う値）</summary>
    Private Const FIELD_NAME_DISPLAY_VALUE As String = "field2"

    ''' <summary>フィールド名（ログ出力する値）</summary>
    Private Const FIELD_NAME_LOG_VALUE As String = "field3"

#End Region ' 定数

    ''' <summary>
    ''' データベースのテーブルのフィールド（テーブルの項目）の値ペア
    ''' </summary>
    ''' <returns>
    ''' 定義リスト
    ''' </returns>
    Private Shared Function GetTableItemTypes() As List(Of FieldTypePair)
        ' データベースのテーブルのフィールドの値ペアを取得します。
        Dim fieldTypePairs As New List(Of FieldTypePair)
        ' The key column is declared as the primary key, so each parameter key occupies one row at
        ' most; the count-based choice between insert and update relies on this.
        fieldTypePairs.Add(New FieldTypePair(FIELD_NAME_TYPE, "text primary key"))
        fieldTypePairs.Add(New FieldTypePair(FIELD_NAME_DISPLAY_VALUE, "text"))
        fieldTypePairs.Add(New FieldTypePair(FIELD_NAME_LOG_VALUE, "text"))
        Return fieldTypePairs
    End Function

    ''' <summary>
    ''' 共有パラメーターを更新する
    ''' </summary>
    ''' <param name="sharedParameterKey">キー</param>
    ''' <param name="displayValue">画面表示値</param>
    ''' <param name="logValue">ログ出力値</param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateSharedParameter(ByVal sharedParameterKey As String, ByVal displayValue As String, ByVal logValue As String)

        ' 共有パラメーターData
        Dim existingCount As Integer
        Dim errorValue As String


        ' テーブルが存在する場合は何もしない
        Dim fieldTypePairs As List(Of FieldTypePair) = GetTableItemTypes()
        ' CreateTable runs on every update so that the table exists before it is counted;
        ' according to the existing comment, it does nothing when the table is already present.
        DbAccess.CreateTable(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), TABLE_NAME, fieldTypePairs)
        ' Each DbAccess call is checked through ErrorManager.GetError. A non-empty value replaces
        ' the error with a generic update-failure message and stops before any later step runs.
        errorValue = ErrorManager.GetError()
        If errorValue <> Nothing Then
            ErrorManager.SetError("共有パラメーターの更新に失敗しました。")
            Return
        End If

        ' パラメータがすでに存在するか
        Dim fieldValuePairs As New List(Of FieldValuePair)
        fieldValuePairs.Add(New FieldValuePair(FIELD_NAME_TYPE, sharedParameterKey))
        ' The count decides between insert and update. Example: the first call for a key counts 0
        ' and inserts a row; later calls count 1 and update that row.
        existingCount = DbAccess.SelectCount(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), TABLE_NAME, _
            fieldValuePairs, False, App.Enums.FilteringMatchType.ExactMatch)
        errorValue = ErrorManager.GetError()
        If errorValue <> Nothing Then
            ErrorManager.SetError("共有パラメーターの更新に失敗しました。")
            Return
        End If

        If 0 = existingCount Then
            ' 存在しない場合はinsert
            Dim fieldValuePairsInsert As New List(Of FieldValuePair)
            ' A new row stores the key and both values. GetSharedParameter later reads the display
            ' value, and GetSharedLogParameter reads the log value.
            fieldValuePairsInsert.Add(New FieldValuePair(FIELD_NAME_TYPE, sharedParameterKey))
            fieldValuePairsInsert.Add(New FieldValuePair(FIELD_NAME_DISPLAY_VALUE, displayValue))
            fieldValuePairsInsert.Add(New FieldValuePair(FIELD_NAME_LOG_VALUE, logValue))
            DbAccess.InsertRecord(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), TABLE_NAME, fieldValuePairsInsert, False)
        Else
            ' すでに存在する場合はupdate
            Dim fieldValuePairsUpdate As New List(Of FieldValuePair)
            fieldValuePairsUpdate.Add(New FieldValuePair(FIELD_NAME_DISPLAY_VALUE, displayValue))
            fieldValuePairsUpdate.Add(New FieldValuePair(FIELD_NAME_LOG_VALUE, logValue))
            ' fieldValuePairs, the exact key match built for the count, is reused as the row
            ' condition. Only the row with this key changes, and the key column itself is not
            ' rewritten.
            DbAccess.UpdateValue(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), TABLE_NAME, _
                fieldValuePairsUpdate, fieldValuePairs, False)
        End If
        ' A single check covers both branches, because only one of insert or update has run.
        errorValue = ErrorManager.GetError()
        If errorValue <> Nothing Then
            ErrorManager.SetError("共有パラメーターの更新に失敗しました。")
            Return
        End If

    End Sub

    ''' <summary>
    ''' 共有パラメーターを取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSharedParameter(ByVal sharedParameterKey As String) As String

        ' 共有パラメーターの値
        Dim retVal As String
        Dim errorValue As String

        ' レコード検索
        Dim fieldValuePairs As New List(Of FieldValuePair)
        fieldValuePairs.Add(New FieldValuePair(FIELD_NAME_TYPE, sharedParameterKey))
        ' This reads field2 of the row whose key matches exactly. A database error, a missing key
        ' and an empty stored value all give String.Empty, so the caller cannot tell them apart.
        retVal = DbAccess.SelectValue(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), _
                                      TABLE_NAME, FIELD_NAME_DISPLAY_VALUE, fieldValuePairs, _
                                      False, App.Enums.FilteringMatchType.ExactMatch)
        errorValue = ErrorManager.GetError()
        If errorValue <> Nothing Then
            Return String.Empty
        End If

        ' This also turns a Nothing result from SelectValue into String.Empty.
        If String.IsNullOrEmpty(retVal) Then Return String.Empty

        ' 取得できた場合
        Return retVal

    End Function

    ''' <summary>
    ''' 共有パラメーターを取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSharedLogParameter(ByVal sharedParameterKey As String) As String

        ' 共有パラメーターの値
        Dim retVal As String
        Dim errorValue As String

        ' レコード検索
        Dim fieldValuePairs As New List(Of FieldValuePair)
        fieldValuePairs.Add(New FieldValuePair(FIELD_NAME_TYPE, sharedParameterKey))
        ' The lookup matches GetSharedParameter but reads field3. Unlike that method, the value is
        ' returned without an empty check, so a non-error result passes through unchanged.
        retVal = DbAccess.SelectValue(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), _
                                      TABLE_NAME, FIELD_NAME_LOG_VALUE, fieldValuePairs, _
                                      False, App.Enums.FilteringMatchType.ExactMatch)
        errorValue = ErrorManager.GetError()
        If errorValue <> Nothing Then
            Return String.Empty
        End If

        ' 取得できた場合
        Return retVal

    End Function

    ''' <summary>
    ''' キーが存在するか
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsExistKey(ByVal sharedParameterKey As String) As Boolean
        ' 共有パラメーターData
        Dim existingCount As Integer

        ' パラメータがすでに存在するか
        Dim fieldValuePairs As New List(Of FieldValuePair)
        fieldValuePairs.Add(New FieldValuePair(FIELD_NAME_TYPE, sharedParameterKey))
        existingCount = DbAccess.SelectCount(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), TABLE_NAME, _
            fieldValuePairs, False, App.Enums.FilteringMatchType.ExactMatch)
        ' The value from GetError is not used here. The answer depends only on existingCount,
        ' where zero means the key is absent.
        ErrorManager.GetError()
        If 0 = existingCount Then
            ' 存在しない
            Return False
        End If
        ' すでに存在する場合
        Return True

    End Function

    ''' <summary>
    ''' ログの値を初期化
    ''' </summary>
    ''' <param name="sharedParameterKey"></param>
    ''' <remarks></remarks>
    Public Shared Sub ClearSharedParameter(ByVal sharedParameterKey As String)

        Dim errorValue As String

        ' レコード削除
        Dim fieldValuePairs As New List(Of FieldValuePair)
        fieldValuePairs.Add(New FieldValuePair(FIELD_NAME_TYPE, sharedParameterKey))
        ' The whole row for the key is deleted, so both values go with it. A later
        ' UpdateSharedParameter call for that key counts zero and inserts again.
        DbAccess.DeleteRecord(PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", DB_NAME), TABLE_NAME, _
            fieldValuePairs, False)
        errorValue = ErrorManager.GetError()
        If errorValue <> Nothing Then
            Return
        End If

    End Sub
End Class
