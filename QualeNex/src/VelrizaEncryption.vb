''' <summary>
''' Encrypts and decrypts byte arrays with Rijndael, using one key and IV that all instances in the
''' process share. The key and IV come from SetEncryptionKeyAndIV or are generated by the first
''' Encrypt call. Decrypt needs one of these to have happened first, or cloning the missing key
''' throws NullReferenceException. Each call copies the key and IV under the lock, so a later change
''' does not affect a transform that already exists.
''' </summary>
Public NotInheritable Class VelrizaEncryption

  Dim rij As System.Security.Cryptography.RijndaelManaged
  Private Shared _rKey() As Byte
  Private Shared _rIV() As Byte
  Private Shared _rValsFlag As String = String.Empty

  Public Sub New()
    rij = New Security.Cryptography.RijndaelManaged
  End Sub

  Public Shared Sub SetEncryptionKeyAndIV(ByVal key() As Byte, ByVal iv() As Byte)
    SyncLock _rValsFlag
      _rKey = key
      _rIV = iv
    End SyncLock
  End Sub

  Public Function Encrypt(ByVal toEncrypt() As Byte) As Byte()

    Dim cs As System.Security.Cryptography.CryptoStream
    Dim ict As System.Security.Cryptography.ICryptoTransform
    Dim mStr As System.IO.MemoryStream

    SyncLock _rValsFlag
      If _rKey Is Nothing Then
        rij.GenerateKey()
        _rKey = rij.Key
      End If
      If _rIV Is Nothing Then
        rij.GenerateIV()
        _rIV = rij.IV
      End If
    End SyncLock

    mStr = New System.IO.MemoryStream

    Dim rK() As Byte
    Dim rI() As Byte
    SyncLock _rValsFlag
      rK = CType(_rKey.Clone, Byte())
      rI = CType(_rIV.Clone, Byte())
    End SyncLock

    ict = rij.CreateEncryptor(rK, rI)

    cs = New System.Security.Cryptography.CryptoStream(mStr, ict, Security.Cryptography.CryptoStreamMode.Write)

    cs.Write(toEncrypt, 0, toEncrypt.Length())

    ' Writes the final block with its padding; without this the last partial block would be
    ' missing from mStr. With the default PKCS7 padding, a 20-byte input becomes 32 bytes.
    cs.FlushFinalBlock()

    Dim ret As Byte() = mStr.ToArray()

    mStr.Close()

    Return ret

  End Function

  Public Function Decrypt(ByVal encrypted() As Byte) As Byte()

    Dim rK() As Byte
    Dim rI() As Byte
    SyncLock _rValsFlag
      rK = CType(_rKey.Clone, Byte())
      rI = CType(_rIV.Clone, Byte())
    End SyncLock

    Dim mStr As New System.IO.MemoryStream(encrypted)
    Dim ict As System.Security.Cryptography.ICryptoTransform = rij.CreateDecryptor(rK, rI)
    Dim cs As New System.Security.Cryptography.CryptoStream(mStr, ict, Security.Cryptography.CryptoStreamMode.Read)

    Dim plain As New System.IO.MemoryStream
    cs.CopyTo(plain)
    Dim ret As Byte() = plain.ToArray()

    mStr.Close()

    Return ret

  End Function

End Class
