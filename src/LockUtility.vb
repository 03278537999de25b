Imports System.IO

''' <summary>
''' ロック機構を操作します.
''' </summary>
Public Class LockUtility

    Public Sub New()
    End Sub
    ''' <summary>
    ''' ロックを掛けます.
    ''' </summary>
    ''' <param name="lockKeyword">ロックキーワード.</param>
    Public Shared Sub Lock(ByVal lockKeyword As String)

        Try
            ' A lock is just an empty file. File.Create overwrites an existing one, so locking
            ' twice leaves one file. Errors are ignored.
            Using File.Create(GetLockFileName(lockKeyword))
            End Using
        Catch ex As Exception
            ' 何もしない.
        End Try

    End Sub

    ''' <summary>
    ''' ロックを解除します.
    ''' </summary>
    ''' <param name="lockKeyword">ロックキーワード.</param>
    Public Shared Sub Unlock(ByVal lockKeyword As String)

        Try
            ' File.Delete does not fail on an absent file. Other failures are ignored, so a failed
            ' unlock leaves IsLocked returning True.
            File.Delete(GetLockFileName(lockKeyword))
        Catch ex As Exception
            ' 何もしない.
        End Try

    End Sub

    ''' <summary>
    ''' 指定されたロックキーワードのロックが掛かっているかを返します.
    ''' </summary>
    ''' <param name="lockKeyword">ロックキーワード.</param>
    ''' <returns>ロックが掛かっているときにtrue.</returns>
    Public Shared Function IsLocked(ByVal lockKeyword As String) As Boolean

        Return PathUtility.IsFileExist(GetLockFileName(lockKeyword))

    End Function

    ''' <summary>
    ''' ロックファイル名を返します.
    ''' </summary>
    ''' <param name="lockKeyword">ロックキーワード.</param>
    ''' <returns>ロックファイル名.</returns>
    Private Shared Function GetLockFileName(ByVal lockKeyword As String) As String

        ' For example, keyword "scan" gives \FlashDisk\BT_FILES\drv1\__scan.hld.
        Return "\FlashDisk\BT_FILES\drv1\__" & lockKeyword & ".hld"

    End Function

End Class
