''' <summary>
''' Loads a tagged question file into a shared list of question records, then uses that list as a
''' word dictionary to rewrite the text and tooltips of Windows Forms controls. TranslateControl
''' fills the module-level Questions from QuestionFilePath on first use, then TranslateControls
''' walks the control tree, passing each text through TranslateText, NormalizeText and
''' TrimWhitespace before SetTextDirection picks the reading direction. TranslateText matches whole
''' words first, then letter and punctuation segments, with LookupAnswer always searching the
''' module-level Questions. QuestionFilePath must therefore be set before the first TranslateControl
''' call. RestoreText maps normalized characters back toward their source forms.
''' </summary>
Module QuizHelpers

    ''' <summary>
    ''' The path LoadQuestions reads on first use; "1" or a blank value turns translation off in
    ''' TranslateControl.
    ''' </summary>
    Public QuestionFilePath As String
    ''' <summary>
    ''' Shared dictionary that LookupAnswer searches, whatever list is passed along the translate
    ''' calls.
    ''' </summary>
    Public Questions As New List(Of CoreClasses.question)

    Public Function TrimWhitespace(ByVal s As String) As String
        ' Only leading and trailing characters from this set are removed; inner whitespace is
        ' kept.
        s = s.Trim(" "c, vbTab, vbCr, vbCrLf, vbLf, vbVerticalTab, ChrW(23), vbNullChar)
        Return s
    End Function

    Public Sub LoadQuestions(ByVal sSource As String, ByRef Q As List(Of CoreClasses.question))
        ' Any failing step, such as CShort on an empty field, is skipped and leaves that field at
        ' its default, so parsing carries on.
        On Error Resume Next
        Q = New List(Of CoreClasses.question)
        ' 1-based position of the last matched tag; each search resumes here, so tags are read in
        ' file order.
        Dim lLastTag As Long
        Const lFirstTag As Integer = 0
        Dim lNdx As Long
        Const lStopAt As Integer = 0
        Dim lOut As Long
        Dim lCount As Long
        Dim sFileText As String
        Dim bDone As Boolean
        If System.IO.File.Exists(sSource) Then
            Dim s As String = String.Empty
            sFileText = ReadFileText(sSource, s) 'file text is in FULL, file is done

            ' Both header values are read from the start of the text because the start and
            ' search-from arguments are the constant 0.
            Dim curndx As Long = CLng(ExtractBetween(sFileText, StringTable.de(9488518), StringTable.de(9488615), lFirstTag, lStopAt))
            lCount = CLng(ExtractBetween(sFileText, StringTable.de(9488578), StringTable.de(9488596), lFirstTag, lStopAt))
            Do Until bDone
                ' lOut receives the position of the next question-open tag at or after lLastTag,
                ' or -1 when there is none, and that decides whether the loop continues.
                ExtractBetween(sFileText, StringTable.de(9488160), StringTable.de(9488177), lOut, lLastTag)
                ' A record is added before the search result is checked, so the list ends with one
                ' empty entry from the last, failed pass.
                Q.Add(New CoreClasses.question)

                If lOut > lLastTag Then
                    lLastTag = lOut
                    ' Passing lLastTag as the ByRef start moves it to each field's opening tag, so
                    ' answer, right and wrong counts must follow the question text in this order.
                    Q(lNdx)._text = ExtractBetween(sFileText, StringTable.de(9488160), StringTable.de(9488177), lLastTag, lLastTag + lStopAt)
                    Q(lNdx).answer = ExtractBetween(sFileText, "<ans>", "</ans>", lLastTag, lLastTag + lStopAt)
                    Q(lNdx).timesRight = CShort(ExtractBetween(sFileText, "<tr>", "</tr>", lLastTag, lLastTag + lStopAt))
                    Q(lNdx).timesWrong = ExtractBetween(sFileText, "<tw>", "</tw>", lLastTag, lLastTag + lStopAt)
                    ' Saves the position of the last count tag so it can be restored after the
                    ' distractor search moves lLastTag.
                    lOut = lLastTag
                    Dim ipDis As Long
                    Dim ip As Long = InStr(CInt(lLastTag), sFileText, StringTable.de(9488160))
                    ipDis = InStr(CInt(lLastTag), sFileText, "<d>")
                    ' Distractors belong to this question only when the <d> tag comes before the
                    ' next question-open tag; InStr gives 0 for a tag it cannot find.
                    If ipDis < ip Then
                        ' The <d> prefix stays in the stored value; when the tags hold nothing,
                        ' only the prefix remains and it is cleared.
                        Q(lNdx).distractors = "<d>" & ExtractBetween(sFileText, "<d>", StringTable.de(9488307), lLastTag, lLastTag + lStopAt)
                        If Q(lNdx).distractors = "<d>" Then Q(lNdx).distractors = String.Empty
                    End If

                    lLastTag = lOut
                Else
                    bDone = True
                End If
                lNdx += 1
            Loop
            ' Undoes the count from the final, failed pass: three questions make four passes, so
            ' lNdx goes 4 to 3.
            lNdx -= 1
            If lNdx <> lCount Then
                MsgBox(StringTable.de(9488264) & lCount & StringTable.de(9488335) & lNdx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the text between the first sOpenTag at or after lSearchFrom and the next sCloseTag,
    ''' and sets lStart to the open tag's 1-based position or -1. Example: "x&lt;a&gt;hi&lt;/a&gt;"
    ''' gives lBegin 2 and lEnd 7, so the length is 7-2-3=2 and Mid(sText,5,2) returns "hi".
    ''' </summary>
    Public Function ExtractBetween(ByRef sText As String, ByRef sOpenTag As String, ByRef sCloseTag As String, ByRef lStart As Integer, ByRef lSearchFrom As Integer) As String
        lStart = -1
        Dim lEnd As Integer
        Dim lBegin As Integer
        Dim sResult As String = String.Empty
        ' A negative search-from returns an empty string and leaves lStart at -1.
        If lSearchFrom > -1 Then
            If lSearchFrom > 0 Then
                lBegin = InStr(lSearchFrom, sText, sOpenTag)
            Else
                lBegin = InStr(sText, sOpenTag)
            End If
            If lBegin > 0 Then lStart = lBegin
            ' The closing tag is searched from the open tag's position, so a closing tag that
            ' appears earlier is ignored.
            If lBegin > 0 Then lEnd = InStr(lBegin, sText, sCloseTag)
            ' An empty closing tag returns everything after the opening tag.
            If sCloseTag = String.Empty Then
                sResult = Mid(sText, lBegin + Len(sOpenTag))
            ElseIf lBegin > 0 And lEnd - lBegin - Len(sOpenTag) > 0 Then
                sResult = Mid(sText, lBegin + Len(sOpenTag), lEnd - lBegin - Len(sOpenTag))
            End If
        End If
        Return sResult
    End Function

    Public Function ReadFileText(ByVal sPath As String, ByRef sText As String) As String
        Dim sr As System.IO.StreamReader
        Dim sResult As String = String.Empty
        Try
            sr = New System.IO.StreamReader(sPath)
            sResult = sr.ReadToEnd()
            sr.Close()
        Catch ex As Exception
            ' Only the message is kept, so the original exception type and stack trace do not
            ' reach the caller.
            Throw New ApplicationException(ex.Message)
        End Try
        Return sResult
    End Function

    Public Sub TranslateControl(ByRef ctl As Control, ByVal tips As ToolTip)
        Try
            ' Loads only while the list is empty; any exception here or below is swallowed.
            If Questions.Count <= 0 Then LoadQuestions(QuestionFilePath, Questions)
            If QuestionFilePath <> "1" And (QuestionFilePath.Trim <> String.Empty) Then
                TranslateControls(Questions, ctl, tips)
            End If
        Catch
        End Try

    End Sub

    Public Sub TranslateControls(ByRef Qs As List(Of CoreClasses.question), ByRef Parent As Control, ByVal tips As ToolTip)
        Dim ctl As System.Windows.Forms.Control = Nothing
        ' Depth-first: a control's subcontrols are translated before its own text and tooltip.
        For Each ctl In Parent.Controls
            If ctl.Controls.Count > 0 Then
                TranslateControls(Qs, ctl, tips)
            End If

            ' A failure on one control is skipped so the remaining siblings are still processed.
            Try
                Dim s As String
                ctl.Text = TrimWhitespace(NormalizeText(TranslateText(ctl.Text, Qs), False))
                SetTextDirection(ctl)
                If Not tips Is Nothing Then
                    s = tips.GetToolTip(ctl)
                    s = TrimWhitespace(NormalizeText(TranslateText(s, Qs), False))
                    ' An empty translated tooltip is not written back.
                    If s <> String.Empty Then tips.SetToolTip(ctl, s)
                End If

            Catch
            End Try
        Next


        ' ctl is Nothing only when Parent has no children, because For Each leaves the last child
        ' in it; a container's own text is handled by its parent's loop, so a top-level Parent
        ' with children keeps its text.
        If ctl Is Nothing Then
            Try
                Parent.Text = TrimWhitespace(NormalizeText(TranslateText(Parent.Text, Qs), False))
                Dim s As String = tips.GetToolTip(Parent)
                s = TrimWhitespace(NormalizeText(TranslateText(s, Qs), False))
                tips.SetToolTip(Parent, s)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Replacements run in order, so each one sees the output of the ones before it; bSkipSpecial
    ''' leaves out the first five.
    ''' </summary>
    Public Function NormalizeText(ByRef sText As String, ByRef bSkipSpecial As Boolean) As String
        Dim s As String = sText
        If Not bSkipSpecial Then
            s = Replace(s, StringTable.de(9490391), StringTable.de(9488307))
            s = Replace(s, StringTable.de(9487881), "¬")
            s = Replace(s, StringTable.de(9487890), "@")
            s = Replace(s, StringTable.de(9487975), StringTable.de(9488307))
            s = Replace(s, StringTable.de(9487987), StringTable.de(9488307))
        End If
        s = Replace(s, StringTable.de(9487944), StringTable.de(9487943))
        s = Replace(s, StringTable.de(9487967), "ˆ")
        s = Replace(s, StringTable.de(9488034), StringTable.de(9488062))
        Return s
    End Function

    ''' <summary>
    ''' The value StringTable.de(9488054) marks "no match"; a word falls back to segment lookup and
    ''' is kept unchanged only if both fail. Splitting on single spaces keeps empty entries, so "a
    ''' b" is rejoined with its double space.
    ''' </summary>
    Public Function TranslateText(ByVal sText As String, ByRef Qs As List(Of CoreClasses.question)) As String
        Dim translation As String
        Dim words() As String
        Dim result As String = String.Empty
        Dim ndx As Long
        Dim word As String

        words = sText.Split(" "c)
        translation = String.Empty

        For ndx = 0 To words.Length - 1
            translation = LookupAnswer(words(ndx))
            If translation = StringTable.de(9488054) Then
                translation = TranslatePhrase(words(ndx))
            End If
            If translation <> StringTable.de(9488054) Then words(ndx) = translation
        Next

        For Each word In words
            result &= word & " "
        Next
        result = result.Trim()      'Trim because we added one too many characters.
        result = CapitalizeFirst(result)
        Return result
    End Function

    Public Function CapitalizeFirst(ByRef s As String) As String
        ' An empty string returns empty, since Left and Mid give "" there.
        Return UCase(Left(s, 1)) & Mid(s, 2)
    End Function

    ''' <summary>
    ''' Breaks a word into alternating letter and non-letter runs, e.g. "don't!" becomes "don", "'",
    ''' "t", "!".
    ''' </summary>
    Private Function SplitSegments(ByVal word As String) As List(Of String)
        Dim segments As New List(Of String)   'output list
        Dim segment As String = String.Empty
        Dim ndx As Long = 0
        For ndx = 0 To word.Length - 1
            If Char.IsLetter(word.Chars(ndx)) Then  'letter
                segment &= word.Chars(ndx)
            Else
                If segment <> String.Empty Then
                    segments.Add(segment)
                    segment = String.Empty
                End If
                ' Collects a run of non-letters; ndx ends one past the run and is stepped back
                ' afterwards so the For increment lands on the next letter.
                Do
                    segment &= word.Chars(ndx)    'punctuation
                    If ndx < word.Length - 1 Then
                        ndx += 1
                    Else
                        ndx += 1
                        Exit Do
                    End If

                Loop Until Char.IsLetter(word.Chars(ndx)) Or ndx >= word.Length - 1
                segments.Add(segment)
                ndx -= 1
                segment = String.Empty
            End If
        Next
        If segment <> String.Empty Then segments.Add(segment)

        Return segments
    End Function

    Public Function TranslatePhrase(ByVal sQuestion As String) As String
        ' Words that hold this marker or square brackets are returned unchanged, without segment
        ' lookup.
        If sQuestion.Contains(StringTable.de(9488004)) Or sQuestion.Contains("[") Or sQuestion.Contains("]") Then Return sQuestion

        sQuestion = sQuestion.Replace(StringTable.de(9488062), String.Empty)

        Dim result As String = String.Empty

        Dim segments As List(Of String)
        Dim translation As String = String.Empty

        segments = SplitSegments(sQuestion)

        For Each segment As String In segments
            translation = LookupAnswer(segment)
            If translation <> StringTable.de(9488054) Then
                result &= translation
            Else
                result &= segment
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Reverses NormalizeText's substitutions in the opposite order; several characters all become
    ''' StringTable.de(9487975), so the first group of normalizations is not undone exactly.
    ''' </summary>
    Public Function RestoreText(ByRef sText As String) As String
        Dim s As String = sText

        s = TrimWhitespace(s)

        s = Replace(s, StringTable.de(9488062), StringTable.de(9488034))
        s = Replace(s, StringTable.de(9487943), StringTable.de(9487944))
        s = Replace(s, "ˆ", StringTable.de(9487967))
        s = Replace(s, "¬", StringTable.de(9487881))

        s = Replace(s, "@", StringTable.de(9487890))
        s = Replace(s, StringTable.de(9488307), StringTable.de(9487975))
        s = Replace(s, "ˇ", StringTable.de(9487975))
        s = Replace(s, "€", StringTable.de(9487975))
        s = Replace(s, "ı", StringTable.de(9487975))
        s = Replace(s, StringTable.de(9488064), StringTable.de(9487975))
        s = Replace(s, "œ", StringTable.de(9487975))
        s = Replace(s, StringTable.de(9488064), StringTable.de(9487975))
        Return s
    End Function

    Public Function ContainsRightToLeft(ByVal s As String) As Boolean
        Dim i As Integer

        If Len(s) = 0 Then Return False 'dont bother

        ' UTF-16 little-endian bytes are recombined in pairs, e.g. Hebrew U+05E9 becomes bytes E9
        ' 05, and 0xE9+256*5 = &H5E9 falls in the Hebrew range.
        Dim ab() As Byte = System.Text.Encoding.Unicode.GetBytes(s)

        For i = 0 To UBound(ab) Step 2 ' works for single character code points ONLY
            Dim jTwoBytes As Integer = ab(i) + 256 * ab(i + 1)

            Select Case jTwoBytes
                Case &H590 To &H5FF         ' Hebrew	0590–05FF
                    ContainsRightToLeft = True
                    Exit Function
                Case &H600 To &H6FF         'Arabic	0600–06FF
                    ContainsRightToLeft = True
                    Exit Function
                Case &H700 To &H74F          'Syriac	0700–074F
                    ContainsRightToLeft = True
                    Exit Function
                Case &H7C0 To &H7FF             'NKo	07C0–07FF
                    ContainsRightToLeft = True
                    Exit Function
                Case &H780 To &H7BF         'Thaana	0780–07BF
                    ContainsRightToLeft = True
                    Exit Function
                ' Tifinagh block.
                Case &H2D30 To &H2D7F
                    ContainsRightToLeft = True
                    Exit Function
                ' Arabic Supplement block.
                Case &H750 To &H77F
                    ContainsRightToLeft = True
                    Exit Function
            End Select
        Next
    End Function

    Public Sub SetTextDirection(ByVal ctl As Control)
        ' make it readable
        Try
            If ContainsRightToLeft(ctl.Text) = True Then
                ctl.RightToLeft = RightToLeft.Yes
            Else
                ctl.RightToLeft = Windows.Forms.RightToLeft.No
            End If
        Catch
            ' On error the direction is left unchanged and the failure is logged.
            CoreClasses.[Global].ErrLog("Application_Error", "MakeReadable Error")
        End Try
    End Sub

    ''' <summary>
    ''' Compares case-insensitively with each question text; an exact match beats a GetWordVariant
    ''' match, and for both, the last matching question wins.
    ''' </summary>
    Public Function LookupAnswer(ByVal sWord As String) As String
        Dim sResult As String = StringTable.de(9488054)
        Dim sVariant As String
        Dim q As CoreClasses.question
        Try
            sVariant = String.Empty
            For Each q In Questions
                If q._text IsNot Nothing Then
                    If q._text.ToUpper = GetWordVariant(sWord.ToUpper) Then
                        sVariant = q.answer
                    End If
                    If q._text.ToUpper = sWord.ToUpper Then
                        sResult = q.answer
                    End If
                End If
            Next
            ' The variant answer is used only when no exact match was found.
            If sResult = StringTable.de(9488054) And Not sVariant = String.Empty Then
                sResult = sVariant
            End If
        Catch
        End Try
        Return sResult
    End Function

    Public Function GetWordVariant(ByVal word As String) As String
        Dim lowerWord As String = word.ToLower
        Dim wordVariant As String

        If lowerWord = "ah" Then
            wordVariant = "a"
        ElseIf lowerWord = "uh" Then
            wordVariant = "u"
        ElseIf lowerWord = "oo" Then
            wordVariant = StringTable.de(9487696)
        ElseIf lowerWord = "aw" Then
            wordVariant = "ے"
        ElseIf lowerWord = "ee" Then
            wordVariant = StringTable.de(9487745)
        ElseIf lowerWord.EndsWith("en") AndAlso lowerWord.Length >= 4 AndAlso "aeuio".IndexOf(lowerWord.Substring(lowerWord.Length - 4, 1)) < 0 Then
            wordVariant = word.Substring(0, word.Length - 3) & StringTable.de(9487867)
        ElseIf lowerWord.EndsWith("ed") Then
            ' Drops only the final letter, e.g. "played" becomes "playe".
            wordVariant = word.Substring(0, word.Length - 1)
        Else
            wordVariant = word
        End If

        'For Lookups we will use all lowercase, but we want to preserve case
        If word = lowerWord Then Return wordVariant.ToLower
        ' All-lowercase input gives a lowercase variant, all-uppercase input an uppercase one, and
        ' mixed case is returned as built.
        If word = word.ToUpper Then Return wordVariant.ToUpper
        Return wordVariant
    End Function

End Module
