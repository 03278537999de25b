''' <summary>
''' エラーの状態を管理します.
''' </summary>
Public Class ErrorManager

    ''' <summary>
    ''' Only one message is kept; a later SetError overwrites an earlier one that hasn't been read
    ''' yet.
    ''' </summary>
    Private Shared _errorMessage As String = Nothing
    Private Shared _communicationError As Boolean = False

    ''' <summary>
    ''' エラーを設定します.
    ''' </summary>
    ''' <param name="errorMessage">エラーメッセージ.</param>
    Public Shared Sub SetError(ByVal errorMessage As String)

        _errorMessage = errorMessage

    End Sub

    ''' <summary>
    ''' エラーを取得します.
    ''' </summary>
    ''' <returns>発生しているエラー.エラーが発生していない場合 Nothing.</returns>
    Public Shared Function [GetError]() As String

        Dim result As String = _errorMessage
        ' Reading clears the message, so a second call returns Nothing until SetError runs again.
        _errorMessage = Nothing

        Return result

    End Function

    ''' <summary>
    ''' 通信エラーが発生したことを設定します.
    ''' </summary>
    Public Shared Sub SetCommunicationError()

        ' A single flag, not a count: several errors before one read still report True just once.
        _communicationError = True

    End Sub

    ''' <summary>
    ''' 通信エラーが発生しているかを取得します.
    ''' </summary>
    ''' <returns>通信エラーが発生していればTrue, してなければFalse.</returns>
    Public Shared Function GetCommunicationError() As Boolean

        Dim result As Boolean = _communicationError
        ' Same read-and-clear rule as GetError, so the flag resets to False on every read.
        _communicationError = False

        Return result

    End Function


End Class
