' Holds shared state and helpers for keyboard shortcuts that launch programs: a list of EvoKey
' objects, a parallel list of display rows, and the settings key under the current user's registry
' hive that stores them. ModifierNumber, ModifierName and KeyNumber turn shortcut text such as
' "Control + Shift + F5" into a modifier code and a Keys value, and Run starts a program or
' reports that it failed. GetHotKeys enumerates whatever key Reg holds and passes MyHandle to each
' EvoKey. It therefore relies on MyHandle being set, and on CheckForErrors having run first so
' that Reg is left on the settings key. Every registry method reassigns the shared Reg field, so
' its value reflects only the most recent call.
Imports Microsoft.Win32
Public Module Utilities

#Region " Variables"
    ''' <summary>
    ''' Window handle given to every EvoKey that GetHotKeys creates; it must be set before
    ''' GetHotKeys runs.
    ''' </summary>
    Public MyHandle As IntPtr
    ''' <summary>
    ''' EvoKey objects in load order; a position here is the same position in Buffer and the ID
    ''' taken by DeleteHotKey and RegUnReg.
    ''' </summary>
    Public HotKeys As New List(Of EvoKey)
    ''' <summary>
    ''' Text rows paired with HotKeys by index, with fields joined by Dot; a deleted row becomes an
    ''' empty string rather than being removed, so later indexes stay valid.
    ''' </summary>
    Public Buffer As New List(Of String)
    ''' <summary>
    ''' Field separator for Buffer rows and CustomEvoKeys entries; anything reading them must split
    ''' on this whole three-character text.
    ''' </summary>
    Public Dot As String = "\|/"
    ''' <summary>
    ''' The same settings location written two ways, once with the hive name and once relative to
    ''' Registry.CurrentUser, which is how the methods below open it.
    ''' </summary>
    Public RegistryPath As String = "HKEY_CURRENT_USER\Software\EvoKeys"
    Public RegistryPathMin As String = "Software\EvoKeys"
    ''' <summary>
    ''' Autocomplete mirrors the registry value of the same name; CheckForErrors loads it and
    ''' Autocompletes keeps both in step.
    ''' </summary>
    Public Add, Edit, Sett, Abouts, Show, Updates, Autocomplete As Boolean
    ''' <summary>
    ''' Shared key reassigned by every registry method here; GetHotKeys reads subkey names from
    ''' whatever it holds at call time.
    ''' </summary>
    Public Reg As RegistryKey

    ' Information
    Public ProgramName As String = "EvoKeys "
    ''' <summary>
    ''' Name and version each end with a space, so concatenating name, version and build yields
    ''' space-separated text.
    ''' </summary>
    Public ProgramVersion As String = "0.2 "
    Public ProgramBuild As String = "(Build 703)"
    Public ProgramDeveloper() As String = {"Jane Doe"}
    Public ProgramDesign() As String = {"Jane Doe - Interface"}
    Public ProgramThanks() As String = {"SorceForge.net", "FreeHostia.com"}
    ' Information

    ' Error
    Public FileError As String = "The file/folder couldn't be found."
    ''' <summary>
    ''' Run shows this text under FileError, after a blank line, only when Special is set, which
    ''' turns the error box into a yes/no prompt.
    ''' </summary>
    Public FileErrorSpecial As String = "There is an online version. Would you like to check it out?"
    Public DeleteQuestion As String = "Are you sure you want to delete this HotKey ?"
    Public NoUpdate As String = "There are no updates for this application."
    ' Error

    ' Special Paths
    Public CustomEvoKeys() As String = {"My Computer" & Dot & "%windir%\Explorer.exe" & Dot & "/n,::{20D04FE0-3AEA-1069-A2D8-08002B30309D}", _
                    "My Documents" & Dot & "%windir%\Explorer.exe" & Dot & "/n,::{450D8FBA-AD25-11D0-98A8-0800361B1103}", _
                    "Control Panel" & Dot & "%windir%\Explorer.exe" & Dot & "/n,::{20D04FE0-3AEA-1069-A2D8-08002B30309D}\::{21EC2020-3AEA-1069-A2DD-08002B30309D}", _
                    "Command Prompt" & Dot & "CMD" & Dot & "", _
                    "Shutdown" & Dot & "Shutdown" & Dot & "-s", _
                    "Restart" & Dot & "Shutdown" & Dot & "-r", _
                    "Logoff" & Dot & "Shutdown" & Dot & "-l", _
                    "Hibernate-Standby" & Dot & "%windir%\rundll32.exe" & Dot & "PowrProf.dll SetSuspendState", _
                    "Switch User-Lock" & Dot & "%windir%\rundll32.exe" & Dot & "user32.dll, LockWorkStation"}
    ' Special Paths
