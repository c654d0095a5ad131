Namespace JC
Public Class Data

    Public Shared Function compareBytes(ByVal first As Byte(), ByVal second As Byte()) As Boolean
        '  Quick function to compare arrays of bytes.

        Dim i As Integer

        'Handle nothing as a value.
        If first Is second Then Return True
        If first Is Nothing OrElse second Is Nothing Then
            Return False
        End If

        If first.Length <> second.Length Then
            Return False
        End If

        For i = 0 To first.Length - 1
            If first(i) <> second(i) Then Return False
        Next

        'If we made it this far they must be equal.
        Return True
    End Function

    Public Shared Function compareBytes(ByVal bytesA As Byte(), ByVal bytesB As Byte(), ByVal length As Integer)
        ' Only compares the first length bytes; arrays shorter than that are equal only when wholly equal.
        If bytesA Is Nothing OrElse bytesB Is Nothing OrElse bytesA.Length < length OrElse bytesB.Length < length Then Return compareBytes(bytesA, bytesB)
        ReDim Preserve bytesA(length - 1)
        ReDim Preserve bytesB(length - 1)

        Return compareBytes(bytesA, bytesB)
    End Function

    Public Shared Function endsWith(ByVal Haystack As Byte(), ByVal needle As Byte()) As Boolean
        'Does the haystack end with the needle.

        If Haystack.Length < needle.Length Then
            Return False

        ElseIf Haystack.Length = needle.Length Then
            'If Haystack.Length equals needle.Length then
            'just compareBytes
            Return compareBytes(Haystack, needle)
        End If

        Dim haystackEnd As Byte()

        ReDim haystackEnd(needle.GetUpperBound(0))

        Array.Copy(Haystack, Haystack.Length - needle.Length, haystackEnd, 0, needle.Length)


        Return compareBytes(haystackEnd, needle)

    End Function


    Public Shared Function BeginsWithBytes(ByVal beginsWith As Byte(), ByVal item As Byte()) As Boolean
        'Sept 20 
        If item Is Nothing OrElse item.Length < beginsWith.Length Then Return False
        ReDim Preserve item(beginsWith.Length - 1)
        Return compareBytes(beginsWith, item)
    End Function

    Public Shared Function containsBytes(ByVal haystack As Byte(), ByVal needle As Byte()) As Integer
        'Sept 2010
        'Returns the array index at which the needle was found in haystack
        ' Returns -1 if not contained.
        Dim check() As Byte

        'assign -1 to the found variable so that if it stays that way the value
        ' was not found and if it changes  it's position is available to the
        ' calling procedure.
        containsBytes = -1

        'ReDim the array to nothing.
        ReDim check(-1)

        'If the needle length is greater than the haystack there is no point searching

        If needle.Length > haystack.Length Then Return -1

        For n As Integer = 0 To haystack.GetUpperBound(0)
            'If the current position + needleLength - 1 is greater than the length
            'of the haystack you will get an error because you cant reference a value
            'on the array that is not defined.
            If haystack.Length - n < needle.Length Then Exit For


            'Now select the case
            ReDim check(needle.GetUpperBound(0))
            Array.Copy(haystack, n, check, 0, needle.Length)

            Select Case compareBytes(check, needle)
                Case True
                    containsBytes = n
                    Exit For

                Case Else
                    'Now clear the check array
                    ReDim check(-1)
            End Select
        Next

    End Function

    Public Shared Function getBytes(ByVal str As String) As Byte()
        'Convert string to byteArray
        Dim encoding As New System.Text.ASCIIEncoding()

        Return encoding.GetBytes(str)
    End Function

    Public Shared Function byteArrayToStr(ByVal buffer As Byte()) As String
        'Convert Byte Array to String
        Dim enc As New System.Text.ASCIIEncoding

        Return enc.GetString(buffer)
    End Function

    Public Shared Function byteToString(ByVal buffer As Byte) As String

        Dim myChar As Byte() = {buffer}
        Dim enc As New System.Text.ASCIIEncoding

        Return enc.GetString(myChar)

    End Function

End Class
End Namespace
