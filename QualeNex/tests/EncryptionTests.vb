Public Class EncryptionTests

    ' The page that builds an encrypted URL and the request that reads it use different instances.
    <Fact>
    Public Sub AnotherInstanceDecryptsWhatOneEncrypted()
        Dim plain = System.Text.Encoding.UTF8.GetBytes("FileName=photo.jpg;ID=7")
        Dim cipher = New VelrizaEncryption().Encrypt(plain)
        Assert.NotEqual(plain, cipher.Take(plain.Length))
        Assert.Equal(plain, New VelrizaEncryption().Decrypt(cipher))
    End Sub

End Class
