Namespace JC.DB
''' <summary>
''' Shared helpers that turn text and dates into the form stored in SQL and back, and read values
''' from DataRow objects.
''' </summary>
Public Class Common

    ''' <summary>
    ''' Nothing becomes an empty string. Replacements run in order, so double quotes turned into
    ''' single quotes at the later step are not rewritten by the earlier '' step. With addquote the
    ''' result is wrapped in double quotes, which by then occur nowhere else in it, e.g. say "hi"
    ''' gives "say 'hi'".
    ''' </summary>
    Public Shared Function ToSQLsafe(ByRef theString As String, Optional ByVal addquote As Boolean = False) As String
        ' Trims the string and replaces characters that are unsafe in SQL.
        ToSQLsafe = theString

        If ToSQLsafe IsNot Nothing Then
            ToSQLsafe = TrimEX(ToSQLsafe)

            ToSQLsafe = Replace(ToSQLsafe, "’", "&#8217;")
            ToSQLsafe = Replace(ToSQLsafe, Chr(146), "'")
            ToSQLsafe = Replace(ToSQLsafe, "''", "&#39;&#39;")
            ToSQLsafe = Replace(ToSQLsafe, "\", "&#92;")
            ToSQLsafe = Replace(ToSQLsafe, "‘", "&#8216;")
            ToSQLsafe = Replace(ToSQLsafe, ChrW(&H201C), "&#8220;")
            ToSQLsafe = Replace(ToSQLsafe, """", "'")
            ToSQLsafe = Replace(ToSQLsafe, ChrW(&H201D), "&#8221;")

        Else : System.Windows.Forms.Application.DoEvents()
            ToSQLsafe = String.Empty
        End If

        If addquote = True Then
            ToSQLsafe = """" & ToSQLsafe & """"
        End If

    End Function

    ''' <summary>
    ''' Removes only leading and trailing spaces, tabs, line breaks, vertical tabs, NUL and
    ''' character 23. Inner ones stay, and Nothing passes through unchanged.
    ''' </summary>
    Public Shared Function TrimEX(ByVal str As String) As String

        If str IsNot Nothing Then
            str = str.Trim(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.CrLf, ControlChars.Lf _
                   , ControlChars.VerticalTab, ChrW(23), ControlChars.NullChar})
        End If
        Return str
    End Function


    ''' <summary>
    ''' Decodes both the numeric entities ToSQLsafe writes and their named forms. It also turns the
    ''' CR LF entity pair into vbNewLine.
    ''' </summary>
    Public Shared Function fromSQLsafe(ByRef theString As String) As String
        ' Reverses the replacements made by ToSQLsafe.
        Dim result As String = theString
        result = result.Replace("&#39;&#39;", "''")
        result = result.Replace("&#92;", "\")
        result = result.Replace("&#13;&#10;", vbNewLine)
        result = result.Replace("'", """")
        result = result.Replace("&#8221;", ChrW(&H201D))
        result = result.Replace("&#8216;", "‘")
        result = result.Replace("&#8220;", ChrW(&H201C))
        result = result.Replace("&#8217;", "’")
        result = result.Replace("&apos;&apos;", "''")
        result = result.Replace("&bsol;", "\")
        result = result.Replace("&#13;&#10;", vbNewLine)
        result = result.Replace("&quot;", """")
        result = result.Replace("&rdquo;", ChrW(&H201D))
        result = result.Replace("&lsquo;", "‘")
        result = result.Replace("&ldquo;", ChrW(&H201C))
        result = result.Replace("&rsquo;", "’")

        Return result
    End Function

    ''' <summary>
    ''' Parts are written without zero padding, so a month of 3 and a minute of 7 appear as 3 and 7,
    ''' not 03 and 07. The numbers come from Date properties, so the current culture does not change
    ''' them.
    ''' </summary>
    Public Shared Function toSQLdate(ByVal myDate As Date, Optional ByVal addQuote As Boolean = False) As String
        'yyyy-mm-dd hh:mm:ss
        Dim theDate As Date
        theDate = myDate
        Dim theString As String

        theString = theDate.Year & "-" & theDate.Month & "-" & theDate.Day & " " & theDate.Hour & ":" & theDate.Minute & ":" & theDate.Second
        If addQuote = True Then
            Return """" & theString & """"
        Else : Return theString
        End If

    End Function

    ''' <summary>
    ''' DBNull yields defaultValue, strings pass through fromSQLsafe, and other values come back as
    ''' stored. An unknown column name makes the DataRow indexer throw.
    ''' </summary>
    Public Shared Function getValue(ByVal Row As DataRow, ByVal column As String, Optional ByVal defaultValue As Object = Nothing)

        If Row(column).GetType IsNot GetType(DBNull) Then
            If TypeOf (Row(column)) Is String Then
                Return DB.Common.fromSQLsafe(Row(column))
            End If

            Return Row(column)
        End If

        Return defaultValue

    End Function
    ''' <summary>
    ''' Resolves the column name by index and defers to the name overload.
    ''' </summary>
    Public Shared Function getValue(ByVal row As System.Data.DataRow, ByVal columnIndex As Integer, Optional ByVal defaultValue As Object = Nothing)
        Return getValue(row, row.Table.Columns(columnIndex).ColumnName, defaultValue)
    End Function


End Class

End Namespace
