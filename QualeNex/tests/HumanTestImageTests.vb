Imports System.Drawing.Imaging
Imports QualeNex.VelrizaHumanTest

Public Class HumanTestImageTests

    Private Shared Function ChallengeImage(mimeType As ImageMimeTypeCode, sendBy As TransmitCodeBy) As Tuple(Of String, Byte())
        Return Browser.InSite(Function(b) b.ChallengeImage(b.ChallengeImageUrl(mimeType, sendBy), mimeType, sendBy))
    End Function

    Private Shared Function OpenedFormat(bytes As Byte()) As Guid
        Using img = Image.FromStream(New MemoryStream(bytes))
            Return img.RawFormat.Guid
        End Using
    End Function

    <Fact>
    Public Sub PngChallengeImageIsAPng()
        Dim response = ChallengeImage(ImageMimeTypeCode.Png, TransmitCodeBy.EncryptedUrlParameter)
        Assert.Equal("image/png", response.Item1)
        Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47, &HD, &HA, &H1A, &HA}, response.Item2.Take(8))
        Assert.Equal(ImageFormat.Png.Guid, OpenedFormat(response.Item2))
    End Sub

    <Fact>
    Public Sub DefaultChallengeImageIsAJpeg()
        Dim response = ChallengeImage(ImageMimeTypeCode.Jpeg, TransmitCodeBy.SessionObjectItem)
        Assert.Equal("image/jpeg", response.Item1)
        Assert.Equal(ImageFormat.Jpeg.Guid, OpenedFormat(response.Item2))
    End Sub

    ' The code travels in view state, which a client can send again after solving it once.
    <Fact>
    Public Sub EncryptedCodeIsAnsweredOnlyOnce()
        Dim answers = Browser.InSite(Function(b) b.AnswerCheckedTwice())
        Assert.Equal(6, answers(0).Length)
        Assert.Null(answers(1))
    End Sub

    ' An image URL made by another application (another server, or before a restart) cannot be
    ' decrypted there: no image, and no error.
    <Fact>
    Public Sub EncryptedImageAskedOfAnotherApplicationIsEmpty()
        Dim url = Browser.InSite(Function(b) b.ChallengeImageUrl(ImageMimeTypeCode.Jpeg, TransmitCodeBy.EncryptedUrlParameter))
        Dim response = Browser.InSite(Function(b) b.ChallengeImage(url, ImageMimeTypeCode.Jpeg, TransmitCodeBy.EncryptedUrlParameter))
        Assert.Empty(response.Item2)
    End Sub

End Class
