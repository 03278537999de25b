Option Strict On
Option Explicit On

''' <summary>
''' 外部アプリケーション実行ボタン
''' </summary>
''' <remarks></remarks>
Public Class BtExecuteApplicationButton
    Inherits BtButton

#Region "プロパティ"

#Region "実行ファイル格納先ストレージ"

    ''' <summary>
    ''' 実行ファイル格納先ストレージ
    ''' </summary>
    ''' <remarks></remarks>
    Private _applicationStorageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1

    ''' <summary>
    ''' 実行ファイル格納先ストレージ
    ''' </summary>
    ''' <value>実行ファイル格納先ストレージ</value>
    ''' <returns>実行ファイル格納先ストレージ</returns>
    ''' <remarks></remarks>
    Public Property ApplicationStorageDestination() As App.Enums.StorageDestination
        Get
            ' The default is Drive1. For a script, this storage holds only the script, because the
            ' interpreter always comes from Drive1.
            Return _applicationStorageDestination
        End Get
        Set(ByVal value As App.Enums.StorageDestination)
            _applicationStorageDestination = value
        End Set
    End Property

#End Region '実行ファイル格納先ストレージ

#Region "実行ファイル名"

    ''' <summary>
    ''' 実行ファイル名
    ''' </summary>
    ''' <remarks></remarks>
    Private _applicationFileName As String

    ''' <summary>
    ''' 実行ファイル名 
    ''' </summary>
    ''' <value>実行ファイル名</value>
    ''' <returns>実行ファイル名</returns>
    ''' <remarks></remarks>
    Public Property ApplicationFileName() As String
        Get
            ' The name is joined to the root of ApplicationStorageDestination. A null or empty
            ' name, or a missing file, makes the click show a failure message. A name ending in
            ' ".sb3" is run as a script.
            Return _applicationFileName
        End Get
        Set(ByVal value As String)
            _applicationFileName = value
        End Set
    End Property

#End Region '実行ファイル名

#Region "実行ファイル名起動引数"

    ''' <summary>
    ''' 実行ファイル名起動引数
    ''' </summary>
    ''' <remarks></remarks>
    Private _applicationArguments As String

    ''' <summary>
    ''' 実行ファイル名起動引数
    ''' </summary>
    ''' <value>実行ファイル名起動引数</value>
    ''' <returns>実行ファイル名起動引数</returns>
    ''' <remarks></remarks>
    Public Property ApplicationArguments() As String
        Get
            ' These are passed to the program as is and ignored when the file is a script.
            Return _applicationArguments
        End Get
        Set(ByVal value As String)
            _applicationArguments = value
        End Set
    End Property

#End Region '実行ファイル名起動引数

#End Region

#Region "Click イベントハンドラ"

    ''' <summary>
    ''' Click イベントハンドラ
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        '外部アプリケーション実行
        BtExecuteApplicationForm.ShowExecuteApplicationForm(_applicationStorageDestination, _applicationFileName, _applicationArguments)
    End Sub

#End Region 'Click イベントハンドラ


End Class
