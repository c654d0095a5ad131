''' <summary>clsLanguage: a language file and the translation of a form's controls and tooltips.</summary>
Public Class LanguageTests

    ''' <summary>
    ''' Builds one record of the language file: the source word in n, its translation in a, both
    ''' counters at zero, and a CRLF so each record sits on its own line.
    ''' </summary>
    Private Function Entry(ByVal source As String, ByVal translation As String) As String
        Return "<n>" & source & "</n><a>" & translation & "</a><timesright>0</timesright><timeswrong>0</timeswrong>" & vbCrLf
    End Function

    <Fact>
    Public Sub FormIsTranslatedWordByWord()
        Dim file As String = IO.Path.Combine(TempFolder(), "fr.lang")
        ' The numarticles header gives 5, matching the five records that follow; the Arabic
        ' translation of Help is what later turns that button right-to-left.
        IO.File.WriteAllText(file, "<numarticles value=5>" & vbCrLf & Entry("Open", "Ouvrir") & Entry("file", "fichier") &
            Entry("Save", "Enregistrer") & Entry("as", "sous") & Entry("Help", "مساعدة"))
        ' Emptying the shared matrix first keeps entries from earlier tests out of the count taken
        ' after translation.
        clsLanguage.translationMatrix = New List(Of question)

        Dim form As New Form With {.Text = "Open"}
        Dim tips As New ToolTip
        Dim panel As New Panel
        ' The texts cover separate cases: "Open files" must come back word by word with "files"
        ' matching the "file" record, "Save-as" is split at the hyphen, and "Quit  now" has no
        ' record at all.
        Dim open As New Button With {.Text = "Open files"}, saveAs As New Label With {.Text = "Save-as"}, help As New Button With {.Text = "Help"}
        Dim other As New Label With {.Text = "Quit  now"}
        ' saveAs and other sit inside a panel, so their asserts show that translation reaches
        ' nested controls, not just the form's own.
        panel.Controls.AddRange({saveAs, other})
        form.Controls.AddRange({open, help, panel})
        ' The tooltip is stored as "file" but is expected back capitalized as "Fichier", whereas
        ' the same word inside the button text stays lowercase.
        tips.SetToolTip(open, "file")

        Using ui As New UI()
            Dim language As New clsLanguage With {.language = file}
            language.translateLanguage(form, tips)
            Assert.Empty(ui.Messages)
        End Using
        ' All five records of the file must be loaded with their source text set.
        Assert.Equal(5, clsLanguage.translationMatrix.Where(Function(q) q._text IsNot Nothing).Count)
        Assert.Equal("Ouvrir", form.Text)
        Assert.Equal("Ouvrir fichier", open.Text)
        Assert.Equal("Fichier", tips.GetToolTip(open))
        Assert.Equal("Enregistrer-sous", saveAs.Text)
        ' A text with no matching word, double space included, is left exactly as it was.
        Assert.Equal("Quit  now", other.Text)
        Assert.Equal("مساعدة", help.Text)
        ' RightToLeft is switched on only for the control whose translated text is right-to-left.
        Assert.Equal(RightToLeft.Yes, help.RightToLeft)
        Assert.Equal(RightToLeft.No, open.RightToLeft)

        Dim english As New Button With {.Text = "Open"}
        Dim untranslated As New Form
        untranslated.Controls.Add(english)
        ' With language "en" and no tooltip passed, the form is left untouched.
        Call New clsLanguage With {.language = "en"}.translateLanguage(untranslated)
        Assert.Equal("Open", english.Text)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub LookupRules()
        ' The matrix is filled directly, with no file: one entry translating into German and one
        ' translating out of it.
        clsLanguage.translationMatrix = New List(Of question) From {
            New question With {._text = "city", .answer = "Stadt"}, New question With {._text = "Mitglied", .answer = "member"}}
        Dim language As New clsLanguage
        ' Lookup ignores case and reaches the singular, so "CITIES" finds the "city" entry.
        Assert.Equal("Stadt", language.findWholeWordTranslation("CITIES"))
        ' The lowercase, longer "mitglieder" still finds the "Mitglied" entry.
        Assert.Equal("member", language.findWholeWordTranslation("mitglieder"))
        ' A word with no entry gives "Õ", not the input word back.
        Assert.Equal("Õ", language.findWholeWordTranslation("town"))
        ' Partial translation handles each hyphen-separated piece and keeps the hyphen between
        ' them.
        Assert.Equal("Stadt-Stadt", language.findPartialWordTranslation("city-city"))
        ' Text that starts with markup comes back unchanged.
        Assert.Equal("<html>city", language.findPartialWordTranslation("<html>city"))
        Assert.Equal("Day", language.PluralToSingular("Days"))
        Assert.Equal("pony", language.PluralToSingular("ponies"))
        ' "&gt" without its semicolon is still turned back into ">".
        Assert.Equal("A ""b"" <c>", language.dirtyString("A &quot;b&quot; &lt;c&gt"))
        Assert.False(language.IsStringRTL("abc"))
        ' One Hebrew word is enough to make a mixed string count as right-to-left.
        Assert.True(language.IsStringRTL("abc שלום"))
    End Sub
End Class
