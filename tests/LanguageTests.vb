''' <summary>
''' Checks how language files in the Languages folder beside the program are listed, read and
''' chosen, and how the stored Language value follows. The constructor creates the program key,
''' shrinks ProgramTranslator to one slot and sets a fresh Lng, so each test starts with no texts
''' loaded. WriteLang builds the files, and TestHost deletes the folder afterwards.
''' </summary>
Public Class LanguageTests
    Inherits TestHost

    Public Sub New()
        CheckForErrors()
        ReDim ProgramTranslator(0)
        Languages = New Lng
    End Sub

    <Fact>
    Public Sub GetLanguagesListsFilesStoredChoiceAndTranslators()
        ' Spaces around NativeName and Translator must be trimmed in the "Native - Translator"
        ' entry.
        WriteLang("Deutsch", " Deutsch ", "Hans", "Show_Name", "Zeigen")
        WriteLang("Francais", "Francais", " Marie ", "Show_Name", "Montrer")
        WriteInvalidLangs()
        Registry.CurrentUser.OpenSubKey(RegistryPathMin, True).SetValue("Language", "Deutsch")

        GetLanguages()

        ' All four files are listed, valid or not. ProgramTranslator holds slot 0 plus one slot
        ' per file, and invalid files leave theirs as Nothing.
        Assert.Equal(4, Langs.Count)
        Assert.Equal("Deutsch", Lang)
        Assert.Equal(5, ProgramTranslator.Length)
        ' Files are matched by name because the test does not fix the order of Langs.
        For I As Integer = 0 To 3
            Dim Expected As String = Nothing
            If Path.GetFileName(Langs(I)) = "Deutsch.lang" Then Expected = "Deutsch - Hans"
            If Path.GetFileName(Langs(I)) = "Francais.lang" Then Expected = "Francais - Marie"
            Assert.Equal(Expected, ProgramTranslator(I + 1))
        Next
    End Sub

    <Fact>
    Public Sub GetLanguagesWithoutFolderStoresDefault()
        Registry.CurrentUser.OpenSubKey(RegistryPathMin, True).SetValue("Language", "Deutsch")

        GetLanguages()

        Assert.Equal("Default", Lang)
        Assert.Equal("Default", StoredValue(RegistryPathMin, "Language"))
    End Sub

    <Fact>
    Public Sub GetLanguageLoadsTextsAndAuthor()
        WriteLang("Deutsch", "Deutsch", "Hans", "Show_Name", "Zeigen", "Settings_LanguageLabel", "Sprache :", "All_OKButton", "Gut")

        GetLanguage(Path.Combine(LanguagesFolder, "Deutsch.lang"))

        Assert.Equal("Zeigen", Languages.Show_Name)
        Assert.Equal("Sprache :", Languages.Settings_LanguageLabel)
        Assert.Equal("Gut", Languages.All_OKButton)
        ' Tags absent from the file stay Nothing, so loading a file fills no defaults for them.
        Assert.Null(Languages.Tray_ExitMenu)
        Assert.Equal("Deutsch", NativeName)
        Assert.Equal("Hans", Translator)
        Assert.Equal("t@mail.example", Email)
    End Sub

    <Fact>
    Public Sub GetLanguageFallsBackToDefaults()
        GetLanguage()
        Assert.Equal("Show", Languages.Show_Name)

        Languages = New Lng
        Registry.CurrentUser.OpenSubKey(RegistryPathMin, True).SetValue("Language", "Deutsch")
        ' A missing file falls back to the defaults and also resets the stored choice to Default.
        ' A translator of only a space falls back too, but keeps the stored choice.
        GetLanguage(Path.Combine(LanguagesFolder, "Missing.lang"))
        Assert.Equal("Show", Languages.Show_Name)
        Assert.Equal("Default", StoredValue(RegistryPathMin, "Language"))

        Languages = New Lng
        Registry.CurrentUser.OpenSubKey(RegistryPathMin, True).SetValue("Language", "Blank")
        WriteLang("Blank", "Blank", " ", "Show_Name", "Zeigen")
        GetLanguage(Path.Combine(LanguagesFolder, "Blank.lang"))
        Assert.Equal("Show", Languages.Show_Name)
        Assert.Equal("Blank", StoredValue(RegistryPathMin, "Language"))

        WriteInvalidLangs()
        For Each Name As String In {"Broken", "NoMail"}
            Languages = New Lng
            GetLanguage(Path.Combine(LanguagesFolder, Name & ".lang"))
            Assert.Equal("Show", Languages.Show_Name)
            Assert.Equal("English", NativeName)
        Next
    End Sub

    <Fact>
    Public Sub GetDefaultSetsEveryText()
        GetDefault()

        ' Reads every public Lng field by reflection and names the field that is left empty.
        For Each Field As Reflection.FieldInfo In GetType(Lng).GetFields()
            Assert.False(String.IsNullOrEmpty(CStr(Field.GetValue(Languages))), Field.Name)
        Next
    End Sub

    <Fact>
    Public Sub SetSettingsLanguageStoresAndLoadsOnce()
        WriteLang("Deutsch", "Deutsch", "Hans", "Show_Name", "Zeigen")
        Lang = "Default"

        SetSettingsLanguage("Deutsch")
        Assert.Equal("Deutsch", StoredValue(RegistryPathMin, "Language"))
        Assert.Equal("Zeigen", Languages.Show_Name)

        ' Calling again with the same name leaves both the registry value and the loaded text
        ' untouched.
        Registry.CurrentUser.OpenSubKey(RegistryPathMin, True).SetValue("Language", "Other")
        Languages.Show_Name = "Unchanged"
        SetSettingsLanguage("Deutsch")
        Assert.Equal("Other", StoredValue(RegistryPathMin, "Language"))
        Assert.Equal("Unchanged", Languages.Show_Name)
    End Sub

    ''' <summary>
    ''' Two files that pass the text check: one is not well-formed XML, one lacks Email.
    ''' </summary>
    Private Sub WriteInvalidLangs()
        File.WriteAllText(Path.Combine(LanguagesFolder, "Broken.lang"), "<Language NativeName=""Broken"" Translator=""X"" Email=""e"">")
        File.WriteAllText(Path.Combine(LanguagesFolder, "NoMail.lang"), "<Language NativeName=""NoMail"" Translator=""X""></Language>")
    End Sub

    <Fact>
    Public Sub GetLanguageNameKeepsFileNameWithoutExtension()
        Assert.Equal("Deutsch", GetLanguageName("C:\App\Languages\Deutsch.lang"))
    End Sub
End Class
