Public Class EncryptionTests

    ' The page that builds an encrypted URL and the request that reads it use different instances.
    <Fact>
    Public Sub AnotherInstanceDecryptsWhatOneEncrypted()
        Dim plain = System.Text.Encoding.UTF8.GetBytes("FileName=photo.jpg;ID=7")
        Dim cipher = New VelrizaEncryption().Encrypt(plain)
        Assert.NotEqual(plain, cipher.Take(plain.Length))
        Dim back = New VelrizaEncryption().Decrypt(cipher)
        Assert.Equal(plain, back.Take(plain.Length))
    End Sub

End Class
