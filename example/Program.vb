''' <summary>
''' Does the tray program's part: loads the texts, saves one hotkey from the command line,
''' lists the stored hotkeys and starts the new entry's target.
''' Usage: Example name "Control + Alt + E" path [arguments]
''' </summary>
Module Program
    Function Main(ByVal Args() As String) As Integer
        If Args.Length < 3 Then
            Console.Error.WriteLine("Usage: Example name ""Control + Alt + E"" path [arguments]")
            Return 2
        End If

        CheckForErrors()
        GetLanguages()
        If Lang = "Default" Then
            GetLanguage()
        Else
            GetLanguage(Application.StartupPath & "\Languages\" & Lang & ".lang")
        End If

        ' A console program has no window: Windows then ties the hotkey to the thread.
        MyHandle = IntPtr.Zero
        Dim Shortcut As String = Args(1)
        Dim NewKey As New EvoKey(MyHandle, Args(0), Key(KeyNumber(Shortcut)), ModifierNumber(Shortcut), Args(2), If(Args.Length > 3, Args(3), ""))
        NewKey.SaveToRegistry()
        GetHotKeys()

        Utilities.FileError = Languages.All_FileError
        Utilities.FileErrorSpecial = Languages.All_FileErrorSpecial

        Console.WriteLine(String.Join(" | ", Languages.Show_List_Column1, Languages.Show_List_Column2, Languages.Show_List_Column3, Languages.Show_List_Column4, Languages.Show_List_Column5))
        For Each Line As String In Utilities.Buffer
            Console.WriteLine(String.Join(" | ", Split(Line, Dot), 0, 5))
        Next

        Return If(Run(NewKey.Path, NewKey.Arg, NewKey.State), 0, 1)
    End Function
End Module
