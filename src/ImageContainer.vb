Option Explicit On
Option Strict On

Imports System.IO
Imports System.Drawing

''' <summary>
''' 画像コンテナ.
''' </summary>
Public Class ImageContainer

    ''' <summary>
    ''' 画像ファイルの最大サイズ.
    ''' </summary>
    Private Const MAX_IMAGEFILE_SIZE As Integer = 1258291  ' 1.2[MB]

    ''' <summary>
    ''' 画像キャッシュ
    ''' </summary>
    Private Shared _cache As New Dictionary(Of String, Image)

    ''' <summary>
    ''' 画像 - 参照カウンタ のペア.
    ''' </summary>
    Private Shared _referenceCounter As New Dictionary(Of Image, Integer)

    ' ========================================================================
    ' 初期化
    ' ========================================================================
    ''' <summary>
    ''' 画像コンテナを初期化します.
    ''' </summary>
    Public Sub New()
    End Sub

    ' ========================================================================
    ' 外部に公開する処理群
    ' ========================================================================
    ''' <summary>
    ''' 画像を取得します.
    ''' </summary>
    ''' <param name="image">取得済の画像インスタンス.</param>
    ''' <param name="storagePath">画像が保存されているフォルダパス.</param>
    ''' <param name="imageFileName">画像ファイル名.</param>
    ''' <returns>指定されたイメージ.ファイルが存在しない場合null.</returns>
    Public Shared Function GetImage(ByVal image As Image, ByVal storagePath As String, _
                                    ByVal imageFileName As String) As Image
        ' 古い画像を破棄
        Dim selectImage As Image = image
        ' The passed-in image is released first, so the caller must not use it after this call. If
        ' either path argument is missing, the result is Nothing even when an image was passed.
        If image IsNot Nothing Then
            ReleaseImage(image)
            selectImage = Nothing
        End If

        ' フォルダパスかファイル名が取得できない場合には null を返却する
        If String.IsNullOrEmpty(storagePath) OrElse _
           String.IsNullOrEmpty(imageFileName) Then
            Return selectImage
        End If

        ' 画像ファイルの存在チェック
        Dim imageFilePath As String = PathUtility.Combine(storagePath, imageFileName)
        ' A missing file, an oversized file and a load failure all give Nothing. Exceptions from
        ' loading are swallowed.
        If (PathUtility.IsFileExist(imageFilePath)) Then
            Try
                selectImage = CreateImage(imageFilePath)
            Catch ex As Exception
                ' 何もしない
            End Try
        End If

        Return selectImage
    End Function

    ''' <summary>
    ''' 画像の参照カウンタを減らし, ヒープ領域からインスタンスを削除します.
    ''' </summary>
    ''' <param name="image">破棄する画像インスタンスを指定します.</param>
    Public Shared Sub ReleaseImage(ByVal image As Image)
        ' 参照カウンタを一つ減らす
        If Not _referenceCounter.ContainsKey(image) Then
            ' An image that is not registered in the counter is disposed at once.
            image.Dispose()
            Return
        End If

        _referenceCounter(image) -= 1

        ' 参照カウンタが0のものは, 参照カウンタとキャッシュから除外
        If 0 >= _referenceCounter(image) Then
            ' At zero the image leaves both dictionaries before it is disposed.
            _referenceCounter.Remove(image)
            For Each imageInCache As KeyValuePair(Of String, Image) In _cache
                If imageInCache.Value.Equals(image) Then
                    _cache.Remove(imageInCache.Key)
                    ' Exit For is required: the dictionary was just changed, so continuing the
                    ' enumeration would fail.
                    Exit For
                End If
            Next

            image.Dispose()
        End If
    End Sub

    ' ========================================================================
    ' 内部処理群
    ' ========================================================================
    ''' <summary>
    ''' 指定されたパスに存在する画像を取得します.
    ''' </summary>
    ''' <param name="imageFilePath">画像ファイルのパス.</param>
    ''' <returns>取得された画像.失敗した場合null.</returns>
    Private Shared Function CreateImage(ByVal imageFilePath As String) As Image

        ' The cache key is the lowercased path, so "A.BMP" and "a.bmp" share one cached image.
        Dim imageFilePathLower As String = imageFilePath.ToLower()

        ' キャッシュに存在する場合
        If _cache.ContainsKey(imageFilePathLower) Then
            ' 参照カウンタを1増やしてキャッシュした画像を返却
            Dim selectImage As Image = _cache(imageFilePathLower)
            ' Each cache hit adds one reference, so every GetImage result needs a matching
            ' ReleaseImage.
            _referenceCounter(selectImage) += 1

            Return selectImage
        End If

        ' キャッシュに存在しない場合
        Dim imageFileInfo As New FileInfo(imageFilePath)
        ' Files larger than 1258291 bytes (1.2 × 1048576) are neither loaded nor cached.
        If (MAX_IMAGEFILE_SIZE < imageFileInfo.Length) Then
            ' 画像のサイズが大きすぎる場合 null を返却
            Return Nothing
        End If

        ' キャッシュに追加 && 参照カウンタを設定
        ' Read as named (only the cache key is lowercased) through System.IO, which takes the device
        ' path; the bitmap keeps the stream.
        Dim createdImage As Image = New Bitmap(New MemoryStream(File.ReadAllBytes(imageFilePath)))
        _cache.Add(imageFilePathLower, createdImage)
        ' A new entry starts at one reference, held by the first caller.
        _referenceCounter(createdImage) = 1

        ' 作成した画像を返却
        Return createdImage
    End Function

End Class
