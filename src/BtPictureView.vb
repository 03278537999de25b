''' <summary>
''' Shows an image loaded from a storage location and a file name, and paints it itself, scaled by a
''' display-size setting and optionally drawn with a transparent colour. Setting StorageDestination
''' or ImageFileName reloads the image through UpdateImage at once, and the Initial properties
''' forward to them, so each assignment causes a load. Reset restores the initial pair.
''' SetSearchResult takes a full path from a search-result table and passes it to SetImage, which
''' splits it into location and file name. The Paint handler clears the background and draws
''' Me.Image into a rectangle computed by DrawUtility.
''' </summary>
Public Class BtPictureView
    Inherits PictureBox
    Implements IBtInputControl
    Implements ISearchViewDisplayControl
    Implements System.ComponentModel.ISupportInitialize

    ''' <summary>
    ''' The setter discards the value, so the TabIndex reported through IBtInputControl is always
    ''' the one the base control holds.
    ''' </summary>
    Public Shadows Property TabIndex() As Integer Implements IBtInputControl.TabIndex
        Get
            Return MyBase.TabIndex
        End Get
        Set(value As Integer)
        End Set
    End Property

    Public Shadows Property Visible() As Boolean Implements IBtInputControl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Property IsPartOfControl() As Boolean Implements IBtInputControl.IsPartOfControl
        Get
            Return _isPartOfControl
        End Get
        Set(value As Boolean)
            _isPartOfControl = value
        End Set
    End Property
    ''' <summary>
    ''' Also assigns StorageDestination, which reloads the image with whatever file name is current;
    ''' setting both initial values therefore loads twice, the first time with the old file name.
    ''' </summary>
    Public Property InitialStorageDestination() As App.Enums.StorageDestination
        Get
            Return _initialStorageDestination
        End Get
        Set(value As App.Enums.StorageDestination)
            _initialStorageDestination = value
            Me.StorageDestination = _initialStorageDestination
        End Set
    End Property
    ''' <summary>
    ''' Also assigns ImageFileName, which reloads the image with the current storage destination.
    ''' </summary>
    Public Property InitialImageFileName() As String
        Get
            Return _initialImageFileName
        End Get
        Set(value As String)
            _initialImageFileName = value
            Me.ImageFileName = _initialImageFileName
        End Set
    End Property
    Public Property StorageDestination() As App.Enums.StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(value As App.Enums.StorageDestination)
            _storageDestination = value
            ' The enum is mapped to a Windows path on every load, paired with the current
            ' _imageFileName, which is still Nothing if only the destination has been set so far.
            UpdateImage(PathUtility.StorageTypeToWindowsPath(_storageDestination), _imageFileName)
        End Set
    End Property
    Public Property ImageFileName() As String
        Get
            Return _imageFileName
        End Get
        Set(value As String)
            _imageFileName = value
            UpdateImage(PathUtility.StorageTypeToWindowsPath(_storageDestination), _imageFileName)

        End Set
    End Property
    ''' <summary>
    ''' Read only in the Paint handler and not invalidated here, so a change shows at the next
    ''' repaint; the same holds for the two transparency properties.
    ''' </summary>
    Public Property ImageDisplaySize() As App.Enums.ImageDisplaySize
        Get
            Return _imageDisplaySize
        End Get
        Set(value As App.Enums.ImageDisplaySize)
            _imageDisplaySize = value
        End Set
    End Property
    Public Property IsImageTransparent() As Boolean
        Get
            Return _isImageTransparent
        End Get
        Set(value As Boolean)
            _isImageTransparent = value
        End Set
    End Property
    Public Property ImageTransparentColor() As Color
        Get
            Return _imageTransparentColor
        End Get
        Set(value As Color)
            _imageTransparentColor = value
        End Set
    End Property


    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
        End Set
    End Property
    Public Overloads Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(value As Size)
            MyBase.Size = value
        End Set
    End Property


    Private _isPartOfControl As Boolean = False
    ''' <summary>
    ''' Holds the last table given to SetSearchResult; this control disposes it when the next one
    ''' arrives, so a caller should not keep using a table it has passed in.
    ''' </summary>
    Private _searchResult As DataTable = Nothing
    Private _initialStorageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1
    Private _initialImageFileName As String

    Private _storageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1
    Private _imageFileName As String
    Private _imageDisplaySize As App.Enums.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
    Private _isImageTransparent As Boolean = False
    Private _imageTransparentColor As Color = Color.White

    Private Shared ReadOnly DEFAULT_BACK_COLOR As Color = Color.White

    Public Sub New()
        MyBase.New()

        Me.BackColor = DEFAULT_BACK_COLOR
    End Sub

    ''' <summary>
    ''' Writes the fields directly instead of the properties, so the image is loaded once rather
    ''' than once per property.
    ''' </summary>
    Public Sub Reset() Implements IBtInputControl.Reset
        _storageDestination = _initialStorageDestination
        _imageFileName = _initialImageFileName
        UpdateImage(PathUtility.StorageTypeToWindowsPath(_storageDestination), _imageFileName)

    End Sub
    Public Sub SetImage(pathImageFile As String)
        Dim storagePath As String = String.Empty
        Dim fileName As String = String.Empty

        ' storagePath and fileName are read after this call as its results.
        PathUtility.SplitDriveNameAndPath(pathImageFile, storagePath, fileName)

        ' A path with no drive part, including the empty path sent by SetSearchResult for an empty
        ' table, falls back to Drive2, and that destination is also stored in the field.
        If String.IsNullOrEmpty(storagePath) = True Then
            _storageDestination = App.Enums.StorageDestination.Drive2
            storagePath = PathUtility.StorageTypeToWindowsPath(_storageDestination)
        End If

        '画像ファイル名は保持しておかないと
        '再描画時に消失してしまう
        _imageFileName = fileName

        UpdateImage(storagePath, fileName)
    End Sub
    Private Sub UpdateImage(storagePath As String, fileName As String)
        ' The current image goes to ImageContainer.GetImage with the new location, and its return
        ' value replaces it; Invalidate then makes the custom Paint handler redraw.
        Me.Image = ImageContainer.GetImage(Me.Image, storagePath, fileName)
        Me.Invalidate()
    End Sub
    Public Sub SetSearchResult(searchResult As DataTable, columnIndex As Integer) Implements ISearchViewDisplayControl.SetSearchResult
        If _searchResult IsNot Nothing Then
            _searchResult.Dispose()
        End If

        _searchResult = searchResult

        Dim pathImageFile As String = String.Empty
        ' The cell read is always row 0, column 0, whatever columnIndex says; an empty table or
        ' one with no columns leaves the path empty.
        If _searchResult IsNot Nothing AndAlso 0 < _searchResult.Rows.Count AndAlso 0 < _searchResult.Columns.Count Then
            pathImageFile = CType(_searchResult.Rows(0)(0), String)
        End If
        SetImage(pathImageFile)
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit

    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit

    End Sub


    Private Sub BasePictureBox_OnPaint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        'イメージが設定されていない場合は、描画するものがない
        If IsNothing(Me.Image) = True Then
            Return
        End If

        ' The target rectangle depends on the display-size setting, the image and this control;
        ' the source rectangle is the whole image, so DrawUtility scales the full picture into the
        ' target.
        Dim targetRect As Rectangle = DrawUtility.GetImageDisplaySizeRectangle(_imageDisplaySize, Me.Image, Me, 0)
        Dim sourceRect = New System.Drawing.Rectangle(0, 0, Me.Image.Width, Me.Image.Height)

        ' Clearing first removes whatever a previous, differently sized draw left behind.
        e.Graphics.Clear(Me.BackColor)
        DrawUtility.DrawImage(e.Graphics, Me.Image, targetRect, sourceRect, _isImageTransparent, _imageTransparentColor)
    End Sub

End Class
