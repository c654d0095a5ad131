
''' <summary>JC.Crypto, JC.Data, JC.DB.Common and modStringManipulation.</summary>
Public Class HelperTests

    <Fact>
    Public Sub AesKeysAreDerivedAndEncryptStringsAndBytes()
        ' The same phrase and strength always give the same bytes: 16, 24 and 32 for the AES sizes
        ' and 16 for the IV.
        Dim key() As Byte = JC.Crypto.generateKeyAES("pass phrase", JC.Crypto.KeyStrength.AES_256)
        Dim iv() As Byte = JC.Crypto.generateKeyAES("pass phrase", JC.Crypto.KeyStrength.IV)
        Assert.Equal({16, 24, 32, 16}, {JC.Crypto.KeyStrength.AES_128, JC.Crypto.KeyStrength.AES_192, JC.Crypto.KeyStrength.AES_256, JC.Crypto.KeyStrength.IV}.Select(
            Function(s) JC.Crypto.generateKeyAES("pass phrase", s).Length))
        Assert.Equal(key, JC.Crypto.generateKeyAES("pass phrase", JC.Crypto.KeyStrength.AES_256))
        Assert.NotEqual(key, JC.Crypto.generateKeyAES("other phrase", JC.Crypto.KeyStrength.AES_256))

        Dim cipher As String = JC.Crypto.EncryptString("secret text", key, iv)
        Assert.DoesNotContain("secret", cipher)
        Assert.Equal("secret text", JC.Crypto.DecryptString(cipher, key, iv))
        Assert.Equal("Grüße 東", JC.Crypto.DecryptString(JC.Crypto.EncryptString("Grüße 東", key, iv), key, iv))
        ' Decrypting with a wrong key returns "" rather than throwing.
        Assert.Equal("", JC.Crypto.DecryptString(cipher, JC.Crypto.generateKeyAES("other phrase", JC.Crypto.KeyStrength.AES_256), iv))

        ' Past 1 MiB the encryption is written in blocks.
        Dim data(1536 * 1024) As Byte
        ' The upper bound 1536 × 1024 gives 1,572,865 bytes, past 1 MiB (1,048,576), so the round
        ' trip crosses into the block path; seed 7 keeps the data the same on every run.
        Dim random As New Random(7)
        random.NextBytes(data)
        Assert.Equal(data, JC.Crypto.DecryptByteArray(JC.Crypto.EncryptByteArray(data, key, iv), key, iv))
    End Sub

    <Fact>
    Public Sub DesRsaHashesAndRandomHex()
        Dim des As String = JC.Crypto.EncryptDES("plain words", "des key")
        Assert.Equal("plain words", JC.Crypto.DecryptDES(des, "des key"))
        Assert.Equal("Grüße 東", JC.Crypto.DecryptDES(JC.Crypto.EncryptDES("Grüße 東", "des key"), "des key"))
        ' As with AES, a wrong DES key gives "".
        Assert.Equal("", JC.Crypto.DecryptDES(des, "wrong key"))

        Dim keys() As String = JC.Crypto.generateKeysRSA()
        ' keys(0) carries no private exponent, so it is the public key; text sealed with it opens
        ' with keys(1).
        Assert.DoesNotContain("<D>", keys(0))
        Dim sealed() As Byte = JC.Crypto.RSA(keys(0), Text.Encoding.ASCII.GetBytes("for the owner"), JC.Crypto.encryptionFunction.Encrypt)
        Assert.Equal("for the owner", Text.Encoding.ASCII.GetString(JC.Crypto.RSA(keys(1), sealed, JC.Crypto.encryptionFunction.Decrypt)))

        Dim abc() As Byte = Text.Encoding.ASCII.GetBytes("abc")
        ' The digests are 32, 48 and 64 bytes, that is 256, 384 and 512 bits.
        Assert.Equal({32, 48, 64}, {JC.Crypto.SHAlevel.SHA256, JC.Crypto.SHAlevel.SHA384, JC.Crypto.SHAlevel.SHA512}.Select(Function(l) JC.Crypto.generateSHA(abc, l).Length))
        ' With no level given, the result matches SHA-256, whose digest of "abc" begins ba7816bf.
        Assert.Equal("ba7816bf", BitConverter.ToString(JC.Crypto.generateSHA(abc), 0, 4).Replace("-", "").ToLower)
        ' md5 returns the 16-byte digest as Base64, 24 characters ending in "==".
        Assert.Equal("kAFQmDzST7DWlj99KOF/cg==", JC.Crypto.md5("abc"))

        Dim encoded As String = JC.Crypto.EncodeRandomHex("Key 42")
        ' For this 6-character text the encoding is 24 uppercase hex digits, and decoding gives
        ' the text back.
        Assert.Matches("^[0-9A-F]{24}$", encoded)
        Assert.Equal("Key 42", JC.Crypto.DecodeRandomHex(encoded))
    End Sub

    <Fact>
    Public Sub ByteArraysAreComparedAndSearched()
        Dim bytes() As Byte = {1, 2, 3, 4, 5}
        Assert.True(JC.Data.compareBytes(bytes, New Byte() {1, 2, 3, 4, 5}))
        Assert.False(JC.Data.compareBytes(bytes, New Byte() {1, 2, 3, 4}))
        Assert.False(JC.Data.compareBytes(bytes, Nothing))
        ' The third argument limits the comparison to the first 3 bytes, so the differing fourth
        ' byte is ignored.
        Assert.True(JC.Data.compareBytes(bytes, New Byte() {1, 2, 3, 9}, 3))
        Assert.True(JC.Data.endsWith(bytes, New Byte() {4, 5}))
        Assert.False(JC.Data.endsWith(bytes, New Byte() {3, 5}))
        ' A suffix longer than the array gives False rather than an error.
        Assert.False(JC.Data.endsWith(New Byte() {5}, New Byte() {4, 5}))
        ' The prefix comes first here, ahead of the array it must begin.
        Assert.True(JC.Data.BeginsWithBytes(New Byte() {1, 2}, bytes))
        ' The result is the 0-based index of the first match, 2 for {3, 4}, or -1 when the bytes
        ' appear in that order nowhere.
        Assert.Equal(2, JC.Data.containsBytes(bytes, New Byte() {3, 4}))
        Assert.Equal(-1, JC.Data.containsBytes(bytes, New Byte() {4, 3}))
        Assert.Equal("AB", JC.Data.byteArrayToStr(JC.Data.getBytes("AB")))
    End Sub

    <Fact>
    Public Sub SqlSafeTextRoundTripsAndRowsGiveTheirValues()
        ' The text has a double quote, a backslash, curly quotes, and whitespace at both ends.
        Dim text As String = "  He said ""hi"" \ " & ChrW(&H2018) & "x" & ChrW(&H2019) & " " & ChrW(&H201C) & "y" & ChrW(&H201D) & vbTab
        Dim safe As String = JC.DB.Common.ToSQLsafe(text)
        Assert.DoesNotContain("""", safe)
        Assert.DoesNotContain("\", safe)
        ' The safe form holds no double quote or backslash, and the round trip gives the text with
        ' its ends trimmed.
        Assert.Equal(text.Trim, JC.DB.Common.fromSQLsafe(safe))
        ' With True the result is wrapped in double quotes, and the inner double quote turns into
        ' a single one.
        Assert.Equal("""a'b""", JC.DB.Common.ToSQLsafe("a""b", True))
        Assert.Equal("", JC.DB.Common.ToSQLsafe(Nothing))
        ' Date parts are written without zero padding.
        Assert.Equal("2026-3-4 5:6:7", JC.DB.Common.toSQLdate(New Date(2026, 3, 4, 5, 6, 7)))

        Dim table As New DataTable
        table.Columns.Add("name", GetType(String))
        table.Columns.Add("age", GetType(Integer))
        Dim row As DataRow = table.Rows.Add(safe, DBNull.Value)
        ' getValue undoes the SQL-safe form, so the original trimmed text comes back.
        Assert.Equal(text.Trim, JC.DB.Common.getValue(row, "name"))
        ' A DBNull cell gives the default passed in, here -1.
        Assert.Equal(-1, JC.DB.Common.getValue(row, 1, -1))
    End Sub

    <Fact>
    Public Sub StringHelpers()
        ' TrimAM strips spaces, tabs, CR, LF and nulls from the ends, but keeps the double space
        ' inside.
        Assert.Equal("a  b", TrimAM(" " & vbTab & "a  b" & vbCrLf & vbNullChar))
        Assert.Equal("", TrimAM(vbCrLf))
        Assert.Equal("a b c", RemoveDuplicateSpaces("  a    b  c "))
        ' "cd" starts at the third character, so a limit of 3 finds it and a limit of 2 does not.
        Assert.True(containsLeftMatch("abcdef", 3, "cd"))
        Assert.False(containsLeftMatch("abcdef", 2, "cd"))
        ' For the same array the flag changes the answer from 0 to 2, and a missing string gives
        ' -1.
        Assert.Equal(2L, findStringIn2Dstring({"b", "x", "B"}, "b", True))
        Assert.Equal(0L, findStringIn2Dstring({"b", "x", "B"}, "b", False))
        Assert.Equal(-1L, findStringIn2Dstring({"b"}, "z", False))
        ' The lowest byte comes first, so &H12345678 gives 78 56 34 12.
        Assert.Equal(New Byte() {&H78, &H56, &H34, &H12}, integerToByteArraySlower(&H12345678))
        Assert.Equal("Hi there", byteArrayToString(Text.Encoding.ASCII.GetBytes("Hi there")))

        Dim file As String = IO.Path.Combine(TempFolder(), "saved.txt")
        Assert.True(SaveTextToFile("grüße", file))
        Assert.Equal("grüße", IO.File.ReadAllText(file))
        ' The path runs through an existing file, so no folder can be made there, and
        ' SaveTextToFile returns False instead of throwing.
        Assert.False(SaveTextToFile("x", IO.Path.Combine(file, "no folder", "x.txt")))
    End Sub
End Class
