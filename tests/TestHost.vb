<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the tray program's host for each test: a clean Software\EvoKeys, the Run key that
''' every Windows has, empty hotkey lists; and it removes what the test made.
''' </summary>
Public MustInherit Class TestHost
    Implements IDisposable

    Protected Const RunKeyPath As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Protected ReadOnly LanguagesFolder As String = Path.Combine(Application.StartupPath, "Languages")
    ''' <summary>
    ''' The topmost key of the Run key's path that the test makes, if one was missing.
    ''' </summary>
    Private ReadOnly MadeKey As String

    Protected Sub New()
        Registry.CurrentUser.DeleteSubKeyTree(RegistryPathMin, False)
        Dim Parts() As String = Split(RunKeyPath, "\")
        For I As Integer = 1 To Parts.Length
            MadeKey = Join(Parts.Take(I).ToArray(), "\")
            If Registry.CurrentUser.OpenSubKey(MadeKey) Is Nothing Then Exit For
            MadeKey = Nothing
        Next
        Registry.CurrentUser.CreateSubKey(RunKeyPath)
        HotKeys.Clear()
        Utilities.Buffer.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each HotKey As EvoKey In HotKeys
            HotKey.Unregister()
        Next
        Registry.CurrentUser.DeleteSubKeyTree(RegistryPathMin, False)
        If MadeKey IsNot Nothing Then Registry.CurrentUser.DeleteSubKeyTree(MadeKey, False)
        If Directory.Exists(LanguagesFolder) Then Directory.Delete(LanguagesFolder, True)
    End Sub

    Protected Function StoredValue(ByVal SubKey As String, ByVal Name As String) As Object
        Return Registry.CurrentUser.OpenSubKey(SubKey).GetValue(Name)
    End Function

    Protected Sub WriteLang(ByVal Name As String, ByVal NativeName As String, ByVal Translator As String, ByVal ParamArray Items() As String)
        Directory.CreateDirectory(LanguagesFolder)
        Dim Text As String = "<Language NativeName=""" & NativeName & """ Translator=""" & Translator & """ Email=""t@mail.example"">"
        For I As Integer = 0 To Items.Length - 1 Step 2
            Text &= "<LanguageItem Tag=""" & Items(I) & """>" & Items(I + 1) & "</LanguageItem>"
        Next
        File.WriteAllText(Path.Combine(LanguagesFolder, Name & ".lang"), Text & "</Language>")
    End Sub

    ''' <summary>
    ''' Asks for the combination as another Windows program would; True when it is refused.
    ''' </summary>
    Protected Function Held(ByVal Modifiers As Integer, ByVal Key As Keys) As Boolean
        Dim OtherWindow As New IntPtr(4242)
        If Not RegisterHotKey(OtherWindow, 1, Modifiers, Key) Then Return True
        UnregisterHotKey(OtherWindow, 1)
        Return False
    End Function

    Private Declare Auto Function RegisterHotKey Lib "user32" (ByVal HWnd As IntPtr, ByVal ID As Int32, ByVal SpecialKey As Int32, ByVal Key As Int32) As Boolean
    Private Declare Auto Function UnregisterHotKey Lib "user32" (ByVal HWnd As IntPtr, ByVal ID As Int32) As Boolean
End Class
