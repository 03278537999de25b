' Describes one job record as an ordered list of LogItem objects, creates the database tables that
' hold such records, and writes each record either to a local database file or through a real-time
' connection. CreateLogFormatInfo is meant to run after the items are added: it compares the
' stored format description with the current one and, when they differ, copies the file aside and
' rebuilds the JobData, SavedJobData, LogFormat and item-info tables. WriteJobData then validates
' one record built from the current item values, checks it for duplicates and size, and outputs
' it. PrepareForSendLog, BackupLogData and DeleteBackupLogData handle the send-time cycle: copy
' the file aside, recreate empty job tables, and prune old copies by age, count and total size.
' Failures are reported through the shared ErrorManager message rather than exceptions, so most
' steps read ErrorManager.GetError after each call, and in VB a null or empty message compares
' equal to Nothing and counts as no error.
Imports System.Globalization
Imports App

''' <summary>
''' The item list order is the column order everywhere: table columns, value pairs, size sums and
''' the LogFormat type list all walk _logItems by index, so reordering the items changes the stored
''' format and makes CreateLogFormatInfo rebuild the tables.
''' </summary>
Public Class BtDataFormatControl

    ''' <summary>
    ''' Defaults for settings the constructor or callers may leave unset; the booleans are written
    ''' to the LogFormat table as 0 or 1 and the enum as its numeric value.
    ''' </summary>
    Private Const DEFAULT_ADD_DATE_FOR_FILE_NAME As Boolean = False
    Private Const DEFAULT_UPDATE_DATE_LIMIT_TIME_HOUR As Integer = 0
    Private Const DEFAULT_UPDATE_DATE_LIMIT_TIME_MINUTE As Integer = 0
    Private Const DEFAULT_DATA_PROCESS_PRIORITY_TYPE As Enums.LogDataProcessPriorityType = App.Enums.LogDataProcessPriorityType.Size
    Private Const DEFAULT_APPEND_NG_DATA As Boolean = False

    ''' <summary>
    ''' Backup copies are named prefix + database file name + "_" + a timestamp in this 14-character
    ''' format; "_other" marks a copy taken in CreateLogFormatInfo because the format changed,
    ''' "_back" a copy taken by BackupLogData before the job tables are emptied.
    ''' </summary>
    Private Const BACKUP_PREFIX_NAME_LOGFORMATCHANGED As String = "_other"
    Private Const BACKUP_PREFIX_NAME_SENDDATA As String = "_back"
    Private Const FORMAT_BACKUPFILENAMEDATE As String = "yyyyMMddHHmmss"

    ''' <summary>
    ''' All three tables live in the same database file: JobData receives each written record,
    ''' SavedJobData is created with the same item columns, and LogFormat holds the single row
    ''' describing the current layout.
    ''' </summary>
    Private Const TABLE_NAME_JOB_DATA As String = "JobData"
    Private Const TABLE_NAME_SAVED_JOB_DATA As String = "SavedJobData"
    Private Const TABLE_NAME_LOG_FORMAT_INFO As String = "LogFormat"

    ''' <summary>
    ''' The JobData id is an autoincrement primary key, while the SavedJobData id is a plain integer
    ''' defaulting to 0, so rows placed there keep whatever id they are given.
    ''' </summary>
    Private Const NAME_ID_FIELD As String = "id"
    Private Const TYPE_ID_FIELD As String = "integer primary key AUTOINCREMENT"
    Private Const TYPE_SAVED_ID_FIELD As String = "integer default 0"

    ''' <summary>
    ''' The database fills date with the insert time as text; neither id nor date is in the value
    ''' pairs built for a write.
    ''' </summary>
    Private Const NAME_DATE_FIELD As String = "date"
    Private Const TYPE_DATE_FIELD As String = "text default CURRENT_TIMESTAMP"

    ''' <summary>
    ''' Columns of the LogFormat table; IsFormatChanged matches each one exactly against the current
    ''' setting.
    ''' </summary>
    Private Const NAME_CSV_ENCODING_FIELD As String = "CsvEncoding"
    Private Const TYPE_CSV_ENCODING_FIELD As String = "text"

    Private Const NAME_CSV_FILE_NAME_FIELD As String = "CsvFileName"
    Private Const TYPE_CSV_FILE_NAME_FIELD As String = "text"

    Private Const NAME_ADD_DATE_FOR_FILE_NAME_FIELD As String = "AddDateForFileName"
    Private Const TYPE_ADD_DATE_FOR_FILE_NAME_FIELD As String = "integer"

    Private Const NAME_UPDATE_DATE_LIMIT_TIME_HOUR_FIELD As String = "UpdateDateLimitTimeHour"
    Private Const TYPE_UPDATE_DATE_LIMIT_TIME_HOUR_FIELD As String = "integer"
    Private Const NAME_UPDATE_DATE_LIMIT_TIME_MINUTE_FIELD As String = "UpdateDateLimitTimeMinute"
    Private Const TYPE_UPDATE_DATE_LIMIT_TIME_MINUTE_FIELD As String = "integer"

    Private Const NAME_RECORD_TYPE_FIELD As String = "RecordType"
    Private Const TYPE_RECORD_TYPE_FIELD As String = "integer"

    Private Const NAME_SEPARATOR_TYPE_FIELD As String = "SeparatorType"
    Private Const TYPE_SEPARATOR_TYPE_FIELD As String = "integer"

    Private Const NAME_DATA_PROCESS_PRIORITY_TYPE_FIELD As String = "DataProcessPriorityType"
    Private Const TYPE_DATA_PROCESS_PRIORITY_TYPE_FIELD As String = "integer"

    Private Const NAME_APPEND_NG_DATA_FIELD As String = "AppendNgData"
    Private Const TYPE_APPEND_NG_DATA_FIELD As String = "integer"

    Private Const NAME_LOG_ITEM_COUNT_FIELD As String = "LogItemCount"
    Private Const TYPE_LOG_ITEM_COUNT_FIELD As String = "integer"

    ''' <summary>
    ''' Holds every item's LogItemTypeInfo joined with commas in list order.
    ''' </summary>
    Private Const NAME_LOG_ITEM_TYPE_INFO_FIELD As String = "LogItemTypeInfo"
    Private Const TYPE_LOG_ITEM_TYPE_INFO_FIELD As String = "text"

    ''' <summary>
    ''' Pruning limits: backups at least 7 days old, backups beyond the 8 newest, and backups past a
    ''' running total of 2097152 bytes (2 MiB) are removed by the three Delete...BackupLogFile
    ''' steps.
    ''' </summary>
    Private Const NUMDAYS_KEEP_BACKUPLOGDATA As Integer = 7
    Private Const NUMFILE_KEEP_BACKUPLOGDATA As Integer = 8
    Private Const FILESIZE_KEEP_BACKUPLOGDATA As Integer = 2097152

    ''' <summary>
    ''' The database fills id and date, never the item value pairs, and both are exposed through
    ''' NotOutputFields and GetInnerDataFieldName as the columns that do not come from items.
    ''' </summary>
    Private Shared ReadOnly NOT_OUTPUT_FIELDS() As String = {NAME_ID_FIELD, NAME_DATE_FIELD}

    ''' <summary>
    ''' Pattern for the database file name; a database name "Job1" becomes "__data_Job1.dat", which
    ''' is why backup names start with "_back__data_" or "_other__data_".
    ''' </summary>
    Private Const DB_FILE_NAME_PREFIX As String = "__data"
    Private Const DB_FILE_NAME_FORMAT As String = "{0}_{1}.dat"


    ''' <summary>
    ''' WriteJobData uses this to choose between OutputToLocal and OutputToRemote.
    ''' </summary>
    Public Property OutputDestination As Enums.DataLocation = Enums.DataLocation.Local

    ''' <summary>
    ''' When the remote path fails for connection reasons, True makes the record still go into the
    ''' local JobData table.
    ''' </summary>
    Public Property OutputToLocalWhenError As Boolean = False

    ''' <summary>
    ''' Holds the full file name built by the constructor, not the raw name passed in.
    ''' </summary>
    Private ReadOnly _databaseName As String

    Public ReadOnly Property DataBaseName As String
        Get
            Return _databaseName
        End Get
    End Property

    Public ReadOnly Property TableName As String
        Get
            Return TABLE_NAME_JOB_DATA
        End Get
    End Property

    Public ReadOnly Property SavedTableName As String
        Get
            Return TABLE_NAME_SAVED_JOB_DATA
        End Get
    End Property

    ''' <summary>
    ''' Id handed to the next added item; it only grows until RemoveLogItemAll, so removing an item
    ''' leaves a gap in the ids.
    ''' </summary>
    Private _nextLogItemId As Integer = 0

    Private ReadOnly _logItems As New List(Of LogItem)


    ''' <summary>
    ''' This class reads RecordType and the other auto-implemented properties through their hidden
    ''' backing fields (_recordType, _separatorType and so on), which VB names with a leading
    ''' underscore and matches without regard to case.
    ''' </summary>
    Public Property RecordType As Enums.DataLength = Enums.DataLength.Variable

    Public Property SeparatorType As Enums.LogSeparatorType = Enums.LogSeparatorType.Comma

    Public Shared ReadOnly Property NotOutputFields As String()
        Get
            Return NOT_OUTPUT_FIELDS
        End Get
    End Property

    ''' <summary>
    ''' Stored in LogFormat as the CSV file name and passed as the first argument of SendJobData.
    ''' </summary>
    Private ReadOnly _outputTargetName As String = String.Empty

    Public ReadOnly Property OutputTargetName As String
        Get
            Return _outputTargetName
        End Get
    End Property

    Private ReadOnly _addDateForFileName As Boolean = DEFAULT_ADD_DATE_FOR_FILE_NAME

    Public ReadOnly Property AddDateForFileName As Boolean
        Get
            Return _addDateForFileName
        End Get
    End Property

    ''' <summary>
    ''' This class only stores these values and writes them into LogFormat, where a change to either
    ''' one counts as a format change.
    ''' </summary>
    Private ReadOnly _updateDateLimitTimeHour As Integer = DEFAULT_UPDATE_DATE_LIMIT_TIME_HOUR
    Private ReadOnly _updateDateLimitTimeMinute As Integer = DEFAULT_UPDATE_DATE_LIMIT_TIME_MINUTE

    Public ReadOnly Property UpdateDateLimitTimeHour As Integer
        Get
            Return _updateDateLimitTimeHour
        End Get
    End Property

    Public ReadOnly Property UpdateDateLimitTimeMinute As Integer
        Get
            Return _updateDateLimitTimeMinute
        End Get
    End Property

    Public Property DataProcessPriorityType As Enums.LogDataProcessPriorityType = DEFAULT_DATA_PROCESS_PRIORITY_TYPE

    Public Property AppendNgData As Boolean = DEFAULT_APPEND_NG_DATA


    ''' <summary>
    ''' Number of items, which is also the number of item columns between id and date.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return _logItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Every database operation in this class uses this path; PathDriveLogDataBase gives the same
    ''' file name under the drive-style root "1:".
    ''' </summary>
    Public ReadOnly Property PathWindowsLogDataBase() As String
        Get
            Return PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _databaseName)
        End Get
    End Property

    Public ReadOnly Property PathDriveLogDataBase() As String
        Get
            Return PathUtility.Combine("1:", _databaseName)
        End Get
    End Property

    ''' <summary>
    ''' Only the file name and the LogFormat settings are set here; items are added afterwards with
    ''' AddLogItem, and CreateLogFormatInfo stores the layout they form.
    ''' </summary>
    Public Sub New(databaseName As String, outputTargetName As String, addDateForFileName As Boolean, updateDateLimitTimeHour As Integer, updateDateLimitTimeMinute As Integer)

        _databaseName = String.Format(DB_FILE_NAME_FORMAT, DB_FILE_NAME_PREFIX, databaseName)
        _outputTargetName = outputTargetName

        _addDateForFileName = addDateForFileName
        _updateDateLimitTimeHour = updateDateLimitTimeHour
        _updateDateLimitTimeMinute = updateDateLimitTimeMinute

    End Sub

    Public Sub AddLogItem(item As LogItem)

        ' Ids follow insertion order: adding three items to a fresh instance gives ids 0, 1 and 2,
        ' and removing one then adding another gives 3.
        item.LogItemId = _nextLogItemId
        _logItems.Add(item)
        _nextLogItemId += 1

    End Sub

    Public Sub RemoveLogItem(index As Integer)

        ' Only the upper bound is checked; an index at or past the end is ignored silently.
        If _logItems.Count <= index Then Return

        _logItems.RemoveAt(index)

    End Sub

    ''' <summary>
    ''' Resetting the counter makes ids restart at 0 for the next set of items.
    ''' </summary>
    Public Sub RemoveLogItemAll()
        _logItems.Clear()
        _nextLogItemId = 0
    End Sub

    Public Function GetLogItem(index As Integer) As LogItem

        ' Returns Nothing instead of throwing for an index at or past the end.
        If _logItems.Count <= index Then Return Nothing

        Return _logItems(index)

    End Function

    ''' <summary>
    ''' Returns a new list on each call, in the same id-then-date order as the fixed columns of the
    ''' job tables.
    ''' </summary>
    Public Shared Function GetInnerDataFieldName() As List(Of String)

        Dim fieldNames As New List(Of String)
        fieldNames.Add(NAME_ID_FIELD)
        fieldNames.Add(NAME_DATE_FIELD)

        Return fieldNames

    End Function

    ''' <summary>
    ''' Builds the columns as id, one column per item in list order, then date; for example, items A
    ''' (text) and B (integer) give id, A text, B integer, date text default CURRENT_TIMESTAMP. The
    ''' saved variant differs only in the id type.
    ''' </summary>
    Private Function GetJobDataTableItemTypes(isSavedTable As Boolean) As List(Of FieldTypePair)

        Dim idFieldType As String

        Dim types As New List(Of FieldTypePair)

        If isSavedTable = True Then
            idFieldType = TYPE_SAVED_ID_FIELD
        Else
            idFieldType = TYPE_ID_FIELD
        End If
        types.Add(New FieldTypePair(NAME_ID_FIELD, idFieldType))

        For i As Integer = 0 To (_logItems.Count - 1)
            types.Add(New FieldTypePair(_logItems(i).TableItemName, _logItems(i).TableItemTypes))
        Next

        types.Add(New FieldTypePair(NAME_DATE_FIELD, TYPE_DATE_FIELD))

        Return types

    End Function

    ''' <summary>
    ''' Builds one pair per item in list order, with each value formatted for the database by the
    ''' item according to the record type.
    ''' </summary>
    Private Function GetJobDataTableFieldValuePairs() As List(Of FieldValuePair)

        Dim pairs As New List(Of FieldValuePair)

        For i As Integer = 0 To (_logItems.Count - 1)

            Dim logData As String = _logItems(i).LogData

            ' If an earlier step left an error message pending, the item is formatted from an
            ' empty string instead of its own data.
            If Not ErrorManager.GetError = Nothing Then
                logData = String.Empty
            End If
            pairs.Add(New FieldValuePair(_logItems(i).TableItemName, _logItems(i).GetFormattedLogDataDb(_recordType, logData)))
            Dim errorMessage As String = ErrorManager.GetError
            ' An error raised by formatting stops the loop and returns only the pairs built so
            ' far; WriteJobData reads ErrorManager and drops that partial list, so
            ' IsRecordDataSizeOver only ever receives one pair per item.
            If Not errorMessage = Nothing Then
                ErrorManager.SetError(errorMessage)
                Return pairs
            End If

        Next

        Return pairs

    End Function

    ''' <summary>
    ''' Only LogItemScreenData items whose control asks for duplicate checking are looked up; the
    ''' value is the control's current data at the item's index, formatted the same way as on write
    ''' and matched exactly against that item's JobData column. The first match ends the search with
    ''' True.
    ''' </summary>
    Private Function CheckDuplicateInput() As Boolean

        For i As Integer = 0 To (_logItems.Count - 1)

            Dim logItemScreenData As LogItemScreenData = TryCast(_logItems(i), LogItemScreenData)
            If IsNothing(logItemScreenData) Then Continue For

            Dim logItemControl As ILogItemControl = logItemScreenData.LogItemControl
            If Not logItemControl.CheckDuplicateReading(_logItems(i).LogDataIndex) Then Continue For

            Dim targetTableItemName As String = _logItems(i).TableItemName
            Dim targetTableItemValue As String = _logItems(i).GetFormattedLogDataDb(_recordType, logItemControl.GetLogData(_logItems(i).LogDataIndex))
            Dim errorMessage As String = ErrorManager.GetError
            If Not errorMessage = Nothing Then
                ErrorManager.SetError(errorMessage)
                ' Nothing in a Boolean function returns False; WriteJobData tells this case apart
                ' from "no duplicate" by reading ErrorManager afterwards.
                Return Nothing
            End If

            Dim targetTableItem As New List(Of FieldValuePair)
            targetTableItem.Add(New FieldValuePair(targetTableItemName, targetTableItemValue))

            ' The filter is a single-column equality, so any stored record whose value in this
            ' item's column equals the new value counts as a duplicate, whatever its other columns
            ' hold.
            Dim datanum As Integer = DbAccess.SelectCount(PathWindowsLogDataBase, TABLE_NAME_JOB_DATA, targetTableItem, False, Enums.FilteringMatchType.ExactMatch)

            If 0 < datanum Then Return True

        Next

        Return False

    End Function

    ''' <summary>
    ''' The column order here matches the pair order in GetLogFormatInfoTableFieldValuePairs.
    ''' </summary>
    Private Function GetLogFormatInfoTableItemTypes() As List(Of FieldTypePair)

        Dim types As New List(Of FieldTypePair)

        types.Add(New FieldTypePair(NAME_CSV_ENCODING_FIELD, TYPE_CSV_ENCODING_FIELD))
        types.Add(New FieldTypePair(NAME_CSV_FILE_NAME_FIELD, TYPE_CSV_FILE_NAME_FIELD))
        types.Add(New FieldTypePair(NAME_ADD_DATE_FOR_FILE_NAME_FIELD, TYPE_ADD_DATE_FOR_FILE_NAME_FIELD))
        types.Add(New FieldTypePair(NAME_UPDATE_DATE_LIMIT_TIME_HOUR_FIELD, TYPE_UPDATE_DATE_LIMIT_TIME_HOUR_FIELD))
        types.Add(New FieldTypePair(NAME_UPDATE_DATE_LIMIT_TIME_MINUTE_FIELD, TYPE_UPDATE_DATE_LIMIT_TIME_MINUTE_FIELD))
        types.Add(New FieldTypePair(NAME_RECORD_TYPE_FIELD, TYPE_RECORD_TYPE_FIELD))
        types.Add(New FieldTypePair(NAME_SEPARATOR_TYPE_FIELD, TYPE_SEPARATOR_TYPE_FIELD))
        types.Add(New FieldTypePair(NAME_DATA_PROCESS_PRIORITY_TYPE_FIELD, TYPE_DATA_PROCESS_PRIORITY_TYPE_FIELD))
        types.Add(New FieldTypePair(NAME_APPEND_NG_DATA_FIELD, TYPE_APPEND_NG_DATA_FIELD))
        types.Add(New FieldTypePair(NAME_LOG_ITEM_COUNT_FIELD, TYPE_LOG_ITEM_COUNT_FIELD))
        types.Add(New FieldTypePair(NAME_LOG_ITEM_TYPE_INFO_FIELD, TYPE_LOG_ITEM_TYPE_INFO_FIELD))

        Return types

    End Function

    ''' <summary>
    ''' Builds the single LogFormat row from the current settings; IsFormatChanged uses the same
    ''' pairs as an exact-match filter, so any differing value means no stored row is found.
    ''' </summary>
    Private Function GetLogFormatInfoTableFieldValuePairs() As List(Of FieldValuePair)

        Dim pairs As New List(Of FieldValuePair)

        ' The CSV encoding is always recorded as "shift_jis"; it is not a setting.
        pairs.Add(New FieldValuePair(NAME_CSV_ENCODING_FIELD, "shift_jis"))
        pairs.Add(New FieldValuePair(NAME_CSV_FILE_NAME_FIELD, _outputTargetName))

        Dim boolValue As Integer
        ' Booleans are stored as 1 or 0 to fit the integer columns.
        If _addDateForFileName = True Then
            boolValue = 1
        Else
            boolValue = 0
        End If
        pairs.Add(New FieldValuePair(NAME_ADD_DATE_FOR_FILE_NAME_FIELD, CStr(boolValue)))

        pairs.Add(New FieldValuePair(NAME_UPDATE_DATE_LIMIT_TIME_HOUR_FIELD, CStr(_updateDateLimitTimeHour)))
        pairs.Add(New FieldValuePair(NAME_UPDATE_DATE_LIMIT_TIME_MINUTE_FIELD, CStr(_updateDateLimitTimeMinute)))

        ' CStr turns the enum values into their numeric value.
        pairs.Add(New FieldValuePair(NAME_RECORD_TYPE_FIELD, CStr(_recordType)))
        pairs.Add(New FieldValuePair(NAME_SEPARATOR_TYPE_FIELD, CStr(_separatorType)))
        pairs.Add(New FieldValuePair(NAME_DATA_PROCESS_PRIORITY_TYPE_FIELD, CStr(_dataProcessPriorityType)))

        If _appendNgData = True Then
            boolValue = 1
        Else
            boolValue = 0
        End If
        pairs.Add(New FieldValuePair(NAME_APPEND_NG_DATA_FIELD, CStr(boolValue)))

        pairs.Add(New FieldValuePair(NAME_LOG_ITEM_COUNT_FIELD, CStr(_logItems.Count)))

        Dim logItemTypeInfo As String = String.Empty
        ' Joins the item type info with commas and no trailing comma: items giving "T1" and "T2"
        ' yield "T1,T2". The separator test looks at the accumulated string, so no comma is added
        ' while that string is still empty.
        For i As Integer = 0 To (_logItems.Count - 1)

            If Not String.IsNullOrEmpty(logItemTypeInfo) Then
                logItemTypeInfo += ","
            End If

            logItemTypeInfo += _logItems(i).LogItemTypeInfo

        Next
        pairs.Add(New FieldValuePair(NAME_LOG_ITEM_TYPE_INFO_FIELD, logItemTypeInfo))

        Return pairs

    End Function

    ''' <summary>
    ''' The file, the LogFormat table and the item-info table checked by LogItem must all exist
    ''' before the stored format is compared; otherwise CreateLogFormatInfo builds the tables
    ''' without taking a copy.
    ''' </summary>
    Private Function HasLogDatabase() As Boolean

        If Not PathUtility.IsFileExist(PathWindowsLogDataBase) Then Return False
        If Not DbAccess.HasTable(PathWindowsLogDataBase, TABLE_NAME_LOG_FORMAT_INFO) Then Return False
        If Not LogItem.HasLogItemTable(PathWindowsLogDataBase) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' A read error, a missing matching LogFormat row, or any item reporting a change at its
    ''' position all count as changed, so any doubt leads to a rebuild.
    ''' </summary>
    Private Function IsFormatChanged() As Boolean

        Dim pairs As List(Of FieldValuePair) = GetLogFormatInfoTableFieldValuePairs()
        Dim formatInfoNum As Integer = DbAccess.SelectCount(PathWindowsLogDataBase, TABLE_NAME_LOG_FORMAT_INFO, pairs, False, Enums.FilteringMatchType.ExactMatch)
        If Not ErrorManager.GetError = Nothing Then Return True

        If Not formatInfoNum > 0 Then Return True

        For i As Integer = 0 To (_logItems.Count - 1)
            If _logItems(i).IsFormatChanged(PathWindowsLogDataBase, i) Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Creates LogFormat and inserts exactly one row that describes the current settings.
    ''' </summary>
    Private Function CreateLogFormatInfoTable(dbName As String) As Boolean

        Dim types As List(Of FieldTypePair) = GetLogFormatInfoTableItemTypes()
        DbAccess.CreateTable(dbName, TABLE_NAME_LOG_FORMAT_INFO, types)
        If Not ErrorManager.GetError = Nothing Then Return False

        Dim pairs As List(Of FieldValuePair) = GetLogFormatInfoTableFieldValuePairs()
        DbAccess.InsertRecord(dbName, TABLE_NAME_LOG_FORMAT_INFO, pairs, False)
        If Not ErrorManager.GetError = Nothing Then Return False

        Return True

    End Function

    Private Function DeleteLogFormatInfoTable(dbName As String) As Boolean

        DbAccess.DropTable(dbName, TABLE_NAME_LOG_FORMAT_INFO)
        If Not ErrorManager.GetError = Nothing Then Return False

        Return True

    End Function

    Private Function CreateJobDataTable(dbName As String) As Boolean

        Return CreateJobDataTableCore(dbName, False)

    End Function

    Private Function CreateSavedJobDataTable(dbName As String) As Boolean

        Return CreateJobDataTableCore(dbName, True)

    End Function

    ''' <summary>
    ''' Serves both job tables, which have the same item and date columns and differ only in the id
    ''' type.
    ''' </summary>
    Private Function CreateJobDataTableCore(dbName As String, isSavedTable As Boolean) As Boolean

        Dim tableName As String
        Dim types As List(Of FieldTypePair) = GetJobDataTableItemTypes(isSavedTable)
        If isSavedTable = True Then
            tableName = TABLE_NAME_SAVED_JOB_DATA
        Else
            tableName = TABLE_NAME_JOB_DATA
        End If
        DbAccess.CreateTable(dbName, tableName, types)
        If Not ErrorManager.GetError = Nothing Then Return False

        Return True

    End Function

    Private Function DeleteJobDataTable(dbName As String) As Boolean

        Return DeleteJobDataTableCore(dbName, False)

    End Function

    Private Function DeleteSavedJobDataTable(dbName As String) As Boolean

        Return DeleteJobDataTableCore(dbName, True)

    End Function

    ''' <summary>
    ''' A drop failure is reported only through ErrorManager.
    ''' </summary>
    Private Function DeleteJobDataTableCore(dbName As String, isSavedTable As Boolean) As Boolean

        Dim tableName As String

        If isSavedTable = True Then
            tableName = TABLE_NAME_SAVED_JOB_DATA
        Else
            tableName = TABLE_NAME_JOB_DATA
        End If

        DbAccess.DropTable(dbName, tableName)
        If Not ErrorManager.GetError = Nothing Then Return False

        Return True

    End Function

    ''' <summary>
    ''' The return value says whether a backup copy was made, not whether the rebuild worked;
    ''' success has to be read from ErrorManager. When the format is unchanged it returns False at
    ''' once and keeps all stored records.
    ''' </summary>
    Public Function CreateLogFormatInfo() As Boolean

        Dim isBackup As Boolean = False

        ' Only an existing, complete database whose format differs is first copied aside with the
        ' "_other" prefix; a missing or incomplete database is rebuilt without a copy.
        If HasLogDatabase() = True Then
            If Not IsFormatChanged() Then Return isBackup
            isBackup = CreateBackupFile(BACKUP_PREFIX_NAME_LOGFORMATCHANGED)
            If Not isBackup Then
                ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
                Return isBackup
            End If
        End If

        ' The tables are dropped in the order the two job tables, LogFormat, then item info, and
        ' are created again in that same order; the dropped rows are gone for good, which is why
        ' the copy is made before this point.
        If Not DeleteJobDataTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        If Not DeleteSavedJobDataTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        If Not DeleteLogFormatInfoTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        If Not LogItem.DeleteLogItemInfoTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        If Not CreateJobDataTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        If Not CreateSavedJobDataTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        If Not CreateLogFormatInfoTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        If Not LogItem.CreateLogItemInfoTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
            Return isBackup
        End If

        ' Each item writes its own info row keyed by its position i, the same position
        ' IsFormatChanged later passes back.
        For i As Integer = 0 To (_logItems.Count - 1)
            If Not _logItems(i).AddLogItemInfo(PathWindowsLogDataBase, i) Then
                ErrorManager.SetError("出力データのフォーマット情報の作成に失敗しました。")
                Return isBackup
            End If
        Next

        Return isBackup

    End Function

    ''' <summary>
    ''' Copies the database file into the same fixed folder; with prefix "_back" and
    ''' "__data_Job1.dat" the copy is "_back__data_Job1_" plus the 14-digit local time plus ".dat".
    ''' Any failure, including a target name that already exists from the same second, returns False
    ''' instead of throwing.
    ''' </summary>
    Private Function CreateBackupFile(prefix As String) As Boolean

        Try
            Dim nowDate As DateTime = Now
            ' The invariant culture keeps the digits in the fixed Gregorian form that
            ' GetBackupLogFileDate and ParseExact read back later.
            Dim nowDateInFileName As String = nowDate.ToString(FORMAT_BACKUPFILENAMEDATE, CultureInfo.InvariantCulture)

            Dim backupDbName As String = prefix _
                                    + System.IO.Path.GetFileNameWithoutExtension(PathWindowsLogDataBase) _
                                    + "_" _
                                    + nowDateInFileName _
                                    + System.IO.Path.GetExtension(PathWindowsLogDataBase)
            Dim backupDbPath As String = PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", backupDbName)

            IO.File.Copy(PathWindowsLogDataBase, backupDbPath)

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function


