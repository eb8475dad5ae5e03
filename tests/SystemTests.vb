''' <summary>
''' Checks the licence-keyed encryption round trip. Text encrypted by one ClsEncryption at 128 or
''' 256 is read back by a second instance built from the same licence key. A different key, or input
''' that is not Base64, gives the fixed invalid-password text instead of an exception.
''' </summary>
Public Class SystemTests
    Public Sub New()
        UseGermanCulture()
    End Sub

    Private Shared Function Licence(key As String) As system_config.cls_license
        Return New system_config.cls_license With {.licensee = "Muster GmbH", .license_key = key}
    End Function

    <Fact>
    Public Sub C16_aes_round_trip()
        Dim enc As New ClsEncryption(Licence("ABCD-1234"))
        enc.Encrypt(128, "Passwört12")
        ' 24 characters is the Base64 length of 16 bytes, one AES block for this 11-byte UTF-8
        ' text.
        Assert.Equal(24, enc.EncryptedString.Length)
        Assert.DoesNotContain("Passw", enc.EncryptedString)
        Dim dec As New ClsEncryption(Licence("ABCD-1234"))
        dec.Decrypt(128, enc.EncryptedString)
        Assert.Equal("Passwört12", dec.DecryptedString)
        enc.Encrypt(256, "Geheim")
        dec.Decrypt(256, enc.EncryptedString)
        Assert.Equal("Geheim", dec.DecryptedString)
    End Sub

    <Fact>
    Public Sub C16_decrypt_with_other_key_or_bad_text_gives_fixed_text()
        Dim enc As New ClsEncryption(Licence("ABCD-1234"))
        enc.Encrypt(128, "Geheim")
        Dim other As New ClsEncryption(Licence("WXYZ-9876"))
        other.Decrypt(128, enc.EncryptedString)
        Assert.Equal("Ungültiges Passwort!", other.DecryptedString)
        enc.Decrypt(128, "kein Base64!")
        Assert.Equal("Ungültiges Passwort!", enc.DecryptedString)
    End Sub
End Class
