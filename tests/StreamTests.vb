Imports System.Security.Cryptography

Public Class StreamTests
    <Fact> Public Sub EncryptionReadsBackFromAnyOffset()
        Dim Plain(9999) As Byte
        For I As Integer = 0 To Plain.Length - 1
            Plain(I) = CByte(I Mod 7)
        Next
        Dim Stored As New MemoryStream()
        ' The extra leading byte sits before the encrypted data, so the stored length is checked
        ' as 10001 and reading starts again at position 1.
        Stored.WriteByte(1)
        Using Encrypting As New Encryption.Stream(Stored, CryptoStreamMode.Write, False)
            Encrypting.Write(Plain, 0, 6000)
            Encrypting.Write(Plain, 6000, 4000)
        End Using
        ' Ciphertext is as long as the plaintext: two writes of 6000 and 4000 bytes plus the
        ' leading byte give 10001.
        Assert.Equal(10001, Stored.Length)
        Assert.NotEqual(Plain, Stored.ToArray().Skip(1).ToArray())
        Stored.Position = 1
        Using Decrypting As New Encryption.Stream(Stored, CryptoStreamMode.Read, True)
            Dim Part(99) As Byte
            Decrypting.Position = 5000
            Assert.Equal(100, Decrypting.Read(Part, 0, 100))
            Assert.Equal(Plain.Skip(5000).Take(100).ToArray(), Part)
            Decrypting.Seek(0, SeekOrigin.Begin)
            Assert.Equal(Plain, LSPArchiveTests.ReadAll(New UnclosableStream(Decrypting)))
        End Using
        ' Stored was still usable after the writer built with False was disposed, but disposing
        ' the reader built with True also disposes Stored.
        Assert.Throws(Of ObjectDisposedException)(Function() Stored.Length)
    End Sub
End Class
