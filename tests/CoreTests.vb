''' <summary>
''' Checks the hotkey core against real Windows state. Each test builds EvoKey entries through
''' NewHotKey, which also adds them to HotKeys so TestHost can unregister them afterwards. Results
''' are read from the registry through StoredValue and from the system hotkey table through Held.
''' TestHost deletes the program key before every test, so tests that store values call
''' CheckForErrors first; without it SaveToRegistry returns False. MyHandle is a fixed non-zero
''' handle, so every key registers under the same owner.
''' </summary>
Public Class CoreTests
    Inherits TestHost

    ''' <summary>
    ''' 6 is the Windows flag sum for Control plus Shift (2 + 4), stored back under the name
    ''' "Control + Shift + ".
    ''' </summary>
    Private Const ControlShift As Integer = 6

    Public Sub New()
        MyHandle = New IntPtr(77)
    End Sub

    Private Function NewHotKey(ByVal Name As String, ByVal Key As Keys, Optional ByVal Modifier As Integer = ControlShift, Optional ByVal Style As Integer = 4) As EvoKey
        Dim HotKey As New EvoKey(MyHandle, Name, Key, Modifier, "/bin/echo", "hello", Style)
        HotKeys.Add(HotKey)
        Return HotKey
    End Function

    <Fact>
    Public Sub NewEvoKeyRegistersCombinedModifiersAndNamesIt()
        ' Modifier 5 is Alt plus Shift (1 + 4). Style 2 reads as Maximized, whose
        ' ProcessWindowStyle value 3 sits in SaveTemplate before the modifier 5 and the code 69 of
        ' E.
        Dim HotKey As EvoKey = NewHotKey("Editor", Keys.E, 5, 2)

        Assert.True(Held(5, Keys.E))
        Assert.False(Held(ControlShift, Keys.E))
        Assert.Equal("Editor", HotKey.Name)
        Assert.Equal("Maximized", HotKey.StyleName)
        Assert.Equal(ProcessWindowStyle.Maximized, HotKey.State)
        Assert.Equal(Join({"Editor", "/bin/echo", "hello", "3", "5", "69", "Maximized", "Alt + Shift + ", "69"}, Dot), HotKey.SaveTemplate)
    End Sub

    <Fact>
    Public Sub ModifierNamesReadBackAsTheirNumbers()
        ' Names such as "Control + Shift + " end in the separator, so appending F7 gives shortcut
        ' text that ModifierNumber must parse back to the same value, for each of 1 to 8.
        For Modifier As Integer = 1 To 8
            Dim HotKey As EvoKey = NewHotKey("Key" & Modifier, Keys.F7, Modifier)
            Assert.Equal(Modifier, ModifierNumber(HotKey.ModifierName & "F7"))
        Next
    End Sub

    <Fact>
    Public Sub SaveToRegistryWritesEntryUnderProgramKey()
        CheckForErrors()
        Assert.True(NewHotKey("Editor", Keys.E).SaveToRegistry())

        Dim Entry As String = RegistryPathMin & "\Editor"
        Assert.Equal("/bin/echo", StoredValue(Entry, "Path"))
        Assert.Equal("hello", StoredValue(Entry, "Argument"))
        Assert.Equal(6, StoredValue(Entry, "Modifier"))
        Assert.Equal(69, StoredValue(Entry, "Key"))
        Assert.Equal(4, StoredValue(Entry, "Style"))
        Assert.Equal("Control + Shift + ", StoredValue(Entry, "ModifierName"))
        Assert.Equal("True", StoredValue(Entry, "Enabled"))
    End Sub

    <Fact>
    Public Sub SaveToRegistryWithoutProgramKeyFails()
        ' CheckForErrors is skipped here, so the program key that TestHost deleted stays absent.
        Assert.False(NewHotKey("Editor", Keys.E).SaveToRegistry())
    End Sub

    <Fact>
    Public Sub UnregisterAndReRegisterFreeAndTakeTheCombination()
        Dim HotKey As EvoKey = NewHotKey("Editor", Keys.E)
        HotKey.Unregister()
        Assert.False(Held(ControlShift, Keys.E))
        HotKey.ReRegister()
        Assert.True(Held(ControlShift, Keys.E))
    End Sub

    <Fact>
    Public Sub RegUnRegSwitchesHotKeyAndStoresEnabled()
        CheckForErrors()
        NewHotKey("Editor", Keys.E).SaveToRegistry()
        Dim Entry As String = RegistryPathMin & "\Editor"

        ' 0 is passed while Editor is the only hotkey added. Enabled is kept as the strings
        ' "False" and "True".
        RegUnReg(0, "Unregister", "Editor")
        Assert.False(Held(ControlShift, Keys.E))
        Assert.Equal("False", StoredValue(Entry, "Enabled"))

        RegUnReg(0, "Register", "Editor")
        Assert.True(Held(ControlShift, Keys.E))
        Assert.Equal("True", StoredValue(Entry, "Enabled"))
    End Sub

    <Fact>
    Public Sub DeleteHotKeyRemovesEntryAndFreesCombination()
        CheckForErrors()
        NewHotKey("Editor", Keys.E).SaveToRegistry()
        ' Gives DeleteHotKey a buffer line to blank, as the last assertion checks.
        Utilities.Buffer.Add("line")

        DeleteHotKey(0, "Editor")

        Assert.Null(Registry.CurrentUser.OpenSubKey(RegistryPathMin & "\Editor"))
        Assert.False(Held(ControlShift, Keys.E))
        Assert.Equal("", Utilities.Buffer(0))
    End Sub

    <Fact>
    Public Sub CheckForErrorsCreatesKeyAndReadsAutocomplete()
        CheckForErrors()
        Assert.Equal("Default", StoredValue(RegistryPathMin, "Language"))
        Assert.Equal("False", StoredValue(RegistryPathMin, "LoadWithWindows"))
        Assert.False(Autocomplete)

        Registry.CurrentUser.OpenSubKey(RegistryPathMin, True).SetValue("Autocomplete", "True")
        CheckForErrors()
        Assert.True(Autocomplete)
    End Sub

    <Fact>
    Public Sub GetHotKeysLoadsCompleteEntriesAndDeletesIncompleteOnes()
        CheckForErrors()
        Dim Saved As EvoKey = NewHotKey("Editor", Keys.E)
        Saved.SaveToRegistry()
        ' The combination is freed and the list emptied, so Held succeeds only if GetHotKeys
        ' registers the entry again from the registry.
        Saved.Unregister()
        HotKeys.Clear()
        Registry.CurrentUser.CreateSubKey(RegistryPathMin & "\Broken").SetValue("Name", "Broken")

        GetHotKeys()

        Assert.Equal("Editor", Assert.Single(HotKeys).Name)
        Assert.True(Held(ControlShift, Keys.E))
        ' The list line joins name, path, argument, full shortcut text, style name (style 4 reads
        ' as Normal), a 0 field and the enabled flag with Dot.
        Assert.Equal(Join({"Editor", "/bin/echo", "hello", "Control + Shift + E", "Normal", "0", "True"}, Dot), Assert.Single(Utilities.Buffer))
        Assert.Null(Registry.CurrentUser.OpenSubKey(RegistryPathMin & "\Broken"))
    End Sub

    <Fact>
    Public Sub RunStartsTarget()
        Dim Target As String = Path.Combine(Path.GetTempPath(), "evokeys-run-" & Guid.NewGuid().ToString("N"))

        Assert.True(Run("/bin/touch", Target, ProcessWindowStyle.Hidden))

        ' The target starts asynchronously, so the file is polled up to 50 times, 100 ms apart,
        ' for about five seconds.
        For Wait As Integer = 1 To 50
            If File.Exists(Target) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(Target))
        File.Delete(Target)
    End Sub

    <Fact>
    Public Sub ShortcutTextGivesNumbers()
        ' ModifierNumber uses its own numbering, giving 4 for Control + Alt. ModifierName drops
        ' the key and the final space, and KeyNumber ignores the letter's case.
        Assert.Equal(4, ModifierNumber("Control + Alt + E"))
        Assert.Equal("Control + Alt +", ModifierName("Control + Alt + E"))
        Assert.Equal(69, KeyNumber("Control + Alt + e"))
        Assert.Equal(Keys.E, Key(69))
    End Sub

    <Fact>
    Public Sub KeyNumberNamesLongerKeysBeforeShorterOnes()
        ' Each name overlaps a longer or shorter one, such as F1 and F10 or Down and PageDown.
        ' Values are compared as numbers because HanguelMode and HangulMode share one Keys value.
        Dim Names() As String = {"NumPad0", "NumPad1", "NumPad2", "NumPad3", "NumPad4", "NumPad5", "NumPad6", "NumPad7", "NumPad8", "NumPad9",
            "BrowserBack", "OemBackslash", "OemClear", "SelectMedia", "LaunchApplication1", "LaunchApplication2",
            "Oemtilde", "IMENonconvert", "HanguelMode", "HangulMode", "F1", "F10", "Down", "PageDown"}
        For Each Name As String In Names
            Assert.True(CInt([Enum].Parse(GetType(Keys), Name)) = KeyNumber("Control + " & Name), Name)
        Next
    End Sub

    <Fact>
    Public Sub ClearNamesKeepsProgramName()
        Assert.Equal("app", ClearNames("C:\Tools\app.exe"))
    End Sub

    <Fact>
    Public Sub RunWithWindowsAddsAndRemovesStartupEntry()
        CheckForErrors()

        RunWithWindows(True)
        Assert.Equal(Application.ExecutablePath, StoredValue(RunKeyPath, "EvoKeys"))
        Assert.Equal("True", StoredValue(RegistryPathMin, "LoadWithWindows"))

        ' The second removal finds no Run entry and must leave LoadWithWindows at "False".
        RunWithWindows(False)
        RunWithWindows(False)
        Assert.Null(StoredValue(RunKeyPath, "EvoKeys"))
        Assert.Equal("False", StoredValue(RegistryPathMin, "LoadWithWindows"))
    End Sub

    <Fact>
    Public Sub AutocompletesStoresChoice()
        CheckForErrors()
        Autocompletes(True)
        Assert.True(Autocomplete)
        Assert.Equal("True", StoredValue(RegistryPathMin, "Autocomplete"))
        Autocompletes(False)
        Assert.False(Autocomplete)
        Assert.Equal("False", StoredValue(RegistryPathMin, "Autocomplete"))
    End Sub
End Class
