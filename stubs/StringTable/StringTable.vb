' Stand-in for the string table that holds the strings CoreClasses hides, looked up by number.
' The strings stay hidden: nothing is decoded, and each id's digits are returned as its text.
Public Class StringTable
    Public Shared Function de(ByVal id As Integer) As String
        Return id.ToString
    End Function
End Class
