' Models one column of a log. It holds the column's output settings and names the column
' field(N+1) from its position. It also persists those settings as one row of the LogItem table
' and formats values for CSV or database output through OutputDataUtility. Subclasses supply the
' raw value, the SQL type name and the date/time flags. The schema list from
' GetLogItemTableItemTypes and the row list from GetLogItemInfoTableFieldValuePairs share the same
' column names, so CreateLogItemInfoTable must run before AddLogItemInfo. IsFormatChanged checks a
' live item against the row stored under the same index, and each database call here is judged by
' ErrorManager.GetError right after it.
Imports System.Globalization

Public MustInherit Class LogItem
    ''' <summary>
    ''' Prefix for generated column names; TableItemName appends LogItemId + 1 to it.
    ''' </summary>
    Private Const FIELD_NAME_PREFIX As String = "field"
    ''' <summary>
    ''' Name of the table that stores one settings row per log column; every shared database method
    ''' in this class uses it.
    ''' </summary>
    Private Const TABLE_NAME_LOG_ITEM_INFO As String = "LogItem"
    ''' <summary>
    ''' Each NAME_/TYPE_ pair below is a column name and its SQL type in that table. Both
    ''' GetLogItemTableItemTypes and GetLogItemInfoTableFieldValuePairs use these names, so renaming
    ''' or adding a column means changing both lists.
    ''' </summary>
    Private Const NAME_LOG_INDEX_FIELD As String = "LogIndex"
    Private Const TYPE_LOG_INDEX_FIELD As String = "integer"
    Private Const NAME_FIELD_NAME_FIELD As String = "FieldName"
    Private Const TYPE_FIELD_NAME_FIELD As String = "text"
    Private Const NAME_SQL_FIELD_TYPE_FIELD As String = "SqlFieldType"
    Private Const TYPE_SQL_FIELD_TYPE_FIELD As String = "text"
    Private Const NAME_IS_DATE_FIELD As String = "IsDate"
    ''' <summary>
    ''' Boolean settings such as IsDate, IsTime and OutputDoubleQuotation are stored as integer 1 or
    ''' 0.
    ''' </summary>
    Private Const TYPE_IS_DATE_FIELD As String = "integer"
    Private Const NAME_IS_TIME_FIELD As String = "IsTime"
    Private Const TYPE_IS_TIME_FIELD As String = "integer"
    Private Const NAME_EXCLUSION_CHARACTERS_FIELD As String = "ExclusionCharacters"
    ''' <summary>
    ''' Enum-valued settings are stored as their integer values through CInt.
    ''' </summary>
    Private Const TYPE_EXCLUSION_CHARACTERS_FIELD As String = "integer"
    Private Const NAME_OUTPUT_DOUBLE_QUOTATION_FIELD As String = "OutputDoubleQuotation"
    Private Const TYPE_OUTPUT_DOUBLE_QUOTATION_FIELD As String = "integer"
    Private Const NAME_PADDING_TYPE_FIELD As String = "PaddingType"
    Private Const TYPE_PADDING_TYPE_FIELD As String = "integer"
    Private Const NAME_DATA_ALIGN_TYPE_FIELD As String = "DataAlignType"
    Private Const TYPE_DATA_ALIGN_TYPE_FIELD As String = "integer"
    Private Const NAME_DATE_FORMAT_TYPE_FIELD As String = "DateFormatType"
    Private Const TYPE_DATE_FORMAT_TYPE_FIELD As String = "integer"
    Private Const NAME_DATE_SEPARATOR_TYPE_FIELD As String = "DateSeparatorType"
    Private Const TYPE_DATE_SEPARATOR_TYPE_FIELD As String = "integer"
    Private Const NAME_TIME_FORMAT_TYPE_FIELD As String = "TimeFormatType"
    Private Const TYPE_TIME_FORMAT_TYPE_FIELD As String = "integer"
    Private Const NAME_CALCULATION_TYPE_FIELD As String = "CalculationType"
    Private Const TYPE_CALCULATION_TYPE_FIELD As String = "integer"
    Private Const NAME_CALCULATION_PARAMETER_FIELD As String = "CalculationParameter"
    Private Const TYPE_CALCULATION_PARAMETER_FIELD As String = "integer"
    Private Const NAME_DATE_CALCULATION_UNIT_TYPE_FIELD As String = "DateCalculationUnitType"
    Private Const TYPE_DATE_CALCULATION_UNIT_TYPE_FIELD As String = "integer"
    Private Const NAME_OUTPUT_RANGE_TYPE_FIELD As String = "OutputRangeType"
    Private Const TYPE_OUTPUT_RANGE_TYPE_FIELD As String = "integer"
    Private Const NAME_OUTPUT_RANGE_START_FIELD As String = "OutputRangeStart"
    Private Const TYPE_OUTPUT_RANGE_START_FIELD As String = "integer"
    Private Const NAME_OUTPUT_RANGE_END_FIELD As String = "OutputRangeEnd"
    Private Const TYPE_OUTPUT_RANGE_END_FIELD As String = "integer"
    Private Const NAME_OUTPUT_DIGIT_FIELD As String = "OutputDigit"
    Private Const TYPE_OUTPUT_DIGIT_FIELD As String = "integer"

    ' パディング用文字定数
    Private Const LOGPADDING_SPACE As String = " "
    Private Const LOGPADDING_ZERO As String = "0"

#Region " メンバー変数 "
    ''' <summary>
    ''' Set only by the constructor and exposed through DisplayName; it is not part of the stored
    ''' settings row.
    ''' </summary>
    Private ReadOnly _displayName As String

    ''' <summary>
    ''' Position of the item; TableItemName derives the column name from it, so item 0 becomes
    ''' field1.
    ''' </summary>
    Private _logItemId As Integer
    ''' <summary>
    ''' The settings below start at these defaults and are all written to the LogItem table, so
    ''' changing a default changes what IsFormatChanged compares for items that were never edited.
    ''' </summary>
    Private _exclusionCharacters As App.Enums.ExclusionCharacters = App.Enums.ExclusionCharacters.None
    Private _outputDoubleQuotation As Boolean = False
    Private _paddingType As App.Enums.LogPaddingType = App.Enums.LogPaddingType.Space
    Private _dataAlignType As App.Enums.DataAlign = App.Enums.DataAlign.Right
    Private _dateFormatType As App.Enums.DatePattern = App.Enums.DatePattern.YYYYMMDD
    Private _dateSeparatorType As App.Enums.DateSeparator = App.Enums.DateSeparator.None
    Private _timeFormatType As App.Enums.TimeFormat = App.Enums.TimeFormat.HoursColonMinutesColonSeconds
    Private _calculationType As App.Enums.OperationKind = App.Enums.OperationKind.None
    Private _calculationParameter As Decimal = 0
    Private _dateCalculationUnitType As App.Enums.OperationUnit = App.Enums.OperationUnit.Day
    Private _outputRangeType As App.Enums.OutputRangeType = App.Enums.OutputRangeType.None
    ''' <summary>
    ''' The default output range spans positions 1 to 8192; both bounds are passed to
    ''' OutputDataUtility.GetOutputData together with OutputRangeType.
    ''' </summary>
    Private _outputRangeStart As Integer = 1
    Private _outputRangeEnd As Integer = 8192
    ''' <summary>
    ''' Digit count passed to the CSV formatting call and stored in the OutputDigit column.
    ''' </summary>
    Private _outputDigit As Integer = 10
    ''' <summary>
    ''' Not written to the settings row, so changing it never makes IsFormatChanged return True.
    ''' </summary>
    Private _isIndexColumn As Boolean = False

#End Region

#Region " プロパティー "

    Public ReadOnly Property TableItemName() As String
        Get
            ' Example: LogItemId 4 gives "field5". The invariant culture keeps the digits the same
            ' whatever the machine's locale.
            Return FIELD_NAME_PREFIX + (_logItemId + 1).ToString(CultureInfo.InvariantCulture)
        End Get
    End Property


    ''' <summary>
    ''' Raw value of the item, supplied by each subclass; the formatting methods here take the value
    ''' as a parameter instead of reading this.
    ''' </summary>
    Public MustOverride ReadOnly Property LogData() As String

    ''' <summary>
    ''' Position within an indexed source; the screen-data subclass returns its control index and
    ''' the other subclasses return 0.
    ''' </summary>
    Public MustOverride ReadOnly Property LogDataIndex() As Integer

    ''' <summary>
    ''' Identifying string that each subclass builds from its prefix, its source keys and LogItemId.
    ''' </summary>
    Public MustOverride ReadOnly Property LogItemTypeInfo() As String

    ''' <summary>
    ''' データベースのテーブル項目に対応するSQL型名称を取得する。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property TableItemTypes() As String

    ''' <summary>
    ''' Stored as 1 or 0, and passed to both formatting methods as the date flag.
    ''' </summary>
    Public MustOverride ReadOnly Property IsDate() As Boolean

    Public MustOverride ReadOnly Property IsTime() As Boolean

    ''' <summary>
    ''' Defaults to 3 and is passed only by GetFormattedLogDataDb; the screen-data subclass
    ''' overrides it with a value read from its control.
    ''' </summary>
    Public Overridable ReadOnly Property DecimalPlaces() As Integer
        Get
            Return 3
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    ''' <summary>
    ''' 要素位置 のプロパティー
    ''' </summary>
    ''' <value>要素位置</value>
    ''' <returns>要素位置</returns>
    Friend Property LogItemId() As Integer
        Get
            Return _logItemId
        End Get
        Set(ByVal value As Integer)
            ' Changing this changes TableItemName, and therefore the FieldName value that is
            ' stored and compared in the LogItem table.
            _logItemId = value
        End Set
    End Property

    ''' <summary>
    ''' 除外文字 のプロパティー
    ''' </summary>
    ''' <value>除外文字</value>
    ''' <returns>除外文字</returns>
    Public Property ExclusionCharacters() As App.Enums.ExclusionCharacters
        Get
            Return _exclusionCharacters
        End Get
        Set(ByVal value As App.Enums.ExclusionCharacters)
            _exclusionCharacters = value
        End Set
    End Property

    ''' <summary>
    ''' 両端ダブルクォーテーション のプロパティー
    ''' </summary>
    ''' <value>両端ダブルクォーテーション</value>
    ''' <returns>両端ダブルクォーテーション</returns>
    Public Property OutputDoubleQuotation() As Boolean
        Get
            Return _outputDoubleQuotation
        End Get
        Set(ByVal value As Boolean)
            _outputDoubleQuotation = value
        End Set
    End Property

