' Holds the program's interface texts and loads them either from built-in English defaults or from
' an XML .lang file in the Languages folder under Application.StartupPath. GetLanguages lists the
' available files, builds the display entries in ProgramTranslator and reads the chosen language
' name from the current user's registry. SetSettingsLanguage stores a new choice there and then
' calls GetLanguage with that file's path. GetLanguage fills the shared Languages structure from
' LanguageItem elements, falling back to GetDefault when the path is empty, the file is missing or
' its header fails the checks. All state lives in public module fields, so forms read Languages
' only after one of these loaders has run.
Imports System.Xml.XPath
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

Public Module Language

#Region "Declarations"

    ''' <summary>
    ''' Single shared set of interface texts that forms read. Its String fields stay Nothing until
    ''' GetDefault or GetLanguage assigns them.
    ''' </summary>
    Public Languages As Lng
    ''' <summary>
    ''' One String field per translatable text. The field names match, character for character, the
    ''' Tag values that GetLanguage compares, so renaming a field means changing its Tag branch and
    ''' every .lang file that uses it.
    ''' </summary>
    Public Structure Lng
        Public All_OKButton As String
        Public All_CancelsButton As String
        Public All_DeleteQuestion As String
        Public All_FileError As String
        Public All_FileErrorSpecial As String
        Public All_NoUpdateText As String
        Public Tray_ExitMenu As String
        Public Tray_UpdateMenu As String
        Public Tray_OtherMenu As String
        Public Tray_LicenseMenu As String
        Public Tray_ReadMeMenu As String
        Public Tray_VersionHistoryMenu As String
        Public Tray_WebSiteMenu As String
        Public Tray_DonateMenu As String
        Public Show_Name As String
        Public Show_CustomMenu As String
        Public Show_DeleteMenu As String
        Public Show_UpdateMenu As String
        Public Show_List_Column1 As String
        Public Show_List_Column2 As String
        Public Show_List_Column3 As String
        Public Show_List_Column4 As String
        Public Show_List_Column5 As String
        Public Add_Name As String
        Public Edit_Name As String
        Public AddEdit_NameLabel As String
        Public AddEdit_PathLabel As String
        Public AddEdit_ParametersLabel As String
        Public AddEdit_EvoKeyLabel As String
        Public AddEdit_StyleGroupBox As String
        Public AddEdit_NormalRadioBox As String
        Public AddEdit_MaximizedRadioBox As String
        Public AddEdit_MinimizedRadioBox As String
        Public AddEdit_HiddenRadioBox As String
        Public AddEdit_FileButton As String
        Public AddEdit_FolderButton As String
        Public Update_Name As String
        Public Update_NameLabel As String
        Public Update_VersionLabel As String
        Public Update_NewVersionLabel As String
        Public Update_RelatedNews As String
        Public Update_ImportantNews As String
        Public Update_CheckButton As String
        Public Update_UpdateButton As String
        Public Settings_Name As String
        Public Settings_LanguageLabel As String
        Public Settings_WinCheckBox As String
        Public Settings_CompCheckBox As String
        Public About_Name As String
    End Structure

    ''' <summary>
    ''' Full paths of the *.lang files found directly in the Languages folder; subfolders are not
    ''' searched.
    ''' </summary>
    Public Langs As ReadOnlyCollection(Of String)
    ''' <summary>
    ''' Name of the selected language as kept in the registry value "Language", either a file name
    ''' without ".lang" or "Default".
    ''' </summary>
    Public Lang As String
    ''' <summary>
    ''' Registry key handle shared by every method here. GetLanguages opens it read-only when the
    ''' Languages folder exists; every other call site opens it writable before SetValue.
    ''' </summary>
    Public LReg As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' NativeName, Translator and Email describe the currently loaded language; GetLanguage resets
    ''' them to built-in values before reading any file.
    ''' </summary>
    Public Translator As String
    Public NativeName As String
    Public Email As String
    ''' <summary>
    ''' Starts with one element, so after ReDim Preserve in GetLanguages the first file's entry
    ''' lands at index 1 and index 0 stays Nothing.
    ''' </summary>
    Public ProgramTranslator(0) As String

#End Region

    ''' <summary>
    ''' Enumerates the language files and reads the stored choice, but does not load any texts;
    ''' GetLanguage does that. When the folder is missing it stores "Default" instead.
    ''' </summary>
    Public Function GetLanguages() As Boolean
        If IO.Directory.Exists(Application.StartupPath & "\Languages") = True Then
            Langs = My.Computer.FileSystem.GetFiles(Application.StartupPath & "\Languages", FileIO.SearchOption.SearchTopLevelOnly, "*.lang")
            ' Opened read-only because this branch only reads the value.
            LReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\EvoKeys", False)
            Lang = LReg.GetValue("Language")

            ' Each file is parsed here only to build its display entry; its LanguageItem texts are
            ' not read.
            For Each Item As String In Langs
                Dim xmlNav As XPathNavigator = Nothing
                Try
                    Dim xmlDoc As New XPathDocument(Item)
                    xmlNav = xmlDoc.CreateNavigator()
                    ' The predicate requires all three attributes, so a Language element missing
                    ' Email yields Nothing here, as does a document whose root element is not
                    ' named Language.
                    xmlNav = xmlNav.SelectSingleNode("Language[@NativeName and @Translator and @Email]")
                Catch ex As Xml.XmlException
                    ' A file that is not well-formed XML leaves xmlNav as Nothing.
                End Try
                ' Grows the array by exactly one per file, whether or not the file parsed.
                ' Example: starting from length 1, three files give length 4 with entries at
                ' indexes 1 to 3. A second call keeps growing the same array.
                ReDim Preserve ProgramTranslator(ProgramTranslator.Length)
                ' Each entry is "NativeName - Translator" with both attributes trimmed, for
                ' example "Deutsch - Name". The entries follow the order of Langs, and an invalid
                ' file keeps its slot as Nothing.
                If xmlNav IsNot Nothing Then ProgramTranslator(ProgramTranslator.Length - 1) = xmlNav.GetAttribute("NativeName", xmlNav.NamespaceURI).Trim & " - " & xmlNav.GetAttribute("Translator", xmlNav.NamespaceURI).Trim
            Next
        Else
            ' Without a Languages folder no file can be chosen, so the registry value is
            ' overwritten with "Default".
            LReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
            Lang = "Default"
            LReg.SetValue("Language", Lang)
        End If
    End Function

    ''' <summary>
    ''' Returns the last backslash-separated segment with every ".lang" removed. Example:
    ''' "C:\App\Languages\Deutsch.lang" gives "Deutsch". A path with no backslash returns the whole
    ''' string with ".lang" removed.
    ''' </summary>
    Function GetLanguageName(ByVal Path As String) As String
        Return Split(Path, "\")(Split(Path, "\").Length - 1).Replace(".lang", "")
    End Function

    ''' <summary>
    ''' Does nothing when Name equals the current Lang, so reselecting the active language neither
    ''' writes the registry nor reloads texts.
    ''' </summary>
    Sub SetSettingsLanguage(ByVal Name As String)
        If Lang <> Name Then
            LReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
            LReg.SetValue("Language", Name)
            Lang = Name
            ' For Name "Default" this builds a path to Default.lang; if that file does not exist
            ' GetLanguage writes "Default" again and uses GetDefault.
            GetLanguage(Application.StartupPath & "\Languages\" & Name & ".lang")
        End If
    End Sub

    ''' <summary>
    ''' Assigns every field of Languages its built-in English text, overwriting anything a previous
    ''' language file loaded. It does not touch NativeName, Translator or Email.
    ''' </summary>
    Sub GetDefault()
        Languages.All_OKButton = "OK"
        Languages.All_CancelsButton = "Cancel"
        Languages.All_DeleteQuestion = "Are you sure you want to delete this HotKey ?"
        Languages.All_FileError = "The file/folder couldn't be found."
        Languages.All_FileErrorSpecial = "There is an online version. Would you like to check it out?"
        Languages.All_NoUpdateText = "There are no updates for this application."
        Languages.Tray_ExitMenu = "Exit"
        Languages.Tray_UpdateMenu = "Update"
        Languages.Tray_OtherMenu = "Other"
        Languages.Tray_LicenseMenu = "License"
        Languages.Tray_ReadMeMenu = "ReadMe"
        Languages.Tray_VersionHistoryMenu = "Version History"
        Languages.Tray_WebSiteMenu = "Web Site"
        Languages.Tray_DonateMenu = "Donate"
        Languages.Show_Name = "Show"
        Languages.Show_DeleteMenu = "Delete"
        Languages.Show_CustomMenu = "CustomMenu"
        Languages.Show_UpdateMenu = "Update"
        Languages.Show_List_Column1 = "Name"
        Languages.Show_List_Column2 = "Path"
        Languages.Show_List_Column3 = "Parameters"
        Languages.Show_List_Column4 = "EvoKey"
        Languages.Show_List_Column5 = "Style"
        Languages.Add_Name = "Add"
        Languages.Edit_Name = "Edit"
        Languages.AddEdit_NameLabel = "Name :"
        Languages.AddEdit_PathLabel = "Path :"
        Languages.AddEdit_ParametersLabel = "Parameters :"
        Languages.AddEdit_EvoKeyLabel = "EvoKey :"
        Languages.AddEdit_StyleGroupBox = "Style :"
        Languages.AddEdit_NormalRadioBox = "Normal"
        Languages.AddEdit_MaximizedRadioBox = "Maximized"
        Languages.AddEdit_MinimizedRadioBox = "Minimized"
        Languages.AddEdit_HiddenRadioBox = "Hidden"
        Languages.AddEdit_FileButton = "File"
        Languages.AddEdit_FolderButton = "Folder"
        Languages.Update_Name = "Update"
        Languages.Update_NameLabel = "Name :"
        Languages.Update_VersionLabel = "Version :"
        Languages.Update_NewVersionLabel = "New Version :"
        Languages.Update_RelatedNews = "Related News :"
        Languages.Update_ImportantNews = "Important News :"
        Languages.Update_CheckButton = "Check"
        Languages.Update_UpdateButton = "Update"
        Languages.Settings_Name = "Settings"
        Languages.Settings_LanguageLabel = "Language :"
        Languages.Settings_WinCheckBox = "Load with Windows"
        Languages.Settings_CompCheckBox = "Autocomplete Names"
        Languages.About_Name = "About"
    End Sub

    ''' <summary>
    ''' Loads texts from the file at Path. An empty Path, the default, goes straight to GetDefault
    ''' without touching the registry.
    ''' </summary>
    Sub GetLanguage(Optional ByVal Path As String = "")

        ' Reset first, so every fallback branch below leaves the built-in values here. The one
        ' exception is the Else at the end of the attribute check, which keeps the values just
        ' read from the file.
        NativeName = "English"
        Translator = "Alex Morgan"
        Email = "alex.morgan@mail.example"

        If Path <> "" Then
            ' A missing file resets the stored choice to "Default" so the next start does not look
            ' for it again. The in-memory Lang is left unchanged here.
            If Not My.Computer.FileSystem.FileExists(Path) Then
                LReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
                LReg.SetValue("Language", "Default")
                GetDefault()
            Else
                ' Plain substring test on the raw text, done before any XML parsing. A file whose
                ' Language tag has another attribute first, or different spacing before
                ' NativeName, fails this test and is treated as invalid even if it is well-formed
                ' XML.
                If IO.File.ReadAllText(Path).Contains("<Language NativeName=") = False Then
                    ' Only this branch informs the user; the other fallbacks switch to the default
                    ' texts silently.
                    MsgBox("Because the selected language has an invalid language file, the Default language will be used", MsgBoxStyle.Information, "Invalid Language")
                    LReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\EvoKeys", True)
                    LReg.SetValue("Language", "Default")
                    GetDefault()
                Else
                    Dim xmlNav As XPathNavigator = Nothing
                    Try
                        Dim xmlDoc As New XPathDocument(Path)
                        xmlNav = xmlDoc.CreateNavigator()
                        xmlNav = xmlNav.SelectSingleNode("Language[@NativeName and @Translator and @Email]")
                    Catch ex As Xml.XmlException
                        ' A file that is not well-formed XML leaves xmlNav as Nothing.
                    End Try
                    ' A file that is not well-formed, or whose Language element lacks one of the
                    ' three attributes, uses the built-in texts and leaves the stored choice.
                    If xmlNav Is Nothing Then
                        GetDefault()
                        Exit Sub
                    End If

                    ' Trim removes surrounding whitespace, so an attribute of only spaces counts
                    ' as empty in the check below.
                    NativeName = xmlNav.GetAttribute("NativeName", xmlNav.NamespaceURI).Trim
                    Translator = xmlNav.GetAttribute("Translator", xmlNav.NamespaceURI).Trim
                    Email = xmlNav.GetAttribute("Email", xmlNav.NamespaceURI).Trim

                    ' Both NativeName and Translator must be non-empty after trimming; Email may
                    ' be empty. Failing files fall to GetDefault but keep the trimmed attribute
                    ' values assigned just above.
                    If NativeName.Length > 0 And Translator.Length > 0 Then

                        ' Selects only LanguageItem children of the Language element that carry a
                        ' Tag attribute; items without Tag and items nested deeper are skipped.
                        Dim i As XPathNodeIterator = xmlNav.Select("LanguageItem[@Tag]")
                        Dim xmlElmt As XPathNavigator
                        ' Fields are not cleared before this loop, so a Tag the file omits keeps
                        ' whatever Languages already held: the previous language's text, the
                        ' defaults, or Nothing if neither loader ran before.
                        While i.MoveNext()
                            xmlElmt = i.Current

                            Dim Tag As String = xmlElmt.GetAttribute("Tag", xmlElmt.NamespaceURI)
                            ' Value is the element's full text content including any descendant
                            ' text, taken without trimming.
                            Dim Value As String = xmlElmt.Value

                            ' Tags are matched by exact string comparison. Unknown tags are
                            ' ignored, and when a tag appears twice the later element's text wins
                            ' because it is assigned last.
                            If Tag = "All_OKButton" Then
                                Languages.All_OKButton = Value
                            ElseIf Tag = "All_CancelsButton" Then
                                Languages.All_CancelsButton = Value
                            ElseIf Tag = "All_DeleteQuestion" Then
                                Languages.All_DeleteQuestion = Value
                            ElseIf Tag = "All_FileError" Then
                                Languages.All_FileError = Value
                            ElseIf Tag = "All_FileErrorSpecial" Then
                                Languages.All_FileErrorSpecial = Value
                            ElseIf Tag = "All_NoUpdateText" Then
                                Languages.All_NoUpdateText = Value
                            ElseIf Tag = "Tray_ExitMenu" Then
                                Languages.Tray_ExitMenu = Value
                            ElseIf Tag = "Tray_UpdateMenu" Then
                                Languages.Tray_UpdateMenu = Value
                            ElseIf Tag = "Tray_OtherMenu" Then
                                Languages.Tray_OtherMenu = Value
                            ElseIf Tag = "Tray_LicenseMenu" Then
                                Languages.Tray_LicenseMenu = Value
                            ElseIf Tag = "Tray_ReadMeMenu" Then
                                Languages.Tray_ReadMeMenu = Value
                            ElseIf Tag = "Tray_VersionHistoryMenu" Then
                                Languages.Tray_VersionHistoryMenu = Value
                            ElseIf Tag = "Tray_WebSiteMenu" Then
                                Languages.Tray_WebSiteMenu = Value
                            ElseIf Tag = "Tray_DonateMenu" Then
                                Languages.Tray_DonateMenu = Value
                            ElseIf Tag = "Show_Name" Then
                                Languages.Show_Name = Value
                            ElseIf Tag = "Show_DeleteMenu" Then
                                Languages.Show_DeleteMenu = Value
                            ElseIf Tag = "Show_CustomMenu" Then
                                Languages.Show_CustomMenu = Value
                            ElseIf Tag = "Show_UpdateMenu" Then
                                Languages.Show_UpdateMenu = Value
                            ElseIf Tag = "Show_List_Column1" Then
                                Languages.Show_List_Column1 = Value
                            ElseIf Tag = "Show_List_Column2" Then
                                Languages.Show_List_Column2 = Value
                            ElseIf Tag = "Show_List_Column3" Then
                                Languages.Show_List_Column3 = Value
                            ElseIf Tag = "Show_List_Column4" Then
                                Languages.Show_List_Column4 = Value
                            ElseIf Tag = "Show_List_Column5" Then
                                Languages.Show_List_Column5 = Value
                            ElseIf Tag = "Add_Name" Then
                                Languages.Add_Name = Value
                            ElseIf Tag = "Edit_Name" Then
                                Languages.Edit_Name = Value
                            ElseIf Tag = "AddEdit_NameLabel" Then
                                Languages.AddEdit_NameLabel = Value
                            ElseIf Tag = "AddEdit_PathLabel" Then
                                Languages.AddEdit_PathLabel = Value
                            ElseIf Tag = "AddEdit_ParametersLabel" Then
                                Languages.AddEdit_ParametersLabel = Value
                            ElseIf Tag = "AddEdit_EvoKeyLabel" Then
                                Languages.AddEdit_EvoKeyLabel = Value
                            ElseIf Tag = "AddEdit_StyleGroupBox" Then
                                Languages.AddEdit_StyleGroupBox = Value
                            ElseIf Tag = "AddEdit_NormalRadioBox" Then
                                Languages.AddEdit_NormalRadioBox = Value
                            ElseIf Tag = "AddEdit_MaximizedRadioBox" Then
                                Languages.AddEdit_MaximizedRadioBox = Value
                            ElseIf Tag = "AddEdit_MinimizedRadioBox" Then
                                Languages.AddEdit_MinimizedRadioBox = Value
                            ElseIf Tag = "AddEdit_HiddenRadioBox" Then
                                Languages.AddEdit_HiddenRadioBox = Value
                            ElseIf Tag = "AddEdit_FileButton" Then
                                Languages.AddEdit_FileButton = Value
                            ElseIf Tag = "AddEdit_FolderButton" Then
                                Languages.AddEdit_FolderButton = Value
                            ElseIf Tag = "Update_Name" Then
                                Languages.Update_Name = Value
                            ElseIf Tag = "Update_NameLabel" Then
                                Languages.Update_NameLabel = Value
                            ElseIf Tag = "Update_VersionLabel" Then
                                Languages.Update_VersionLabel = Value
                            ElseIf Tag = "Update_NewVersionLabel" Then
                                Languages.Update_NewVersionLabel = Value
                            ElseIf Tag = "Update_RelatedNews" Then
                                Languages.Update_RelatedNews = Value
                            ElseIf Tag = "Update_ImportantNews" Then
                                Languages.Update_ImportantNews = Value
                            ElseIf Tag = "Update_CheckButton" Then
                                Languages.Update_CheckButton = Value
                            ElseIf Tag = "Update_UpdateButton" Then
                                Languages.Update_UpdateButton = Value
                            ElseIf Tag = "Settings_Name" Then
                                Languages.Settings_Name = Value
                            ElseIf Tag = "Settings_LanguageLabel" Then
                                Languages.Settings_LanguageLabel = Value
                            ElseIf Tag = "Settings_WinCheckBox" Then
                                Languages.Settings_WinCheckBox = Value
                            ElseIf Tag = "Settings_CompCheckBox" Then
                                Languages.Settings_CompCheckBox = Value
                            ElseIf Tag = "About_Name" Then
                                Languages.About_Name = Value
                            End If
                        End While
                    Else
                        GetDefault()
                    End If
                End If
            End If
        Else
            ' Reached only for an empty Path. The stored registry choice is left as it is.
            GetDefault()

        End If
    End Sub
End Module
