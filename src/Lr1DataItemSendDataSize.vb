' Reports a settable size as log data, written as invariant-culture digits for an integer column
' and never treated as a date or time. MaxDigit measures how many bytes a given maximum takes once
' it is fixed-formatted with this item's settings.
Imports System.Globalization

Public Class Lr1DataItemSendDataSize
    Inherits Lr1DataItem

    Private _dataSize As Integer

#Region " プロパティ "

    Public Property DataSize() As Integer
        Get
            Return _dataSize
        End Get
        Set(ByVal value As Integer)
            _dataSize = value
        End Set
    End Property

    Public Overrides ReadOnly Property LogData() As String
        Get
            Return String.Format(CultureInfo.InvariantCulture, "{0}", _dataSize)
        End Get
    End Property

    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property TableItemTypes() As String
        Get
            Return "integer"
        End Get
    End Property

    Public Overrides ReadOnly Property IsDate() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsTime() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region " メソッド "
    ''' <summary>
    ''' 最大データサイズからインデックスに設定するバイト数を算出する処理
    ''' </summary>
    ''' <param name="dataLength"></param>
    ''' <param name="maxValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MaxDigit(ByVal dataLength As App.Enums.DataLength, ByVal maxValue As Integer) As Integer
        Dim targetValue As String = String.Format(CultureInfo.InvariantCulture, "{0}", maxValue)
        ' The maximum is passed through GetFixedFormattedData so that digit count, alignment and
        ' padding apply, and the byte count of that result is returned. Example: maxValue 8192
        ' enters the formatting as "8192".
        Return StringUtility.GetByteCount(GetFixedFormattedData(dataLength, targetValue))
    End Function

#End Region

End Class
