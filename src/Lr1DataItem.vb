''' <summary>
''' Abstract base for an output item that carries the same formatting settings and defaults as
''' LogItem, but without a display name, column naming or database persistence. Subclasses supply
''' the raw value, the SQL type name, the date/time flags and optionally the decimal places.
''' GetOutputData runs LogData through OutputDataUtility.GetOutputData, applying exclusion
''' characters, output range, calculation and date/time formats. GetFormattedData without a value
''' passes that result on for quoting, digit count, alignment and padding. The overload taking a
''' value, and GetFixedFormattedData, format a caller's string instead; the latter does not pass the
''' quoting setting.
''' </summary>
Public MustInherit Class Lr1DataItem

    ''' <summary>
    ''' 登録番号
    ''' </summary>
    ''' <remarks></remarks>
    Private _logItemId As Integer

    ' 設定追加項目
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
    Private _outputRangeStart As Integer = 1
    Private _outputRangeEnd As Integer = 8192
    Private _outputDigit As Integer = 10

#Region " プロパティー "

    Public MustOverride ReadOnly Property LogData() As String

    Public MustOverride ReadOnly Property LogDataIndex() As Integer

    Public MustOverride ReadOnly Property TableItemTypes() As String

    Public MustOverride ReadOnly Property IsDate() As Boolean

    Public MustOverride ReadOnly Property IsTime() As Boolean

    Public Overridable ReadOnly Property DecimalPlaces() As Integer
        Get
            Return 3
        End Get
    End Property

    ''' <summary>
    ''' 登録番号のプロパティー
    ''' </summary>
    ''' <value>登録番号</value>
    ''' <returns>登録番号</returns>
    Friend Property LogItemId() As Integer
        Get
            Return _logItemId
        End Get
        Set(ByVal value As Integer)
            _logItemId = value
        End Set
    End Property

    Public Property ExclusionCharacters() As App.Enums.ExclusionCharacters
        Get
            Return _exclusionCharacters
        End Get
        Set(ByVal value As App.Enums.ExclusionCharacters)
            _exclusionCharacters = value
        End Set
    End Property

    Public Property OutputDoubleQuotation() As Boolean
        Get
            Return _outputDoubleQuotation
        End Get
        Set(ByVal value As Boolean)
            _outputDoubleQuotation = value
        End Set
    End Property


    Public Property PaddingType() As App.Enums.LogPaddingType
        Get
            Return _paddingType
        End Get
        Set(ByVal value As App.Enums.LogPaddingType)
            _paddingType = value
        End Set
    End Property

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

    Public Property CalculationType() As App.Enums.OperationKind
        Get
            Return _calculationType
        End Get
        Set(ByVal value As App.Enums.OperationKind)
            _calculationType = value
        End Set
    End Property

    Public Property CalculationParameter() As Decimal
        Get
            Return _calculationParameter
        End Get
        Set(ByVal value As Decimal)
            _calculationParameter = value
        End Set
    End Property

    Public Property DateCalculationUnitType() As App.Enums.OperationUnit
        Get
            Return _dateCalculationUnitType
        End Get
        Set(ByVal value As App.Enums.OperationUnit)
            _dateCalculationUnitType = value
        End Set
    End Property


    Public Property OutputRangeType() As App.Enums.OutputRangeType
        Get
            Return _outputRangeType
        End Get
        Set(ByVal value As App.Enums.OutputRangeType)
            _outputRangeType = value
        End Set
    End Property

    Public Property OutputRangeStart() As Integer
        Get
            Return _outputRangeStart
        End Get
        Set(ByVal value As Integer)
            _outputRangeStart = value
        End Set
    End Property


    Public Property OutputRangeEnd() As Integer
        Get
            Return _outputRangeEnd
        End Get
        Set(ByVal value As Integer)
            _outputRangeEnd = value
        End Set
    End Property

    Public Property OutputDigit() As Integer
        Get
            Return _outputDigit
        End Get
        Set(ByVal value As Integer)
            _outputDigit = value
        End Set
    End Property
#End Region

#Region " コンストラクタ "

    Protected Sub New()

    End Sub

#End Region

#Region " インスタンスメソッド "

    Public Function GetOutputData(ByVal dataLength As App.Enums.DataLength) As String
        Dim outData As String = OutputDataUtility.GetOutputData(Me.LogData, dataLength, Me.TableItemTypes, Me.IsDate, Me.IsTime, Me.ExclusionCharacters, Me.OutputRangeType, Me.OutputRangeStart, Me.OutputRangeEnd, Me.CalculationType, Me.CalculationParameter, Me.DateCalculationUnitType, Me.DecimalPlaces, Me.DateFormatType, Me.DateSeparatorType, Me.TimeFormatType)
        Return outData
    End Function

    ''' <summary>
    ''' フォーマット設定によるロギングデータを取得する。
    ''' 対象の値を文字列として出力する。
    ''' </summary>
    Public Function GetFormattedData(ByVal dataLength As App.Enums.DataLength, ByVal targetValue As String) As String

        Dim formattedData As String = OutputDataUtility.GetFormattedData(targetValue, dataLength, Me.IsDate, Me.IsTime, Me.OutputDoubleQuotation, Me.OutputDigit, Me.DataAlignType, Me.PaddingType)
        Return formattedData
    End Function
    ''' <summary>
    ''' フォーマット設定によるロギングデータを取得する。
    ''' Numeric型、0詰め等
    ''' </summary>
    Public Function GetFixedFormattedData(ByVal dataLength As App.Enums.DataLength, ByVal targetValue As String) As String

        Dim formattedData As String = OutputDataUtility.GetFixedFormattedData(targetValue, dataLength, Me.IsDate, Me.IsTime, Me.OutputDigit, Me.DataAlignType, Me.PaddingType)
        Return formattedData
    End Function

    ''' <summary>
    ''' フォーマット設定によるロギングデータを取得する。
    ''' </summary>
    Public Function GetFormattedData(ByVal dataLength As App.Enums.DataLength) As String

        Dim formattedData As String = OutputDataUtility.GetFormattedData(GetOutputData(dataLength), dataLength, Me.IsDate, Me.IsTime, Me.OutputDoubleQuotation, Me.OutputDigit, Me.DataAlignType, Me.PaddingType)
        Return formattedData
    End Function

#End Region

End Class