#Region "CSVファイル出力関連"

    ''' <summary>
    ''' Sums an estimated byte size for the record: fixed-length text items that are neither date
    ''' nor time count their OutputDigit, and every other value counts its byte length in the system
    ''' default encoding. tableFieldValuePairs must hold one pair per item, in the same order as the
    ''' items.
    ''' </summary>
    Public Function IsRecordDataSizeOver(tableFieldValuePairs As List(Of FieldValuePair)) As Boolean

        Dim recordDataSize As Integer

        For i As Integer = 0 To (_logItems.Count - 1)
            If _recordType = Enums.DataLength.Fixed AndAlso
               Not _logItems(i).IsDate AndAlso
               Not _logItems(i).IsTime AndAlso
               _logItems(i).TableItemTypes = "text" Then

                recordDataSize += _logItems(i).OutputDigit
            Else
                recordDataSize += System.Text.Encoding.Default.GetBytes(tableFieldValuePairs(i).Value.ToString).Length
            End If
        Next

        ' A total above 7680 bytes is too large; two fixed text items of 4000 digits each give
        ' 8000 and fail, while a total of exactly 7680 passes.
        If (7680 < recordDataSize) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Steps run in this order: table creation, the empty-item exit, input validation, duplicate
    ''' check, value formatting, size check, then output. Each failing step leaves a message in
    ''' ErrorManager and returns an unsuccessful result before any row is inserted or sent.
    ''' </summary>
    Public Function WriteJobData() As WriteJobDataResult

        If Not CreateJobDataTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("データ出力に失敗しました。")
            Return New WriteJobDataResult(False)
        End If

        ' With no items there is nothing to write, so success is returned without inserting a row.
        If _logItems.Count = 0 Then
            Return New WriteJobDataResult(True)
        End If

        Dim logItem As LogItem = FindInputErrorLogItem()
        If Not IsNothing(logItem) Then
            Dim errMsg As String = String.Format("{0}のデータが不正です。入力データを確認してください。", logItem.DisplayName)
            ErrorManager.SetError(errMsg)
            Return New WriteJobDataResult(False)
        End If

        Dim duplicateDataExists As Boolean = CheckDuplicateInput()
        ' The duplicate check reports its own failures only through ErrorManager, so the error is
        ' checked before its Boolean result is trusted.
        If Not ErrorManager.GetError = Nothing Then
            ErrorManager.SetError("データ出力に失敗しました。")
            Return New WriteJobDataResult(False)
        End If
        If duplicateDataExists Then
            ErrorManager.SetError("同じデータが存在します。入力データを確認してください。")
            Return New WriteJobDataResult(False)
        End If

        Dim tableFieldValuePairs As List(Of FieldValuePair) = GetJobDataTableFieldValuePairs()
        If Not ErrorManager.GetError = Nothing Then
            ErrorManager.SetError("データ出力に失敗しました。")
            Return New WriteJobDataResult(False)
        End If

        If IsRecordDataSizeOver(tableFieldValuePairs) Then
            ErrorManager.SetError("出力データの最大サイズを超えています。")
            Return New WriteJobDataResult(False)
        End If

        If OutputDestination = Enums.DataLocation.Local Then
            Return OutputToLocal(tableFieldValuePairs)
        Else
            Return OutputToRemote(tableFieldValuePairs)
        End If

    End Function

    ''' <summary>
    ''' Inserts one JobData row; the database fills id and date.
    ''' </summary>
    Private Function OutputToLocal(tableFieldValuePairs As List(Of FieldValuePair)) As WriteJobDataResult

        DbAccess.InsertRecord(PathWindowsLogDataBase, TABLE_NAME_JOB_DATA, tableFieldValuePairs, False)
        Dim errorMessage As String = ErrorManager.GetError
        If Not errorMessage = Nothing Then
            ErrorManager.SetError(errorMessage)
            Return New WriteJobDataResult(False)
        End If

        Return New WriteJobDataResult(True)

    End Function

    ''' <summary>
    ''' Reads the wireless LAN status first; for status 2, 4 or 5 no send is tried, the record
    ''' optionally goes to the local table, and a communication error is flagged in either case.
    ''' </summary>
    Private Function OutputToRemote(tableFieldValuePairs As List(Of FieldValuePair)) As WriteJobDataResult

        Dim status As UInteger
        Bt.CommLib.Wlan.btWLANGetStatus(status)
        Select Case status
            Case 2UI, 4UI, 5UI
                Dim resultInfo As New WriteJobDataResult(False)
                If (OutputToLocalWhenError) Then
                    resultInfo = OutputToLocal(tableFieldValuePairs)
                End If
                ErrorManager.SetCommunicationError()
                Return resultInfo
        End Select

        ' The controller receives this instance, and its SentLocalDataMaxRowId after SendJobData
        ' is carried in every result from here on.
        Dim realTimeConnectionController As RealTimeConnectionController = New RealTimeConnectionController(Me)
        realTimeConnectionController.SendJobData(_outputTargetName, tableFieldValuePairs)

        Dim sentLocalDataMaxRowId As Integer = realTimeConnectionController.SentLocalDataMaxRowId

        ' A communication error during sending falls back as in the status case, but the result
        ' names Local as the destination, and its success is the local insert's success, or False
        ' when fallback is off.
        If ErrorManager.GetCommunicationError Then
            Dim resultInfo As WriteJobDataResult = New WriteJobDataResult(False)
            If (OutputToLocalWhenError) Then
                resultInfo = OutputToLocal(tableFieldValuePairs)
            End If
            ErrorManager.SetCommunicationError()
            Return New WriteJobDataResult(resultInfo.IsSuccess, Enums.DataLocation.Local, sentLocalDataMaxRowId)
        End If

        ' Any other error means the remote send failed while the destination stays Remote.
        Dim errorMessage As String = ErrorManager.GetError
        If Not errorMessage = Nothing Then
            ErrorManager.SetError(errorMessage)
            Return New WriteJobDataResult(False, Enums.DataLocation.Remote, sentLocalDataMaxRowId)
        End If

        Return New WriteJobDataResult(True, Enums.DataLocation.Remote, sentLocalDataMaxRowId)

    End Function


    ''' <summary>
    ''' Deletes every JobData row whose ROWID is at most maxRowId, so 42 removes the rows with ROWID
    ''' 1 through 42 that still exist; the number is formatted with the invariant culture.
    ''' </summary>
    Public Sub DeleteJobData(maxRowId As Integer)

        Dim deleteSql As String = "DELETE FROM " + TableName + " WHERE ROWID <= " + maxRowId.ToString(CultureInfo.InvariantCulture)
        DbAccess.ExecuteUpdateTypeSql(PathWindowsLogDataBase, deleteSql, False)

    End Sub

