Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Threading
Namespace JC
''' <summary>
''' Shared helpers only: encryption, hashing and key derivation share no state, so each call builds
''' its own provider objects.
''' </summary>
Public Class Crypto

    ''' <summary>
    ''' Derives the 16-byte Triple DES key by Base64-decoding the md5 string of the passphrase, then
    ''' encrypts the UTF-8 bytes and returns Base64. DecryptDES must use the same passphrase, mode
    ''' and key derivation to reverse it.
    ''' </summary>
    Public Shared Function EncryptDES(ByVal stringToEncrypt As String, ByVal key As String) As String
        '---convert to byte array---
        Dim dsEncrypt As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        dsEncrypt.Key = System.Convert.FromBase64String(md5(key))
        ' ECB uses no IV, so the same text and passphrase always give the same output. The
        ' provider's default PKCS7 padding rounds the result up to whole 8-byte blocks, e.g. 5
        ' bytes become 8 and 8 become 16.
        dsEncrypt.Mode = CipherMode.ECB
        Dim inputByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)

        Return Convert.ToBase64String(dsEncrypt.CreateEncryptor().TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))

    End Function

    ''' <summary>
    ''' Inverse of EncryptDES. Any exception, from bad Base64 to a padding error, ends in the Catch,
    ''' so an empty result means either failure or an empty original.
    ''' </summary>
    Public Shared Function DecryptDES(ByVal encryptedString As String, ByVal key As String) As String
        Try
            Dim dsDecrypt As New System.Security.Cryptography.TripleDESCryptoServiceProvider
            dsDecrypt.Key = System.Convert.FromBase64String(md5(key))
            dsDecrypt.Mode = CipherMode.ECB
            Dim inputByteArray() As Byte = Convert.FromBase64String(encryptedString)

            Return System.Text.Encoding.UTF8.GetString(dsDecrypt.CreateDecryptor.TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))
        Catch
            Return "" 'Arranged to fail silently.
        End Try
    End Function


    Public Enum encryptionFunction
        Encrypt
        Decrypt
    End Enum

    ''' <summary>
    ''' Loads a key from the XML made by generateKeysRSA. Encrypt works with either string, but
    ''' Decrypt needs the private XML in element 1. False selects PKCS#1 v1.5 padding, which caps
    ''' input at the modulus size minus 11 bytes (117 bytes for a 1024-bit key); longer input
    ''' throws.
    ''' </summary>
    Public Shared Function RSA(ByVal key As String, ByVal data As Byte(), ByVal encfunction As encryptionFunction) As Byte()

        Dim rsaProvider As New RSACryptoServiceProvider()
        rsaProvider.FromXmlString(key)

        If encfunction = encryptionFunction.Encrypt Then Return rsaProvider.Encrypt(data, False) Else Return rsaProvider.Decrypt(data, False)

    End Function

    ''' <summary>
    ''' Each call creates a fresh random key pair of the provider's default size in the machine key
    ''' store. Data encrypted with element 0 is decrypted with element 1 from the same call, so both
    ''' must be kept together.
    ''' </summary>
    Public Shared Function generateKeysRSA() As String()
        Dim Key(1) As String
        Dim cspParams As New CspParameters()
        cspParams.Flags = CspProviderFlags.UseMachineKeyStore
        Dim rsaKey As New RSACryptoServiceProvider(cspParams)

        Key(0) = rsaKey.ToXmlString(False) 'Public KEY
        Key(1) = rsaKey.ToXmlString(True) 'Public and private KEY

        Return Key

    End Function


    Public Enum SHAlevel
        SHA256
        SHA384
        SHA512
    End Enum

    ''' <summary>
    ''' Returns a 32-, 48- or 64-byte digest for the chosen level. The Case Else branch is reached
    ''' only by an enum value cast from an unlisted number.
    ''' </summary>
    Public Shared Function generateSHA(ByVal data As Byte(), Optional ByVal level As SHAlevel = SHAlevel.SHA256) As Byte()

        Select Case level
            Case SHAlevel.SHA256
                Dim sha As New SHA256Managed
                Return sha.ComputeHash(data)
            Case SHAlevel.SHA384
                Dim sha As New SHA384Managed
                Return sha.ComputeHash(data)
            Case SHAlevel.SHA512
                Dim sha As New SHA512Managed
                Return sha.ComputeHash(data)
            Case Else : Throw New NotSupportedException("SHA level " & level & " not supported.")
        End Select

    End Function

    ''' <summary>
    ''' Selects the length generateKeyAES returns: 16, 24 or 32 bytes for the AES sizes, and 16
    ''' bytes for IV, the block size EncryptByteArray needs.
    ''' </summary>
    Enum KeyStrength
        AES_128
        AES_192
        AES_256
        IV
    End Enum

    ''' <summary>
    ''' Every branch hashes the passphrase with md5 and then copies characters from fixed positions,
    ''' so the same passphrase always yields the same key. Base64 characters are ASCII, so each
    ''' picked character becomes exactly one byte.
    ''' </summary>
    Public Shared Function generateKeyAES(ByVal passphrase As String, ByVal strength As KeyStrength) As Byte()
        ' An unlisted strength value matches no Case and returns this empty array.
        Dim Key() As Byte = {}
        Dim strKey As String = String.Empty
        Dim strMD5 As String

        Select Case strength
            Case KeyStrength.AES_128
                Key = New Byte(15) {}
                strMD5 = md5(passphrase)
                ' The md5 text is 24 Base64 characters ending in two '=' padding characters;
                ' cutting them leaves indices 0 to 21, all taken from the hash itself.
                strMD5 = strMD5.Substring(0, strMD5.Length - 2)

                strKey = strMD5.Substring(5, 1)
                strKey &= strMD5.Substring(20, 1)
                strKey &= strMD5.Substring(1, 1)
                strKey &= strMD5.Substring(3, 1)
                strKey &= strMD5.Substring(21, 1)
                strKey &= strMD5.Substring(18, 1)
                strKey &= strMD5.Substring(7, 1)
                strKey &= strMD5.Substring(4, 1)
                strKey &= strMD5.Substring(8, 1)
                strKey &= strMD5.Substring(9, 1)
                strKey &= strMD5.Substring(17, 1)
                strKey &= strMD5.Substring(16, 1)
                strKey &= strMD5.Substring(12, 1)
                strKey &= strMD5.Substring(2, 1)
                strKey &= strMD5.Substring(18, 1)
                strKey &= strMD5.Substring(15, 1)
                ' 16 characters give the 16-byte AES-128 key.
                Key = System.Text.Encoding.ASCII.GetBytes(strKey)
            Case KeyStrength.AES_192
                Key = New Byte(23) {}
                strMD5 = md5(passphrase)
                strMD5 = strMD5.Substring(0, strMD5.Length - 2)

                strKey = strMD5.Substring(5, 1)
                strKey &= strMD5.Substring(20, 1)
                strKey &= strMD5.Substring(1, 1)
                strKey &= strMD5.Substring(3, 1)
                strKey &= strMD5.Substring(21, 1)
                strKey &= strMD5.Substring(18, 1)
                strKey &= strMD5.Substring(7, 1)
                strKey &= strMD5.Substring(4, 1)
                strKey &= strMD5.Substring(8, 1)
                strKey &= strMD5.Substring(9, 1)
                strKey &= strMD5.Substring(17, 1)
                strKey &= strMD5.Substring(16, 1)
                strKey &= strMD5.Substring(12, 1)
                strKey &= strMD5.Substring(2, 1)
                strKey &= strMD5.Substring(18, 1)
                strKey &= strMD5.Substring(15, 1)

                ' Eight more picks after the first 16 give 24 characters and a 24-byte key.
                strKey &= strMD5.Substring(5, 1)
                strKey &= strMD5.Substring(4, 1)
                strKey &= strMD5.Substring(8, 1)
                strKey &= strMD5.Substring(11, 1)
                strKey &= strMD5.Substring(19, 1)
                strKey &= strMD5.Substring(20, 1)
                strKey &= strMD5.Substring(1, 1)
                strKey &= strMD5.Substring(0, 1)
                Key = System.Text.Encoding.ASCII.GetBytes(strKey)
            Case KeyStrength.AES_256
                Key = New Byte(31) {}
                Dim strSHA As String
                strSHA = md5(passphrase)
                strSHA = strSHA.Substring(0, strSHA.Length - 2)

                strKey = strSHA.Substring(5, 1)
                strKey &= strSHA.Substring(20, 1)
                strKey &= strSHA.Substring(1, 1)
                strKey &= strSHA.Substring(3, 1)
                strKey &= strSHA.Substring(21, 1)
                strKey &= strSHA.Substring(18, 1)
                strKey &= strSHA.Substring(7, 1)
                strKey &= strSHA.Substring(4, 1)
                strKey &= strSHA.Substring(8, 1)
                strKey &= strSHA.Substring(9, 1)
                strKey &= strSHA.Substring(17, 1)
                strKey &= strSHA.Substring(16, 1)
                strKey &= strSHA.Substring(12, 1)
                strKey &= strSHA.Substring(2, 1)
                strKey &= strSHA.Substring(18, 1)
                strKey &= strSHA.Substring(15, 1)

                ' A second run of 16 picks gives 32 characters and a 32-byte key.
                strKey &= strSHA.Substring(1, 1)
                strKey &= strSHA.Substring(3, 1)
                strKey &= strSHA.Substring(21, 1)
                strKey &= strSHA.Substring(13, 1)
                strKey &= strSHA.Substring(19, 1)
                strKey &= strSHA.Substring(2, 1)
                strKey &= strSHA.Substring(4, 1)
                strKey &= strSHA.Substring(17, 1)
                strKey &= strSHA.Substring(7, 1)
                strKey &= strSHA.Substring(6, 1)
                strKey &= strSHA.Substring(20, 1)
                strKey &= strSHA.Substring(15, 1)
                strKey &= strSHA.Substring(3, 1)
                strKey &= strSHA.Substring(5, 1)
                strKey &= strSHA.Substring(11, 1)
                strKey &= strSHA.Substring(16, 1)

                Key = System.Text.Encoding.ASCII.GetBytes(strKey)

            ' Uses its own pick order, distinct from the key branches, to build the 16-byte IV.
            Case KeyStrength.IV
                Key = New Byte(15) {}
                strMD5 = md5(passphrase)
                strMD5 = strMD5.Substring(0, strMD5.Length - 2)

                strKey = strMD5.Substring(8, 1)
                strKey &= strMD5.Substring(2, 1)
                strKey &= strMD5.Substring(17, 1)
                strKey &= strMD5.Substring(21, 1)
                strKey &= strMD5.Substring(1, 1)
                strKey &= strMD5.Substring(6, 1)
                strKey &= strMD5.Substring(13, 1)
                strKey &= strMD5.Substring(11, 1)
                strKey &= strMD5.Substring(4, 1)
                strKey &= strMD5.Substring(6, 1)
                strKey &= strMD5.Substring(16, 1)
                strKey &= strMD5.Substring(9, 1)
                strKey &= strMD5.Substring(17, 1)
                strKey &= strMD5.Substring(2, 1)
                strKey &= strMD5.Substring(14, 1)
                strKey &= strMD5.Substring(12, 1)

                Key = System.Text.Encoding.ASCII.GetBytes(strKey)
        End Select

        Return Key
    End Function

    ''' <summary>
    ''' UTF-8 bytes are encrypted by EncryptByteArray and returned as Base64; DecryptString reverses
    ''' each step with the same key and IV.
    ''' </summary>
    Public Shared Function EncryptString(ByVal strText As String, ByVal key As Byte(), ByVal IV As Byte()) As String
        '     Description: Function for encrypting strings.

        Dim byteText() As Byte = System.Text.Encoding.UTF8.GetBytes(strText)
        Dim byteEncrypted() As Byte = EncryptByteArray(byteText, key, IV)

        Return Convert.ToBase64String(byteEncrypted)

    End Function

    ''' <summary>
    ''' Encrypts with Rijndael in CBC mode with PKCS7 padding into a memory buffer. The key must be
    ''' 16, 24 or 32 bytes and the IV 16 bytes, otherwise the property setters throw. Output is
    ''' padded to the next multiple of 16, e.g. 20 bytes give 32 and 32 bytes give 48.
    ''' </summary>
    Public Shared Function EncryptByteArray(ByVal data() As Byte, ByVal key() As Byte, ByVal IV() As Byte, Optional ByVal sleep As Integer = 0) As Byte()
        '     Description: Function for encrypting byte arrays.

        Dim CurrentPoint As Long
        Dim cryptorStream As CryptoStream
        Dim rjindael As SymmetricAlgorithm = New RijndaelManaged
        Dim outStream As New MemoryStream                               'to hold encrypted bytes.
        ' 1 MiB chunk size; input above it is written in pieces so the optional sleep can pause
        ' between them.
        Dim SizeOfEachBlocks As Integer = 1024 * 1024

        rjindael.Key = key
        rjindael.IV = IV
        rjindael.Padding = PaddingMode.PKCS7
        rjindael.Mode = CipherMode.CBC

        cryptorStream = New CryptoStream(outStream, rjindael.CreateEncryptor(), CryptoStreamMode.Write)

        If data.Length > SizeOfEachBlocks Then
            CurrentPoint = 0
            ' Length is an inclusive bound. For 2,500,000 bytes, offsets 0 and 1,048,576 write
            ' full chunks, and 2,097,152 writes the last 402,848. The next offset, 3,145,728, ends
            ' the loop.
            For CurrentPoint = 0 To data.Length Step SizeOfEachBlocks
                If (data.Length - CurrentPoint) > SizeOfEachBlocks Then
                    cryptorStream.Write(data, CurrentPoint, SizeOfEachBlocks)
                Else : cryptorStream.Write(data, CurrentPoint, data.Length - CurrentPoint)
                End If
                ' Sleeping the given milliseconds after each chunk spreads the work of large
                ' inputs over time.
                If sleep > 0 Then Thread.Sleep(sleep)
            Next CurrentPoint
            If CurrentPoint < data.Length Then cryptorStream.Write(data, CurrentPoint, data.Length - CurrentPoint)
            CurrentPoint = 0
        Else : cryptorStream.Write(data, 0, data.Length)
        End If
        ' Writes the padded final block; without it the last partial block would be missing from
        ' outStream.
        cryptorStream.FlushFinalBlock()

        'Clean up and collect...
        IV = Nothing
        rjindael = Nothing
        cryptorStream.Dispose()
        data = Nothing
        SizeOfEachBlocks = Nothing
        GC.Collect()

        ' Disposing the CryptoStream also closes outStream, but MemoryStream.ToArray still returns
        ' its contents after close.
        Return outStream.ToArray

    End Function


    ''' <summary>
    ''' Base64 text is decoded, decrypted and read as UTF-8. Any exception, including cryptographic
    ''' errors from the decrypt, returns an empty string.
    ''' </summary>
    Public Shared Function DecryptString(ByVal strText As String, ByVal Key() As Byte, ByVal IV() As Byte, Optional ByVal log As IO.FileStream = Nothing) As String
        'Store strText in a byte array and make a call to DecryptByteArray
        Try
            Dim byteText() As Byte = Convert.FromBase64String(strText)
            byteText = DecryptByteArray(byteText, Key, IV)

            Return System.Text.Encoding.UTF8.GetString(byteText)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Relies on the RijndaelManaged defaults of CBC mode and PKCS7 padding, which match
    ''' EncryptByteArray. Errors from the stream propagate to the caller.
    ''' </summary>
    Public Shared Function DecryptByteArray(ByVal data() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As Byte()
        Dim rjindael As New RijndaelManaged
        Dim inpStream As New MemoryStream(data)
        Dim cryptorStream As New CryptoStream(inpStream, rjindael.CreateDecryptor(Key, IV), CryptoStreamMode.Read)
        ' VB array bounds make this data.Length + 1 bytes. Plaintext is never longer than the
        ' ciphertext, so it always fits.
        Dim outStream(data.Length) As Byte 'Array to contain result
        Dim cnt, read As Integer

        Do 'Read until the stream ends; one read may return only part of the data
            read = cryptorStream.Read(outStream, cnt, outStream.Length - cnt)
            cnt += read 'Remember length
        Loop While read > 0

        ' Trims the buffer to the bytes actually read, dropping the room left by padding. For
        ' example, 32 bytes of ciphertext for 20 bytes of text give a 33-byte buffer cut to 20.
        ReDim Preserve outStream(cnt - 1)               'Resize to actual length

        'Clean up and return
        inpStream.Close()
        cryptorStream.Close()
        Return outStream

    End Function

    ''' <summary>
    ''' All three overloads return the 16-byte MD5 hash as 24 Base64 characters, the last two being
    ''' '=' padding that generateKeyAES strips.
    ''' </summary>
    Public Shared Function md5(ByVal data() As Byte) As String
        Dim objMD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        Dim bytHash() As Byte = objMD5.ComputeHash(data)
        Return Convert.ToBase64String(bytHash)
    End Function

    ''' <summary>
    ''' Hashes from the stream's current position to its end.
    ''' </summary>
    Public Shared Function md5(ByVal data As Stream) As String
        Dim objMD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        Dim bytHash() As Byte = objMD5.ComputeHash(data)
        Return Convert.ToBase64String(bytHash)
    End Function

    ''' <summary>
    ''' ASCII encoding turns any non-ASCII character into '?'. Passphrases differing only in such
    ''' characters therefore hash alike, and so do the keys EncryptDES and generateKeyAES derive
    ''' from them.
    ''' </summary>
    Public Shared Function md5(ByVal data As String) As String
        Return md5(System.Text.Encoding.ASCII.GetBytes(data))
    End Function

    ''' <summary>
    ''' Each byte becomes four hex characters: the byte minus a random 0 to 9, then that random
    ''' value, with one-digit values given a leading zero. For example, 65 with 3 drawn gives 3E03,
    ''' and the output varies per call.
    ''' </summary>
    Public Shared Function EncodeRandomHex(ByVal Data As String) As String
        'Basic encoding function

        Dim B() As Byte = JC.Data.getBytes(Data)
        Dim S As String = String.Empty
        Dim S1 As String
        Dim L As Integer
        Dim Rnd As Integer
        Dim x As New Random(Now.Millisecond)

        For L = 0 To B.GetUpperBound(0)

            Rnd = x.Next(0, 10)
            S1 = Hex((B(L) - Rnd))
            If S1.Length = 2 Then
                S &= S1
            Else : S &= "0" & S1
            End If

            S1 = Hex(Rnd)
            If S1.Length = 2 Then
                S &= S1
            Else : S &= "0" & S1
            End If


        Next L

        Return S

    End Function

    ''' <summary>
    ''' Reads the input in four-character groups and adds the second hex pair to the first, so 3E03
    ''' gives 62 + 3 = 65. The length is expected to be a multiple of four.
    ''' </summary>
    Public Shared Function DecodeRandomHex(ByVal Data As String) As String
        'Basic decoding function
        Dim barr() As Byte
        Dim i As Integer
        Dim T1 As String = String.Empty

        ReDim barr((Data.Length / 4) - 1)
        For i = 0 To (Data.Length / 4) - 1
            barr(i) = Convert.ToInt32(Data.Substring(i * 4, 2), 16)
            Dim y As Integer = Convert.ToInt32(Data.Substring((i * 4) + 2, 2), 16)
            barr(i) += y
        Next
        T1 = JC.Data.byteArrayToStr(barr)
        Return T1
    End Function

End Class
End Namespace
