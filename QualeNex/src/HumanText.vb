' Renders a text challenge as a noisy image and streams it as the current HTTP response, and
' produces the random text to show. RandomString draws characters from a cryptographic generator
' through NextSecureDouble and NextSecureInt. PrintImg validates its inputs, builds a background,
' scatters noise ellipses, then draws each character with its own offset, angle and size. The
' finished bitmap goes to the JPEG or PNG writer, which disposes it, so PrintImg must run inside a
' request where HttpContext.Current is set.
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Web.UI
Imports System.Security.Cryptography

Friend NotInheritable Class HumanText

    Public Shared Function RandomString(ByVal length As Int32) As String
        Dim c As Char
        Dim rand As RandomNumberGenerator = RandomNumberGenerator.Create()
        Dim ret As New StringBuilder(length + 1)
        For i As Int32 = 1 To length
            ' About 40% of picks are digits; the bound passed to NextSecureInt is exclusive, so
            ' digits come from '1' to '8' and letters from 'A' to 'Y'.
            If NextSecureDouble(rand) > 0.6 Then
                c = Chr(NextSecureInt(rand, Asc("1"), Asc("9")))
            Else
                c = Chr(NextSecureInt(rand, Asc("A"), Asc("Z")))
                ' 'O' is replaced by 'N', so a letter O is never produced.
                If c = "O"c Then c = "N"c
            End If
            ret.Append(c)
        Next
        Return ret.ToString
    End Function

    Private Shared Function NextSecureDouble(ByVal rand As RandomNumberGenerator) As Double
        Dim bytes(3) As Byte
        rand.GetBytes(bytes)
        ' Four random bytes as a UInt32 divided by 2^32 give a value in [0, 1); the largest
        ' possible input, 4294967295, gives just under 1.
        Return BitConverter.ToUInt32(bytes, 0) / 4294967296.0
    End Function

    Private Shared Function NextSecureInt(ByVal rand As RandomNumberGenerator, ByVal minValue As Int32, ByVal maxValue As Int32) As Int32
        ' The result lies in [minValue, maxValue - 1]; for example, min 65, max 90 and a double of
        ' 0.5 give 65 + floor(12.5) = 77.
        Return minValue + CType(Math.Floor(NextSecureDouble(rand) * (maxValue - minValue)), Int32)
    End Function

    ''' <summary>
    ''' Generates a noisy string on an image with a solid color background
    ''' </summary>
    ''' <param name="txt">Text to be printed on image</param>
    ''' <param name="distort">Local noise factor [1..10]</param>
    ''' <param name="ntFnt">Font to be used in printing, will be RESTRICTED to only use its FamilyName, Style and Size returning a random compression of it.</param>
    ''' <param name="fntSizeDev">Amount of randomness allowed in character size - [0..0.9]</param>
    ''' <param name="fntColor">Font color</param>
    ''' <param name="fntTransparency">Font transparency when printed over background - [0..255]</param>
    ''' <param name="bgImage">Background Image</param>
    ''' <param name="bgColor">Background color, only used if bgImage is nothing.</param>
    ''' <param name="noiseColor1">One extreme of the color interval that noise can have</param>
    ''' <param name="noiseColor2">The other extreme of the color interval that noise can have</param>
    ''' <param name="bgNoiseDensity">Number of noise elements on background per character</param>
    ''' <param name="bgNoiseTransparency">Alpha channel for noise - [0..255]</param>
    ''' <param name="imageStretch">If true, bgImage will be stretched to create the background (its diagonal distortion will be affected) If false, bgImage will be replicated instead.</param>
    Public Shared Sub PrintImg(ByVal txt As String, ByVal distort As Single, ByVal ntFnt As Font, ByVal fntSizeDev As Single, ByVal fntColor As Color, ByVal fntTransparency As Int32, ByVal bgImage As Image, ByVal bgColor As Color, ByVal noiseColor1 As Color, ByVal noiseColor2 As Color, ByVal bgNoiseDensity As Int32, ByVal bgNoiseTransparency As Int32, ByVal imgMimeType As VelrizaHumanTest.ImageMimeTypeCode, Optional ByVal imageStretch As Boolean = True)

        ' The density argument is the constant 1, so only the other values are range-checked here;
        ' any failure throws before anything is drawn.
        CheckParams(txt, distort, CType(ntFnt.Size, Int32), fntSizeDev, fntTransparency, 1, bgNoiseTransparency)
        Dim btmp As Bitmap
        Dim size As Single = ntFnt.Size
        Dim cG As Graphics
        Dim bWidth As Int32
        Dim bHeight As Int32
        ' Each character gets 2 * size pixels of width, plus 20 of margin; size 20 with five
        ' characters gives 220 by 50.
        bWidth = CType(2 * size * txt.Length + 20, Int32)
        bHeight = CType(2 * size + 10, Int32)

        If bgImage Is Nothing Then
            btmp = New Bitmap(bWidth, bHeight)
            cG = Graphics.FromImage(btmp)
            cG.Clear(bgColor)
        ElseIf imageStretch Then
            btmp = New Bitmap(bgImage, bWidth, bHeight)
            cG = Graphics.FromImage(btmp)
        Else
            btmp = New Bitmap(bWidth, bHeight)
            cG = Graphics.FromImage(btmp)
            ' Tiles start at the origin and repeat until the loop passes the bitmap edge, so the
            ' last row and column may be clipped.
            For x As Int32 = 0 To bWidth Step bgImage.Width

                For y As Int32 = 0 To bHeight Step bgImage.Height
                    cG.DrawImage(bgImage, x, y)
                Next

            Next
        End If

        ' Noise is drawn before PrintNoisyString applies its scale transform, so ellipse positions
        ' are in plain pixels; the count grows with the text, e.g. density 3 and five characters
        ' give 15 ellipses.
        If bgNoiseDensity > 0 Then AddNoiseToBmp(cG, bWidth, bHeight, bgNoiseDensity * txt.Length, size / distort, noiseColor1, noiseColor2, bgNoiseTransparency)

        PrintNoisyString(cG, txt, ntFnt, fntColor, fntTransparency, fntSizeDev, distort)

        ' The graphics object is released before encoding; the writer methods dispose the bitmap
        ' itself.
        cG.Dispose()

        If imgMimeType = VelrizaHumanTest.ImageMimeTypeCode.Png Then
            WritePngToResponse(btmp)
        Else
            WriteJpegToResponse(btmp)
        End If

    End Sub

    Private Shared Sub PrintNoisyString(ByRef g As Graphics, ByVal txt As String, ByVal ntFnt As Font, ByVal fntColor As Color, ByVal alpha As Int32, ByVal fntSizeDev As Single, ByVal distort As Single)

        ' Get font's parameters
        Dim size As Single
        Dim pSize As Single
        Dim dx As Int32
        Dim dy As Int32
        Dim maxDx As Single
        Dim maxDy As Single
        Dim angle As Single

        size = ntFnt.Size
        Dim fntFam As FontFamily = ntFnt.FontFamily
        Dim fntStyle As FontStyle = ntFnt.Style
        Dim fntUnit As GraphicsUnit = ntFnt.Unit

        ' Apply transparency to text color
        If alpha <> 255 Then fntColor = Color.FromArgb(alpha, fntColor.R, fntColor.G, fntColor.B)

        ' Set graphic's context attributes
        g.ScaleTransform(distort, distort)
        g.CompositingMode = CompositingMode.SourceOver
        g.CompositingQuality = CompositingQuality.HighSpeed
        g.InterpolationMode = InterpolationMode.Low
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit

        'difference between distortion level and amplitude of the effect
        distort = CType(distort * size / Math.Min(size, 30.0), Single)

        ' The padding and jitter limits shrink as distort grows; distort 2 gives padX 5, padY 2
        ' and offsets of about ±2.5 before rounding.
        Dim padX As Int32 = CType(10.0 / distort, Int32)
        Dim padY As Int32 = CType(5.0 / distort, Int32)
        maxDx = CType(10.0 / distort, Single)
        maxDy = CType(10.0 / distort, Single)

        Dim fntBrush As New SolidBrush(fntColor)
        Dim rnd As New Random()

        For Each chr As String In txt.ToCharArray
            dx = CType(maxDx * (0.5 - rnd.NextDouble), Int32)
            dy = CType(maxDy * (0.5 - rnd.NextDouble), Int32)
            ' Each character turns by up to 20 degrees either way around the top-left corner of
            ' its own bitmap.
            angle = CType(40 * (0.5 - rnd.NextDouble), Single)
            ' Random.Next excludes its upper bound; size 20, deviation 0.2 and distort 2 give
            ' 16..23 divided by 2, so 8 to 11.5.
            pSize = rnd.Next(CType(size * (1 - fntSizeDev), Int32), CType(size * (1 + fntSizeDev), Int32)) / distort
            Dim stretchFnt As New Font(fntFam, pSize, fntStyle, fntUnit)
            Dim charBmp As New Bitmap(CType(2 * size, Int32), CType(2 * size, Int32))
            ' First We need a word bitmap
            Dim g2 As Graphics = Graphics.FromImage(charBmp)
            g2.RotateTransform(angle, MatrixOrder.Append)
            g2.DrawString(chr, stretchFnt, fntBrush, 5 / distort, 5 / distort)
            ' The per-character bitmap is drawn through g's scale transform, so it is magnified
            ' along with the text.
            g.DrawImage(charBmp, padX + dx, padY + dy)
            g2.Dispose()
            charBmp.Dispose()
            stretchFnt.Dispose()

            ' The step is 2 * size / distort, which the scale transform turns back into 2 * size
            ' pixels when size is at most 30; rounding to Int32 on each step lets small errors add
            ' up.
            padX = CType(padX + 2 * size / distort, Int32)
        Next
        fntBrush.Dispose()

    End Sub 'PrintNoisyString

    Private Shared Sub WriteJpegToResponse(ByRef btmp As Bitmap)

        With HttpContext.Current.Response
            .Clear()
            .ContentType = "image/jpeg"
            .AddHeader("Content-Disposition", "inline; filename=""VelrizaHumanTest.jpg""")
            ' JPEG is written straight to the output stream after clearing any earlier response
            ' content.
            btmp.Save(.OutputStream, Drawing.Imaging.ImageFormat.Jpeg)
            .Flush()
        End With
        btmp.Dispose()
    End Sub 'WriteJpegToResponse

    Private Shared Sub WritePngToResponse(ByRef btmp As Bitmap)

        With HttpContext.Current.Response
            .Clear()
            .ContentType = "image/png"
            .AddHeader("Content-Disposition", "inline; filename=""VelrizaHumanTest.png""")
            Dim pngstream As New MemoryStream
            ' The GDI+ PNG encoder needs a seekable stream, which the response output stream is
            ' not, so the image is buffered in memory first.
            btmp.Save(pngstream, Drawing.Imaging.ImageFormat.Png)
            pngstream.WriteTo(.OutputStream)
            .Flush()
        End With
        ' The caller's bitmap is disposed here and must not be used again.
        btmp.Dispose()
    End Sub 'WritePngToResponse

    Private Shared Sub CheckParams(ByVal txt As String, ByVal distort As Single, ByVal fntSize As Int32, ByVal fntSizeDev As Single, ByVal fntTransparency As Int32, ByVal bgNoiseDensity As Int32, ByVal bgNoiseTransparency As Int32)
        ' All failing checks are gathered and joined with "; " so a single ArgumentException
        ' reports every problem at once, e.g. an empty txt with distort 0 yields two messages.
        Dim err As New System.Text.StringBuilder
        ' mandatory parameter
        If txt Is Nothing OrElse txt.Length = 0 Then err.Append("txt parameter can not be empty")

        If distort < 1 OrElse distort > 10 Then
            If err.Length > 0 Then err.Append("; ")
            err.Append("distort parameter should have a value between 1.0 and 10.0")
        End If

        If fntSize < 10 OrElse fntSize > 200 Then
            If err.Length > 0 Then err.Append("; ")
            err.Append("fntSize parameter should have a value between 10 and 200")
        End If

        If fntSizeDev < 0 OrElse fntSizeDev > 0.9 Then
            If err.Length > 0 Then err.Append("; ")
            err.Append("fntSizeDev parameter should have a value between 0.0 and 0.9")
        End If

        If bgNoiseDensity < 0 OrElse bgNoiseDensity > 1000 Then
            If err.Length > 0 Then err.Append("; ")
            err.Append("bgNoiseDensity parameter should have a value between 0 and 1000")
        End If

        If fntTransparency < 0 OrElse fntTransparency > 255 Then
            If err.Length > 0 Then err.Append("; ")
            err.Append("fntTransparency parameter should have a value between 0 and 255")
        End If

        If bgNoiseTransparency < 0 OrElse bgNoiseTransparency > 255 Then
            If err.Length > 0 Then err.Append("; ")
            err.Append("bgNoiseTransparency parameter should have a value between 0 and 255")
        End If
        If err.Length > 0 Then
            Throw New ArgumentException(err.ToString)
        End If

    End Sub


    Private Shared Sub AddNoiseToBmp(ByRef gr As Graphics, ByVal w As Single, ByVal h As Single, ByVal n As Int32, ByVal pxSize As Single, ByVal cl1 As Color, ByVal cl2 As Color, ByVal alpha As Int32)
        Dim x, y, w1, h1 As Single

        ' This setting stays on the shared graphics object for the drawing that follows.
        gr.SmoothingMode = SmoothingMode.HighSpeed

        Dim rnd As New Random()
        Dim clr As Color

        For i As Int32 = 1 To n

            ' Positions are rounded to whole pixels and range over the full bitmap, so ellipses
            ' near the right or bottom edge are partly clipped.
            x = CType(rnd.NextDouble * w, Int32)
            y = CType(rnd.NextDouble * h, Int32)
            ' Width and height vary independently from 0.1 to 1.1 times pxSize, giving ellipses of
            ' differing shape.
            w1 = CType(pxSize * (0.1 + rnd.NextDouble), Single)
            h1 = CType(pxSize * (0.1 + rnd.NextDouble), Single)
            clr = RandomColor(cl1, cl2, alpha, rnd)
            ' A new brush is made per ellipse because each one gets its own colour, and Using
            ' disposes it at once.
            Using noiseBrush As New SolidBrush(clr)
                gr.FillEllipse(noiseBrush, x, y, w1, h1)
            End Using

        Next

    End Sub 'AddNoiseToBmp

    Public Shared Function RandomColor(ByVal color1 As Color, ByVal color2 As Color, ByVal alpha As Int32, ByVal rnd As Random) As Color
        Dim r1, g1, b1 As Int32
        Dim r2, g2, b2 As Int32
        r1 = color1.R
        g1 = color1.G
        b1 = color1.B
        r2 = color2.R
        g2 = color2.G
        b2 = color2.B
        Dim r, g, b As Int32
        ' Each channel uses its own random fraction, so the result lies inside the box spanned by
        ' the two colours rather than on the line between them; r1 0, r2 200 and a fraction of
        ' 0.25 give 50. The order of the two colours does not matter.
        r = r1 + CType(rnd.NextDouble * (r2 - r1), Int32)
        g = g1 + CType(rnd.NextDouble * (g2 - g1), Int32)
        b = b1 + CType(rnd.NextDouble * (b2 - b1), Int32)
        ' Color.FromArgb rejects an alpha outside 0..255; PrintImg's noise alpha is checked
        ' against that range first.
        Return Color.FromArgb(alpha, r, g, b)
    End Function 'RandomColor

End Class
