Imports System.Net.Sockets
Imports System.IO
Imports System.Text

Namespace JC
Public Class Online
	Private Shared tcp As New TcpClient

	''' <summary>
	''' Uses the same framing as sendText, with an extra flush after the last chunk.
	''' </summary>
	Public Shared Sub sendPlainText(ByVal message As String, ByVal stream As NetworkStream)
		Dim sendBytes1 As Byte() = Encoding.ASCII.GetBytes(message)
		sendBytes(sendBytes1, stream)
		stream.Flush()
	End Sub

	''' <summary>
	''' Splits a key of the form long;short into two ASCII byte arrays, which are passed to the
	''' Crypto routines as their two key arguments. Text after a second semicolon is ignored, and a
	''' key without a semicolon throws IndexOutOfRangeException.
	''' </summary>
	Private Shared Function splitCrypto(ByVal key As String) As System.Collections.Generic.List(Of Byte())

		Dim longword As String = key.Split(";")(0)
		Dim shortword As String = key.Split(";")(1)
		Dim Lbyte(-1) As Byte
		Lbyte = Encoding.ASCII.GetBytes(longword)
		Dim [Sbyte](-1) As Byte
		[Sbyte] = Encoding.ASCII.GetBytes(shortword)
		Dim bList As New System.Collections.Generic.List(Of Byte())
		bList.Add(Lbyte)
		bList.Add([Sbyte])
		Return bList
	End Function

	Public Shared Sub sendText(ByVal message As String, ByVal stream As NetworkStream)
		Dim Data As Byte() = Encoding.ASCII.GetBytes(message)
		sendBytes(Data, stream)
	End Sub

	''' <summary>
	''' Encrypts the text with the split key, then sends the encrypted string as ASCII through the
	''' plain overload.
	''' </summary>
	Public Shared Sub sendText(ByVal message As String, ByVal stream As NetworkStream, ByVal key As String)
		Dim bList As System.Collections.Generic.List(Of Byte()) = splitCrypto(key)
		Dim encoded = CoreClasses.JC.Crypto.EncryptString(message, bList(0), bList(1))
		sendText(encoded, stream)
	End Sub

	''' <summary>
	''' Sends a 17-byte header, then the data in chunks of at most 9086 bytes, in the format
	''' receiveBytes reads. Example: 20000 bytes go as header 0000000020000 plus 9086, then chunks
	''' of 9086, 9086 and 1828. Empty data sends only the header.
	''' </summary>
	Public Shared Sub sendBytes(ByVal data() As Byte, ByVal Stream As NetworkStream)
		Dim length As Integer = 9086
		Dim Send(16) As Byte
		buildsendArray(Send, data.Length, length)
		Stream.Write(Send, 0, Send.Length)
		Stream.Flush()
		For x As Integer = 0 To data.Length - 1
			' The last chunk shrinks to the bytes that remain.
			If data.Length - x < length Then length = data.Length - x
			ReDim Send(length - 1)
			Array.Copy(data, x, Send, 0, length)
			Stream.Write(Send, 0, Send.Length)
			Stream.Flush()
			' Together with the For step of one, this advances x by the length of the chunk just
			' sent.
			x += Send.Length - 1
		Next
	End Sub

	Public Shared Sub sendBytes(ByVal data() As Byte, ByVal Stream As NetworkStream, ByVal key As String)
		Dim bList As System.Collections.Generic.List(Of Byte()) = splitCrypto(key)
		Dim encoded As Byte() = CoreClasses.JC.Crypto.EncryptByteArray(data, bList(0), bList(1), 0)
		sendBytes(encoded, Stream)
	End Sub

	''' <summary>
	''' Writes size as 13 ASCII digits into bytes 0 to 12 and length as 4 digits into bytes 13 to
	''' 16. The integers arrive converted to strings, so the padding works on their decimal text.
	''' </summary>
	Private Shared Sub buildsendArray(ByRef Send() As Byte, ByVal size As String, ByVal length As String)
		If size.Length < 13 Then size = size.PadLeft(13, "0")
		If length.Length < 4 Then length = length.PadLeft(4, "0")
		Dim b As Byte() = Encoding.ASCII.GetBytes(size)
		Dim l As Byte() = Encoding.ASCII.GetBytes(length)
		For x As Integer = 0 To 12
			Send(x) = b(x)
		Next
		For x As Integer = 13 To 16
			Send(x) = l(x - 13)
		Next

	End Sub

	Public Shared Function receiveBytes(ByVal Stream As NetworkStream) As Byte()
		Dim timeOut As New System.DateTime
		timeOut = Now
		Dim Data() As Byte = {}

		' Polls every 10 ms for up to 30 seconds, and returns the empty array if nothing arrives.
		While Not (Stream.DataAvailable Or Now.Subtract(timeOut).TotalSeconds > 30)
			Threading.Thread.Sleep(10)
		End While

		If Stream.DataAvailable Then
			Dim read As Integer = 0
			Dim fullStream As New MemoryStream : Dim CHUNKstream As System.IO.MemoryStream
			Dim chunkSizeDATA(16) As Byte
			Dim headerRead As Integer = 0
			' Read may return fewer bytes than asked for, so the header is read in a loop until
			' all 17 bytes are in.
			While headerRead < chunkSizeDATA.Length
				read = Stream.Read(chunkSizeDATA, headerRead, chunkSizeDATA.Length - headerRead)
				If read <= 0 Then Throw New IOException("Connection closed before the header was received.")
				headerRead += read
			End While
			Dim sizeByte(12) As Byte : Dim lengthByte(3) As Byte
			Array.Copy(chunkSizeDATA, sizeByte, 13)
			Array.Copy(chunkSizeDATA, 13, lengthByte, 0, 4)
			Dim sizeLength As Integer = CInt(System.Text.Encoding.ASCII.GetString(sizeByte))
			Dim chunkSize As Integer = CInt(System.Text.Encoding.ASCII.GetString(lengthByte))
			If sizeLength < 0 OrElse chunkSize <= 0 Then Throw New IOException("Invalid size or chunk length in header.")

			While fullStream.Length < sizeLength
				CHUNKstream = New System.IO.MemoryStream
				' The final chunk is cut to what is left of the total, as sendBytes does when
				' sending.
				If sizeLength - fullStream.Length < chunkSize Then chunkSize = sizeLength - fullStream.Length
				Dim buffer(chunkSize - 1) As Byte

				While Not CHUNKstream.Length = chunkSize
					' Each pass asks only for the bytes still missing from this chunk. ReDim
					' Preserve then trims the buffer to the count actually read before it is
					' appended.
					ReDim buffer(chunkSize - CHUNKstream.Length - 1)
					read = Stream.Read(buffer, 0, buffer.Length)
					If read <= 0 Then Throw New IOException("Connection closed before all data was received.")
					ReDim Preserve buffer(read - 1)
					CHUNKstream.Write(buffer, 0, buffer.Length)
				End While
				Data = CHUNKstream.ToArray
				fullStream.Write(Data, 0, Data.Length)
				Data = Nothing
				CHUNKstream.Dispose()
			End While

			Return fullStream.ToArray
		Else
			Return Data
		End If
	End Function

	Public Shared Function receiveBytes(ByVal Stream As NetworkStream, ByVal key As String) As Byte()
		Dim bList As System.Collections.Generic.List(Of Byte()) = splitCrypto(key)
		' Reads the framed bytes and decrypts them with the key halves from splitCrypto.
		Return CoreClasses.JC.Crypto.DecryptByteArray(receiveBytes(Stream), bList(0), bList(1))
	End Function

	Public Shared Function receiveText(ByVal stream As NetworkStream) As String
		Dim data As Byte() = receiveBytes(stream)
		Dim strData As String = System.Text.Encoding.ASCII.GetString(data)
		Return strData
	End Function

	Public Shared Function receiveText(ByVal stream As NetworkStream, ByVal key As String)
		Dim bList As System.Collections.Generic.List(Of Byte()) = splitCrypto(key)
		Return CoreClasses.JC.Crypto.DecryptString(receiveText(stream), bList(0), bList(1), Nothing)
	End Function

End Class
End Namespace
