''' <summary>
''' ログ区切り文字の種類
''' </summary>
Public Enum LogSeparatorType
    ''' <summary>
    ''' Values are stored as numbers, so Comma (0) is also the value a new LogSeparatorType variable
    ''' holds by default.
    ''' </summary>
    Comma = 0
    Tab = 1
    Space = 2
End Enum

Public Enum LookupBoxData
    Input = 0
    Replace = 1
End Enum

Public Enum Lr1Output
    None = 0
    ''' <summary>
    ''' After None, the members use the separate bits 1, 2 and 4, so each status can be tested on
    ''' its own with And.
    ''' </summary>
    TerminalOutputStatus1Ok = 1
    TerminalOutputStatus2Ng = 2
    TerminalOutputStatus3 = 4
End Enum

Public Enum MasterCheckItemListDisplayMode
    ItemsInVoucher = 0
    AllItems = 1
End Enum

Public Enum MusicalScale
    Low = 1
    Middle = 8
    High = 16
End Enum

Public Enum OcrDateOutputPattern
    ''' <summary>Format = 0 reads the date in the DatePattern of the same value.</summary>
    Format = 0
    YYYYMMDD = 1
    YYYYMM = 2
    YYMMDD = 3
    YYMM = 4
End Enum

Public Enum OcrDateScanAnnoDominiDigit
    TwoDigitsOnly = 1
    FourDigitsOnly = 2
    ''' <summary>
    ''' DoubleOrFourDigits = 3 is numerically TwoDigitsOnly Or FourDigitsOnly (1 Or 2).
    ''' </summary>
    DoubleOrFourDigits = 3
End Enum

Public Enum OcrDateScanNotation
    DateExistOnly = 1
    DateNotExistOnly = 2
    ''' <summary>
    ''' DateExistOrNotExist = 3 is numerically DateExistOnly Or DateNotExistOnly.
    ''' </summary>
    DateExistOrNotExist = 3
End Enum

Public Enum OcrEnableType
    BothOcrAndCode = 1
    OnlyOcr = 2
    Disable = 3
End Enum

Public Enum OcrOutDispCheckType
    None = 0
    EveryTime = 1
    OnAlert = 2
End Enum

Public Enum OcrPatternType
    FreeMode = 1
    DateMode = 2
End Enum

Public Enum OperationKind
    None = 0
    Addition = 1
    Subtraction = 2
    Multiplication = 3
    Division = 4
End Enum

Public Enum OperationUnit
    Year = 0
    Month = 1
    Day = 2
End Enum

Public Enum OutputRangeType
    None = 0
    Range = 1
    Ai = 2
End Enum

Public Enum PressKeyType
    Right = 0
    Left = 1
End Enum

Public Enum QuantityEntryType
    SingleInput = 0
    MultipleInput = 1
End Enum

Public Enum RestartMode
    ContinueInput = 0
    ClearItem = 1
    ClearVoucher = 2
    ClearAll = 3
End Enum

Public Enum Scan3D
    Concave = 1
    Convex = 2
    ''' <summary>
    ''' ConcaveAndConvex = 3 is numerically Concave Or Convex.
    ''' </summary>
    ConcaveAndConvex = 3
End Enum

<Flags()> _
Public Enum ScanEnableCodeType
    Jan = 1
    C39 = 2
    Gs128 = 4
    C128 = 8
    Itf = 16
    Nw7 = 32
    C93 = 64
    Tof = 128
    Coop = 256
    GsDb = 512
    Qr = 1024
    Pdf = 2048
    Dm = 4096
    Mc = 8192
    ''' <summary>
    ''' Bit 16384 is not assigned, so the values jump from Mc = 8192 to Composite = 32768.
    ''' </summary>
    Composite = 32768
    ''' <summary>
    ''' All = 49151 is every listed bit combined: 1 through 8192 sum to 16383, plus 32768 for
    ''' Composite. For example, Jan Or Qr = 1025, and (value And Qr) &lt;&gt; 0 tests for one code
    ''' type.
    ''' </summary>
    All = 49151
End Enum

Public Enum ScanInverseType
    Positive = 1
    Negative = 2
    ''' <summary>
    ''' NegaPosi = 3 is numerically Positive Or Negative.
    ''' </summary>
    NegaPosi = 3
End Enum

Public Enum ScanMirrorType
    UnMirror = 4
    Mirror = 8
End Enum

Public Enum ScanRangeType
    First = 1
    Center = 2
    Full = 3
    Line = 4
    Mode1D = 5
End Enum

<Flags()> _
Public Enum SharedParameterClearTiming
    None = 0
    DataOutput = 1
    ''' <summary>
    ''' Both timings combine as DataOutput Or JobClose = 3, while None = 0 means no bit is set.
    ''' </summary>
    JobClose = 2
End Enum

Public Enum SqLiteFieldType
    IntegerNumber = 0
    RealNumber = 1
    Text = 2
End Enum

Public Enum StopwatchData
    StartTime = 0
    EndTime = 1
    DifferentialTime = 2
End Enum

Public Enum StorageDestination
    Drive1 = 1
    Drive2 = 2
    SdCard = 5
    ''' <summary>
    ''' FullPath is listed last, but its value 0 makes it what a new StorageDestination variable
    ''' holds by default.
    ''' </summary>
    FullPath = 0
End Enum

''' <summary>
''' システムパラメータの種類
''' </summary>
Public Enum SystemParameterType
    ''' <summary>
    ''' Without explicit values, the members are numbered 0 to 7 in declaration order, so reordering
    ''' them changes their stored values.
    ''' </summary>
    ApplicationVersion
    FirmwareVersion
    TerminalId
    TerminalName
    TerminalIpAddress
    SerialNumber
    SystemDate
    SystemTime
End Enum

Public Enum TargetArea
    Small = 0
    Middle = 1
    Large = 2
End Enum

Public Enum TimeFormat
    HoursColonMinutesColonSeconds = 0
    HoursMinutesSeconds = 1
End Enum

''' <summary>
''' 伝送路の種類
''' </summary>
Public Enum TransmissionRouteType
    ''' <summary>
    ''' Implicit numbering gives TerminalSetting 0 through WirelessLan 3, so TerminalSetting is the
    ''' default value.
    ''' </summary>
    TerminalSetting
    UsbCom
    Lan
    WirelessLan
End Enum

Public Enum TriggerMode
    AutoOff = 0
    Momentary = 1
    DoubleClick = 2
    Release = 3
End Enum
