Module QuizHelpers

    Public QuestionFilePath As String
    Public Questions As New List(Of CoreClasses.question)

    Public Function TrimWhitespace(ByVal s As String) As String
        s = s.Trim(" "c, vbTab, vbCr, vbCrLf, vbLf, vbVerticalTab, ChrW(23), vbNullChar)
        Return s
    End Function

    Public Sub LoadQuestions(ByVal sSource As String, ByRef Q As List(Of CoreClasses.question))
        ' Any failing step, such as a CShort on a missing or non-numeric count, is skipped and its
        ' field keeps its default value.
        On Error Resume Next
        ' The list is replaced even when the file does not exist, so a missing file leaves it
        ' empty rather than keeping older entries.
        Q = New List(Of CoreClasses.question)
        Dim lLastTag As Long
        Const lFirstTag As Integer = 0
        Dim lNdx As Long
        Const lStopAt As Integer = 0
        Dim lOut As Long
        Dim lCount As Long
        Dim NextS As String
        Dim bDone As Boolean
        If System.IO.File.Exists(sSource) Then
            Dim sPath As String = sSource
            Dim s As String = String.Empty
            NextS = ReadFileText(sPath, s) 'file text is in FULL, file is done

            Dim curndx As Long = CLng(ExtractBetween(NextS, StringTable.de(9488518), StringTable.de(9488615), lFirstTag, lStopAt))
            lCount = CLng(ExtractBetween(NextS, StringTable.de(9488578), StringTable.de(9488596), lFirstTag, lStopAt))
            Do Until bDone
                ' lOut receives the 1-based position of the next opening tag found from lLastTag,
                ' or -1 when there is none. The loop ends once that position is not past lLastTag.
                ExtractBetween(NextS, StringTable.de(9488160), StringTable.de(9488177), lOut, lLastTag)
                ' An entry is added before the check, so the pass that ends the loop also adds a
                ' blank entry whose _text stays Nothing. LookupAnswer skips such entries.
                Q.Add(New CoreClasses.question)

                If lOut > lLastTag Then
                    lLastTag = lOut
                    Q(lNdx)._text = ExtractBetween(NextS, StringTable.de(9488160), StringTable.de(9488177), lLastTag, lLastTag + lStopAt)
                    Q(lNdx).answer = ExtractBetween(NextS, "<ans>", "</ans>", lLastTag, lLastTag + lStopAt)
                    Q(lNdx).timesRight = CShort(ExtractBetween(NextS, "<tr>", "</tr>", lLastTag, lLastTag + lStopAt))
                    Q(lNdx).timesWrong = ExtractBetween(NextS, "<tw>", "</tw>", lLastTag, lLastTag + lStopAt)
                    lOut = lLastTag
                    Dim ipDis As Long
                    Dim ip As Long = InStr(CInt(lLastTag), NextS, StringTable.de(9488160))
                    ipDis = InStr(CInt(lLastTag), NextS, "<d>")
                    ' With no "<d>" left, InStr gives 0, which is below any found ip. The "<d>"
                    ' prefix is then all that is stored, and the next line clears it.
                    If ipDis < ip Then
                        Q(lNdx).distractors = "<d>" & ExtractBetween(NextS, "<d>", StringTable.de(9488307), lLastTag, lLastTag + lStopAt)
                        If Q(lNdx).distractors = "<d>" Then Q(lNdx).distractors = String.Empty
                    End If

                    lLastTag = lOut
                Else
                    bDone = True
                End If
                lNdx += 1
            Loop
            ' Removes the count of the final pass that found no record, so lNdx is the number of
            ' records read when it is compared with the header count.
            lNdx -= 1
            If lNdx <> lCount Then
                MsgBox(StringTable.de(9488264) & lCount & StringTable.de(9488335) & lNdx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' lStart returns the 1-based position of sOpenTag, or -1 if it is not found. A negative
    ''' lSearchFrom returns "" without searching, and 0 searches the whole text. An empty sCloseTag
    ''' returns everything after the opening tag.
    ''' </summary>
    Public Function ExtractBetween(ByRef sText As String, ByRef sOpenTag As String, ByRef sCloseTag As String, ByRef lStart As Integer, ByRef lSearchFrom As Integer) As String
        lStart = -1
        Dim lEnd As Integer
        Dim lBegin As Integer
        Dim sResult As String = String.Empty
        If lSearchFrom > -1 Then
            If lSearchFrom > 0 Then
                lBegin = InStr(lSearchFrom, sText, sOpenTag)
            Else
                lBegin = InStr(sText, sOpenTag)
            End If
            If lBegin > 0 Then lStart = lBegin
            If lBegin > 0 Then lEnd = InStr(lBegin, sText, sCloseTag)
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
            ' Only the message is carried over to the new exception.
            Throw New ApplicationException(ex.Message)
        End Try
        Return sResult
    End Function

    Public Sub TranslateControl(ByRef ctl As Control, ByVal tips As ToolTip)
        Try
            ' The load runs again on every call while the list is still empty.
            If Questions.Count <= 0 Then LoadQuestions(QuestionFilePath, Questions)
            If QuestionFilePath <> "1" And (QuestionFilePath.Trim <> String.Empty) Then
                TranslateControls(Questions, ctl, tips)
            End If
        Catch
        End Try

    End Sub

    Public Sub TranslateControls(ByRef Qs As List(Of CoreClasses.question), ByRef Parent As Control, ByVal tips As ToolTip)
        Dim ctl As System.Windows.Forms.Control = Nothing
        ' Containers are translated by their own parent's loop after their children are done.
        For Each ctl In Parent.Controls
            If ctl.Controls.Count > 0 Then
                TranslateControls(Qs, ctl, tips)
            End If

            Try
                Dim s As String
                ctl.Text = TrimWhitespace(NormalizeText(TranslateText(ctl.Text, Qs), False))
                SetTextDirection(ctl)
                If Not tips Is Nothing Then
                    s = tips.GetToolTip(ctl)
                    s = TrimWhitespace(NormalizeText(TranslateText(s, Qs), False))
                    ' Controls that have no tooltip are not given one.
                    If s <> String.Empty Then tips.SetToolTip(ctl, s)
                End If

            Catch
            End Try
        Next


        ' ctl is still Nothing only when Parent has no child controls, so only a leaf control
        ' passed in directly has its own text translated here.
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

    Public Function TranslateText(ByVal sText As String, ByRef Qs As List(Of CoreClasses.question)) As String
        Dim A As String
        Dim Q() As String
        Dim B As String = String.Empty
        Dim s2 As String = sText
        Dim ndx As Long
        Dim c As String

        ' Splitting on single spaces keeps runs of spaces as empty items, and the join below
        ' restores them. Only leading and trailing spaces are lost.
        Q = s2.Split(" "c)
        A = String.Empty

        For ndx = 0 To Q.Length - 1
            ' A whole-word match is tried first. The word is then split into letter and
            ' punctuation segments that are looked up one by one.
            A = LookupAnswer(Q(ndx))
            If A = StringTable.de(9488054) Then
                A = TranslatePhrase(Q(ndx))
            End If
            If A <> StringTable.de(9488054) Then Q(ndx) = A
        Next

        For Each c In Q
            B &= c & " "
        Next
        B = B.Trim()      'Trim because we added one too many characters.
        B = CapitalizeFirst(B)
        Return B
    End Function

    Public Function CapitalizeFirst(ByRef s As String) As String
        Return UCase(Left(s, 1)) & Mid(s, 2)
    End Function

    ''' <summary>
    ''' Runs of letters and runs of non-letters become separate items. Joining the items gives back
    ''' the input, e.g. "can't!" gives "can", "'", "t", "!".
    ''' </summary>
    Private Function SplitSegments(ByVal ss As String) As List(Of String)
        Dim s As New List(Of String)   'output list
        Dim sTo As String = String.Empty
        Dim ndx As Long = 0
        For ndx = 0 To ss.Length - 1
            If Char.IsLetter(ss.Chars(ndx)) Then  'letter
                sTo &= ss.Chars(ndx)
            Else
                If sTo <> String.Empty Then
                    s.Add(sTo)
                    sTo = String.Empty
                End If
                Do
                    sTo &= ss.Chars(ndx)    'punctuation
                    If ndx < ss.Length - 1 Then
                        ndx += 1
                    Else
                        ndx += 1
                        Exit Do
                    End If

                Loop Until Char.IsLetter(ss.Chars(ndx)) Or ndx >= ss.Length - 1
                s.Add(sTo)
                ndx -= 1
                sTo = String.Empty
            End If
        Next
        If sTo <> String.Empty Then s.Add(sTo)

        Return s
    End Function

    Public Function TranslatePhrase(ByVal sQuestion As String) As String
        ' Text with brackets is passed through untranslated.
        If sQuestion.Contains(StringTable.de(9488004)) Or sQuestion.Contains("[") Or sQuestion.Contains("]") Then Return sQuestion

        sQuestion = sQuestion.Replace(StringTable.de(9488062), String.Empty)

        Dim s3 As String = String.Empty

        Dim l As List(Of String)
        Dim A As String = String.Empty

        l = SplitSegments(sQuestion)

        For Each s1 As String In l
            A = LookupAnswer(s1)
            If A <> StringTable.de(9488054) Then
                s3 &= A
            Else
                s3 &= s1
            End If
        Next

        Return s3
    End Function

    ''' <summary>
    ''' Applies the replacements of NormalizeText the other way round, in reverse order.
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

    Public Function ContainsArabic(ByVal s As String) As Boolean
        Dim i As Integer

        If Len(s) = 0 Then Return False 'dont bother

        ' UTF-16 little-endian bytes. Each pair forms one code unit, e.g. U+05E9 is stored as E9
        ' 05, giving &HE9 + 256 * &H05 = &H5E9.
        Dim ab() As Byte = System.Text.Encoding.Unicode.GetBytes(s)

        For i = 0 To UBound(ab) Step 2 ' works for single character code points ONLY
            Dim jTwoBytes As Integer = ab(i) + 256 * ab(i + 1)

            Select Case jTwoBytes
                Case &H590 To &H5FF         ' Hebrew	0590–05FF
                    ContainsArabic = True
                    Exit Function
                Case &H600 To &H6FF         'Arabic	0600–06FF
                    ContainsArabic = True
                    Exit Function
                Case &H700 To &H74F          'Syriac	0700–074F
                    ContainsArabic = True
                    Exit Function
                Case &H7C0 To &H7FF             'NKo	07C0–07FF
                    ContainsArabic = True
                    Exit Function
                Case &H780 To &H7BF         'Thaana	0780–07BF
                    ContainsArabic = True
                    Exit Function
                ' Tifinagh block.
                Case &H2D30 To &H2D7F
                    ContainsArabic = True
                    Exit Function
                ' Arabic Supplement block.
                Case &H750 To &H77F
                    ContainsArabic = True
                    Exit Function
            End Select
        Next
    End Function

    Public Sub SetTextDirection(ByVal ctl As Control)
        ' make it readable
        Try
            If ContainsArabic(ctl.Text) = True Then
                ctl.RightToLeft = RightToLeft.Yes
            Else
                ' Resets the direction, so a control that was right-to-left goes back to
                ' left-to-right when its new text has none of these scripts.
                ctl.RightToLeft = Windows.Forms.RightToLeft.No
            End If
        Catch
            CoreClasses.[Global].ErrLog("Application_Error", "MakeReadable Error")
        End Try
    End Sub

    Public Function LookupAnswer(ByVal sWord As String) As String
        Dim sResult As String = StringTable.de(9488054)
        Dim sVariant As String
        Dim q As CoreClasses.question
        Try
            sVariant = String.Empty
            ' Always searches the global Questions list. Within each kind of match, a later entry
            ' overrides an earlier one.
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
            ' An exact case-insensitive match wins over a match on the spelling variant.
            If sResult = StringTable.de(9488054) And Not sVariant = String.Empty Then
                sResult = sVariant
            End If
        Catch
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Callers pass the word upper-cased, and the result keeps that case so it can be compared with
    ''' an upper-cased _text.
    ''' </summary>
    Public Function GetWordVariant(ByVal ss As String) As String
        Dim a As String = ss.ToLower
        Dim s3 As String

        If a = "ah" Then
            s3 = "a"
        ElseIf a = "uh" Then
            s3 = "u"
        ElseIf a = "oo" Then
            s3 = StringTable.de(9487696)
        ElseIf a = "aw" Then
            s3 = "ے"
        ElseIf a = "ee" Then
            s3 = StringTable.de(9487745)
        ElseIf a.EndsWith("en") AndAlso a.Length >= 4 AndAlso "aeuio".IndexOf(a.Substring(a.Length - 4, 1)) < 0 Then
            s3 = ss.Substring(0, ss.Length - 3) & StringTable.de(9487867)
        ElseIf a.EndsWith("ed") Then
            ' Drops only the final "d", e.g. "played" gives "playe".
            s3 = ss.Substring(0, ss.Length - 1)
        Else
            s3 = ss
        End If

        'For Lookups we will use all lowercase, but we want to preserve case
        If ss = a Then Return s3.ToLower
        If ss = ss.ToUpper Then Return s3.ToUpper
        Return s3
    End Function

End Module
