''' <summary>
''' レコード数取得結果定義
''' </summary>
Public Class SelectCountResult

    ''' <summary>
    ''' レコード数
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly _count As Integer

    ''' <summary>
    ''' 最後に挿入されたレコードID
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly _maxRecordId As Integer

    Public ReadOnly Property Count() As Integer
        Get
            Return _count
        End Get
    End Property

    Public ReadOnly Property MaxRecordId() As Integer
        Get
            Return _maxRecordId
        End Get
    End Property


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="count">レコード数</param>
    ''' <param name="maxRecordId">最後に挿入されたレコードID</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal count As Integer, ByVal maxRecordId As Integer)
        ' Both values are fixed here. The class has no setters, so a result cannot change after it
        ' is returned.
        _count = count
        _maxRecordId = maxRecordId

    End Sub
End Class
