' Converts file locations between the drive-number form such as "1:a.jpg" and device folder paths,
' in both directions, using three folder prefixes mapped to drives 1, 2 and 5.
' SplitDriveNameAndPath does the prefix lookup that ConvertDriveNoToWindowsPath builds on.
' ConvertWindowsPathToDriveNo does the reverse by comparing the parent directory with the same
' prefixes. Both conversions return their input unchanged when it matches no known drive. The
' class also gives the assembly's folder, a file-exists check and a Combine that turns exceptions
' into an empty string.
Imports System.IO

Public Class PathUtility
    Public Shared Function GetApplicationDirectory() As String
        ' CodeBase is a URI string, so it is wrapped in Uri and LocalPath turns it into a file
        ' system path before the folder part is taken.
        Return Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath)
    End Function

    ''' <summary> 指定のPath名が存在するかチェックする </summary>
    Public Shared Function IsFileExist(ByVal filename As String) As Boolean
        If IsNothing(filename) Then
            Return False
        End If
        ' File.Exists is false for a directory, so a folder path also yields False.
        If Not (File.Exists(filename)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' These prefixes must stay identical to the ones in SplitDriveNameAndPath and
    ''' ConvertWindowsPathToDriveNo, and each ends with a backslash so a file name can be appended
    ''' directly.
    ''' </summary>
    Public Shared Function StorageTypeToWindowsPath(ByVal storageDestination As App.Enums.StorageDestination) As String
        Select Case storageDestination
            Case App.Enums.StorageDestination.Drive1
                Return "\FlashDisk\BT_FILES\drv1\"
            Case App.Enums.StorageDestination.Drive2
                Return "\RamDisk\BT_FILES\drv2\"
            Case App.Enums.StorageDestination.SdCard
                Return "\SDCard\BT_FILES\drv5\"
            Case Else
                ' An unmapped destination gives an empty string, which callers have to check for.
                Return String.Empty
        End Select
    End Function


    ''' <summary> ドライブ名+パスを分離する </summary>
    Public Shared Sub SplitDriveNameAndPath(ByVal drivePath As String, ByRef windowDriveName As String, _
                                            ByRef imagePath As String)
        ' Both outputs are cleared first, so an early exit or an unmatched prefix leaves them
        ' empty rather than holding caller values.
        windowDriveName = String.Empty
        imagePath = String.Empty
        If String.IsNullOrEmpty(drivePath) Then
            Exit Sub
        End If
        Dim driveName As String = String.Empty
        If drivePath.StartsWith("1:") Then
            driveName = "1:"
            windowDriveName = "\FlashDisk\BT_FILES\drv1\"
        ElseIf drivePath.StartsWith("2:") Then
            driveName = "2:"
            windowDriveName = "\RamDisk\BT_FILES\drv2\"
        ElseIf drivePath.StartsWith("5:") Then
            driveName = "5:"
            windowDriveName = "\SDCard\BT_FILES\drv5\"
        End If
        ' With no matching prefix driveName stays empty, so the whole input becomes imagePath
        ' while windowDriveName stays empty; "1:a.jpg" gives "\FlashDisk\BT_FILES\drv1\" and
        ' "a.jpg", while "1:" alone leaves imagePath empty.
        If driveName.Length < drivePath.Length Then
            imagePath = drivePath.Substring(driveName.Length)
        End If
    End Sub

    ''' <summary> ドライブNO形式に変換する </summary>
    Public Shared Function ConvertWindowsPathToDriveNo(ByVal windowsPath As String) As String
        ' Only the immediate parent folder is compared, so "\FlashDisk\BT_FILES\drv1\sub\a.jpg"
        ' matches nothing and comes back unchanged.
        Dim fileName As String = Path.GetFileName(windowsPath)
        Dim directoryName As String = Path.GetDirectoryName(windowsPath)
        ' A path ending in a separator has no file name, and a bare name has no directory, so both
        ' are returned as given.
        If String.IsNullOrEmpty(fileName) OrElse String.IsNullOrEmpty(directoryName) Then
            Return windowsPath
        End If
        ' GetDirectoryName drops the trailing separator, so one is added back for the comparison;
        ' "\RamDisk\BT_FILES\drv2\b.txt" yields "\RamDisk\BT_FILES\drv2\" and then "2:b.txt".
        If Not (directoryName.EndsWith("\")) Then
            directoryName += "\"
        End If
        If directoryName.Equals("\FlashDisk\BT_FILES\drv1\", StringComparison.OrdinalIgnoreCase) Then
            Return "1:" + fileName
        ElseIf directoryName.Equals("\RamDisk\BT_FILES\drv2\", StringComparison.OrdinalIgnoreCase) Then
            Return "2:" + fileName
        ElseIf directoryName.Equals("\SDCard\BT_FILES\drv5\", StringComparison.OrdinalIgnoreCase) Then
            Return "5:" + fileName
        End If
        Return windowsPath
    End Function

    Public Shared Function Combine(ByVal filePath As String, ByVal fileName As String) As String
        Try
            Return Path.Combine(filePath, fileName)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary> Windows形式に変換する </summary>
    Public Shared Function ConvertDriveNoToWindowsPath(ByVal drivePath As String) As String
        Dim windowsDriveName As String = String.Empty
        Dim imagePath As String = String.Empty
        SplitDriveNameAndPath(drivePath, windowsDriveName, imagePath)
        ' Input without a known prefix, or with nothing after it, is returned unchanged.
        If String.IsNullOrEmpty(windowsDriveName) OrElse String.IsNullOrEmpty(imagePath) Then
            Return drivePath
        End If
        ' The prefix already ends in a backslash, so "5:x.bmp" becomes
        ' "\SDCard\BT_FILES\drv5\x.bmp"; a rooted remainder such as "1:\x" makes Path.Combine
        ' return "\x" alone.
        Return Path.Combine(windowsDriveName, imagePath)
    End Function
End Class
