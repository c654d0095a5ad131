Imports System.Windows.Forms

Public Module modStringManipulation
	''' <summary>
	''' Mid is 1-based, so startingPoint 1 is the first character; for example ("abcdef", 3, "cd")
	''' compares "cd" and gives True. A start past the end yields an empty string, which gives False
	''' for any non-empty search text.
	''' </summary>
	Public Function containsLeftMatch(ByVal theString As String, ByVal startingPoint As Long, ByVal searchingFor As String) As Boolean
		Return Mid(theString, startingPoint, searchingFor.Length) = searchingFor
	End Function

	'-------------- TrimAM Function -------------------
	'Usage: Removes any leading/following spaces or
	' tab characters. Better than Vbscript's Trim
	' function since it removes tabs as well
	'Inputs: str - Value to trim
	'Returns: Value of str with any leading/following
	' carriage returns, tabs, line feeeds, or
	' spaces removed
	Public Function TrimAM(ByRef str_Renamed As String) As String
		' Besides the characters listed above, it also strips backspace, form feed, null and
		' vertical tab. Because the parameter is ByRef, the caller's variable is trimmed too.
		Dim strFirstChar As String
		Dim strLastChar As String
		Dim intStrLen As Integer

		strFirstChar = Left(str_Renamed, 1)
		strLastChar = Right(str_Renamed, 1)

		'First take care of the left side of the string
		Do While (strFirstChar = " ") Or (strFirstChar = vbTab) Or _
		(strFirstChar = vbCr) Or (strFirstChar = vbLf) Or _
		(strFirstChar = vbBack) Or (strFirstChar = vbFormFeed) Or _
		(strFirstChar = vbNullChar) Or (strFirstChar = vbVerticalTab)
			str_Renamed = Mid(str_Renamed, 2)
			strFirstChar = Left(str_Renamed, 1)
		Loop

		'then take care of the right side of the string
		Do While (strLastChar = " ") Or (strLastChar = vbTab) Or _
		(strLastChar = vbCr) Or (strLastChar = vbLf) Or _
		(strLastChar = vbBack) Or (strLastChar = vbFormFeed) Or _
		(strLastChar = vbNullChar) Or (strLastChar = vbVerticalTab)
			intStrLen = Len(str_Renamed) - 1
			' This guards the case of a single remaining character; the left pass has already
			' shown it is not whitespace, so the loop can stop.
			If intStrLen > 0 Then
				str_Renamed = Left(str_Renamed, intStrLen)
				strLastChar = Right(str_Renamed, 1)
			Else
				strLastChar = vbNullString
			End If
		Loop

		Return str_Renamed
	End Function

	''' <summary>
	''' Trims the ends, then halves runs of spaces until no pair remains: four spaces become two on
	''' the first pass and one on the second. Tabs are left alone.
	''' </summary>
	Public Function RemoveDuplicateSpaces(ByVal strIn As String) As String
		strIn = Trim(strIn)
		While InStr(strIn, Space(2), CompareMethod.Binary) <> 0
			strIn = Replace(strIn, Space(2), Space(1), 1, -1, CompareMethod.Binary)
		End While
		Return strIn
	End Function

	''' <summary>
	''' Overwrites any existing file with the text in UTF-8 and returns True; any exception, such as
	''' a missing folder, gives False instead of throwing.
	''' </summary>
	Public Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String, Optional ByVal ErrInfo As String = "") As Boolean
		Dim bAns As Boolean = False
		Dim objWriter As System.IO.StreamWriter
		Try
			objWriter = New System.IO.StreamWriter(FullPath, False, System.Text.Encoding.GetEncoding("utf-8"))
			objWriter.Write(strData)
			objWriter.Close()
			bAns = True
		Catch
		End Try
		Return bAns
	End Function
	''' <summary>
	''' Builds the little-endian bytes by masking, so 258 gives 2, 1, 0, 0.
	''' </summary>
	Public Function integerToByteArraySlower(ByVal theInt As Int32) As Byte()
		Dim bytes(3) As Byte
		bytes(0) = CType(theInt And 255, Byte)
		bytes(1) = CType((theInt And 65280) >> 8, Byte)
		bytes(2) = CType((theInt And 16711680) >> 16, Byte)
		bytes(3) = CType((theInt And &HFF000000L) >> 24, Byte)

		Return bytes
	End Function

	''' <summary>
	''' Replaces the caller's array with a new four-byte array in the machine's byte order.
	''' </summary>
	Public Sub integerToByteArray(ByVal theInt As Int32, ByRef theBytes() As Byte)
		theBytes = BitConverter.GetBytes(theInt)
	End Sub

	Public Function byteArrayToString(ByRef theBytes() As Byte) As String
		Return JC.Data.byteArrayToStr(theBytes)
	End Function

	''' <summary>
	''' A RichTextBox parses the RTF, and its Text gives the content without formatting. On any
	''' failure the fixed error text is returned as if it were the file's content.
	''' </summary>
	Public Function readRtfToString(ByVal path As String) As String
		Try
			Using rtb As New RichTextBox
				Dim rawData As String = IO.File.ReadAllText(path)
				rtb.Rtf = rawData
				Return rtb.Text
			End Using
		Catch
			Return "Error reading rtf file."
		End Try
	End Function

	''' <summary>
	''' Returns the index of the last match as a Long, or -1 if there is none. For example, with
	''' convertToUpper set, searching {"a","B","b"} for "b" gives 2.
	''' </summary>
	Public Function findStringIn2Dstring(ByVal theString() As String, ByVal stringToFind As String, ByVal convertToUpper As Boolean)
		Dim location As Long = -1
		Dim i As Long = 0
		If convertToUpper Then
			For Each x In theString
				If stringToFind.ToUpper = x.ToUpper Then
					location = i
				End If
				i += 1
			Next
		Else
			For Each x In theString
				If stringToFind = x Then
					location = i
				End If
				i += 1
			Next
		End If
		Return location
	End Function

End Module
