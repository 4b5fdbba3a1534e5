''' <summary>
''' Turns strings into Base64 ciphertext and back. Encrypt and Decrypt both derive the same 256-bit
''' key with PBKDF2 from the shared passphrase and salt fields, and both use the same fixed IV in
''' CBC mode, so only Encrypt's output decrypts correctly. Each method catches every exception and
''' returns an empty string instead.
''' </summary>
Module Cryptography
    Public NotInheritable Class StringCipher
        Private Shared passPhrase As String = "PASSPHRASE_PLACEHOLDER"
        Private Shared saltValue As String = "SALT_VALUE_PLACEHOLDER"
        Private Shared passwordIterations As Integer = 100
        Private Shared initVector As String = "INIT_VECTOR_16CH"
        Private Shared keySize As Integer = 256
        Private Shared salt As String = "SALT_PLACEHOLDER"

        <DebuggerStepThrough()>
        Friend Shared Function Encrypt(ByVal valueToEncrypt As String) As String
            Dim Result As String = String.Empty
            Try
                ' The 16-character ASCII string gives 16 bytes, which matches RijndaelManaged's
                ' default 128-bit block size; any other length makes CreateEncryptor throw, so the
                ' result is empty.
                Dim InitVectorBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(initVector)
                Dim SaltValueBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(salt)

                ' UTF-8 keeps non-ASCII text such as Czech letters intact, and Decrypt decodes
                ' with the same encoding.
                Dim PlainTextBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(valueToEncrypt)
                Dim Password = New System.Security.Cryptography.Rfc2898DeriveBytes(passPhrase, SaltValueBytes, passwordIterations)
                Dim KeyBytes() As Byte

                ' 256 \ 8 = 32 bytes, an AES-256 key. The same passphrase, salt and iteration
                ' count always give the same key, which is what lets Decrypt undo Encrypt.
                KeyBytes = Password.GetBytes(keySize \ 8)
                Dim SymmetricKey = New System.Security.Cryptography.RijndaelManaged()
                SymmetricKey.Mode = System.Security.Cryptography.CipherMode.CBC
                Dim Encryptor As System.Security.Cryptography.ICryptoTransform = SymmetricKey.CreateEncryptor(KeyBytes, InitVectorBytes)
                Dim MemoryStream_ As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim CryptoStream_ As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(MemoryStream_, Encryptor, System.Security.Cryptography.CryptoStreamMode.Write)

                CryptoStream_.Write(PlainTextBytes, 0, PlainTextBytes.Length)

                ' FlushFinalBlock pads and writes the last block. Without it, ToArray would miss
                ' that block. With the default PKCS7 padding, 12 plaintext bytes become 16 cipher
                ' bytes and 16 become 32.
                CryptoStream_.FlushFinalBlock()

                ' The bytes are copied out before the streams are closed.
                Dim CipherTextBytes() As Byte = MemoryStream_.ToArray()
                MemoryStream_.Close()
                CryptoStream_.Close()

                ' Even an empty input yields one full padding block, so a successful Encrypt never
                ' returns an empty string; an empty result therefore means failure.
                Result = Convert.ToBase64String(CipherTextBytes)
            Catch ex As Exception
                Result = String.Empty
            End Try

            Return Result
        End Function

        <DebuggerStepThrough()>
        Friend Shared Function Decrypt(ByVal valueToDecrypt As String) As String

            Dim Result As String = String.Empty

            Try

                Dim InitVectorBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(initVector)
                Dim SaltValueBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(salt)

                ' Text that is not valid Base64 throws here and ends in the catch, which returns
                ' an empty string.
                Dim CipherTextBytes() As Byte = System.Convert.FromBase64String(valueToDecrypt)
                Dim KeyBytes() As Byte
                Dim Password As System.Security.Cryptography.Rfc2898DeriveBytes = New System.Security.Cryptography.Rfc2898DeriveBytes(passPhrase, SaltValueBytes, passwordIterations)

                KeyBytes = Password.GetBytes(keySize \ 8)
                Dim SymmetricKey = New System.Security.Cryptography.RijndaelManaged()
                SymmetricKey.Mode = System.Security.Cryptography.CipherMode.CBC
                Dim Decryptor As System.Security.Cryptography.ICryptoTransform = SymmetricKey.CreateDecryptor(KeyBytes, InitVectorBytes)
                Dim MemoryStream_ As System.IO.MemoryStream = New System.IO.MemoryStream(CipherTextBytes)
                Dim CryptoStream_ As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(MemoryStream_, Decryptor, System.Security.Cryptography.CryptoStreamMode.Read)
                ' VB array bounds are inclusive, so this buffer has Length + 1 elements.
                ' Decryption only removes padding, so the plaintext always fits.
                Dim PlainTextBytes(CipherTextBytes.Length) As Byte
                Dim ByteCount As Integer = CryptoStream_.Read(PlainTextBytes, 0, PlainTextBytes.Length)
                MemoryStream_.Close()
                CryptoStream_.Close()

                ' Only the first ByteCount bytes are real plaintext; the rest of the buffer stays
                ' zero and is not decoded.
                Result = System.Text.Encoding.UTF8.GetString(PlainTextBytes, 0, ByteCount)
            Catch ex As Exception
                ' A wrong key, corrupt ciphertext or bad padding all land here, so callers see an
                ' empty string rather than an exception.
                Result = String.Empty
            End Try

            Return Result
        End Function
    End Class
End Module
