' Represents one global hotkey tied to a path, arguments and window style. The constructor turns
' menu numbers for the window style and the modifier into a ProcessWindowStyle and a user32
' modifier mask. It then registers the hotkey against a window handle under a new process-wide ID,
' and keeps display names plus a joined save string. SaveToRegistry writes the same settings,
' using the menu numbers, under HKCU\Software\EvoKeys\<name>. Unregister and ReRegister toggle the
' hotkey with the stored handle and ID, and the properties only expose stored values.
Imports Microsoft.Win32
Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class EvoKey
    Private TheID As Integer
    Private HWnd As IntPtr
    Private aModifier As Modifier                                               'Global variables
    Private TheKey As Keys
    Private TheSpecialCharacter As Integer
    Private Character As Integer
    Private ThePath As String
    Private TheState As ProcessWindowStyle
    Private TheArg As String
    Private TheName As String
    Private TheStyle As ProcessWindowStyle
    Private TheStyleName As String
    Private TheModifierName As String
    Private Save As String

    Private ModifierNr As Integer                                               'To write the settings to the registry
    Private StyleNr As Integer

    Enum Modifier
        AltKey = 1                                                              ' Use one of the Alt, Control, Shift, or Win
        ControlKey = 2                                                          ' modifier constants as the SpecialKey
        ShiftKey = 4                                                            ' parameter. The MOD_WIN constant is only
        WinKey = 8                                                              ' supported under Windows 98 and Windows NT
    End Enum                                                                    ' 4.0 and later.

    ''' <summary>
    ''' Style 1 to 4 picks Hidden, Maximized, Minimized and Normal, which is not the
    ''' ProcessWindowStyle numbering: Style 2 gives Maximized, whose enum value is 3. A Style
    ''' outside 1 to 4 leaves aState at its default, Normal, with an empty style name and StyleNr 0.
    ''' </summary>
    Public Sub New(ByVal Handle As IntPtr, ByVal aName As String, ByVal Key As Keys, ByVal Modifiers As Integer, ByVal aPath As String, Optional ByVal Arguments As String = "", Optional ByVal Style As Integer = 4)
        ' LastID is shared, so each instance takes the next ID starting at 1, and IDs are not
        ' reused even after Unregister.
        LastID += 1
        Dim aState As ProcessWindowStyle                                        '
        Dim aStyleName As String = ""                                           'To name the style
        Dim aModifierName As String = ""                                        'To name the modifier
        Select Case Style                                                       'What kind of window style? (In menu)
            Case 1
                aState = ProcessWindowStyle.Hidden
                aStyleName = "Hidden"
                StyleNr = 1
            Case 2
                aState = ProcessWindowStyle.Maximized
                aStyleName = "Maximized"
                StyleNr = 2
            Case 3
                aState = ProcessWindowStyle.Minimized
                aStyleName = "Minimized"
                StyleNr = 3
            Case 4
                aState = ProcessWindowStyle.Normal
                aStyleName = "Normal"
                StyleNr = 4
        End Select

        ' Modifiers is a menu code, not a bit mask: code 4 becomes Control Or Alt = 2 + 1 = 3,
        ' code 7 becomes 7, and code 8 gives 0, a hotkey on the bare key. Codes outside 1 to 8
        ' also leave the mask at 0, but with ModifierNr 0 and an empty name.
        Select Case Modifiers                                                   'What kind of modfier do we have?
            Case 1
                Me.aModifier = Modifier.AltKey
                aModifierName = "Alt + "
                ModifierNr = 1
            Case 2
                Me.aModifier = Modifier.ControlKey
                aModifierName = "Control + "
                ModifierNr = 2
            Case 3
                Me.aModifier = Modifier.ShiftKey
                aModifierName = "Shift + "
                ModifierNr = 3
            Case 4
                Me.aModifier = Modifier.ControlKey Or Modifier.AltKey
                aModifierName = "Control + Alt + "
                ModifierNr = 4
            Case 5
                Me.aModifier = Modifier.AltKey Or Modifier.ShiftKey
                aModifierName = "Alt + Shift + "
                ModifierNr = 5
            Case 6
                Me.aModifier = Modifier.ControlKey Or Modifier.ShiftKey
                aModifierName = "Control + Shift + "
                ModifierNr = 6
            Case 7
                Me.aModifier = Modifier.AltKey Or Modifier.ControlKey Or Modifier.ShiftKey
                aModifierName = "Control + Alt + Shift + "
                ModifierNr = 7
            Case 8
                Me.aModifier = Nothing
                aModifierName = ""
                ModifierNr = 8
        End Select
        ' The object is built and keeps its ID whatever RegisterHotKey returns.
        RegisterHotKey(Handle, LastID, aModifier, Key)
        TheID = LastID
        HWnd = Handle                                                           'Handle to Form
        TheKey = Key                                                            'Key pressed
        TheState = aState                                                       'WIndow style of proces (FYI only)
        ThePath = aPath                                                         'Path (full) of batch file
        TheArg = Arguments                                                      'Arguments of Batch file (FYI only)
        TheName = aName                                                         'Given name (FYI only)
        TheStyleName = aStyleName                                               'Name of style
        TheModifierName = aModifierName                                         'Name of modifier
        TheStyle = aState                                                       'Style that was selected
        ' Unlike the registry values, this string holds the ProcessWindowStyle and the modifier
        ' mask rather than the menu numbers. The key appears twice, as the sixth and ninth fields,
        ' with all fields separated by Utilities.Dot.
        Save = aName & Utilities.Dot & aPath & Utilities.Dot & Arguments & Utilities.Dot & aState & Utilities.Dot & Me.aModifier & Utilities.Dot & Key & Utilities.Dot & aStyleName & Utilities.Dot & aModifierName & Utilities.Dot & Key 'For loading on start up
    End Sub
    ''' <summary>
    ''' HKCU\Software\EvoKeys must already exist: OpenSubKey returns Nothing for a missing key, so
    ''' the next call throws and the Catch turns that into False, as it does for any write failure.
    ''' </summary>
    Public Function SaveToRegistry() As Boolean
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
            ' The subkey is named after TheName, so two hotkeys with the same name share one key
            ' and a later save overwrites the earlier values.
            regKey.CreateSubKey(TheName).Close()                    'Create subkey

            regKey = Registry.CurrentUser.OpenSubKey("Software\EvoKeys\" & TheName, True)
            regKey.SetValue("Name", TheName)                        'Saving data
            regKey.SetValue("Path", ThePath)
            regKey.SetValue("Argument", TheArg)
            ' Modifier and Style are saved as the constructor's menu codes, so passing them back
            ' to New rebuilds the same mask and window style.
            regKey.SetValue("Modifier", ModifierNr)
            ' For an Integer-based enum such as Keys, GetHashCode yields the numeric key code;
            ' KeyName keeps the readable form.
            regKey.SetValue("Key", TheKey.GetHashCode)
            regKey.SetValue("Style", StyleNr)
            regKey.SetValue("ModifierName", TheModifierName)
            regKey.SetValue("StyleName", TheStyleName)
            regKey.SetValue("KeyName", TheKey.ToString)
            ' Enabled is written as the string True here even if the hotkey is currently
            ' unregistered.
            regKey.SetValue("Enabled", "True")
            regKey.Close()
            Return True                                             'Success!
        Catch ex As Exception
            Return False                                            'Failure :(
        End Try
    End Function 'saveToRegistry
    ''' <summary>
    ''' Uses the handle and ID saved in New, so it acts on the registration that this instance made.
    ''' </summary>
    Public Sub Unregister()                                         'Unregister hotkey
        UnregisterHotKey(HWnd, TheID)
    End Sub

    ''' <summary>
    ''' Registers again with the same handle, ID, mask and key, so a hotkey switched off by
    ''' Unregister returns unchanged without taking a new ID.
    ''' </summary>
    Public Sub ReRegister()                                         'Register hotkey
        RegisterHotKey(HWnd, TheID, aModifier, TheKey)
    End Sub

    ''' <summary>
    ''' The ID passed to RegisterHotKey, which Windows reports back when this hotkey fires.
    ''' </summary>
    Public ReadOnly Property ID() As Integer                        'ALL READ ONLY PROPERTIES
        Get
            Return TheID
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return ThePath
        End Get
    End Property

    Public ReadOnly Property Arg() As String
        Get
            Return TheArg
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return TheName
        End Get
    End Property

    Public ReadOnly Property State() As ProcessWindowStyle
        Get
            Return TheState
        End Get
    End Property

    Public ReadOnly Property StyleName() As String
        Get
            Return TheStyleName
        End Get
    End Property

    Public ReadOnly Property ModifierName() As String
        Get
            Return TheModifierName
        End Get
    End Property

    ''' <summary>
    ''' Returns the string built once in New; nothing changes it after construction.
    ''' </summary>
    Public ReadOnly Property SaveTemplate() As String
        Get
            Return Save
        End Get
    End Property

    ''' <summary>
    ''' Key receives the Keys value as its integer code, and SpecialKey receives the modifier mask;
    ''' Auto lets the runtime choose the character set.
    ''' </summary>
    Private Declare Auto Function RegisterHotKey Lib "user32" _
Alias "RegisterHotKey" _
(ByVal HWnd As IntPtr, _
ByVal ID As Int32, _
ByVal SpecialKey As Int32, _
ByVal Key As Int32) As Boolean

    Private Declare Auto Function UnregisterHotKey Lib "user32" _
Alias "UnregisterHotKey" _
(ByVal HWnd As IntPtr, _
ByVal ID As Int32) As Boolean

    Private Shared LastID As Integer
    Public Const WinHotKey As UInteger = 786UI
End Class