#Region " データパディングタイプ "

    ''' <summary>
    ''' パディング文字 のプロパティー
    ''' </summary>
    ''' <value>パディング文字</value>
    ''' <returns>パディング文字</returns>
    Public Property PaddingType() As App.Enums.LogPaddingType
        Get
            Return _paddingType
        End Get
        Set(ByVal value As App.Enums.LogPaddingType)
            _paddingType = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' データアラインタイプ のプロパティー
    ''' </summary>
    ''' <value>データアラインタイプ</value>
    ''' <returns>データアラインタイプ</returns>
    Public Property DataAlignType() As App.Enums.DataAlign
        Get
            Return _dataAlignType
        End Get
        Set(ByVal value As App.Enums.DataAlign)
            _dataAlignType = value
        End Set
    End Property

    Public Property DateFormatType() As App.Enums.DatePattern
        Get
            Return _dateFormatType
        End Get
        Set(ByVal value As App.Enums.DatePattern)
            _dateFormatType = value
        End Set
    End Property

    Public Property DateSeparatorType() As App.Enums.DateSeparator
        Get
            Return _dateSeparatorType
        End Get
        Set(ByVal value As App.Enums.DateSeparator)
            _dateSeparatorType = value
        End Set
    End Property

    Public Property TimeFormatType() As App.Enums.TimeFormat
        Get
            Return _timeFormatType
        End Get
        Set(ByVal value As App.Enums.TimeFormat)
            _timeFormatType = value
        End Set
    End Property

    ''' <summary>
    ''' 演算タイプ のプロパティー
    ''' </summary>
    ''' <value>演算タイプ</value>
    ''' <returns>演算タイプ</returns>
    Public Property CalculationType() As App.Enums.OperationKind
        Get
            Return _calculationType
        End Get
        Set(ByVal value As App.Enums.OperationKind)
            _calculationType = value
        End Set
    End Property

    ''' <summary>
    ''' 演算パラメータ のプロパティー
    ''' </summary>
    ''' <value>演算パラメータ</value>
    ''' <returns>演算パラメータ</returns>
    Public Property CalculationParameter() As Decimal
        Get
            Return _calculationParameter
        End Get
        Set(ByVal value As Decimal)
            _calculationParameter = value
        End Set
    End Property

    ''' <summary>
    ''' 日付演算単位タイプ のプロパティー
    ''' </summary>
    ''' <value>日付演算単位タイプ</value>
    ''' <returns>日付演算単位タイプ</returns>
    Public Property DateCalculationUnitType() As App.Enums.OperationUnit
        Get
            Return _dateCalculationUnitType
        End Get
        Set(ByVal value As App.Enums.OperationUnit)
            _dateCalculationUnitType = value
        End Set
    End Property

    ''' <summary>
    ''' 出力範囲タイプ のプロパティー
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OutputRangeType() As App.Enums.OutputRangeType
        Get
            Return _outputRangeType
        End Get
        Set(ByVal value As App.Enums.OutputRangeType)
            _outputRangeType = value
        End Set
    End Property

    ''' <summary>
    ''' 出力範囲開始 のプロパティー
    ''' </summary>
    ''' <value>出力範囲開始</value>
    ''' <returns>出力範囲開始</returns>
    Public Property OutputRangeStart() As Integer
        Get
            Return _outputRangeStart
        End Get
        Set(ByVal value As Integer)
            _outputRangeStart = value
        End Set
    End Property

    ''' <summary>
    ''' 出力範囲終了 のプロパティー
    ''' </summary>
    ''' <value>出力範囲終了</value>
    ''' <returns>出力範囲終了</returns>
    Public Property OutputRangeEnd() As Integer
        Get
            Return _outputRangeEnd
        End Get
        Set(ByVal value As Integer)
            _outputRangeEnd = value
        End Set
    End Property

    ''' <summary>
    ''' 出力桁数 のプロパティー
    ''' </summary>
    ''' <value>出力桁数</value>
    ''' <returns>出力桁数</returns>
    ''' <remarks>
    ''' NUMBER型入力の場合の出力桁数を指定する。
    ''' </remarks>
    Public Property OutputDigit() As Integer
        Get
            Return _outputDigit
        End Get
        Set(ByVal value As Integer)
            _outputDigit = value
        End Set
    End Property

    ''' <summary>
    ''' インデックスに使用する項目かを示すフラグ。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' 画面データ、拡張画面データ、システムデータ等
    ''' インデックスに使用できる項目なのかを示すフラグ。
    ''' </remarks>
    Public Property IsIndexColumn() As Boolean
        Get
            Return _isIndexColumn
        End Get
        Set(ByVal value As Boolean)
            _isIndexColumn = value
        End Set
    End Property

#End Region

#Region " コンストラクタ "

    ''' <summary>
    ''' Protected, so only subclasses construct items; every other setting keeps its field default
    ''' until it is set through its property.
    ''' </summary>
    Protected Sub New(ByVal displayName As String)
        _displayName = displayName
    End Sub

#End Region

#Region " プライベート関数 "

    ''' <summary>
    ''' Builds the column list for CreateLogItemInfoTable in a fixed order; that order only decides
    ''' the column order of the created table.
    ''' </summary>
    Private Shared Function GetLogItemTableItemTypes() As List(Of FieldTypePair)
        Dim fieldTypePairs As New List(Of FieldTypePair)
        fieldTypePairs.Add(New FieldTypePair(NAME_LOG_INDEX_FIELD, TYPE_LOG_INDEX_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_FIELD_NAME_FIELD, TYPE_FIELD_NAME_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_SQL_FIELD_TYPE_FIELD, TYPE_SQL_FIELD_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_IS_DATE_FIELD, TYPE_IS_DATE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_IS_TIME_FIELD, TYPE_IS_TIME_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_EXCLUSION_CHARACTERS_FIELD, TYPE_EXCLUSION_CHARACTERS_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_OUTPUT_DOUBLE_QUOTATION_FIELD, TYPE_OUTPUT_DOUBLE_QUOTATION_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_PADDING_TYPE_FIELD, TYPE_PADDING_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_DATA_ALIGN_TYPE_FIELD, TYPE_DATA_ALIGN_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_DATE_FORMAT_TYPE_FIELD, TYPE_DATE_FORMAT_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_DATE_SEPARATOR_TYPE_FIELD, TYPE_DATE_SEPARATOR_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_TIME_FORMAT_TYPE_FIELD, TYPE_TIME_FORMAT_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_CALCULATION_TYPE_FIELD, TYPE_CALCULATION_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_CALCULATION_PARAMETER_FIELD, TYPE_CALCULATION_PARAMETER_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_DATE_CALCULATION_UNIT_TYPE_FIELD, TYPE_DATE_CALCULATION_UNIT_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_OUTPUT_RANGE_TYPE_FIELD, TYPE_OUTPUT_RANGE_TYPE_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_OUTPUT_RANGE_START_FIELD, TYPE_OUTPUT_RANGE_START_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_OUTPUT_RANGE_END_FIELD, TYPE_OUTPUT_RANGE_END_FIELD))
        fieldTypePairs.Add(New FieldTypePair(NAME_OUTPUT_DIGIT_FIELD, TYPE_OUTPUT_DIGIT_FIELD))
        Return fieldTypePairs
    End Function

    ''' <summary>
    ''' Builds the row that describes this item, one pair per column from GetLogItemTableItemTypes,
    ''' with every value turned into a string. The index becomes LogIndex, so AddLogItemInfo and
    ''' IsFormatChanged must be given the same index for the same item.
    ''' </summary>
    Private Function GetLogItemInfoTableFieldValuePairs(ByVal index As Integer) As List(Of FieldValuePair)
        ' Reused for the three Boolean columns; each If sets it to 1 or 0 before the Add that
        ' reads it.
        Dim flagValue As Integer
        Dim fieldValuePairs As New List(Of FieldValuePair)
        fieldValuePairs.Add(New FieldValuePair(NAME_LOG_INDEX_FIELD, CStr(index)))
        ' Column name derived from LogItemId, for example "field5" for item 4.
        fieldValuePairs.Add(New FieldValuePair(NAME_FIELD_NAME_FIELD, TableItemName))
        ' SQL type name from the subclass, such as "text" or "integer".
        fieldValuePairs.Add(New FieldValuePair(NAME_SQL_FIELD_TYPE_FIELD, TableItemTypes))
        If (IsDate) Then
            flagValue = 1
        Else
            flagValue = 0
        End If
        fieldValuePairs.Add(New FieldValuePair(NAME_IS_DATE_FIELD, CStr(flagValue)))
        If (IsTime) Then
            flagValue = 1
        Else
            flagValue = 0
        End If
        fieldValuePairs.Add(New FieldValuePair(NAME_IS_TIME_FIELD, CStr(flagValue)))
        ' Stored by integer value, so an enum member that is renumbered no longer matches rows
        ' written earlier.
        fieldValuePairs.Add(New FieldValuePair(NAME_EXCLUSION_CHARACTERS_FIELD, CStr(CInt(_exclusionCharacters))))
        If (_outputDoubleQuotation) Then
            flagValue = 1
        Else
            flagValue = 0
        End If
        fieldValuePairs.Add(New FieldValuePair(NAME_OUTPUT_DOUBLE_QUOTATION_FIELD, CStr(flagValue)))
        fieldValuePairs.Add(New FieldValuePair(NAME_PADDING_TYPE_FIELD, CStr(CInt(_paddingType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_DATA_ALIGN_TYPE_FIELD, CStr(CInt(_dataAlignType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_DATE_FORMAT_TYPE_FIELD, CStr(CInt(_dateFormatType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_DATE_SEPARATOR_TYPE_FIELD, CStr(CInt(_dateSeparatorType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_TIME_FORMAT_TYPE_FIELD, CStr(CInt(_timeFormatType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_CALCULATION_TYPE_FIELD, CStr(CInt(_calculationType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_CALCULATION_PARAMETER_FIELD, CStr(_calculationParameter)))
        fieldValuePairs.Add(New FieldValuePair(NAME_DATE_CALCULATION_UNIT_TYPE_FIELD, CStr(CInt(_dateCalculationUnitType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_OUTPUT_RANGE_TYPE_FIELD, CStr(CInt(_outputRangeType))))
        fieldValuePairs.Add(New FieldValuePair(NAME_OUTPUT_RANGE_START_FIELD, CStr(_outputRangeStart)))
        fieldValuePairs.Add(New FieldValuePair(NAME_OUTPUT_RANGE_END_FIELD, CStr(_outputRangeEnd)))
        fieldValuePairs.Add(New FieldValuePair(NAME_OUTPUT_DIGIT_FIELD, CStr(_outputDigit)))
        Return fieldValuePairs
    End Function

#End Region

#Region " データベース関連処理 "

#Region " シェアード "

    ''' <summary>
    ''' 指定のデータベースにLogItemテーブルがあるかどうかを取得する。
    ''' </summary>
    ''' <param name="databaseName">調査対象のデータベース名</param>
    ''' <returns>指定のデータベースにLogItemテーブルがある場合はTrue、ない場合はFalseを返す。</returns>
    ''' <remarks></remarks>
    Public Shared Function HasLogItemTable(ByVal databaseName As String) As Boolean
        ' The existence check is delegated to DbAccess.HasTable for the fixed table name.
        If (DbAccess.HasTable(databaseName, TABLE_NAME_LOG_ITEM_INFO)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' LogItemオブジェクト定義の内容が、指定のインデックス上で変更されているかを返す。
    ''' </summary>
    ''' <param name="databaseName"></param>
    ''' <param name="index"></param>
    ''' <returns></returns>
    Public Function IsFormatChanged(ByVal databaseName As String, ByVal index As Integer) As Boolean
        ' The filter includes every stored column, LogIndex and FieldName among them, so a row
        ' counts only if it matches this item in every setting.
        Dim fieldValuePairs As List(Of FieldValuePair) = GetLogItemInfoTableFieldValuePairs(index)
        ' Exact matching means one differing column is enough. For example, changing PaddingType
        ' from Space to Zero leaves the stored row unmatched, the count drops to 0 and the method
        ' returns True.
        Dim count As Integer = DbAccess.SelectCount(databaseName, TABLE_NAME_LOG_ITEM_INFO, fieldValuePairs, False, App.Enums.FilteringMatchType.ExactMatch)
        ' A query error is reported as a change, so a failed check never claims that the stored
        ' format still holds.
        If (ErrorManager.GetError <> Nothing) Then
            Return True
        End If
        ' No matching row means the item differs from the row stored at this index, or no row was
        ' stored there.
        If (count <= 0) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' LogItemテーブルを作成する。
    ''' </summary>
    ''' <param name="databaseName">LogItemテーブルを作成するデータベース</param>
    ''' <returns>作成に成功した場合はTrue、いずれかのエラーが発生した場合はFalseを返す。</returns>
    Friend Shared Function CreateLogItemInfoTable(ByVal databaseName As String) As Boolean
        ' The columns come from the same names that make up the row written by AddLogItemInfo.
        Dim fieldTypePairs As List(Of FieldTypePair) = GetLogItemTableItemTypes()
        DbAccess.CreateTable(databaseName, TABLE_NAME_LOG_ITEM_INFO, fieldTypePairs)
        ' Success is judged only by ErrorManager after the call, not by anything
        ' DbAccess.CreateTable returns.
        If (ErrorManager.GetError() <> Nothing) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' LogItemテーブルを削除する。
    ''' </summary>
    ''' <param name="databaseName">LogItemテーブルを削除するデータベース</param>
    ''' <returns>削除に成功した場合はTrue、いずれかのエラーが発生した場合はFalseを返す。</returns>
    Friend Shared Function DeleteLogItemInfoTable(ByVal databaseName As String) As Boolean
        ' Uses the same error convention as CreateLogItemInfoTable.
        DbAccess.DropTable(databaseName, TABLE_NAME_LOG_ITEM_INFO)
        If (ErrorManager.GetError() <> Nothing) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' LogItemテーブルにLogItemオブジェクトの定義を追加する。
    ''' </summary>
    ''' <param name="databaseName">追加先のデータベース</param>
    ''' <returns>追加に成功した場合はTrue、いずれかのエラーが発生した場合はFalseを返す。</returns>
    Public Function AddLogItemInfo(ByVal databaseName As String, ByVal index As Integer) As Boolean
        ' Writes one row holding the current settings; the index is stored as LogIndex, which
        ' IsFormatChanged later filters on.
        Dim fieldValuePairs As List(Of FieldValuePair) = GetLogItemInfoTableFieldValuePairs(index)
        DbAccess.InsertRecord(databaseName, TABLE_NAME_LOG_ITEM_INFO, fieldValuePairs, False)
        If (ErrorManager.GetError() <> Nothing) Then
            Return False
        End If
        Return True
    End Function

#End Region

#Region " インスタンスメソッド "

    ''' <summary>
    ''' 内容をフォーマットしたログ格納データを取得する。
    ''' フォーマットはCSV用である。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFormattedLogDataCsv(ByVal dataLength As App.Enums.DataLength, ByVal value As String) As String
        ' CSV output uses only quoting, digit count, alignment and padding, plus the date/time
        ' flags. Exclusion characters, output range and calculation settings are not used on this
        ' path.
        Return OutputDataUtility.GetFormattedData(value, dataLength, Me.IsDate, Me.IsTime, Me.OutputDoubleQuotation, Me.OutputDigit, Me.DataAlignType, Me.PaddingType)
    End Function

    ''' <summary>
    ''' 内容をフォーマットしたログ格納データを取得する。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' フォーマットはデータベース格納用である。
    ''' </remarks>
    Public Function GetFormattedLogDataDb(ByVal dataLength As App.Enums.DataLength, ByVal value As String) As String
        ' Database output uses the SQL type, exclusion characters, output range, calculation,
        ' decimal places and the date/time formats. Quoting, padding and alignment are left to the
        ' CSV path.
        Return OutputDataUtility.GetOutputData(value, dataLength, _
                                         Me.TableItemTypes, Me.IsDate, Me.IsTime, Me.ExclusionCharacters, Me.OutputRangeType, Me.OutputRangeStart, Me.OutputRangeEnd, _
                                         Me.CalculationType, Me.CalculationParameter, Me.DateCalculationUnitType, Me.DecimalPlaces, Me.DateFormatType, Me.DateSeparatorType, Me.TimeFormatType)
    End Function

#End Region

#End Region

End Class
