' Encrypts and decrypts strings with AES, deriving both key and IV from the license key as
' password and the licensee name as salt. It uses this to keep the license key encrypted in a
' License.key file beside the executable. Encrypt and Decrypt return nothing; their results land
' in fields that are read through EncryptedString and DecryptedString. SaveKey encrypts the
' current license key and writes it to the file. ReadKey decrypts the file's first line back into
' the license object shared with the caller.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports ixledor.global.variables

Public Class ClsEncryption
    ''' <summary>
    ''' The constructor overwrites this instance, so ReadKey and SaveKey work on the caller's
    ''' license object.
    ''' </summary>
    Dim ClsLicense As New system_config.cls_license
    Private EncryptedString_ As String
    Private DecryptedString_ As String

    Public Sub New(_License As system_config.cls_license)
        ClsLicense = _License
    End Sub
    Public ReadOnly Property EncryptedString As String
        Get
            EncryptedString = EncryptedString_
        End Get
    End Property

    Public ReadOnly Property DecryptedString As String
        Get
            DecryptedString = DecryptedString_
        End Get
    End Property

    Public Sub Encrypt(AESKeySize As Integer, DecryptedString As String)
        ' Rfc2898DeriveBytes rejects salts shorter than 8 bytes, so the licensee name must encode
        ' to at least 8 UTF-8 bytes or this method throws.
        Dim Salt As Byte() = System.Text.Encoding.UTF8.GetBytes(ClsLicense.licensee)
        Dim keyGenerator = New System.Security.Cryptography.Rfc2898DeriveBytes(ClsLicense.license_key, Salt)
        Dim encryptor As System.Security.Cryptography.AesManaged = New AesManaged()
        encryptor.KeySize = AESKeySize
        encryptor.BlockSize = 128
        ' Key and IV come from one generator in sequence. With key size 128, the key is derived
        ' bytes 1 to 16 and the IV is bytes 17 to 32, so Decrypt must draw them in the same order
        ' and sizes. KeySize must be a valid AES size.
        encryptor.Key = keyGenerator.GetBytes(encryptor.KeySize \ 8)
        encryptor.IV = keyGenerator.GetBytes(encryptor.BlockSize \ 8)

        Dim outputStream As System.IO.MemoryStream = New System.IO.MemoryStream
        Dim crStream As New CryptoStream(outputStream, encryptor.CreateEncryptor, CryptoStreamMode.Write)
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(DecryptedString)
        crStream.Write(bytes, 0, bytes.Length)
        ' This adds the padding, so 5 input bytes become one 16-byte block, which is 24 Base64
        ' characters.
        crStream.FlushFinalBlock()
        crStream.Close()

        EncryptedString_ = System.Convert.ToBase64String(outputStream.ToArray)
        outputStream.Close()
        encryptor.Clear()

    End Sub

    Public Sub Decrypt(ByVal AESKeySize As Integer, EncryptedString As String)
        Dim Salt As Byte() = System.Text.Encoding.UTF8.GetBytes(ClsLicense.licensee)
        Dim keyGenerator = New System.Security.Cryptography.Rfc2898DeriveBytes(ClsLicense.license_key, Salt)
        Dim decryptor As Security.Cryptography.AesManaged = New AesManaged
        decryptor.KeySize = AESKeySize
        decryptor.BlockSize = 128
        decryptor.Key = keyGenerator.GetBytes(decryptor.KeySize \ 8)
        decryptor.IV = keyGenerator.GetBytes(decryptor.BlockSize \ 8)

        Dim memory As New System.IO.MemoryStream
        Dim crStream As New Security.Cryptography.CryptoStream(memory, decryptor.CreateDecryptor, Security.Cryptography.CryptoStreamMode.Write)

        Try
            Dim bytes As Byte() = System.Convert.FromBase64String(EncryptedString)
            crStream.Write(bytes, 0, bytes.Length)
            crStream.FlushFinalBlock()
            crStream.Close()

            DecryptedString_ = System.Text.Encoding.UTF8.GetString(memory.ToArray)
            memory.Close()
            decryptor.Clear()
        Catch ex As Exception
            ' Invalid Base64, or a key or salt that differs from the one used to encrypt, usually
            ' fails inside the Try. The fixed error text then becomes the result instead of an
            ' exception reaching the caller.
            DecryptedString_ = "Ungültiges Passwort!"
        End Try

    End Sub

    Public Function ReadKey() As String
        Try
            ClsLicense.license_key = Nothing
            Dim FileName As String = IO.Path.Combine(Application.StartupPath, "License.key")
            If IO.File.Exists(FileName) Then
                Dim strLines = IO.File.ReadAllLines(FileName)
                Try
                    ' Only the first line is used, and an empty file throws on strLines(0), which
                    ' the inner Catch turns into Nothing.
                    Decrypt(128, strLines(0))
                    ClsLicense.license_key = DecryptedString
                Catch ex As Exception
                    ClsLicense.license_key = Nothing
                End Try
            End If
            Return ClsLicense.license_key
        Catch
            Return Nothing
        End Try
    End Function

    Public Function SaveKey()
        Try
            ' Comparing a String with Nothing is also true for an empty string, so an empty key is
            ' not saved either.
            If ClsLicense.license_key = Nothing Then
                Return False
            Else
                Dim WriteFile = System.IO.Path.Combine(Application.StartupPath, "License.key")
                Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(WriteFile, False)
                Encrypt(128, ClsLicense.license_key)
                objWriter.WriteLine(EncryptedString)
                objWriter.Close()
                Return True
            End If
        Catch
            Return False
        End Try
    End Function
End Class
