Imports System.Drawing

Public Class DrawUtility

#Region " Constants "

    Private Const FORM_BORDER_WIDTH As Integer = 2

#End Region

#Region " Methods "

    ''' <summary>
    ''' Draws border of a given form.
    ''' </summary>
    Public Shared Sub DrawFormBorder(ByVal form As Form)

        If IsNothing(form) Then
            Return
        End If

        Using formGraphics = form.CreateGraphics
            Using borderPen = New Pen(SystemColors.ControlDarkDark, FORM_BORDER_WIDTH)
                ' Width - 3 and Height - 3 pull the right and bottom edges in so the 2-pixel pen
                ' is not clipped at the form's edge.
                formGraphics.DrawRectangle(borderPen, 0, 0, form.Width - 3, form.Height - 3)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Draws image with or without transparency.
    ''' </summary>
    ''' <param name="g">graphics</param>
    ''' <param name="image">image</param>
    ''' <param name="dstImageRect">display area rectangle</param>
    ''' <param name="srcImageRect">image display area</param>
    ''' <param name="isImageTransparent">flag of image transparency</param>
    ''' <param name="imageTransparentColor">color for transparent color</param>
    Public Shared Sub DrawImage(ByVal g As Graphics,
                                ByVal image As Image,
                                ByVal dstImageRect As Rectangle,
                                ByVal srcImageRect As Rectangle,
                                ByVal isImageTransparent As Boolean,
                                ByVal imageTransparentColor As Color)

        If isImageTransparent Then
            Using imgAttr As New System.Drawing.Imaging.ImageAttributes
                ' Low and high keys are the same color, so only pixels of exactly that color
                ' become transparent.
                imgAttr.SetColorKey(imageTransparentColor, imageTransparentColor)
                ' The ImageAttributes overload takes the source area as separate X, Y, Width and
                ' Height values.
                g.DrawImage(image, dstImageRect, srcImageRect.X, srcImageRect.Y,
                            srcImageRect.Width, srcImageRect.Height, GraphicsUnit.Pixel, imgAttr)
            End Using
        Else
            ' If the destination and source sizes differ, the image is scaled to fit the
            ' destination.
            g.DrawImage(image, dstImageRect, srcImageRect, GraphicsUnit.Pixel)
        End If

    End Sub

    ''' <summary>
    ''' Gets image diplay area rectangle. 
    ''' </summary>
    ''' <param name="imageDisplaySize">image display size</param>
    ''' <param name="image">image</param>
    ''' <param name="control">control about area with image</param>
    ''' <param name="margin">margin width</param>
    ''' <returns>rectangle for areca to display image</returns>
    ''' <remarks>
    ''' For Number Images and Led Numbers using this method API.
    ''' </remarks>
    Public Shared Function GetImageDisplaySizeRectangle(ByVal imageDisplaySize As ImageDisplaySize,
                                                        ByVal image As Image,
                                                        ByVal control As Control,
                                                        ByVal margin As Integer) As Rectangle

        ' Unknown values fall back to the Original behaviour.
        Select Case imageDisplaySize

            Case ImageDisplaySize.Original
                Return New Rectangle(margin, margin, image.Width, image.Height)

            Case ImageDisplaySize.Uniform
                Return GetUniformImageRectangle(image, control, margin)

            Case ImageDisplaySize.Fill
                ' Fill ignores the image's aspect ratio and takes the control's full size.
                Return New Rectangle(margin, margin, control.Width, control.Height)

            Case Else
                Return New Rectangle(margin, margin, image.Width, image.Height)

        End Select

    End Function

    ''' <summary>
    ''' Gets rectangle of uniform image display.
    ''' </summary>
    ''' <param name="image">image</param>
    ''' <param name="control">control about area with image</param>
    ''' <param name="margin">margin width</param>
    ''' <returns>rectangle for areca to display image</returns>
    Private Shared Function GetUniformImageRectangle(ByVal image As Image, ByVal control As Control,
                                                     ByVal margin As Integer) As Rectangle

        Dim w0 As Integer = image.Width
        Dim h0 As Integer = image.Height

        Dim w1 As Integer = 0
        Dim h1 As Integer = 0

        ' Compares aspect ratios; "/" on Integers yields Double here, so there is no truncation. A
        ' relatively wider image fits the control's width, otherwise its height. Example: image
        ' 100x50 (0.5) in an 80x80 control (1.0) fits the width, giving ratio 0.8 and 80x40.
        If ((h0 / w0) < (control.Height / control.Width)) Then
            Dim ratio As Double = control.Width / w0

            w1 = control.Width
            ' Math.Round uses banker's rounding by default, so 62.5 becomes 62.
            h1 = CInt(Math.Round(h0 * ratio))
        Else
            Dim ratio As Double = control.Height / h0

            w1 = CInt(Math.Round(w0 * ratio))
            h1 = control.Height
        End If

        Return New Rectangle(margin, margin, w1, h1)

    End Function

#End Region

End Class