#End Region


#Region "送信対象のJOBデータがあるか確認、有る場合バックアップして消します"

    ''' <summary>
    ''' Returns the first screen-data item whose control rejects its current data, or that is
    ''' reached while an error is pending, and otherwise Nothing; other item types are never
    ''' checked.
    ''' </summary>
    Private Function FindInputErrorLogItem() As LogItem

        Dim logItem As LogItem = Nothing

        ' Message display is turned off while the controls validate, and the caller's previous
        ' setting is restored after the loop.
        Dim saveDisabled As Boolean = MessageUtility.DisableMessage
        MessageUtility.DisableMessage = True

        For i As Integer = 0 To (_logItems.Count - 1)
            Dim logItemScreenData As LogItemScreenData = TryCast(_logItems(i), LogItemScreenData)
            If IsNothing(logItemScreenData) Then Continue For

            Dim logItemControl As ILogItemControl = logItemScreenData.LogItemControl

            Dim index As Integer = _logItems(i).LogDataIndex
            Dim value As String = _logItems(i).LogData

            If Not ErrorManager.GetError = Nothing Then
                logItem = _logItems(i)
                Exit For
            End If

            If Not logItemControl.CheckValidInput(value, index) Then

                logItem = _logItems(i)
                Exit For

            End If

        Next

        MessageUtility.DisableMessage = saveDisabled

        Return logItem

    End Function

    ''' <summary>
    ''' Returns True only when both counts were read without error and JobData or SavedJobData holds
    ''' at least one row, and in that case the database is closed before returning. A False result
    ''' covers both a read error and no data, and only the ErrorManager message tells them apart.
    ''' </summary>
    Public Function PrepareForSendLog() As Boolean

        Dim jobDataRecordNum As Integer = DbAccess.SelectCount(PathWindowsLogDataBase, TABLE_NAME_JOB_DATA, Nothing, False, Enums.FilteringMatchType.ExactMatch)
        Dim errorMessage As String = ErrorManager.GetError
        If Not errorMessage = Nothing Then Return False

        Dim savedJobDataRecordNum As Integer = DbAccess.SelectCount(PathWindowsLogDataBase, TABLE_NAME_SAVED_JOB_DATA, Nothing, False, Enums.FilteringMatchType.ExactMatch)
        errorMessage = ErrorManager.GetError
        If Not errorMessage = Nothing Then Return False

        If jobDataRecordNum + savedJobDataRecordNum = 0 Then
            ' 送信するデータがない場合には処理を終了する。終了するだけで、エラーではない。
            Return False
        End If

        DbAccess.Close(PathWindowsLogDataBase)

        Return True

    End Function


    ''' <summary>
    ''' Copies the file with the "_back" prefix, empties both job tables by dropping and recreating
    ''' them, then prunes old backups. The results of the copy and the drops are not checked; only a
    ''' failed re-creation sets an error, and pruning runs either way.
    ''' </summary>
    Public Sub BackupLogData()

        CreateBackupFile(BACKUP_PREFIX_NAME_SENDDATA)

        DeleteJobDataTable(PathWindowsLogDataBase)
        DeleteSavedJobDataTable(PathWindowsLogDataBase)
        If Not CreateJobDataTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("送信済みデータのバックアップに失敗しました。")
        End If
        If Not CreateSavedJobDataTable(PathWindowsLogDataBase) Then
            ErrorManager.SetError("送信済みデータのバックアップに失敗しました。")
        End If

        DeleteBackupLogData()

    End Sub

    ''' <summary>
    ''' Takes the last 14 characters of the name without extension, so "_back__data_Job1_" followed
    ''' by 14 digits yields those digits. Accepts either a full path or a bare name, because the
    ''' folder and extension are stripped first.
    ''' </summary>
    Private Shared Function GetBackupLogFileDate(filePath As String) As String

        Dim fileName As String = filePath
        fileName = IO.Path.GetFileNameWithoutExtension(fileName)
        fileName = fileName.Substring(fileName.Length - FORMAT_BACKUPFILENAMEDATE.Length, FORMAT_BACKUPFILENAMEDATE.Length)

        Return fileName

    End Function

    ''' <summary>
    ''' Lists the files in the database folder that have the same extension and keeps only those
    ''' starting with "_back__data_" or "_other__data_" whose last 14 characters parse as a
    ''' timestamp. The prefixes do not include the database name, so backups of every database in
    ''' the folder are collected together.
    ''' </summary>
    Private Function GetBackupLogFile() As ArrayList

        Dim backupLogFileArray As New ArrayList

        For Each filePath As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(PathWindowsLogDataBase), "*" + System.IO.Path.GetExtension(PathWindowsLogDataBase))

            Dim fileName As String = IO.Path.GetFileNameWithoutExtension(filePath)

            Dim targetFileNamePrefix As String = String.Empty

            ' Each prefix is BACKUP_PREFIX_NAME_SENDDATA or BACKUP_PREFIX_NAME_LOGFORMATCHANGED
            ' followed by DB_FILE_NAME_PREFIX and "_", which is how every name CreateBackupFile
            ' produces begins.
            If fileName.StartsWith("_back__data_") Then
                targetFileNamePrefix = "_back__data_"
            End If

            If fileName.StartsWith("_other__data_") Then
                targetFileNamePrefix = "_other__data_"
            End If

            If String.IsNullOrEmpty(targetFileNamePrefix) Then Continue For

            Try
                Dim fileNameDateString As String = GetBackupLogFileDate(fileName)
                DateTime.ParseExact(fileNameDateString, FORMAT_BACKUPFILENAMEDATE, CultureInfo.InvariantCulture)
            Catch formatExc As FormatException
                ' 1ファイルでも解析に失敗したら不正なファイルなので処理をスキップする。
                Continue For
            Catch argumentExc As ArgumentNullException
                ' 1ファイルでも解析に失敗したら不正なファイルなので処理をスキップする。
                Continue For
            End Try

            backupLogFileArray.Add(filePath)

        Next

        Return backupLogFileArray

    End Function

    ''' <summary>
    ''' Sorts the oldest first and deletes from the front while each file is at least 7 days old,
    ''' stopping at the first younger one because every later file is newer. The deleted entries are
    ''' then removed from the list so the later steps do not see them; ages of 9, 8 and 3 days
    ''' delete two files and leave one entry.
    ''' </summary>
    Private Sub DeleteOneWeekPassedBackupLogFile(ByRef backupLogFileArray As ArrayList)

        Dim fileNameDateComparer As IComparer = New BackupFileNameDateComparer(True)
        backupLogFileArray.Sort(fileNameDateComparer)

        Dim index As Integer = 0

        For Each filePath As String In backupLogFileArray

            Try
                Dim fileNameDateString As String = GetBackupLogFileDate(filePath)
                Dim fileNameDate As DateTime = DateTime.ParseExact(fileNameDateString, FORMAT_BACKUPFILENAMEDATE, CultureInfo.InvariantCulture)

                ' The age uses local time on both sides, matching the local time stamped into the
                ' name.
                Dim span As TimeSpan = (Now - fileNameDate)

                If span.TotalDays < NUMDAYS_KEEP_BACKUPLOGDATA Then Exit For

                IO.File.Delete(filePath)
                index += 1

            Catch formatExc As FormatException
                ' 何もしない。
            Catch argumentExc As ArgumentNullException
                ' 何もしない。
            End Try
        Next

        backupLogFileArray.RemoveRange(0, index)

    End Sub

    ''' <summary>
    ''' Sorts the oldest first and, when more than 8 remain, deletes the oldest extras; 11 files
    ''' lose the 3 oldest and leave the 8 newest in the list.
    ''' </summary>
    Private Sub DeleteFileNumberOverBackupLogFile(ByRef backupLogFileArray As ArrayList)

        Dim fileNameDateComparer As IComparer = New BackupFileNameDateComparer(True)
        backupLogFileArray.Sort(fileNameDateComparer)

        If NUMFILE_KEEP_BACKUPLOGDATA < backupLogFileArray.Count Then
            Dim deleteNumberOver As Integer = backupLogFileArray.Count - NUMFILE_KEEP_BACKUPLOGDATA

            For Each filePath As String In backupLogFileArray
                IO.File.Delete(filePath)
                deleteNumberOver -= 1

                If deleteNumberOver = 0 Then Exit For
            Next

            backupLogFileArray.RemoveRange(0, backupLogFileArray.Count - NUMFILE_KEEP_BACKUPLOGDATA)
        End If

    End Sub

    ''' <summary>
    ''' Orders backup paths by the timestamp at the end of their names, oldest first when ascending
    ''' is True and newest first otherwise.
    ''' </summary>
    Private Class BackupFileNameDateComparer
        Implements IComparer

        Private ReadOnly _ascending As Boolean

        Public Sub New(ascending As Boolean)
            _ascending = ascending
        End Sub

        Public Function Compare(fileName1 As Object, fileName2 As Object) As Integer Implements IComparer.Compare
            Try
                Dim fileNameDateString1 As String = BtDataFormatControl.GetBackupLogFileDate(CType(fileName1, String))
                Dim date1 As DateTime = DateTime.ParseExact(fileNameDateString1, FORMAT_BACKUPFILENAMEDATE, CultureInfo.InvariantCulture)

                Dim fileNameDateString2 As String = BtDataFormatControl.GetBackupLogFileDate(CType(fileName2, String))
                Dim date2 As DateTime = DateTime.ParseExact(fileNameDateString2, FORMAT_BACKUPFILENAMEDATE, CultureInfo.InvariantCulture)

                If _ascending = False Then
                    Return date2.CompareTo(date1)
                Else
                    Return date1.CompareTo(date2)
                End If

            Catch formatExc As FormatException
                ' 何もしない。
            Catch argumentExc As ArgumentNullException
                ' 何もしない。
            End Try

            ' Returns -1 when either name fails to parse as a timestamp.
            Return -1
        End Function
    End Class

    ''' <summary>
    ''' Sorts the newest first and keeps files while their running total stays within 2097152 bytes;
    ''' the first file that pushes the total over, and every older file, is deleted. Sizes of 1.0,
    ''' 0.8 and 0.5 MiB give totals of 1.0, 1.8 and 2.3, so the third file and anything after it are
    ''' removed.
    ''' </summary>
    Private Sub DeleteFileSizeOverBackupLogFile(ByRef backupLogFileArray As ArrayList)

        Dim fileNameDateComparer As IComparer = New BackupFileNameDateComparer(False)
        backupLogFileArray.Sort(fileNameDateComparer)

        Dim logFileSizeOver As Boolean = False
        Dim deleteStart As Boolean = False
        Dim backupFileKeepSize As Long = 0
        For i As Integer = 0 To (backupLogFileArray.Count - 1)

            Dim filePath As String = CStr(backupLogFileArray(i))

            If deleteStart Then
                IO.File.Delete(filePath)
            Else
                Dim backupLogFileInfo As New IO.FileInfo(filePath)

                ' A single file that is over the limit on its own stops the running total, and the
                ' block below then deletes every file except the newest, including that large one.
                If FILESIZE_KEEP_BACKUPLOGDATA < backupLogFileInfo.Length Then
                    logFileSizeOver = True
                    Exit For
                End If

                backupFileKeepSize += backupLogFileInfo.Length
                If FILESIZE_KEEP_BACKUPLOGDATA < backupFileKeepSize Then
                    deleteStart = True
                    IO.File.Delete(filePath)
                End If
            End If

        Next

        If logFileSizeOver AndAlso (1 < backupLogFileArray.Count) Then

            '先頭は最新のファイルなので削除しない。
            For i As Integer = 1 To (backupLogFileArray.Count - 1)

                Dim targetFilePath As String = CType(backupLogFileArray(i), String)

                ' Skips files that the earlier pass already deleted.
                If Not IO.File.Exists(targetFilePath) Then Continue For

                IO.File.Delete(targetFilePath)

            Next

        End If

    End Sub

    ''' <summary>
    ''' Runs the three pruning steps on one shared list in this order: age, count, size. The age and
    ''' count steps remove their deleted entries from the list. Any exception that escapes listing
    ''' or deleting ends pruning and becomes an ErrorManager message.
    ''' </summary>
    Public Sub DeleteBackupLogData()

        Try
            Dim backupLogFileArray As ArrayList = GetBackupLogFile()

            DeleteOneWeekPassedBackupLogFile(backupLogFileArray)

            DeleteFileNumberOverBackupLogFile(backupLogFileArray)

            DeleteFileSizeOverBackupLogFile(backupLogFileArray)

        Catch ex As Exception
            ErrorManager.SetError("1週間経過したバックアップデータの削除に失敗しました。")
        End Try

    End Sub

#End Region

#Region "重複コンフリクト"


    ''' <summary>
    ''' Checks only the first screen-data item that belongs to the given control and asks for
    ''' duplicate checking: the control's value at that item's index is formatted and looked up in
    ''' JobData, and the result of that single lookup is returned. With no matching item the result
    ''' is False.
    ''' </summary>
    Public Function HasSameControlValue(logItemControl As ILogItemControl) As Boolean

        For i As Integer = 0 To (_logItems.Count - 1)

            Dim logItemScreenData As LogItemScreenData = TryCast(_logItems(i), LogItemScreenData)
            If IsNothing(logItemScreenData) Then Continue For

            Dim index As Integer = _logItems(i).LogDataIndex
            ' Or evaluates both operands, so CheckDuplicateReading is called even for items that
            ' belong to another control.
            If Not logItemScreenData.LogItemControl.IsSameLogItem(index, logItemControl) Or
               Not logItemScreenData.LogItemControl.CheckDuplicateReading(index) Then Continue For

            Dim targetTableItemName As String = _logItems(i).TableItemName
            Dim targetTableItemValue As String = _logItems(i).GetFormattedLogDataDb(_recordType, logItemControl.GetLogData(index))
            Dim errorMessage As String = ErrorManager.GetError
            If Not errorMessage = Nothing Then
                ErrorManager.SetError(errorMessage)
                Return False
            End If

            Dim targetTableItem As New List(Of FieldValuePair)
            targetTableItem.Add(New FieldValuePair(targetTableItemName, targetTableItemValue))

            Dim datanum As Integer = DbAccess.SelectCount(PathWindowsLogDataBase, TABLE_NAME_JOB_DATA, targetTableItem, False, Enums.FilteringMatchType.ExactMatch)

            Return (0 < datanum)

        Next

        Return False

    End Function

#End Region

    ''' <summary>
    ''' Returns the list position of the first system-parameter item set to SerialNumber, or -1 when
    ''' there is none.
    ''' </summary>
    Public Function GetSerialNumberItemIndex() As Integer

        For i As Integer = 0 To (Count - 1)
            Dim param As LogItemSystemParameter = TryCast(GetLogItem(i), LogItemSystemParameter)
            If IsNothing(param) Then Continue For

            If param.SystemParameter = Enums.SystemParameterType.SerialNumber Then
                Return i
            End If
        Next

        Return -1

    End Function


End Class