#End Region

#Region " Subs and Functions"
    ' Run
    ' Find Special Case
    Public Function Run(ByVal Path As String, Optional ByVal Arg As String = "", _
                        Optional ByVal Style As ProcessWindowStyle = ProcessWindowStyle.Normal, Optional ByVal Special As Boolean = False) As Boolean
        ' Starts Path with Arg and the requested window style, and returns True once Start
        ' returns; any exception from these steps is caught below and produces an error dialog and
        ' a False result.
        Try
            Dim PSS As New Process
            PSS.StartInfo.FileName = Path
            PSS.StartInfo.Arguments = Arg
            PSS.StartInfo.WindowStyle = Style
            PSS.Start()
            Return True
        Catch ex As Exception
            ' Without Special only the plain error is shown; with Special the user may open an
            ' online copy instead.
            If Not Special Then
                MsgBox(FileError, MsgBoxStyle.Critical, "Error")
            Else
                If MsgBox(FileError & ControlChars.NewLine & ControlChars.NewLine & FileErrorSpecial, MsgBoxStyle.YesNo, "Error") = MsgBoxResult.Yes Then
                    ' The online address is built by replacing the local Docs folder prefix with a
                    ' slash, so StartupPath & "\Docs\Guide.pdf" appends "/Guide.pdf" to the fixed
                    ' address. The nested call leaves Special False, so a second failure shows
                    ' only the plain error.
                    Run("http://updates.example/Files/Updates/EvoKeys" & Path.Replace(Application.StartupPath & "\Docs\", "/"))
                End If
            End If
            ' False is returned even when the user accepts the online fallback, because that
            ' outcome is not checked.
            Return False
        End Try
    End Function
    ' Run
    ' Find Special Case

    ' Modifier Number
    Public Function ModifierNumber(ByVal Keyx As String) As Integer
        ' Maps the modifier prefix to a code from 1 to 7. Longer combinations are tested first
        ' because Contains also matches their tails: "Control + Alt + Shift + X" contains "Alt +
        ' Shift + ", so testing that first would give 5 instead of 7. Matching is case-sensitive
        ' and needs the exact "Name + " spacing.
        If Keyx.Contains("Control + Alt + Shift + ") Then
            Return 7
        ElseIf Keyx.Contains("Control + Shift + ") Then
            Return 6
        ElseIf Keyx.Contains("Alt + Shift + ") Then
            Return 5
        ElseIf Keyx.Contains("Control + Alt + ") Then
            Return 4
        ElseIf Keyx.Contains("Shift + ") Then
            Return 3
        ElseIf Keyx.Contains("Control + ") Then
            Return 2
        ElseIf Keyx.Contains("Alt + ") Then
            Return 1
        Else
            ' No recognised prefix yields 8, for example a bare "F5" or lower-case "control + f5".
            Return 8
        End If
    End Function
    ''' <summary>
    ''' Drops the last "+"-separated piece to leave the modifier text. "Control + Alt + F5" splits
    ''' into "Control ", " Alt " and " F5", and removing " F5" returns "Control + Alt +". Without
    ''' any "+", the last piece is the whole string, so the result is empty. Replace removes every
    ''' occurrence of that piece.
    ''' </summary>
    Public Function ModifierName(ByVal Keyx As String) As String
        Return Keyx.Replace(Split(Keyx, "+")(Split(Keyx, "+").Length - 1), "")
    End Function
    ' Modifier Number

    ' Key Number
    Public Function KeyNumber(ByVal Keyx As String) As Integer
        ' Upper-casing makes every test below case-insensitive, including the "CONTROL + ", "SHIFT
        ' + " and "ALT + " prefixes that some branches strip.
        Keyx = Keyx.ToUpper
        ' Branches are tried in order and the first Contains match wins, so a longer name must
        ' come before any name inside it: BROWSERBACK and OEMBACKSLASH before BACK, OEMCLEAR
        ' before CLEAR, and NUMPAD0 to NUMPAD9 before D0 to D9, since "NUMPAD0" contains "D0".
        If Keyx.Contains("ADD") Then
            Return Keys.Add
        ElseIf Keyx.Contains("APPS") Then
            Return Keys.Apps
        ElseIf Keyx.Contains("ATTN") Then
            Return Keys.Attn
        ElseIf Keyx.Contains("BROWSERBACK") Then
            Return Keys.BrowserBack
        ElseIf Keyx.Contains("OEMBACKSLASH") Then
            Return Keys.OemBackslash
        ElseIf Keyx.Contains("BACK") Then
            Return Keys.Back
        ElseIf Keyx.Contains("BROWSERFAVORITES") Then
            Return Keys.BrowserFavorites
        ElseIf Keyx.Contains("BROWSERFORWARD") Then
            Return Keys.BrowserForward
        ElseIf Keyx.Contains("BROWSERHOME") Then
            Return Keys.BrowserHome
        ElseIf Keyx.Contains("BROWSERREFRESH") Then
            Return Keys.BrowserRefresh
        ElseIf Keyx.Contains("BROWSERSEARCH") Then
            Return Keys.BrowserSearch
        ElseIf Keyx.Contains("BROWSERSTOP") Then
            Return Keys.BrowserStop
        ElseIf Keyx.Contains("CANCEL") Then
            Return Keys.Cancel
        ElseIf Keyx.Contains("CAPITAL") Then
            Return Keys.Capital
        ElseIf Keyx.Contains("CAPSLOCK") Then
            Return Keys.CapsLock
        ElseIf Keyx.Contains("OEMCLEAR") Then
            Return Keys.OemClear
        ElseIf Keyx.Contains("CLEAR") Then
            Return Keys.Clear
        ElseIf Keyx.Contains("CRSEL") Then
            Return Keys.CrSel
        ElseIf Keyx.Contains("NUMPAD0") Then
            Return Keys.NumPad0
        ElseIf Keyx.Contains("NUMPAD1") Then
            Return Keys.NumPad1
        ElseIf Keyx.Contains("NUMPAD2") Then
            Return Keys.NumPad2
        ElseIf Keyx.Contains("NUMPAD3") Then
            Return Keys.NumPad3
        ElseIf Keyx.Contains("NUMPAD4") Then
            Return Keys.NumPad4
        ElseIf Keyx.Contains("NUMPAD5") Then
            Return Keys.NumPad5
        ElseIf Keyx.Contains("NUMPAD6") Then
            Return Keys.NumPad6
        ElseIf Keyx.Contains("NUMPAD7") Then
            Return Keys.NumPad7
        ElseIf Keyx.Contains("NUMPAD8") Then
            Return Keys.NumPad8
        ElseIf Keyx.Contains("NUMPAD9") Then
            Return Keys.NumPad9
        ElseIf Keyx.Contains("D0") Then
            Return Keys.D0
        ElseIf Keyx.Contains("D1") Then
            Return Keys.D1
        ElseIf Keyx.Contains("D2") Then
            Return Keys.D2
        ElseIf Keyx.Contains("D3") Then
            Return Keys.D3
        ElseIf Keyx.Contains("D4") Then
            Return Keys.D4
        ElseIf Keyx.Contains("D5") Then
            Return Keys.D5
        ElseIf Keyx.Contains("D6") Then
            Return Keys.D6
        ElseIf Keyx.Contains("D7") Then
            Return Keys.D7
        ElseIf Keyx.Contains("D8") Then
            Return Keys.D8
        ElseIf Keyx.Contains("D9") Then
            Return Keys.D9
        ElseIf Keyx.Contains("DECIMAL") Then
            Return Keys.Decimal
        ElseIf Keyx.Contains("DELETE") Then
            Return Keys.Delete
        ElseIf Keyx.Contains("DIVIDE") Then
            Return Keys.Divide
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "DOWN" Then
            Return Keys.Down
        ElseIf Keyx.Contains("END") Then
            Return Keys.End
        ElseIf Keyx.Contains("ENTER") Then
            Return Keys.Enter
        ElseIf Keyx.Contains("ERASEEOF") Then
            Return Keys.EraseEof
        ElseIf Keyx.Contains("ESCAPE") Then
            Return Keys.Escape
        ElseIf Keyx.Contains("EXECUTE") Then
            Return Keys.Execute
        ElseIf Keyx.Contains("EXSEL") Then
            Return Keys.ExSel
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "F1" Then
            Return Keys.F1
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "F2" Then
            Return Keys.F2
        ElseIf Keyx.Contains("F3") Then
            Return Keys.F3
        ElseIf Keyx.Contains("F4") Then
            Return Keys.F4
        ElseIf Keyx.Contains("F5") Then
            Return Keys.F5
        ElseIf Keyx.Contains("F6") Then
            Return Keys.F6
        ElseIf Keyx.Contains("F7") Then
            Return Keys.F7
        ElseIf Keyx.Contains("F8") Then
            Return Keys.F8
        ElseIf Keyx.Contains("F9") Then
            Return Keys.F9
        ElseIf Keyx.Contains("F10") Then
            Return Keys.F10
        ElseIf Keyx.Contains("F11") Then
            Return Keys.F11
        ElseIf Keyx.Contains("F12") Then
            Return Keys.F12
        ElseIf Keyx.Contains("F13") Then
            Return Keys.F13
        ElseIf Keyx.Contains("F14") Then
            Return Keys.F14
        ElseIf Keyx.Contains("F15") Then
            Return Keys.F15
        ElseIf Keyx.Contains("F16") Then
            Return Keys.F16
        ElseIf Keyx.Contains("F17") Then
            Return Keys.F17
        ElseIf Keyx.Contains("F18") Then
            Return Keys.F18
        ElseIf Keyx.Contains("F19") Then
            Return Keys.F19
        ElseIf Keyx.Contains("F20") Then
            Return Keys.F20
        ElseIf Keyx.Contains("F21") Then
            Return Keys.F21
        ElseIf Keyx.Contains("F22") Then
            Return Keys.F22
        ElseIf Keyx.Contains("F23") Then
            Return Keys.F23
        ElseIf Keyx.Contains("F24") Then
            Return Keys.F24
        ElseIf Keyx.Contains("FINALMODE") Then
            Return Keys.FinalMode
        ElseIf Keyx.Contains("HANGUELMODE") Then
            Return Keys.HanguelMode
        ElseIf Keyx.Contains("HANGULMODE") Then
            Return Keys.HangulMode
        ElseIf Keyx.Contains("HANJAMODE") Then
            Return Keys.HanjaMode
        ElseIf Keyx.Contains("HELP") Then
            Return Keys.Help
        ElseIf Keyx.Contains("HOME") Then
            Return Keys.Home
        ElseIf Keyx.Contains("IMEACCEPT") Then
            Return Keys.IMEAccept
        ElseIf Keyx.Contains("IMEACEEPT") Then
            Return Keys.IMEAccept
        ElseIf Keyx.Contains("IMECONVERT") Then
            Return Keys.IMEConvert
        ElseIf Keyx.Contains("IMEMODECHANGE") Then
            Return Keys.IMEModeChange
        ElseIf Keyx.Contains("IMENONCONVERT") Then
            Return Keys.IMENonconvert
        ElseIf Keyx.Contains("INSERT") Then
            Return Keys.Insert
        ElseIf Keyx.Contains("JUNJAMODE") Then
            Return Keys.JunjaMode
        ElseIf Keyx.Contains("KANAMODE") Then
            Return Keys.KanaMode
        ElseIf Keyx.Contains("KANJIMODE") Then
            Return Keys.KanjiMode
        ElseIf Keyx.Contains("LAUNCHAPPLICATION1") Then
            Return Keys.LaunchApplication1
        ElseIf Keyx.Contains("LAUNCHAPPLICATION2") Then
            Return Keys.LaunchApplication2
        ElseIf Keyx.Contains("LAUNCHMAIL") Then
            Return Keys.LaunchMail
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "LEFT" Then
            Return Keys.Left
        ElseIf Keyx.Contains("LINEFEED") Then
            Return Keys.LineFeed
        ElseIf Keyx.Contains("LMENU") Then
            Return Keys.LMenu
        ElseIf Keyx.Contains("MEDIANEXTTRACK") Then
            Return Keys.MediaNextTrack
        ElseIf Keyx.Contains("MEDIAPLAYPAUSE") Then
            Return Keys.MediaPlayPause
        ElseIf Keyx.Contains("MEDIAPREVIOUSTRACK") Then
            Return Keys.MediaPreviousTrack
        ElseIf Keyx.Contains("MEDIASTOP") Then
            Return Keys.MediaStop
        ElseIf Keyx.Contains("MULTIPLY") Then
            Return Keys.Multiply
        ElseIf Keyx.Contains("NEXT") Then
            Return Keys.Next
        ElseIf Keyx.Contains("NONAME") Then
            Return Keys.NoName
        ElseIf Keyx.Contains("NONE") Then
            Return Keys.None
        ElseIf Keyx.Contains("NUMLOCK") Then
            Return Keys.NumLock
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "OEM1" Then
            Return Keys.Oem1
        ElseIf Keyx.Contains("OEM102") Then
            Return Keys.Oem102
        ElseIf Keyx.Contains("OEM2") Then
            Return Keys.Oem2
        ElseIf Keyx.Contains("OEM3") Then
            Return Keys.Oem3
        ElseIf Keyx.Contains("OEM4") Then
            Return Keys.Oem4
        ElseIf Keyx.Contains("OEM5") Then
            Return Keys.Oem5
        ElseIf Keyx.Contains("OEM6") Then
            Return Keys.Oem6
        ElseIf Keyx.Contains("OEM7") Then
            Return Keys.Oem7
        ElseIf Keyx.Contains("OEM8") Then
            Return Keys.Oem8
        ElseIf Keyx.Contains("OEMCLOSEBRACKETS") Then
            Return Keys.OemCloseBrackets
        ElseIf Keyx.Contains("OEMCOMMA") Then
            Return Keys.OemComma
        ElseIf Keyx.Contains("OEMMINUS") Then
            Return Keys.OemMinus
        ElseIf Keyx.Contains("OEMOPENBRACKETS") Then
            Return Keys.OemOpenBrackets
        ElseIf Keyx.Contains("OEMPERIOD") Then
            Return Keys.OemPeriod
        ElseIf Keyx.Contains("OEMPIPE") Then
            Return Keys.OemPipe
        ElseIf Keyx.Contains("OEMPLUS") Then
            Return Keys.OemPlus
        ElseIf Keyx.Contains("OEMQUESTION") Then
            Return Keys.OemQuestion
        ElseIf Keyx.Contains("OEMQUOTES") Then
            Return Keys.OemQuotes
        ElseIf Keyx.Contains("OEMSEMICOLON") Then
            Return Keys.OemSemicolon
        ElseIf Keyx.Contains("OEMTILDE") Then
            Return Keys.Oemtilde
        ElseIf Keyx.Contains("PA1") Then
            Return Keys.Pa1
        ElseIf Keyx.Contains("PACKET") Then
            Return Keys.Packet
        ElseIf Keyx.Contains("PAGEDOWN") Then
            Return Keys.PageDown
        ElseIf Keyx.Contains("PAGEUP") Then
            Return Keys.PageUp
        ElseIf Keyx.Contains("PAUSE") Then
            Return Keys.Pause
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "PLAY" Then
            Return Keys.Play
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "PRINT" Then
            Return Keys.Print
        ElseIf Keyx.Contains("PRINTSCREEN") Then
            Return Keys.PrintScreen
        ElseIf Keyx.Contains("PRIOR") Then
            Return Keys.Prior
        ElseIf Keyx.Contains("PROCESSKEY") Then
            Return Keys.ProcessKey
        ElseIf Keyx.Contains("RETURN") Then
            Return Keys.Return
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "RIGHT" Then
            Return Keys.Right
        ElseIf Keyx.Contains("RMENU") Then
            Return Keys.RMenu
        ElseIf Keyx.Contains("SCROLL") Then
            Return Keys.Scroll
        ElseIf Keyx.Contains("SELECTMEDIA") Then
            Return Keys.SelectMedia
        ElseIf Keyx.Contains("SELECT") Then
            Return Keys.Select
        ElseIf Keyx.Contains("SEPARATOR") Then
            Return Keys.Separator
        ElseIf Keyx.Contains("SLEEP") Then
            Return Keys.Sleep
        ElseIf Keyx.Contains("SNAPSHOT") Then
            Return Keys.Snapshot
        ElseIf Keyx.Contains("SPACE") Then
            Return Keys.Space
        ElseIf Keyx.Contains("SUBTRACT") Then
            Return Keys.Subtract
        ElseIf Keyx.Contains("TAB") Then
            Return Keys.Tab
        ElseIf Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "") = "UP" Then
            Return Keys.Up
        ElseIf Keyx.Contains("VOLUMEDOWN") Then
            Return Keys.VolumeDown
        ElseIf Keyx.Contains("VOLUMEMUTE") Then
            Return Keys.VolumeMute
        ElseIf Keyx.Contains("VOLUMEUP") Then
            Return Keys.VolumeUp
        ElseIf Keyx.Contains("ZOOM") Then
            Return Keys.Zoom
        Else
            ' Fallback for a single character: after the modifiers are stripped, Asc returns the
            ' code of the first character. "Control + A" gives 65, which equals Keys.A, and "5"
            ' gives 53, which equals Keys.D5. An empty remainder makes Asc throw.
            Return Asc(Keyx.Replace("CONTROL + ", "").Replace("SHIFT + ", "").Replace("ALT + ", "").ToUpper)
        End If
    End Function
    ''' <summary>
    ''' Converts the stored integer to Keys by implicit conversion; any value is accepted, even one
    ''' with no named member.
    ''' </summary>
    Public Function Key(ByVal Keyx As Integer) As Keys
        Return Keyx
    End Function
    ' Key Number

    Public Function ClearNames(ByVal Name As String) As String
        ' Keeps the last backslash-separated segment and drops ".exe", so "C:\Tools\calc.exe"
        ' gives "calc"; Replace is case-sensitive, so ".EXE" stays.
        Dim Names() As String = Split(Name, "\")

        Return Names(Names.Length - 1).Replace(".exe", "")
    End Function

    ' Check for errors in registry
    Public Sub CheckForErrors()
        ' Opening Software for writing and calling CreateSubKey ensures the settings key exists
        ' before it is reopened for writing; CreateSubKey on an existing key simply opens it.
        Reg = Registry.CurrentUser.OpenSubKey("Software", True)
        Reg.CreateSubKey("EvoKeys")
        Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
        ' A missing value reads as Nothing, which compares equal to "", so only absent or empty
        ' settings receive defaults and existing ones are kept.
        If CStr(Reg.GetValue("Language")) = "" Then Reg.SetValue("Language", "Default")
        If CStr(Reg.GetValue("LoadWithWindows")) = "" Then Reg.SetValue("LoadWithWindows", "False")
        If CStr(Reg.GetValue("Autocomplete")) = "" Then Reg.SetValue("Autocomplete", "False")
        ' The stored "True"/"False" text is converted to Boolean here, and Reg is left on the
        ' settings key that GetHotKeys enumerates.
        Autocomplete = Reg.GetValue("Autocomplete")
    End Sub
    ' Check for errors in registry

    ' Get HotKey from Registry 
    ' HotKeys CollectionIndex
    Public Sub GetHotKeys()
        Dim I As Integer
        Dim STR As String
        ' The subkey names are fetched once when the loop starts, so reassigning Reg inside the
        ' loop does not change which entries are visited.
        For Each STR In Reg.GetSubKeyNames
            Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys\" & STR, False)
            ' Name, Key, Modifier, Path and Style are required, while Argument may be absent. A
            ' subkey missing any required value is deleted through a writable handle to its
            ' parent.
            If CStr(Reg.GetValue("Name")) = "" Or CStr(Reg.GetValue("Key")) = "" Or CStr(Reg.GetValue("Modifier")) = "" Or CStr(Reg.GetValue("Path")) = "" Or CStr(Reg.GetValue("Style")) = "" Then
                Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
                Reg.DeleteSubKey(STR)
            Else
                ' The EvoKey receives the key, modifier and style read back as integers; the
                ' matching Buffer row uses the stored display names instead.
                HotKeys.Add(New EvoKey(MyHandle, CStr(Reg.GetValue("Name")), Key(CInt(Reg.GetValue("Key"))), CInt(Reg.GetValue("Modifier")), CStr(Reg.GetValue("Path")), CStr(Reg.GetValue("Argument")), CInt(Reg.GetValue("Style"))))
                Buffer.Add(CStr(Reg.GetValue("Name")) & Dot & CStr(Reg.GetValue("Path")) & Dot & CStr(Reg.GetValue("Argument")) & Dot & _
                           CStr(Reg.GetValue("ModifierName")) & CStr(Reg.GetValue("KeyName")) & Dot & CStr(Reg.GetValue("StyleName")) & Dot & I & Dot & CStr(Reg.GetValue("Enabled")))
                I += 1
            End If
        Next
    End Sub
    ' Get HotKey from Registry 
    ' HotKeys CollectionIndex
#End Region

#Region " RunWithWindows "
    Public Sub RunWithWindows(ByVal Runing As Boolean)
        If Runing Then
            ' Writing the executable path under the current user's Run key makes Windows start the
            ' program at logon; LoadWithWindows records the choice in the program's own settings.
            Reg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
            Reg.SetValue("EvoKeys", Application.ExecutablePath)
            Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
            Reg.SetValue("LoadWithWindows", "True")
        Else
            Reg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
            ' DeleteValue throws when the value is absent; the empty handler lets disabling
            ' succeed even if startup was never enabled.
            Try
                Reg.DeleteValue("EvoKeys")
            Catch ex As Exception

            End Try
            ' Reopening the key here leaves Reg on the settings key in both branches.
            Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
            Reg.SetValue("LoadWithWindows", "False")
        End If
    End Sub
#End Region

#Region " Autocomplete "
    Public Sub Autocompletes(ByVal Complete As Boolean)
        ' Updates the in-memory flag and the stored text together, so the next CheckForErrors
        ' reads back the same setting.
        Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
        If Complete Then
            Autocomplete = True
            Reg.SetValue("Autocomplete", "True")
        Else
            Autocomplete = False
            Reg.SetValue("Autocomplete", "False")
        End If
    End Sub
#End Region

#Region " HotKey Functions "
    ''' <summary>
    ''' Name is the subkey under the settings key, and ID is the shared index into HotKeys and
    ''' Buffer. The registry entry is removed first. The EvoKey stays in HotKeys, unregistered, and
    ''' its Buffer row becomes empty, so the indexes of later entries do not shift.
    ''' </summary>
    Public Sub DeleteHotKey(ByVal ID As Integer, ByVal Name As String)
        Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
        Reg.DeleteSubKey(Name)
        HotKeys(ID).Unregister()
        Buffer(ID) = ""
    End Sub
    ''' <summary>
    ''' Type must be exactly "Register" or "Unregister"; any other text only opens the key and
    ''' changes nothing. Enabled is saved as text and is the same field GetHotKeys places at the end
    ''' of each Buffer row.
    ''' </summary>
    Public Sub RegUnReg(ByVal ID As Integer, ByVal Type As String, ByVal Name As String)
        Reg = Registry.CurrentUser.OpenSubKey("Software\EvoKeys\" & Name, True)
        Select Case Type
            Case "Register"
                HotKeys(ID).ReRegister()
                Reg.SetValue("Enabled", "True")
            Case "Unregister"
                HotKeys(ID).Unregister()
                Reg.SetValue("Enabled", "False")

        End Select
    End Sub
#End Region

End Module
