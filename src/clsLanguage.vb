' Translates the text and tooltips of Windows Forms controls by looking up words in a list of
' question entries read from a tag-marked language file. translateLanguage loads that list once
' into the shared translationMatrix through loadTranslationMatrix, which uses GetFileContents and
' extractText to pull each <n> entry with its <a> answer, counters and optional <d> distractors.
' translateControl then walks the control tree. Each caption goes through findBestTranslation,
' which tries a whole-word match for each space-separated word and falls back to letter and
' non-letter pieces, then through dirtyString and TrimEX. fixRTL then sets the reading direction
' from the result. The string "Õ" is the no-match marker passed between the lookup methods.
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Public Class clsLanguage
    ''' <summary>
    ''' Holds both the path passed to loadTranslationMatrix and the code compared with "en" in
    ''' translateLanguage.
    ''' </summary>
    Public language As String
    ''' <summary>
    ''' Shared by every instance; it is loaded while empty and read directly by
    ''' findWholeWordTranslation, whatever list a caller passes in.
    ''' </summary>
    Public Shared translationMatrix As New List(Of question)

    ''' <summary>
    ''' Trims space, tab, CR, LF, vertical tab, character 23 and NUL from both ends only; inner
    ''' characters stay.
    ''' </summary>
    Public Shared Function TrimEX(ByVal str As String) As String
        Dim s As String = str
        s = s.Trim(New Char() {ChrW(32), ChrW(9), ChrW(13), ChrW(13), ChrW(10), ChrW(11), ChrW(23), ChrW(0)})
        Return (s)
    End Function

    ''' <summary>
    ''' Errors are skipped line by line, so a bad counter value leaves that field unset and reading
    ''' goes on. If the file does not exist the list stays empty, and translateLanguage tries to
    ''' load it again on its next call.
    ''' </summary>
    Public Sub loadTranslationMatrix(ByVal languageFile As String, ByRef translationMatrix As List(Of question))
        ' load language file
        ' read in settings
        ' qustionCounter lets us know what question we are reading in.
        On Error Resume Next
        ' Replaces the caller's list; since translateLanguage passes the shared field, the shared
        ' list is swapped for this new one.
        translationMatrix = New List(Of question)
        Dim startPos As Long
        Dim questionCounter As Long
        Dim lastEndPos As Long
        Dim numArticles As Long
        If File.Exists(languageFile) Then
            Dim fileAsAString As String = GetFileContents(languageFile)
            ' The text between "<numarticles value=" and ">" is converted to a number and used
            ' only for the count check after the loop.
            numArticles = extractText(fileAsAString, "<numarticles value=", ">")

            Dim endOfFile As Boolean = False
            ' separate answer from question
            ' seperate distractors if they exist.
            Do While (endOfFile = False)
                ' Only the position-found argument matters here: lastEndPos becomes the position
                ' of the next <n> at or after startPos, or -1 when none is left, which ends the
                ' loop. Example: with startPos 0 and the first <n> at 10, lastEndPos becomes 10,
                ' and 10 > 0 lets the entry be read.
                extractText(fileAsAString, "<n>", "</n>", lastEndPos, startPos)
                ' An entry is added on every pass, including the final one that finds no <n>, so
                ' the list ends with one entry whose fields were never read.
                translationMatrix.Add(New question)
                If (lastEndPos > startPos) Then
                    startPos = lastEndPos
                    ' Each read passes startPos + 0, an expression, as the search start, so only
                    ' the position-found argument writes back to startPos; after the four reads
                    ' startPos sits at this entry's <timeswrong> tag.
                    translationMatrix(questionCounter)._text = _
                    (extractText(fileAsAString, "<n>", "</n>", startPos, startPos + 0))
                    translationMatrix(questionCounter).answer = _
                    (extractText(fileAsAString, "<a>", "</a>", startPos, startPos + 0))
                    translationMatrix(questionCounter).timesRight = _
                    CShort(extractText(fileAsAString, "<timesright>", "</timesright>", startPos, startPos + 0))
                    translationMatrix(questionCounter).timesWrong = _
                    CShort(extractText(fileAsAString, "<timeswrong>", "</timeswrong>", startPos, startPos + 0))
                    lastEndPos = startPos
                    ' Distractors belong to this entry only when a <d> comes before the next <n>;
                    ' otherwise a later entry's <d> would be taken.
                    Dim atB As Long = InStr(CInt(startPos), fileAsAString, "<n>")
                    Dim atD As Long = InStr(CInt(startPos), fileAsAString, "<d>")
                    ' When no further <d> exists, InStr gives 0, which is below atB, so extraction
                    ' still runs and yields just "<d>". The check below clears that. If no <n>
                    ' follows, atB is 0 and the last entry's distractors are read all the same.
                    If (atD < atB) Or (atB = 0) Then
                        translationMatrix(questionCounter).distractors = "<d>" & extractText(fileAsAString, "<d>", "</d>", startPos, startPos + 0)
                        If translationMatrix(questionCounter).distractors = "<d>" Then
                            translationMatrix(questionCounter).distractors = String.Empty
                        End If
                    End If
                    ' Restores the position because the distractor read moved startPos to the <d>
                    ' tag.
                    startPos = lastEndPos
                Else
                    endOfFile = True
                End If
                questionCounter = questionCounter + 1
            Loop
            ' The final pass that found nothing also added one, so one is taken off; a file with 3
            ' entries ends with 3 to compare with numArticles.
            questionCounter = questionCounter - 1
            If questionCounter <> numArticles Then
                MsgBox("error in disk system questions should be at " & numArticles & " we found it at " & questionCounter)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the text between the first headerText at or after startPos and the next occurrence
    ''' of after, or empty when either is missing or nothing lies between. Example:
    ''' "&lt;n&gt;cat&lt;/n&gt;" with "&lt;n&gt;" and "&lt;/n&gt;" gives start 1 and endPos 7, so
    ''' the length is 7-1-3 = 3 and the result is "cat". positionFound receives start, or -1 when
    ''' the header is absent.
    ''' </summary>
    Function extractText(ByRef TextToSearch As String, _
                    ByRef headerText As String, _
                    Optional ByRef after As String = vbNullString, _
                    Optional ByRef positionFound As Integer = 0, _
                    Optional ByRef startPos As Integer = 0) As String

        Dim start As Integer
        Dim endPos As Integer
        Dim extractedText As String = String.Empty
        positionFound = -1
        If startPos > -1 Then
            ' find word then return what comes after.
            If startPos > 0 Then
                start = InStr(startPos, TextToSearch, headerText, vbBinaryCompare)

            Else
                ' InStr positions are 1-based, so the default start of 0 searches from the first
                ' character.
                start = InStr(1, TextToSearch, headerText, vbBinaryCompare)
            End If
            If start > 0 Then
                positionFound = start
            End If
            If start > 0 Then
                endPos = InStr(start, TextToSearch, after, vbBinaryCompare)
            End If
            ' With no closing text, everything from after the header to the end of the string is
            ' returned.
            If after = vbNullString Then
                ' extractText the prompt
                extractedText = Mid(TextToSearch, start + Len(headerText))
            ElseIf (start > 0) And ((endPos - start - Len(headerText))) > 0 Then
                extractedText = Mid(TextToSearch, start + Len(headerText), endPos - start - Len(headerText))
            End If
        End If
        Return extractedText
    End Function


    ''' <summary>
    ''' Reads the whole file into one string; any read failure is rethrown as an
    ''' ApplicationException that carries only the original message.
    ''' </summary>
    Public Function GetFileContents(ByVal FullPath As String, Optional ByRef ErrInfo As String = vbNullString) As String
        Dim strContents As String
        Dim objReader As StreamReader
        strContents = String.Empty
        Try
            objReader = New StreamReader(FullPath)
            strContents = objReader.ReadToEnd()
            objReader.Close()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        End Try
        Return strContents
    End Function

    ''' <summary>
    ''' Any exception, such as from an unset language, is swallowed, and the controls stay
    ''' untranslated.
    ''' </summary>
    Public Sub translateLanguage(ByRef controlToTranslate As Control, Optional ByVal theToolTip As ToolTip = Nothing)
        Try
            If translationMatrix.Count <= 0 Then
                loadTranslationMatrix(language, translationMatrix)
            End If
            ' An English or blank language skips translation, though the matrix has already been
            ' loaded above.
            If (Not language = "en") And (Not language.Trim = String.Empty) Then
                translateControl(translationMatrix, controlToTranslate, theToolTip)
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Works depth-first: a child's own children are translated before the child's text, and the
    ''' form caption comes last. A failure on one control is caught so the rest are still
    ''' translated.
    ''' </summary>
    Function translateControl(ByRef translationMatrix As List(Of question), ByVal formToTranslate As Control, ByVal theToolTip As ToolTip) As Control
        ' translates the visible part of the displayed form into a different language.
        ' will translate objects that are not visible, we rely on Microsoft's !Form.XXX to declare visible or not.

        Dim myControl As Control = formToTranslate

        Dim tipText As String
        For Each myControl In formToTranslate.Controls

            If myControl.Controls.Count > 0 Then
                translateControl(translationMatrix, myControl, theToolTip)
            End If
            Try
                ' dirtyString decodes entities and apostrophe codes in the looked-up text and
                ' TrimEX removes outer whitespace before it is assigned; fixRTL then sets the
                ' direction from the new text.
                myControl.Text = TrimEX(dirtyString(findBestTranslation(myControl.Text, translationMatrix)))
                fixRTL(myControl)
                If theToolTip IsNot Nothing Then
                    tipText = theToolTip.GetToolTip(myControl)
                    tipText = TrimEX(dirtyString(findBestTranslation(tipText, translationMatrix)))
                    ' An empty tooltip result leaves the existing tooltip in place.
                    If tipText <> String.Empty Then
                        theToolTip.SetToolTip(myControl, tipText)
                    End If
                End If
            Catch
            End Try
        Next
        If TypeOf formToTranslate Is Form Then
            'translate the form
            Try
                formToTranslate.Text = TrimEX(dirtyString(findBestTranslation(formToTranslate.Text, translationMatrix)))
                ' With no ToolTip passed this throws and is caught, after the form caption has
                ' already been set.
                tipText = theToolTip.GetToolTip(formToTranslate)
                tipText = TrimEX(dirtyString(findBestTranslation(tipText, translationMatrix)))
                theToolTip.SetToolTip(formToTranslate, tipText)
            Catch
            End Try
        End If
        ' Returns the last child visited by the loop, or the passed control when it has no
        ' children.
        Return myControl
    End Function

    ''' <summary>
    ''' Unless codeSafe is set, turns apostrophe variants into a plain apostrophe and drops the
    ''' apostrophe from apostrophe-plus-capital pairs; entities are decoded in both cases.
    ''' </summary>
    Public Function dirtyString(ByRef theString As String, Optional ByRef codeSafe As Boolean = False) As String
        Dim returnThis As String = theString
        If codeSafe = False Then
            returnThis = Replace(returnThis, ChrW(8217), ChrW(39))
            returnThis = Replace(returnThis, "Õ", "'")
            returnThis = Replace(returnThis, "'À", "A")
            returnThis = Replace(returnThis, "'É", "E")
            returnThis = Replace(returnThis, "'Ò", "O")
        End If
        ' "&gt;" is replaced before the bare "&gt" so the semicolon is not left behind.
        returnThis = Replace(returnThis, "&gt;", ">")
        returnThis = Replace(returnThis, "&gt", ">")
        returnThis = Replace(returnThis, "&lt;", "<")
        returnThis = Replace(returnThis, "&quot;", Chr(34))
        Return returnThis
    End Function


    ''' <summary>
    ''' Splits on single spaces, translates each word, joins with single spaces, trims and
    ''' capitalises. Consecutive spaces yield empty words, so inner spacing survives the join.
    ''' Example: with entries SAVE→guardar and FILE→archivo, "save file" becomes "Guardar archivo".
    ''' </summary>
    Public Function findBestTranslation(ByVal phrase As String, Optional ByRef translationMatrix As List(Of question) = Nothing) As String
        If translationMatrix Is Nothing Then
            translationMatrix = translationMatrix
        End If
        Dim words As String()
        Dim newPhrase As String = String.Empty
        words = phrase.Split(" ")
        Dim currentWord As String = String.Empty
        For iii As Long = 0 To words.Length - 1
            ' "Õ" means no whole-word match, so the word is split into letter and non-letter
            ' pieces instead; a word is left unchanged only if the result is still "Õ".
            currentWord = findWholeWordTranslation(words(iii))
            If currentWord = "Õ" Then
                currentWord = findPartialWordTranslation(words(iii))
            End If
            If currentWord <> "Õ" Then
                words(iii) = currentWord
            End If
        Next
        ' add back in the spaces
        For Each word As String In words
            newPhrase = newPhrase & word & " "
        Next
        ' clean whitespace -- "   Hi   -> "Hi"
        newPhrase = newPhrase.Trim
        'Capitalise first letter: "this -> This"
        newPhrase = SentenceCase(newPhrase)
        Return newPhrase
    End Function

    Function SentenceCase(ByRef sText As String) As String
        Dim sReturnThisString As String
        sReturnThisString = UCase(Left(sText, 1)) & Mid(sText, 2)
        Return sReturnThisString
    End Function
    ''' <summary>
    ''' Splits a token into alternating runs of letters and non-letters, keeping every character so
    ''' the pieces rejoin to the input. Example: "file.txt" gives "file", ".", "txt".
    ''' </summary>
    Private Function partialAndFullWordList(ByVal wordToSplit As String) As List(Of String)

        Dim foundSomething As Boolean
        Dim particalString As String
        Dim wordList As List(Of String)
        Dim iii As Long

        wordList = New List(Of String)
        particalString = String.Empty

        For iii = 0 To wordToSplit.Length - 1
            If Char.IsLetter(wordToSplit.Chars(iii)) = True Then
                particalString = particalString & wordToSplit.Chars(iii)
            Else
                ' save away found word.
                If particalString <> String.Empty Then
                    wordList.Add(particalString)
                    particalString = String.Empty
                End If
                ' The inner loop advances iii itself until a letter or the last position is
                ' reached. When a non-letter run reaches the end, the last character is handled on
                ' its own pass, so "a!?" gives "a", "!", "?".
                foundSomething = False
                ' figure out what it is - see if another letter follows it.
                While (Not foundSomething)
                    particalString = particalString & wordToSplit.Chars(iii)
                    If (iii < wordToSplit.Length - 1) Then
                        iii = iii + 1
                    Else
                        iii = iii + 1
                        Exit While
                    End If
                    foundSomething = Char.IsLetter(wordToSplit.Chars(iii)) Or (iii >= wordToSplit.Length - 1)
                End While
                wordList.Add(particalString)
                ' Steps back one because Next adds one, so the letter that stopped the run is
                ' handled on the next pass.
                iii = iii - 1
                particalString = String.Empty
            End If
        Next
        If particalString <> String.Empty Then
            wordList.Add(particalString)
        End If
        Return wordList
    End Function

    ''' <summary>
    ''' Text containing "vbcrlf", "[%]" or "&lt;html" (case-sensitive) is returned untouched.
    ''' Otherwise each piece from partialAndFullWordList is looked up as a whole word, and the
    ''' translated or original pieces are joined with no separator, so "file.txt" can become
    ''' "archivo.txt".
    ''' </summary>
    Public Function findPartialWordTranslation(ByVal stringsToTranslate As String) As String
        ' try to find a translation that's close, and doesn't include scripting commands, html commands, etc...
        ' Replace method of string is case sensitive.
        If stringsToTranslate.Contains("vbcrlf") Or stringsToTranslate.Contains("[%]") Or stringsToTranslate.Contains("<html") Then
            Return stringsToTranslate
        End If
        stringsToTranslate = stringsToTranslate.Replace("Õ", String.Empty)
        Dim actualTranslation As String = String.Empty
        Dim aWordToTranlate As String
        Dim oneTranslation As String = String.Empty
        Dim groupsOfWordsToTranslate As List(Of String)
        groupsOfWordsToTranslate = partialAndFullWordList(stringsToTranslate)
        For Each aWordToTranlate In groupsOfWordsToTranslate
            oneTranslation = findWholeWordTranslation(aWordToTranlate)
            If oneTranslation <> "Õ" Then
                actualTranslation = actualTranslation & oneTranslation
            Else
                actualTranslation = actualTranslation & aWordToTranlate
            End If
        Next
        Return actualTranslation
    End Function


    ''' <summary>
    ''' Trims, decodes entities, maps "Õ" and apostrophe-plus-capital codes to the typographic
    ''' apostrophe and accented capitals, then turns placeholder tags into punctuation.
    ''' </summary>
    Public Function cleanString(ByRef theString As String) As String

        Dim returnThis As String = theString
        returnThis = TrimEX(returnThis)
        returnThis = Replace(returnThis, "&quot;", Chr(34))
        returnThis = Replace(returnThis, "&lt;", "<")
        returnThis = Replace(returnThis, "&gt;", ">")
        returnThis = Replace(returnThis, "&gt", ">")
        returnThis = Replace(returnThis, "Õ", ChrW(8217))
        returnThis = Replace(returnThis, "'À", ChrW(192))
        returnThis = Replace(returnThis, "'É", ChrW(201))
        ' Runs after entity decoding, so "&lt;space&gt;" first becomes "<space>" and then a single
        ' space.
        returnThis = Replace(returnThis, "<space>", " ")
        returnThis = Replace(returnThis, "<questionmark>", "?")
        returnThis = Replace(returnThis, "<space>", " ")
        returnThis = Replace(returnThis, "<period>", ".")
        returnThis = Replace(returnThis, "<bang>", "!")
        returnThis = Replace(returnThis, "<comma>", ",")
        Return returnThis
    End Function

    ''' <summary>
    ''' Returns true as soon as one UTF-16 code unit falls in the Hebrew, Arabic, Syriac, Arabic
    ''' Supplement, Thaana, NKo or Tifinagh blocks; empty text returns false.
    ''' </summary>
    Function IsStringRTL(ByVal strText As String) As Boolean
        'Determine if a string is right to left
        Dim intLength As Integer
        Dim intLoop As Integer
        Dim ThisChar As Integer
        Dim abytText() As Byte
        Dim blnReturn As Boolean

        blnReturn = False
        intLength = Len(strText)
        If intLength Then
            abytText = Text.Encoding.Unicode.GetBytes(strText)
            For intLoop = 0 To UBound(abytText) Step 2
                ' Unicode encoding is little-endian, so each byte pair is the low byte plus the
                ' high byte times 256, giving one code unit.
                ThisChar = abytText(intLoop) + (abytText(intLoop + 1) * 256)
                '(see http://www.unicode.org/charts/)

                If ThisChar >= &H590 AndAlso ThisChar <= &H5FF Then
                    blnReturn = True
                    Exit For

                ElseIf ThisChar >= &H600 AndAlso ThisChar <= &H6FF Then
                    blnReturn = True
                    Exit For

                ElseIf ThisChar >= &H700 AndAlso ThisChar <= &H74F Then
                    'Syriac
                    blnReturn = True
                    Exit For
                ElseIf ThisChar >= &H7C0 AndAlso ThisChar <= &H7FF Then
                    blnReturn = True
                    Exit For

                ElseIf ThisChar >= &H780 AndAlso ThisChar <= &H7BF Then
                    blnReturn = True
                    Exit For
                ElseIf ThisChar >= &H2D30 AndAlso ThisChar <= &H2D7F Then
                    ' &H2D30 - &H2D7F          Tifinagh
                    blnReturn = True
                    Exit For

                ElseIf ThisChar >= &H750 AndAlso ThisChar <= &H77F Then
                    blnReturn = True
                    Exit For
                End If

            Next
        End If
        Return blnReturn
    End Function
    ''' <summary>
    ''' Called after each control's text is replaced, so the direction follows the translated text;
    ''' failures are logged rather than raised.
    ''' </summary>
    Public Sub fixRTL(ByVal theControl As Control)
        Try
            If IsStringRTL(theControl.Text) Then
                theControl.RightToLeft = RightToLeft.Yes
            Else : theControl.RightToLeft = RightToLeft.No
            End If
        Catch 'can error if information is not correct. 
            [Global].ErrLog("clsLanguage:fixRTL", "Data error with data passed in")
        End Try
    End Sub

    ''' <summary>
    ''' Compares case-insensitively against every entry's _text in the shared matrix with no early
    ''' exit, so the last matching entry wins. An exact match takes precedence over a match on the
    ''' singular form. Example: "FILES" with only an entry "file" returns that entry's answer
    ''' through the singular guess.
    ''' </summary>
    Public Function findWholeWordTranslation(ByVal wordToTranslate As String) As String
        Dim myQuestion As question
        Dim scoreGuess As String


        findWholeWordTranslation = "Õ"

        Try
            scoreGuess = String.Empty
            For Each myQuestion In translationMatrix
                If (myQuestion._text IsNot Nothing) Then
                    ' Passing the uppercased word makes PluralToSingular return uppercase,
                    ' matching the uppercased _text.
                    If myQuestion._text.ToUpper = PluralToSingular(wordToTranslate.ToUpper) Then
                        scoreGuess = myQuestion.answer
                    End If
                    If (myQuestion._text.ToUpper = wordToTranslate.ToUpper) Then
                        ' search for key word.
                        findWholeWordTranslation = myQuestion.answer
                    End If
                End If
            Next
            If findWholeWordTranslation = "Õ" And scoreGuess <> String.Empty Then
                findWholeWordTranslation = scoreGuess
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Checks a few fixed German plurals first, then replaces "ies" after a consonant with "y"
    ''' ("cities" becomes "city"), and otherwise drops a final "s".
    ''' </summary>
    Public Function PluralToSingular(ByVal plural As String) As String

        '      try ze Germans first.

        Dim workingString As String
        Dim endResult As String
        workingString = plural.ToLower

        If workingString = "mitglieder" Then
            endResult = "mitglied"
        ElseIf workingString = "erwachsenen" Then
            endResult = "erwachsene"
        ElseIf workingString = "geschaefte" Then
            endResult = "geschaeft"
        ElseIf workingString = "tiere" Then
            endResult = "tier"
        ElseIf workingString = "ziffern" Then
            endResult = "zahl"

        ElseIf workingString.EndsWith("ies") AndAlso Not "aeiou".IndexOf(workingString.Substring(workingString.Length - 4, 1)) >= 0 Then
            endResult = plural.Substring(0, plural.Length - 3) & "y"
        ElseIf workingString.EndsWith("s") Then
            endResult = plural.Substring(0, plural.Length - 1)
        Else
            ' missing capitals problem if word contains a capital letter!!!!!! 
            endResult = plural
        End If
        ' All-lowercase input gets a lowercase result and all-uppercase input an uppercase one;
        ' mixed case returns the result as built, so "Tiere" gives "tier".
        If plural = workingString Then
            Return endResult.ToLower

        ElseIf plural = plural.ToUpper Then
            Return endResult.ToUpper
        Else : Return endResult
        End If

    End Function

End Class
