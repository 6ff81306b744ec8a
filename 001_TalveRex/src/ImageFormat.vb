Public Class ImageFormat
    Public Function GenerateThumbnail(ByVal oldImage As Drawing.Image, ByVal NewWidth As Integer, ByVal NewHeight As Integer, ByVal ImageInterpolationMode As Drawing2D.InterpolationMode, ByVal ImageCompositingQuality As Drawing2D.CompositingQuality, ByVal ImageSmoothingMode As Drawing2D.SmoothingMode, ByVal bgColor As System.Drawing.Color) As Drawing.Image
        Dim newImage As Drawing.Image
        Dim newGraphics As Drawing.Graphics
        Dim oW As Integer = oldImage.Width
        Dim oH As Integer = oldImage.Height
        Dim targetL As Integer, targetT As Integer, targetW As Integer, targetH As Integer
        ' When both requested dimensions exceed the source, the image is not enlarged but centred
        ' at its natural size. For example, a 100x50 source on a 300x300 canvas gets targetL = 100
        ' and targetT = 125. VB's "And" evaluates both sides here.
        If NewWidth > oW And NewHeight > oH Then
            targetW = oW
            targetH = oH
            targetL = (NewWidth - oW) / 2
            targetT = (NewHeight - oH) / 2
        Else
            ' VB's "/" always divides as floating point, so this compares the real aspect ratios.
            ' A source relatively wider than the canvas is fitted to the canvas width. For
            ' example, 400x200 into 200x200: 1 < 2, so targetW = 200, targetH = 100 and targetT =
            ' 50.
            If (NewWidth / NewHeight) < (oW / oH) Then
                targetW = NewWidth
                ' The floating result is rounded, using banker's rounding, when stored in the
                ' Integer, so odd sizes can be off by one pixel from the exact ratio.
                targetH = NewWidth * (oH / oW)
                targetL = 0
                targetT = (NewHeight - targetH) / 2
            Else
                ' The height-bound branch also runs when only one requested dimension exceeds the
                ' source, so the image can be scaled up here. For example, 200x200 into 300x100
                ' gives targetH = 100, targetW = 100 and targetL = 100.
                targetH = NewHeight
                targetW = NewHeight * (oW / oH)
                targetL = (NewWidth - targetW) / 2
                targetT = 0
            End If
        End If
        ' The canvas always has exactly the requested size. Any area outside the fitted rectangle
        ' keeps the background colour.
        newImage = New Drawing.Bitmap(NewWidth, NewHeight)
        newGraphics = Drawing.Graphics.FromImage(newImage)
        newGraphics.InterpolationMode = ImageInterpolationMode
        newGraphics.CompositingQuality = ImageCompositingQuality
        newGraphics.SmoothingMode = ImageSmoothingMode

        ' The fill must come before DrawImage so that the letterbox margins, and transparent
        ' source pixels, show bgColor instead of the bitmap's transparent default.
        Using bgBrush As New SolidBrush(bgColor)
            newGraphics.FillRectangle(bgBrush, 0, 0, NewWidth, NewHeight)
        End Using
        ' The whole source rectangle is mapped onto the fitted target rectangle. GDI+ does the
        ' scaling using the interpolation, compositing and smoothing modes set above.
        newGraphics.DrawImage(oldImage, New Rectangle(targetL, targetT, targetW, targetH), 0, 0, oldImage.Width, oldImage.Height, GraphicsUnit.Pixel)

        ' Only the Graphics is released here. The returned bitmap belongs to the caller, who must
        ' dispose it, and oldImage is left unchanged.
        newGraphics.Dispose()
        Return newImage
    End Function
    ''' <summary>
    ''' Performs the same fit-and-letterbox rendering as the plain overload, then optionally writes
    ''' a line of text over the result.
    ''' </summary>
    Public Function GenerateThumbnail(ByVal oldImage As Drawing.Image, ByVal NewWidth As Integer, ByVal NewHeight As Integer, ByVal ImageInterpolationMode As Drawing2D.InterpolationMode, ByVal ImageCompositingQuality As Drawing2D.CompositingQuality, ByVal ImageSmoothingMode As Drawing2D.SmoothingMode, ByVal bgColor As Color, ByVal isFont As Boolean, ByVal FontString As String, ByVal FontSize As Integer, ByVal FontColor As Color, ByVal FontAlpha As Integer, ByVal FontX As Integer, ByVal FontY As Integer) As Drawing.Image

        Dim newImage As Drawing.Image
        Dim newGraphics As Drawing.Graphics
        Dim oW As Integer = oldImage.Width
        Dim oH As Integer = oldImage.Height
        Dim targetL As Integer, targetT As Integer, targetW As Integer, targetH As Integer
        ' This fitting logic is duplicated in every GenerateThumbnail overload. A change to how
        ' images are sized must be made in each of them.
        If NewWidth > oW And NewHeight > oH Then
            targetW = oW
            targetH = oH
            targetL = (NewWidth - oW) / 2
            targetT = (NewHeight - oH) / 2
        Else
            If (NewWidth / NewHeight) < (oW / oH) Then
                targetW = NewWidth
                targetH = NewWidth * (oH / oW)
                targetL = 0
                targetT = (NewHeight - targetH) / 2
            Else
                targetH = NewHeight
                targetW = NewHeight * (oW / oH)
                targetL = (NewWidth - targetW) / 2
                targetT = 0
            End If
        End If
        newImage = New Drawing.Bitmap(NewWidth, NewHeight)
        newGraphics = Drawing.Graphics.FromImage(newImage)
        newGraphics.InterpolationMode = ImageInterpolationMode
        newGraphics.CompositingQuality = ImageCompositingQuality
        newGraphics.SmoothingMode = ImageSmoothingMode
        Using bgBrush As New SolidBrush(bgColor)
            newGraphics.FillRectangle(bgBrush, 0, 0, NewWidth, NewHeight)
        End Using
        newGraphics.DrawImage(oldImage, New Rectangle(targetL, targetT, targetW, targetH), 0, 0, oldImage.Width, oldImage.Height, GraphicsUnit.Pixel)

        ' When isFont is False, the output is identical to the plain overload and the font
        ' arguments are ignored.
        If (isFont) Then
            Dim newfont As New Font("", FontSize)
            ' FontAlpha replaces the alpha of FontColor while its RGB is kept. Color.FromArgb
            ' requires 0 to 255 here and throws outside that range, unlike the 0 to 100 percentage
            ' used for watermarks.
            Using fontBrush As New SolidBrush(Color.FromArgb(FontAlpha, FontColor))
                ' FontX and FontY position the top-left of the text in canvas pixels. Text
                ' reaching past the canvas edge is cut off by the bitmap bounds.
                newGraphics.DrawString(FontString, newfont, fontBrush, FontX, FontY)
            End Using
            newfont.Dispose()
        End If

        newGraphics.Dispose()
        Return newImage
    End Function
    ''' <summary>
    ''' Fits the image onto the canvas like the plain overload, then blends an image file over it,
    ''' offset by srcX and srcY pixels from the canvas's top-left corner.
    ''' </summary>
    Public Function GenerateThumbnail(ByVal oldImage As Drawing.Image, ByVal NewWidth As Integer, ByVal NewHeight As Integer, ByVal ImageInterpolationMode As Drawing2D.InterpolationMode, ByVal ImageCompositingQuality As Drawing2D.CompositingQuality, ByVal ImageSmoothingMode As Drawing2D.SmoothingMode, ByVal bgColor As Color, ByVal WatermarkPath As String, ByVal WatermarkAlpha As Integer, ByVal srcX As Integer, ByVal srcY As Integer) As Drawing.Image

        Dim newImage As Drawing.Image
        Dim newGraphics As Drawing.Graphics
        Dim oW As Integer = oldImage.Width
        Dim oH As Integer = oldImage.Height
        Dim targetL As Integer, targetT As Integer, targetW As Integer, targetH As Integer
        If NewWidth > oW And NewHeight > oH Then
            targetW = oW
            targetH = oH
            targetL = (NewWidth - oW) / 2
            targetT = (NewHeight - oH) / 2
        Else
            If (NewWidth / NewHeight) < (oW / oH) Then
                targetW = NewWidth
                targetH = NewWidth * (oH / oW)
                targetL = 0
                targetT = (NewHeight - targetH) / 2
            Else
                targetH = NewHeight
                targetW = NewHeight * (oW / oH)
                targetL = (NewWidth - targetW) / 2
                targetT = 0
            End If
        End If
        newImage = New Drawing.Bitmap(NewWidth, NewHeight)
        newGraphics = Drawing.Graphics.FromImage(newImage)
        newGraphics.InterpolationMode = ImageInterpolationMode
        newGraphics.CompositingQuality = ImageCompositingQuality
        newGraphics.SmoothingMode = ImageSmoothingMode
        Using bgBrush As New SolidBrush(bgColor)
            newGraphics.FillRectangle(bgBrush, 0, 0, NewWidth, NewHeight)
        End Using
        newGraphics.DrawImage(oldImage, New Rectangle(targetL, targetT, targetW, targetH), 0, 0, oldImage.Width, oldImage.Height, GraphicsUnit.Pixel)

        GenerateOriginal(newImage, WatermarkPath, WatermarkAlpha, srcX, srcY).Dispose()

        ' WatermarkAlpha is a percentage. Any value outside 0 to 100 falls back to 80 before the
        ' colour matrix is built.
        If (WatermarkAlpha < 0 Or WatermarkAlpha > 100) Then
            WatermarkAlpha = 80
        End If

        Dim ia As New Imaging.ImageAttributes
        Dim imgPoints As Drawing.Rectangle
        ' The matrix is the identity except for the alpha row, so RGB passes through unchanged and
        ' each watermark pixel's alpha is multiplied by WatermarkAlpha / 100. For example, 50
        ' halves the opacity.
        Dim colorMatrixElements As Single()() = {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, WatermarkAlpha / 100, 0}, New Single() {0, 0, 0, 0, 1}}
        Dim colorMatrix As Imaging.ColorMatrix = New Imaging.ColorMatrix(colorMatrixElements)

        ' Registering the matrix for ColorAdjustType.Bitmap makes it apply when the watermark
        ' bitmap is drawn with these attributes.
        ia.SetColorMatrix(colorMatrix, Imaging.ColorMatrixFlag.[Default], Imaging.ColorAdjustType.Bitmap)

        Dim CallBack As Drawing.Graphics.DrawImageAbort
        ' The watermark file is read again on every call and released after drawing.
        ' Image.FromFile throws if the path is missing or not a readable image.
        Dim waterImage As Drawing.Image = Drawing.Image.FromFile(WatermarkPath)
        CallBack = New Drawing.Graphics.DrawImageAbort(AddressOf DrawImageCallback)

        ' The nonzero value is passed back to DrawImageCallback, which returns False for anything
        ' but IntPtr.Zero, so drawing is never aborted.
        Dim imgPoint As New IntPtr(1)
        ' The destination starts at the canvas origin and is enlarged by the offset, so that it
        ' reaches the watermark's far corner.
        imgPoints = New Drawing.Rectangle(0, 0, srcX + waterImage.Width, srcY + waterImage.Height)

        ' The source rectangle starts at the negated offset and has the same size as the
        ' destination, so the scale is 1:1 and watermark pixel (0,0) lands at (srcX, srcY). For
        ' example, srcX = 10 and srcY = 20 with a 100x50 watermark gives a destination of
        ' 0,0,110,70 and a source of -10,-20,110,70.
        newGraphics.DrawImage(waterImage, imgPoints, 0 - srcX, 0 - srcY, srcX + waterImage.Width, srcY + waterImage.Height, GraphicsUnit.Pixel, ia, CallBack, imgPoint)

        waterImage.Dispose()

        newGraphics.Dispose()
        Return newImage
    End Function
    ''' <summary>
    ''' Works like the offset overload, but derives the offset from a Place value relative to the
    ''' requested canvas size instead of taking it directly.
    ''' </summary>
    Public Function GenerateThumbnail(ByVal oldImage As Drawing.Image, ByVal NewWidth As Integer, ByVal NewHeight As Integer, ByVal ImageInterpolationMode As Drawing2D.InterpolationMode, ByVal ImageCompositingQuality As Drawing2D.CompositingQuality, ByVal ImageSmoothingMode As Drawing2D.SmoothingMode, ByVal bgColor As Color, ByVal WatermarkPath As String, ByVal WatermarkAlpha As Integer, ByVal Place As Place) As Drawing.Image

        Dim newImage As Drawing.Image
        Dim newGraphics As Drawing.Graphics
        Dim oW As Integer = oldImage.Width
        Dim oH As Integer = oldImage.Height
        Dim targetL As Integer, targetT As Integer, targetW As Integer, targetH As Integer
        If NewWidth > oW And NewHeight > oH Then
            targetW = oW
            targetH = oH
            targetL = (NewWidth - oW) / 2
            targetT = (NewHeight - oH) / 2
        Else
            If (NewWidth / NewHeight) < (oW / oH) Then
                targetW = NewWidth
                targetH = NewWidth * (oH / oW)
                targetL = 0
                targetT = (NewHeight - targetH) / 2
            Else
                targetH = NewHeight
                targetW = NewHeight * (oW / oH)
                targetL = (NewWidth - targetW) / 2
                targetT = 0
            End If
        End If
        newImage = New Drawing.Bitmap(NewWidth, NewHeight)
        newGraphics = Drawing.Graphics.FromImage(newImage)
        newGraphics.InterpolationMode = ImageInterpolationMode
        newGraphics.CompositingQuality = ImageCompositingQuality
        newGraphics.SmoothingMode = ImageSmoothingMode
        Using bgBrush As New SolidBrush(bgColor)
            newGraphics.FillRectangle(bgBrush, 0, 0, NewWidth, NewHeight)
        End Using
        newGraphics.DrawImage(oldImage, New Rectangle(targetL, targetT, targetW, targetH), 0, 0, oldImage.Width, oldImage.Height, GraphicsUnit.Pixel)

        If (WatermarkAlpha < 0 Or WatermarkAlpha > 100) Then
            WatermarkAlpha = 80
        End If

        Dim ia As New Imaging.ImageAttributes
        Dim imgPoints As Drawing.Rectangle
        Dim colorMatrixElements As Single()() = {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, WatermarkAlpha / 100, 0}, New Single() {0, 0, 0, 0, 1}}
        Dim colorMatrix As Imaging.ColorMatrix = New Imaging.ColorMatrix(colorMatrixElements)

        ia.SetColorMatrix(colorMatrix, Imaging.ColorMatrixFlag.[Default], Imaging.ColorAdjustType.Bitmap)

        Dim CallBack As Drawing.Graphics.DrawImageAbort
        Dim waterImage As Drawing.Image = Drawing.Image.FromFile(WatermarkPath)
        CallBack = New Drawing.Graphics.DrawImageAbort(AddressOf DrawImageCallback)

        Dim imgPoint As New IntPtr(1)
        ' Both offsets start at zero. A Place value matching no case below therefore puts the
        ' watermark at the top-left.
        Dim srcX As Integer, srcY As Integer

        Select Case Place
            Case ImageFormat.Place.LeftTop
                srcX = 0
                srcY = 0
            Case ImageFormat.Place.LeftMiddle
                srcX = 0
                ' Centring subtracts half the watermark size from half the canvas. For example, a
                ' 200-high canvas with a 50-high watermark gives srcY = 75.
                srcY = NewHeight / 2 - waterImage.Height / 2
            Case ImageFormat.Place.LeftBot
                srcX = 0
                srcY = NewHeight - waterImage.Height
            Case ImageFormat.Place.CenterTop
                srcX = NewWidth / 2 - waterImage.Width / 2
                srcY = 0
            Case ImageFormat.Place.CenterMiddle
                srcX = NewWidth / 2 - waterImage.Width / 2
                srcY = NewHeight / 2 - waterImage.Height / 2
            Case ImageFormat.Place.CenterBot
                srcX = NewWidth / 2 - waterImage.Width / 2
                srcY = NewHeight - waterImage.Height
            Case ImageFormat.Place.RightTop
                ' The right-edge placements align the watermark's right side with the canvas
                ' width, so it ends exactly at the last column.
                srcX = NewWidth - waterImage.Width
                srcY = 0
            Case ImageFormat.Place.RightMiddle
                srcX = NewWidth - waterImage.Width
                srcY = NewHeight / 2 - waterImage.Height / 2
            Case ImageFormat.Place.RightBot
                srcX = NewWidth - waterImage.Width
                srcY = NewHeight - waterImage.Height
        End Select

        imgPoints = New Drawing.Rectangle(0, 0, srcX + waterImage.Width, srcY + waterImage.Height)

        newGraphics.DrawImage(waterImage, imgPoints, 0 - srcX, 0 - srcY, srcX + waterImage.Width, srcY + waterImage.Height, GraphicsUnit.Pixel, ia, CallBack, imgPoint)

        waterImage.Dispose()

        newGraphics.Dispose()
        Return newImage
    End Function
    ''' <summary>
    ''' Copies the image at its original size with fixed high-quality settings and writes text on
    ''' the copy. Unlike the thumbnail overloads, it does no background fill and has no isFont
    ''' switch, so the text is always drawn.
    ''' </summary>
    Public Function GenerateOriginal(ByVal oldImage As Drawing.Image, ByVal FontString As String, ByVal FontSize As Integer, ByVal FontColor As Color, ByVal FontAlpha As Integer, ByVal FontX As Integer, ByVal FontY As Integer) As Drawing.Image

        Dim thumbImage As Drawing.Bitmap = New Drawing.Bitmap(oldImage.Width, oldImage.Height)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(thumbImage)
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        ' The destination rectangle equals the source size, so the copy is drawn 1:1 without
        ' resizing.
        g.DrawImage(oldImage, New Rectangle(0, 0, thumbImage.Width, thumbImage.Height), 0, 0, oldImage.Width, oldImage.Height, GraphicsUnit.Pixel)

        Dim newfont As New Font("", FontSize)
        Using fontBrush As New SolidBrush(Color.FromArgb(FontAlpha, FontColor))
            ' FontAlpha here follows the same 0 to 255 rule as in the thumbnail text overload.
            g.DrawString(FontString, newfont, fontBrush, FontX, FontY)
        End Using
        newfont.Dispose()

        g.Dispose()
        Return thumbImage
    End Function
    ''' <summary>
    ''' Returns an original-size copy of the image with an image file blended over it at the given
    ''' pixel offset. The caller owns and must dispose the result.
    ''' </summary>
    Public Function GenerateOriginal(ByVal oldImage As Drawing.Image, ByVal WatermarkPath As String, ByVal WatermarkAlpha As Integer, ByVal srcX As Integer, ByVal srcY As Integer) As Drawing.Image

        If (WatermarkAlpha < 0 Or WatermarkAlpha > 100) Then
            WatermarkAlpha = 80
        End If

        Dim thumbImage As Drawing.Bitmap = New Drawing.Bitmap(oldImage.Width, oldImage.Height)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(thumbImage)
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        g.DrawImage(oldImage, New Rectangle(0, 0, thumbImage.Width, thumbImage.Height), 0, 0, oldImage.Width, oldImage.Height, GraphicsUnit.Pixel)

        Dim ia As New Imaging.ImageAttributes
        Dim imgPoints As Drawing.Rectangle
        ' The alpha row scales watermark opacity by the percentage, after the same 80 fallback for
        ' out-of-range input.
        Dim colorMatrixElements As Single()() = {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, WatermarkAlpha / 100, 0}, New Single() {0, 0, 0, 0, 1}}
        Dim colorMatrix As Imaging.ColorMatrix = New Imaging.ColorMatrix(colorMatrixElements)

        ia.SetColorMatrix(colorMatrix, Imaging.ColorMatrixFlag.[Default], Imaging.ColorAdjustType.Bitmap)

        Dim CallBack As Drawing.Graphics.DrawImageAbort
        Dim waterImage As Drawing.Image = Drawing.Image.FromFile(WatermarkPath)
        CallBack = New Drawing.Graphics.DrawImageAbort(AddressOf DrawImageCallback)

        Dim imgPoint As New IntPtr(1)
        imgPoints = New Drawing.Rectangle(0, 0, srcX + waterImage.Width, srcY + waterImage.Height)

        ' This uses the same negative-source-offset technique as the thumbnail overloads, so the
        ' watermark is drawn unscaled with its corner at (srcX, srcY).
        g.DrawImage(waterImage, imgPoints, 0 - srcX, 0 - srcY, srcX + waterImage.Width, srcY + waterImage.Height, GraphicsUnit.Pixel, ia, CallBack, imgPoint)

        waterImage.Dispose()

        g.Dispose()
        Return thumbImage
    End Function
    ''' <summary>
    ''' GDI+ calls this during DrawImage, and a True result aborts the drawing. It returns True only
    ''' for IntPtr.Zero, while every caller here passes IntPtr(1).
    ''' </summary>
    Private Function DrawImageCallback(ByVal callBackData As IntPtr) As Boolean
        If (callBackData.Equals(IntPtr.Zero)) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Places the watermark on an original-size copy using one of nine anchor positions. Opacity
    ''' uses the same percentage rules as the other overloads.
    ''' </summary>
    Public Function GenerateOriginal(ByVal oldImage As Drawing.Image, ByVal WatermarkPath As String, ByVal WatermarkAlpha As Integer, ByVal Place As Place) As Drawing.Image
        If (WatermarkAlpha < 0 Or WatermarkAlpha > 100) Then
            WatermarkAlpha = 80
        End If

        Dim thumbImage As Drawing.Bitmap = New Drawing.Bitmap(oldImage.Width, oldImage.Height)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(thumbImage)
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        g.DrawImage(oldImage, New Rectangle(0, 0, thumbImage.Width, thumbImage.Height), 0, 0, oldImage.Width, oldImage.Height, GraphicsUnit.Pixel)

        Dim ia As New Imaging.ImageAttributes
        Dim imgPoints As Drawing.Rectangle
        Dim colorMatrixElements As Single()() = {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, WatermarkAlpha / 100, 0}, New Single() {0, 0, 0, 0, 1}}
        Dim colorMatrix As Imaging.ColorMatrix = New Imaging.ColorMatrix(colorMatrixElements)

        ia.SetColorMatrix(colorMatrix, Imaging.ColorMatrixFlag.[Default], Imaging.ColorAdjustType.Bitmap)

        Dim CallBack As Drawing.Graphics.DrawImageAbort
        Dim waterImage As Drawing.Image = Drawing.Image.FromFile(WatermarkPath)
        CallBack = New Drawing.Graphics.DrawImageAbort(AddressOf DrawImageCallback)

        Dim imgPoint As New IntPtr(1)
        ' Zero defaults mean any Place outside the listed cases draws the watermark at the
        ' top-left.
        Dim srcX As Integer, srcY As Integer

        Select Case Place
            Case ImageFormat.Place.LeftTop
                srcX = 0
                srcY = 0
            Case ImageFormat.Place.LeftMiddle
                srcX = 0
                ' Positions are computed from the original image's dimensions, which equal the
                ' canvas size in this method.
                srcY = oldImage.Height / 2 - waterImage.Height / 2
            Case ImageFormat.Place.LeftBot
                srcX = 0
                srcY = oldImage.Height - waterImage.Height
            Case ImageFormat.Place.CenterTop
                srcX = oldImage.Width / 2 - waterImage.Width / 2
                srcY = 0
            Case ImageFormat.Place.CenterMiddle
                srcX = oldImage.Width / 2 - waterImage.Width / 2
                srcY = oldImage.Height / 2 - waterImage.Height / 2
            Case ImageFormat.Place.CenterBot
                srcX = oldImage.Width / 2 - waterImage.Width / 2
                srcY = oldImage.Height - waterImage.Height
            Case ImageFormat.Place.RightTop
                srcX = oldImage.Width - waterImage.Width
                srcY = 0
            Case ImageFormat.Place.RightMiddle
                srcX = oldImage.Width - waterImage.Width
                srcY = oldImage.Height / 2 - waterImage.Height / 2
            Case ImageFormat.Place.RightBot
                srcX = oldImage.Width - waterImage.Width
                srcY = oldImage.Height - waterImage.Height
        End Select

        imgPoints = New Drawing.Rectangle(0, 0, srcX + waterImage.Width, srcY + waterImage.Height)

        g.DrawImage(waterImage, imgPoints, 0 - srcX, 0 - srcY, srcX + waterImage.Width, srcY + waterImage.Height, GraphicsUnit.Pixel, ia, CallBack, imgPoint)

        waterImage.Dispose()

        g.Dispose()
        Return thumbImage
    End Function
    ''' <summary>
    ''' Numbering starts at 1, so 0 is not a member. Passing 0 falls through every Select Case and
    ''' leaves the offset at 0,0.
    ''' </summary>
    Public Enum Place
        LeftTop = 1
        LeftMiddle
        LeftBot
        CenterTop
        CenterMiddle
        CenterBot
        RightTop
        RightMiddle
        RightBot
    End Enum
End Class
