' Finds installed BricsCAD and AutoCAD copies in the registry, lists them, and installs or removes
' a plug-in loader for them, as described by FindCAD.txt beside the executable. Form1_Load reads
' FindCAD.txt and fills ListView1 through PopolaListView, putting AutoCAD's two registry key codes
' in hidden columns. It then configures a lone result at once, removes the plug-in from every
' listed CAD when the first argument is -U, or leaves the choice to Button1_Click. BricsCAD rows
' go to CompilaIcadLSP, which writes a marked Lisp block into on_doc_load.lsp, and
' RimuoviAppBricsCAD removes that block; AutoCAD rows go to ImpostaRegistroSistemaAutoCAD, which
' writes AcadAppLoad values and per-profile Appload Startup lists, and RimuoviAppAutoCAD removes
' the Startup entry. All visible text passes through StringaLocalizzata and FindCAD.lng.
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Threading
Imports System.Text.Encoding

''' <summary>
''' Declares no fields here: methods receive what they need as arguments or reread FindCAD.txt,
''' FindCAD.lng and the registry. So ListView1 and Label_FileToLoadForAutoCAD are the only state
''' passed from the load handler to the buttons and the removal routines.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Removes the plug-in's file from the AutoCAD Appload Startup list of every profile of one
    ''' release, first under HKEY_CURRENT_USER and then under each hive in HKEY_USERS. The file path
    ''' is read from Label_FileToLoadForAutoCAD, so Form1_Load must have filled that label from
    ''' FindCAD.txt before this runs. Each pass removes only the last matching index per profile.
    ''' </summary>
    Private Sub RimuoviAppAutoCAD(ByVal VersioneCodAutoCAD As String, ByVal VersioneCriptAutoCAD As String)
        Dim FileToLoad As String
        Dim NumStartup As String
        Dim IndiceStartup As Integer
        Dim Trovato As String
        Dim KeySearched As String
        Dim KeySearchedRegistry As String
        Dim IndiceTrovato As Integer
        ' <InstallPath> becomes this executable's folder, so the comparison uses the same absolute
        ' text that ImpostaRegistroSistemaAutoCAD wrote. For example, "<InstallPath>\Tool.lsp"
        ' with the program in C:\Tool gives "C:\Tool\Tool.lsp".
        FileToLoad = Replace(Label_FileToLoadForAutoCAD.Text, "<InstallPath>", Application.StartupPath)
        '----Utente corrente----
        KeySearched = "Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles"
        ' Opened writable. If this user has no profiles key for the release, OpenSubKey returns
        ' Nothing and the whole current-user pass is skipped.
        Using RegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey(KeySearched, True)

            If Not RegistryKey Is Nothing Then
                ' Open each Current User subkey.
                Dim key_name As String
                ' Each subkey name is a profile name, and its Startup list lives under
                ' Dialogs\Appload\Startup of that profile.
                For Each key_name In RegistryKey.GetSubKeyNames
                    KeySearchedRegistry = "HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\Startup"
                    ' GetValue returns the default text when the value is absent and Nothing when
                    ' the key is absent. VB treats Nothing as equal to an empty string, so both
                    ' cases become a count of 0 on the next test.
                    NumStartup = My.Computer.Registry.GetValue(KeySearchedRegistry, "NumStartup", "Chiave non Trovata")
                    If NumStartup = "Chiave non Trovata" Or NumStartup = "" Then
                        NumStartup = 0
                    End If
                    Trovato = "no"
                    IndiceStartup = 0
                    ' Indexes 0 through NumStartup are checked inclusive. If the path occurs more
                    ' than once, only the last matching index is kept.
                    While IndiceStartup <= NumStartup
                        ' Entries are named by index followed by "Startup" (0Startup, 1Startup,
                        ' ...). A missing index returns the default text, which never equals the
                        ' path.
                        If My.Computer.Registry.GetValue(KeySearchedRegistry, IndiceStartup & "Startup", "Chiave non Trovata") = FileToLoad Then
                            Trovato = "si"
                            IndiceTrovato = IndiceStartup
                        End If
                        IndiceStartup = IndiceStartup + 1
                    End While
                    'Se trovato allora devo cancellare i dati legati a questa chieve e devo riscivere le nuove chiavi ed il valore dello startup aggiornato...
                    If Trovato = "si" Then
                        Dim RegKey As Microsoft.Win32.RegistryKey
                        RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\Startup", True)
                        If RegKey IsNot Nothing Then
                            ' That value is deleted and the entries after it move down one place,
                            ' so the suite stays 1 to NumStartup when the count is lowered by one.
                            RegKey.DeleteValue(IndiceTrovato & "Startup")
                            ' Worked case: NumStartup is 3 and the file sits at index 2. 2Startup
                            ' is deleted, 3Startup is copied to 2Startup and then deleted, so
                            ' indexes 1 and 2 remain and NumStartup is written as 2 below. When
                            ' the match is the last index, this loop runs zero times.
                            For IndiceSpostato As Integer = IndiceTrovato + 1 To NumStartup
                                RegKey.SetValue((IndiceSpostato - 1) & "Startup", RegKey.GetValue(IndiceSpostato & "Startup"))
                                RegKey.DeleteValue(IndiceSpostato & "Startup")
                            Next
                            RegKey.Close()
                        End If
                        NumStartup = NumStartup - 1
                        ' Written back by full path after RegKey is closed. The count is stored as
                        ' text because NumStartup is a String.
                        My.Computer.Registry.SetValue(KeySearchedRegistry, "NumStartup", NumStartup)
                    End If
                Next key_name
            End If
        End Using
        '----Utente non corrente----
        Using RegistryKey As RegistryKey = Registry.Users.OpenSubKey("", True)
            If Not RegistryKey Is Nothing Then
                Dim key_name As String
                ' Visits every hive loaded under HKEY_USERS with no name filter. Hives without
                ' this release's profiles key give Nothing below and are skipped.
                For Each key_name In RegistryKey.GetSubKeyNames
                    KeySearched = key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles"
                    ' The current user's hive is also one of these, so the profiles cleaned in the
                    ' first pass are visited again. They normally find nothing; a second copy left
                    ' by the first pass is removed now.
                    Using RegistryKey1 As RegistryKey = Registry.Users.OpenSubKey(KeySearched, True)
                        If Not RegistryKey1 Is Nothing Then
                            For Each key_name1 In RegistryKey1.GetSubKeyNames
                                ' Same search and removal as the current-user pass, with
                                ' HKEY_USERS\<hive> as root and key_name1 as the profile name.
                                KeySearchedRegistry = "HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\Startup"
                                NumStartup = My.Computer.Registry.GetValue(KeySearchedRegistry, "NumStartup", "Chiave non Trovata")
                                If NumStartup = "Chiave non Trovata" Or NumStartup = "" Then
                                    NumStartup = 0
                                End If
                                Trovato = "no"
                                IndiceStartup = 0
                                While IndiceStartup <= NumStartup
                                    If My.Computer.Registry.GetValue(KeySearchedRegistry, IndiceStartup & "Startup", "Chiave non Trovata") = FileToLoad Then
                                        Trovato = "si"
                                        IndiceTrovato = IndiceStartup
                                    End If
                                    IndiceStartup = IndiceStartup + 1
                                End While
                                'Se trovato allora devo cancellare i dati legati a questa chieve e devo riscivere le nuove chiavi ed il valore dello startup aggiornato...
                                If Trovato = "si" Then
                                    Dim RegKey As Microsoft.Win32.RegistryKey
                                    RegKey = Microsoft.Win32.Registry.Users.OpenSubKey(key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\Startup", True)
                                    If RegKey IsNot Nothing Then
                                        RegKey.DeleteValue(IndiceTrovato & "Startup")
                                        For IndiceSpostato As Integer = IndiceTrovato + 1 To NumStartup
                                            RegKey.SetValue((IndiceSpostato - 1) & "Startup", RegKey.GetValue(IndiceSpostato & "Startup"))
                                            RegKey.DeleteValue(IndiceSpostato & "Startup")
                                        Next
                                        RegKey.Close()
                                    End If
                                    NumStartup = NumStartup - 1
                                    My.Computer.Registry.SetValue(KeySearchedRegistry, "NumStartup", NumStartup)
                                End If
                            Next key_name1
                        End If
                    End Using
                Next key_name
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Removes this plug-in's block from a BricsCAD on_doc_load.lsp, the counterpart of what
    ''' CompilaIcadLSP writes. The block is framed by ";;;BEGIN CODE FOR &lt;name&gt;" and ";;;END
    ''' CODE FOR &lt;name&gt;", where &lt;name&gt; is the value of the first FindCAD.txt entry. The
    ''' file is copied to a temporary file without the block, the temporary file is copied back over
    ''' the original, and it is then deleted. Lines outside the block keep their order.
    ''' </summary>
    Private Sub RimuoviAppBricsCAD(ByVal PercorsoBricsCAD As String)
        Dim SearchStr As String
        Dim FilePercorsoBricsCAD_TMP As String
        Dim MinVersione As String
        Dim maxversione As String
        Dim MinAnnoAutoCAD As String
        Dim maxAnnoAutoCAD As String
        Dim LoaderAppurl As String
        Dim LoadctrlAppurl As String
        ' Each FindCAD.txt line has the form key=value, and Split(...)(1) keeps the text between
        ' the first and second '='. A line with no '=' therefore raises an index error when its
        ' value is taken.
        Dim fnm As String = Application.StartupPath & "\FindCAD.txt"   '--->Legge la versione
        Dim tr As IO.StreamReader = Nothing
        Dim tw As IO.StreamWriter = Nothing
        Dim Mytext As String
        tr = New IO.StreamReader(fnm)
        SearchStr = tr.ReadLine()   '--->Nome dell'app
        MinVersione = tr.ReadLine() '--->Vers minima
        maxversione = tr.ReadLine() '--->Vers massima
        MinAnnoAutoCAD = tr.ReadLine()
        maxAnnoAutoCAD = tr.ReadLine()
        LoaderAppurl = tr.ReadLine()
        LoadctrlAppurl = tr.ReadLine()
        tr.Close()
        Dim BloccoTrovato As String = "no"

        ' The last four characters (".lsp") are replaced, so ...\Support\on_doc_load.lsp gives
        ' ...\Support\on_doc_load_TMP.lsp in the same folder.
        FilePercorsoBricsCAD_TMP = PercorsoBricsCAD.Substring(0, Len(PercorsoBricsCAD) - 4) & "_TMP.lsp"
        ' Read and rewritten as Windows-1252 (ANSI), so accented characters are kept.
        tr = New IO.StreamReader(PercorsoBricsCAD, GetEncoding(1252))
        ' The temporary file uses StreamWriter's default UTF-8 and is read back with the default
        ' reader. Characters decoded from Windows-1252 therefore survive the round trip before
        ' being encoded as Windows-1252 again.
        tw = New IO.StreamWriter(FilePercorsoBricsCAD_TMP)
        Mytext = tr.ReadLine
        ' The first line is tested on its own, so a block at the very top of the file is skipped
        ' without anything being copied first.
        If Mytext = ";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1) Then
            BloccoTrovato = "si"
        End If
        If BloccoTrovato <> "si" Then
            ' Copies every line before the BEGIN marker. With no marker, this copies the whole
            ' file and leaves Mytext as Nothing, so the later steps add nothing.
            While Mytext IsNot Nothing And Mytext <> ";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1)
                tw.WriteLine(Mytext)
                Mytext = tr.ReadLine
                If Mytext = ";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1) Then
                    BloccoTrovato = "si"
                End If
            End While
        End If
        If BloccoTrovato = "si" Then
            ' Drops lines until Mytext holds the END marker. If END is missing, everything after
            ' BEGIN is removed and Mytext ends as Nothing.
            While Mytext IsNot Nothing And Mytext <> ";;;END CODE FOR " & Split(SearchStr, "=")(1)
                Mytext = tr.ReadLine
            End While
        End If
        'Skippo anche la riga di vuoto che BricsCAD mette dopo lo ;;;END CODE FOR...
        If Mytext IsNot Nothing Then
            ' This read replaces the END marker line held in Mytext with the line after it, which
            ' the copy loop below writes. So the END line is what gets dropped here.
            Mytext = tr.ReadLine
        End If
        ' Copies the rest of the file after the block unchanged.
        While Mytext IsNot Nothing
            tw.WriteLine(Mytext)
            Mytext = tr.ReadLine
        End While
        If Mytext <> "" And Mytext <> ";;;END CODE FOR " & Split(SearchStr, "=")(1) Then
            tw.WriteLine(Mytext)
        End If
        tr.Close()
        tw.Close()
        tr = New IO.StreamReader(FilePercorsoBricsCAD_TMP)
        ' Overwrites the original (append False) in Windows-1252, the same encoding it was read
        ' with.
        tw = New IO.StreamWriter(PercorsoBricsCAD, False, GetEncoding(1252))
        Mytext = tr.ReadLine
        While Mytext IsNot Nothing
            tw.WriteLine(Mytext)
            Mytext = tr.ReadLine
        End While
        tr.Close()
        tw.Close()
        'Elimino il file temporaneo
        IO.File.Delete(FilePercorsoBricsCAD_TMP)
    End Sub
    ''' <summary>
    ''' Adds one row whose columns are name, version, bit label, language, path, profile and the two
    ''' AutoCAD key codes. The parameters take Bit before Versione, but SubItems(1) holds the
    ''' version and SubItems(2) the bit label. Form1_Load and Button1_Click read rows back by these
    ''' indexes, so the order must stay fixed.
    ''' </summary>
    Private Sub PopolaListView(ByVal Nome As String, ByVal Bit As String, ByVal Versione As String, ByVal Lingua As String, ByVal Percorso As String, ByVal Profilo As String, ByVal CodiceAutoCAD As String, ByVal CodiceAutoCADCriptato As String)
        Dim ItemListView As ListViewItem
        ItemListView = ListView1.Items.Add(Nome)
        ItemListView.SubItems.Add(Versione)
        ItemListView.SubItems.Add(Bit)
        ItemListView.SubItems.Add(Lingua)
        ItemListView.SubItems.Add(Percorso)
        ItemListView.SubItems.Add(Profilo)
        ItemListView.SubItems.Add(CodiceAutoCAD)
        ItemListView.SubItems.Add(CodiceAutoCADCriptato)
    End Sub
    ''' <summary>
    ''' Sets up AutoCAD for one release key (VersioneCodAutoCAD\VersioneCriptAutoCAD) in two stages.
    ''' First it registers an AcadAppLoad application whose LOADER and SECURELOAD point to
    ''' Appload.arx in the AutoCAD folder, with LOADCTRLS 6. This goes under HKEY_CURRENT_USER,
    ''' HKEY_LOCAL_MACHINE and each user hive. Then, when FileToLoad is not empty, it appends that
    ''' file to every profile's Appload Startup and History lists unless Startup already holds it.
    ''' RimuoviAppAutoCAD undoes only the second stage.
    ''' </summary>
    Private Sub ImpostaRegistroSistemaAutoCAD(ByVal PercorsoAutoCAD As String, ByVal LanguageAutoCAD As String, ByVal VersioneAutoCAD As String, ByVal VersioneCodAutoCAD As String, ByVal VersioneCriptAutoCAD As String, ByVal FileToLoad As String)
        Dim NumStartup As String
        Dim NumHistory As String
        Dim IndiceStartup As Integer = 1
        Dim GiaPresente As String
        GiaPresente = "no"
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "LOADER", PercorsoAutoCAD & "\Appload.arx")
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "SECURELOAD", PercorsoAutoCAD & "\Appload.arx")
        ' The kind is given explicitly as DWord, so SetValue stores the text "6" as a number.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "LOADCTRLS", "6", RegistryValueKind.DWord)
        ' These HKEY_LOCAL_MACHINE writes need the administrator rights that Form1_Load checks for
        ' before anything else.
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "LOADER", PercorsoAutoCAD & "\Appload.arx")
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "SECURELOAD", PercorsoAutoCAD & "\Appload.arx")
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "LOADCTRLS", "6", RegistryValueKind.DWord)
        Dim KeySearched As String
        Using RegistryKey As RegistryKey = Registry.Users.OpenSubKey("", True)
            If Not RegistryKey Is Nothing Then
                Dim key_name As String
                For Each key_name In RegistryKey.GetSubKeyNames
                    ' Only hives whose names start with S-1-5-21 and do not end in _Classes are
                    ' used. These are the per-user hives of ordinary accounts; the _Classes hives
                    ' hold class registrations, and names such as S-1-5-18 belong to built-in
                    ' accounts.
                    If Mid(key_name, 1, 8) = "S-1-5-21" And key_name.Substring(key_name.Length - 8, 8) <> "_Classes" Then
                        My.Computer.Registry.SetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "LOADER", PercorsoAutoCAD & "\Appload.arx")
                        My.Computer.Registry.SetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "SECURELOAD", PercorsoAutoCAD & "\Appload.arx")
                        My.Computer.Registry.SetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\Applications\AcadAppLoad", "LOADCTRLS", "6", RegistryValueKind.DWord)
                    End If
                Next key_name
            End If
        End Using
        If FileToLoad <> "" Then
            ' The path is expanded once here, so the presence test and the written entries use the
            ' same absolute path that RimuoviAppAutoCAD later searches for.
            FileToLoad = Replace(FileToLoad, "<InstallPath>", Application.StartupPath)
            '----Utente corrente----
            KeySearched = "Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles"
            Using RegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey(KeySearched, True)

                If Not RegistryKey Is Nothing Then
                    ' Open each Current User subkey.
                    Dim key_name As String
                    ' For each profile, Startup indexes 0 through NumStartup are scanned for the
                    ' path. The entry is appended only when absent, so running the installer again
                    ' adds no duplicate.
                    For Each key_name In RegistryKey.GetSubKeyNames
                        GiaPresente = "no"
                        IndiceStartup = 0
                        NumStartup = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\Startup", "NumStartup", "Chiave non Trovata")
                        If NumStartup = "Chiave non Trovata" Or NumStartup = "" Then
                            NumStartup = 0
                        End If
                        While IndiceStartup <= NumStartup
                            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\Startup", IndiceStartup & "Startup", "Chiave non Trovata") = FileToLoad Then
                                GiaPresente = "si"
                            End If
                            IndiceStartup = IndiceStartup + 1
                        End While
                        If GiaPresente = "no" Then
                            ' NumStartup holds text here, but + with an Integer adds numerically.
                            ' So "2" becomes 3 and the new entry is 3Startup, not 21Startup.
                            ' History gets the next index after its own NumHistory entries.
                            NumStartup = NumStartup + 1
                            ' A missing NumHistory yields the default 0, so the first History
                            ' entry is named 1Startup and NumHistory becomes 1. An existing count
                            ' of 4 gives 5Startup.
                            NumHistory = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\History", "NumHistory", 0) + 1
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\History", NumHistory & "Startup", FileToLoad)
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\History", "NumHistory", NumHistory)
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\Startup", NumStartup & "Startup", FileToLoad)
                            ' The count is written after the entry it covers, and as text because
                            ' NumStartup is a String.
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name & "\Dialogs\Appload\Startup", "NumStartup", NumStartup)
                        End If
                    Next key_name
                End If
            End Using
            '----Utente non corrente----
            Using RegistryKey As RegistryKey = Registry.Users.OpenSubKey("", True)

                If Not RegistryKey Is Nothing Then
                    Dim key_name As String
                    For Each key_name In RegistryKey.GetSubKeyNames
                        ' The current user's own hive passes this filter, so its profiles are
                        ' checked a second time. The presence test then finds the entry just
                        ' written through HKEY_CURRENT_USER and adds nothing.
                        If Mid(key_name, 1, 8) = "S-1-5-21" And key_name.Substring(key_name.Length - 8, 8) <> "_Classes" Then
                            KeySearched = key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles"
                            Using RegistryKey1 As RegistryKey = Registry.Users.OpenSubKey(KeySearched, True)
                                If Not RegistryKey1 Is Nothing Then
                                    Dim key_name1 As String
                                    For Each key_name1 In RegistryKey1.GetSubKeyNames
                                        GiaPresente = "no"
                                        IndiceStartup = 0
                                        NumStartup = My.Computer.Registry.GetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\Startup", "NumStartup", "Chiave non Trovata")
                                        If NumStartup = "Chiave non Trovata" Or NumStartup = "" Then
                                            NumStartup = 0
                                        End If
                                        While IndiceStartup <= NumStartup
                                            If My.Computer.Registry.GetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\Startup", IndiceStartup & "Startup", "Chiave non Trovata") = FileToLoad Then
                                                GiaPresente = "si"
                                            End If
                                            IndiceStartup = IndiceStartup + 1
                                        End While
                                        If GiaPresente = "no" Then
                                            NumStartup = NumStartup + 1
                                            NumHistory = My.Computer.Registry.GetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\History", "NumHistory", 0) + 1
                                            My.Computer.Registry.SetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\History", NumHistory & "Startup", FileToLoad)
                                            My.Computer.Registry.SetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\History", "NumHistory", NumHistory)
                                            My.Computer.Registry.SetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\Startup", NumStartup & "Startup", FileToLoad)
                                            My.Computer.Registry.SetValue("HKEY_USERS\" & key_name & "\Software\Autodesk\AutoCAD\" & VersioneCodAutoCAD & "\" & VersioneCriptAutoCAD & "\profiles\" & key_name1 & "\Dialogs\Appload\Startup", "NumStartup", NumStartup)
                                        End If
                                    Next key_name1
                                End If
                            End Using
                        End If
                    Next key_name
                End If
            End Using
        End If
        End Sub
    ''' <summary>
    ''' Writes this plug-in's Lisp block into a BricsCAD on_doc_load.lsp and sets flags in the
    ''' current BricsCAD profile. The block uses the same BEGIN and END markers that
    ''' RimuoviAppBricsCAD looks for. Its body is the ten FindCAD.txt entries that follow the
    ''' eighth, each written in file order only when non-empty. A missing file is created holding
    ''' just the block. An existing file is rewritten without any earlier copy of the block, with
    ''' the new block appended, so repeated installs replace the block rather than stack it. The
    ''' registry flags are set only in the existing-file branch.
    ''' </summary>
    Private Sub CompilaIcadLSP(ByVal PercorsoBricsCAD As String, ByVal VersBricscad As String, ByVal LanguageProg As String, ByVal NameProfiloCorrente As String, ByVal Bit As String)
        Dim MinAnnoAutoCAD As String
        Dim maxAnnoAutoCAD As String
        Dim SearchStr As String
        Dim FilePercorsoBricsCAD_TMP As String
        Dim MinVersione As String
        Dim maxversione As String
        Dim LoaderAppurl As String
        Dim LoadctrlAppurl As String
        Dim SecureloadAppurl As String
        Dim SecPrefix As String
        Dim VariabSystemStartup As String
        Dim UseLispStartup As String
        Dim AppTempPath As String
        Dim StartupFolder As String
        Dim RegCUStartupRiga1 As String
        Dim RegCUStartupRiga2 As String
        Dim RegLMStartupRiga1 As String
        Dim RegLMStartupRiga2 As String
        Dim RegCUPrefsPath As String
        Dim KeyHomePath As String
        Dim tr As IO.StreamReader = Nothing
        Dim tw As IO.StreamWriter = Nothing
        Dim Mytext As String
        ' The reads rely on FindCAD.txt having at least eighteen lines in this fixed order. With
        ' fewer lines, the later variables stay Nothing and the Split calls below fail on them.
        Dim fnm As String = Application.StartupPath & "\FindCAD.txt"   '--->Legge la versione
        tr = New IO.StreamReader(fnm)

        SearchStr = tr.ReadLine                       '--->Nome dell'app
        MinVersione = tr.ReadLine()                   '--->Vers minima
        maxversione = tr.ReadLine()                   '--->Vers massima
        MinAnnoAutoCAD = tr.ReadLine()
        maxAnnoAutoCAD = tr.ReadLine()
        LoaderAppurl = tr.ReadLine()
        LoadctrlAppurl = tr.ReadLine()
        SecureloadAppurl = tr.ReadLine()
        SecPrefix = tr.ReadLine()
        VariabSystemStartup = tr.ReadLine()
        UseLispStartup = tr.ReadLine()
        AppTempPath = tr.ReadLine()
        StartupFolder = tr.ReadLine()
        RegCUStartupRiga1 = tr.ReadLine()
        RegCUStartupRiga2 = tr.ReadLine()
        RegLMStartupRiga1 = tr.ReadLine()
        RegLMStartupRiga2 = tr.ReadLine()
        RegCUPrefsPath = tr.ReadLine()
        tr.Close()

        ' Each value is the text after the key's '='. An entry written as "KEY=" gives an empty
        ' value, which skips that Lisp line below.
        LoadctrlAppurl = Split(LoadctrlAppurl, "=")(1)
        SecPrefix = Split(SecPrefix, "=")(1)
        VariabSystemStartup = Split(VariabSystemStartup, "=")(1)
        UseLispStartup = Split(UseLispStartup, "=")(1)
        AppTempPath = Split(AppTempPath, "=")(1)
        StartupFolder = Split(StartupFolder, "=")(1)
        RegCUStartupRiga1 = Split(RegCUStartupRiga1, "=")(1)
        RegCUStartupRiga2 = Split(RegCUStartupRiga2, "=")(1)
        RegLMStartupRiga1 = Split(RegLMStartupRiga1, "=")(1)
        RegLMStartupRiga2 = Split(RegLMStartupRiga2, "=")(1)
        RegCUPrefsPath = Split(RegCUPrefsPath, "=")(1)

        ' Dir returns an empty string when the file does not exist.
        If Dir(PercorsoBricsCAD) = "" Then
            'Se non esiste il file on_doc_load allora lo creo ex novo ed inserisco il codice del programma da caricare. 
            tw = New IO.StreamWriter(PercorsoBricsCAD)
            tw.WriteLine(";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1))
            If SecPrefix <> "" Then
                ' <InstallPath> becomes this program's folder with each backslash doubled, because
                ' a backslash starts an escape inside a Lisp string. For example, C:\Prog\App is
                ' written as C:\\Prog\\App.
                tw.WriteLine(Replace(SecPrefix, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If VariabSystemStartup <> "" Then
                tw.WriteLine(Replace(VariabSystemStartup, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If UseLispStartup <> "" Then
                tw.WriteLine(Replace(UseLispStartup, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If AppTempPath <> "" Then
                tw.WriteLine(Replace(AppTempPath, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If StartupFolder <> "" Then
                tw.WriteLine(Replace(StartupFolder, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegCUStartupRiga1 <> "" Then
                tw.WriteLine(Replace(RegCUStartupRiga1, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegCUStartupRiga2 <> "" Then
                tw.WriteLine(Replace(RegCUStartupRiga2, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegLMStartupRiga1 <> "" Then
                tw.WriteLine(Replace(RegLMStartupRiga1, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegLMStartupRiga2 <> "" Then
                tw.WriteLine(Replace(RegLMStartupRiga2, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegCUPrefsPath <> "" Then
                tw.WriteLine(Replace(RegCUPrefsPath, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            tw.WriteLine(";;;END CODE FOR " & Split(SearchStr, "=")(1))
            tw.Close()
        Else
            'Primo carico il contenuto attualmente presente nel file on_doc_load.lsp e mi copio il contenuto in una variabile. Ripulisco il file di partenza copiando il solo contenuto del file on_doc_load.lsp originale, poi faccio seguire il codice relativo al nuovo programma da caricare
            Dim BloccoTrovato As String = "no"
            ' Same temporary-file rewrite as RimuoviAppBricsCAD: everything except the old block
            ' is copied, and then the new block is added.
            FilePercorsoBricsCAD_TMP = PercorsoBricsCAD.Substring(0, Len(PercorsoBricsCAD) - 4) & "_TMP.lsp"
            tr = New IO.StreamReader(PercorsoBricsCAD, GetEncoding(1252))
            tw = New IO.StreamWriter(FilePercorsoBricsCAD_TMP)
            Mytext = tr.ReadLine
            If Mytext = ";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1) Then
                BloccoTrovato = "si"
            End If
            If BloccoTrovato <> "si" Then
                While Mytext IsNot Nothing And Mytext <> ";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1)
                    tw.WriteLine(Mytext)
                    Mytext = tr.ReadLine
                    If Mytext = ";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1) Then
                        BloccoTrovato = "si"
                    End If
                End While
            End If
            If BloccoTrovato = "si" Then
                While Mytext IsNot Nothing And Mytext <> ";;;END CODE FOR " & Split(SearchStr, "=")(1)
                    Mytext = tr.ReadLine
                End While
            End If
            'Skippo anche la riga di vuoto che BricsCAD mette dopo lo ;;;END CODE FOR...
            If Mytext IsNot Nothing Then
                ' This read drops the END marker line that stopped the previous loop; the line
                ' after it is written by the copy loop.
                Mytext = tr.ReadLine
            End If
            While Mytext IsNot Nothing
                tw.WriteLine(Mytext)
                Mytext = tr.ReadLine
            End While
            If Mytext <> "" And Mytext <> ";;;END CODE FOR " & Split(SearchStr, "=")(1) Then
                tw.WriteLine(Mytext)
            End If

            ' The new block always goes after the remaining content, so a block that was in the
            ' middle of the file moves to its end.
            tw.WriteLine(";;;BEGIN CODE FOR " & Split(SearchStr, "=")(1))
            If SecPrefix <> "" Then
                tw.WriteLine(Replace(SecPrefix, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If VariabSystemStartup <> "" Then
                tw.WriteLine(Replace(VariabSystemStartup, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If UseLispStartup <> "" Then
                tw.WriteLine(Replace(UseLispStartup, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If AppTempPath <> "" Then
                tw.WriteLine(Replace(AppTempPath, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If StartupFolder <> "" Then
                tw.WriteLine(Replace(StartupFolder, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegCUStartupRiga1 <> "" Then
                tw.WriteLine(Replace(RegCUStartupRiga1, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegCUStartupRiga2 <> "" Then
                tw.WriteLine(Replace(RegCUStartupRiga2, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegLMStartupRiga1 <> "" Then
                tw.WriteLine(Replace(RegLMStartupRiga1, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegLMStartupRiga2 <> "" Then
                tw.WriteLine(Replace(RegLMStartupRiga2, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            If RegCUPrefsPath <> "" Then
                tw.WriteLine(Replace(RegCUPrefsPath, "<InstallPath>", Replace(Application.StartupPath, "\", "\\")))
            End If
            tw.WriteLine(";;;END CODE FOR " & Split(SearchStr, "=")(1))
            tr.Close()
            tw.Close()
            tr = New IO.StreamReader(FilePercorsoBricsCAD_TMP)
            tw = New IO.StreamWriter(PercorsoBricsCAD, False, GetEncoding(1252))
            Mytext = tr.ReadLine
            While Mytext IsNot Nothing
                tw.WriteLine(Mytext)
                Mytext = tr.ReadLine
            End While
            tr.Close()
            tw.Close()
            'Elimino il file temporaneo
            IO.File.Delete(FilePercorsoBricsCAD_TMP)
            ' Security is set to 1 only when the seventh FindCAD.txt entry is yes. For example,
            ' version V21, 64bit, language key en_US and profile default give
            ' HKEY_CURRENT_USER\Software\Bricsys\Bricscad\V21x64\en_US\Profiles\default.
            If LoadctrlAppurl = "yes" Then
                If Bit = "64bit" Then
                    KeyHomePath = "HKEY_CURRENT_USER\Software\Bricsys\Bricscad\" & VersBricscad & "x64\" & LanguageProg & "\Profiles\" & NameProfiloCorrente
                Else
                    KeyHomePath = "HKEY_CURRENT_USER\Software\Bricsys\Bricscad\" & VersBricscad & "\" & LanguageProg & "\Profiles\" & NameProfiloCorrente
                End If
                My.Computer.Registry.SetValue(KeyHomePath, "Security", 1)
            End If
            If Bit = "64bit" Then
                KeyHomePath = "HKEY_CURRENT_USER\Software\Bricsys\Bricscad\" & VersBricscad & "x64\" & LanguageProg & "\Profiles\" & NameProfiloCorrente & "\Config"
            Else
                KeyHomePath = "HKEY_CURRENT_USER\Software\Bricsys\Bricscad\" & VersBricscad & "\" & LanguageProg & "\Profiles\" & NameProfiloCorrente & "\Config"
            End If
            ' Both flags go to HKEY_CURRENT_USER only, so the BricsCAD profiles of other Windows
            ' users keep their settings.
            My.Computer.Registry.SetValue(KeyHomePath, "ACADLSPASDOC", 1)
        End If
        ' The success message appears only when the sixth entry is yes. Form1_Load's automatic
        ' path requires that entry to be no, so a silent single-BricsCAD install shows no message
        ' here.
        If LoaderAppurl = "yes" Then
            MsgBox(StringaLocalizzata("Installazione di") & " " & Split(SearchStr, "=")(1) & " " & StringaLocalizzata("conclusa correttamente") & ".", MsgBoxStyle.Information)
        End If
    End Sub
    ''' <summary>
    ''' Applies the setup to each checked row and then ends the process. BricsCAD rows go to
    ''' CompilaIcadLSP with the row's Support\on_doc_load.lsp path. Rows whose name contains AutoCAD
    ''' go to ImpostaRegistroSistemaAutoCAD with the hidden key codes. The AutoCAD file path is
    ''' passed as stored in Label_FileToLoadForAutoCAD, still holding &lt;InstallPath&gt;, which
    ''' that method expands.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim CadScelto As String
        Dim PercorsoAutoCAD As String
        Dim LanguageAutoCAD As String
        Dim VersioneAutoCAD As String
        Dim ProfiloCorrente As String
        Dim CodiceAutoCAD As String
        Dim CodiceAutoCADCriptato As String
        Dim PercorsoFileLoadAutoCAD As String
        Dim PercorsoBricsCAD As String
        Dim LanguageBricsCAD As String
        Dim VersioneBricsCAD As String
        Dim Bit As String
        ' With nothing checked, an error is shown and the form stays open for another try.
        If (ListView1.CheckedItems.Count < 1) Then
            MsgBox(StringaLocalizzata("Non è stato selezionato alcun CAD!") & Chr(13) & StringaLocalizzata("Selezionare un CAD per continuare."), MsgBoxStyle.Critical)
        Else
            'Individuo quale CAD è stato risultato essere selezionato....
            Dim lvi As ListViewItem
            For Each lvi In ListView1.CheckedItems
                CadScelto = lvi.Text
                If CadScelto = "BricsCAD" Then
                    Bit = lvi.SubItems(2).Text
                    ' The path column already ends with a backslash, because Form1_Load adds one,
                    ' so the Support path joins directly.
                    PercorsoBricsCAD = lvi.SubItems(4).Text & "Support\on_doc_load.lsp"
                    LanguageBricsCAD = lvi.SubItems(3).Text
                    VersioneBricsCAD = lvi.SubItems(1).Text
                    ProfiloCorrente = lvi.SubItems(5).Text
                    'Questo serve ad individuare il messaggio da inviare, da text a lisp per il controllo delle diverse installazioni della medesima app su BricsCAD.
                    CompilaIcadLSP(PercorsoBricsCAD, VersioneBricsCAD, LanguageBricsCAD, ProfiloCorrente, Bit)
                End If
                ' InStr is used instead of equality, so rows for products whose name merely
                ' contains AutoCAD are configured too.
                If InStr(CadScelto, "AutoCAD") <> 0 Then
                    PercorsoAutoCAD = lvi.SubItems(4).Text
                    LanguageAutoCAD = lvi.SubItems(3).Text
                    VersioneAutoCAD = lvi.SubItems(1).Text
                    CodiceAutoCAD = lvi.SubItems(6).Text
                    CodiceAutoCADCriptato = lvi.SubItems(7).Text
                    PercorsoFileLoadAutoCAD = Label_FileToLoadForAutoCAD.Text
                    ImpostaRegistroSistemaAutoCAD(PercorsoAutoCAD, LanguageAutoCAD, VersioneAutoCAD, CodiceAutoCAD, CodiceAutoCADCriptato, PercorsoFileLoadAutoCAD)
                End If
            Next
            MsgBox(StringaLocalizzata("Configurazione del CAD applicata correttamente."), MsgBoxStyle.Information)
            ' End stops the whole process right after the confirmation message.
            Me.Hide()
            End
        End If
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Questione As DialogResult
        ' Only Yes ends the program.
        Questione = MsgBox(StringaLocalizzata("ATTENZIONE!!") & Chr(13) & Chr(13) & StringaLocalizzata("Sei sicuro di voler chiudere questa finestra senza installare l'applicazione") & " '" & NomeApp.Text & "'?" & Chr(13) & StringaLocalizzata("In questo caso l'applicazione non potrà funzionare...") & Chr(13) & Chr(13) & StringaLocalizzata("Continuare con la chiusura?"), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Exclamation)
        ' End terminates the process, not just this form.
        If Questione = MsgBoxResult.Yes Then
            End
        End If
    End Sub
    ''' <summary>
    ''' Drives the program. It localises the captions, ends at once unless the process runs as
    ''' administrator, reads the mode from the command line, loads FindCAD.txt, and lists every
    ''' BricsCAD and AutoCAD installation within the configured ranges. Depending on the arguments
    ''' and the results, it then configures a lone installation directly, removes the plug-in from
    ''' every listed CAD, or leaves the list for Button1_Click.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MinVersione As Integer
        Dim maxversione As Integer
        Dim MinAnnoAutoCAD As Integer
        Dim maxAnnoAutoCAD As Integer
        Dim SearchStr As String
        Dim Readline1 As String
        Dim Readline2 As String
        Dim Readline3 As String
        Dim Readline4 As String
        Dim LoaderAppurl As String
        Dim LoadctrlAppurl As String
        Dim PercorsoFileLoadAutoCAD As String
        Dim PercorsoBricsCAD As String
        Dim Bit As String
        Dim VersBricscad As String
        Dim ProfiloCorrente As String
        Dim LanguageAutoCAD As String
        Dim PercorsoAutoCAD As String
        Dim CadScelto As String
        Dim VersioneBricsCAD As String
        Dim LanguageBricsCAD As String
        Dim VersioneAutoCAD As String
        Dim CodiceAutoCAD As String
        Dim CodiceAutoCADCriptato As String
        Dim nomeCad As String
        Dim KeySearched As String
        ' The captions pass through StringaLocalizzata. The column order must match the sub-item
        ' order PopolaListView writes.
        ListView1.Columns(0).Text = StringaLocalizzata("Nome")
        ListView1.Columns(1).Text = StringaLocalizzata("Versione")
        ListView1.Columns(2).Text = StringaLocalizzata("Bit")
        ListView1.Columns(3).Text = StringaLocalizzata("Lingua")
        ListView1.Columns(4).Text = StringaLocalizzata("Percorso")
        ListView1.Columns(5).Text = StringaLocalizzata("Profilo")
        ListView1.Columns(6).Text = StringaLocalizzata("CodiceAutoCAD")
        ListView1.Columns(7).Text = StringaLocalizzata("CodiceAutoCADCriptato")

        Label1.Text = StringaLocalizzata("Selezionare l'installazione del CAD al quale aggiungere") & ": "
        TextBox1.Text = StringaLocalizzata("NOTA: è possibile riavviare questa utilità, nel caso si installasse in futuro un nuovo cad, dalla cartella 'c:\programmi\[nomeplug-in]\FindCAD.exe'")
        Button2.Text = StringaLocalizzata("Chiudi senza applicare modifica")
        Label3.Text = StringaLocalizzata("Utilità installazione plug-in AutoCAD/BricsCAD") & Chr(13) & StringaLocalizzata("realizzata da") & " SelviVel                         www.selvivel.example"
        If DirectCast(Thread.CurrentPrincipal, WindowsPrincipal).IsInRole(WindowsBuiltInRole.Administrator) = False Then
            MsgBox(StringaLocalizzata("Questo programma deve essere avviato con i diritti di amministratore!") & Chr(13) & StringaLocalizzata("Cliccare il tasto destro del mouse sul file eseguibile e selezionare 'Esegui come amministratore'") & ".", MsgBoxStyle.Critical)
            End
        End If
        Dim ValoreComando1 As String = ""
        Dim ValoreComando2 As String = ""
        ' The first argument is the mode: empty means I (install, set below) and -U means remove.
        ' The second argument limits the scan to BricsCAD or AutoCAD, and empty scans both. For
        ' example, "-U AutoCAD" scans and cleans AutoCAD only.
        If My.Application.CommandLineArgs.Count > 0 Then
            ValoreComando1 = My.Application.CommandLineArgs(0)
            If My.Application.CommandLineArgs.Count > 1 Then
                ValoreComando2 = My.Application.CommandLineArgs(1)
            End If
        End If
        Dim CadTrovato As String = "no"
        Dim fnm As String = Application.StartupPath & "\FindCAD.txt"   '--->Legge la versione
        If ValoreComando1 = "" Then
            ValoreComando1 = "I"
        End If
        ' Without FindCAD.txt, an install run reports a broken package and ends. A -U run skips
        ' all scanning and removal.
        If Dir(fnm) = "" Then
            If (ValoreComando1 <> "-U") Then
                MsgBox(StringaLocalizzata("FindCAD: Impossibile importare l'applicazione in") & " " & ValoreComando2 & "." & Chr(13) & StringaLocalizzata("Pacchetto di installazione corrotto") & ".", MsgBoxStyle.Critical)
                Me.Hide()
                End
            End If
        Else
            Dim tr As IO.StreamReader = Nothing
            tr = New IO.StreamReader(fnm)
            SearchStr = tr.ReadLine        '--->Nome dell'app
            Readline1 = tr.ReadLine        '--->Vers minima
            Readline2 = tr.ReadLine        '--->Vers massima
            Readline3 = tr.ReadLine
            Readline4 = tr.ReadLine
            LoaderAppurl = tr.ReadLine
            LoadctrlAppurl = tr.ReadLine
            ' The eighth entry is the AutoCAD file to load. It is kept in
            ' Label_FileToLoadForAutoCAD with <InstallPath> unexpanded, and Button1_Click and
            ' RimuoviAppAutoCAD read it from there.
            PercorsoFileLoadAutoCAD = tr.ReadLine
            tr.Close()

            ' Val reads the leading number of each value and gives 0 for empty or non-numeric
            ' text. For example, "MIN=15" gives 15 and "MAX=" gives 0.
            MinVersione = Val(Split(Readline1, "=")(1))
            maxversione = Val(Split(Readline2, "=")(1))
            MinAnnoAutoCAD = Val(Split(Readline3, "=")(1))
            maxAnnoAutoCAD = Val(Split(Readline4, "=")(1))
            ' A zero maximum becomes 100, so an empty version entry makes the BricsCAD scans probe
            ' keys up to V100.
            If maxversione = 0 Then
                maxversione = 100
            End If
            If maxAnnoAutoCAD = 0 Then
                maxAnnoAutoCAD = 100
            End If

            LoaderAppurl = Split(LoaderAppurl, "=")(1)
            PercorsoFileLoadAutoCAD = Split(PercorsoFileLoadAutoCAD, "=")(1)
            Label_FileToLoadForAutoCAD.Text = PercorsoFileLoadAutoCAD

            NomeApp.Text = Split(SearchStr, "=")(1)


            ' The list is rebuilt from scratch and repainted once, at EndUpdate.
            ListView1.Items.Clear()
            ListView1.BeginUpdate()
            '************************************************************************
            '-Individuare carico BricsCAD!                                          *
            '************************************************************************
            If ValoreComando2 = "BricsCAD" Or ValoreComando2 = "" Then
                ' Three scans cover versions MinVersione through maxversione inclusive: native
                ' 64-bit keys V<n>x64, native keys V<n>, and Wow6432Node keys V<n>. The last two
                ' are listed as 32bit. Each subkey of a version key is taken as a language and
                ' listed only when it has an InstallDir value. For example, MIN 15 and MAX 16
                ' probe V15x64 and V16x64, then V15 and V16 in each of the other two places.
                VersBricscad = MinVersione
                Do While VersBricscad <= maxversione
                    KeySearched = "SOFTWARE\Bricsys\Bricscad\V" & VersBricscad & "x64"
                    Using RegistryKey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeySearched, True)
                        If Not RegistryKey Is Nothing Then
                            Dim key_name As String
                            For Each key_name In RegistryKey.GetSubKeyNames
                                ' GetValue gives Nothing when the key or value is missing. Nothing
                                ' <> "" is False in VB, so such languages are skipped.
                                PercorsoBricsCAD = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bricsys\Bricscad\V" & VersBricscad & "x64" & "\" & key_name & "\", "InstallDir", Nothing)
                                If PercorsoBricsCAD <> "" Then 'Vuol dire che il prodotto è istallato
                                    ' A trailing backslash is ensured so that
                                    ' "Support\on_doc_load.lsp" can be appended later: C:\BricsCAD
                                    ' becomes C:\BricsCAD\.
                                    If PercorsoBricsCAD.Substring(Len(PercorsoBricsCAD) - 1, 1) <> "\" Then
                                        PercorsoBricsCAD = PercorsoBricsCAD & "\"
                                    End If
                                    ' The current profile is read from HKEY_CURRENT_USER, so it
                                    ' belongs to the running user. CompilaIcadLSP writes its
                                    ' registry flags under this profile name.
                                    ProfiloCorrente = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Bricsys\Bricscad\V" & VersBricscad & "x64" & "\" & key_name & "\Profiles\", "CurProfile", Nothing)
                                    If ProfiloCorrente = "" Then
                                        ProfiloCorrente = "default"
                                    End If
                                    ' The version column gets the V prefix (e.g. V15).
                                    ' CompilaIcadLSP uses that text as it stands in its registry
                                    ' path, adding x64 for 64bit rows.
                                    PopolaListView("BricsCAD", "64bit", "V" & VersBricscad, key_name, PercorsoBricsCAD, ProfiloCorrente, "", "")
                                    CadTrovato = "si"
                                End If
                            Next key_name
                        End If
                    End Using
                    ' VersBricscad is text, but + with an Integer adds numerically, so "9" goes to
                    ' "10". The loop condition also compares it numerically with maxversione.
                    VersBricscad = VersBricscad + 1
                Loop

                VersBricscad = MinVersione
                Do While VersBricscad <= maxversione
                    KeySearched = "SOFTWARE\Bricsys\Bricscad\V" & VersBricscad
                    Using RegistryKey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeySearched, True)
                        If Not RegistryKey Is Nothing Then
                            Dim key_name As String
                            For Each key_name In RegistryKey.GetSubKeyNames
                                PercorsoBricsCAD = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bricsys\Bricscad\V" & VersBricscad & "\" & key_name & "\", "InstallDir", Nothing)
                                If PercorsoBricsCAD <> "" Then 'Vuol dire che il prodotto è istallato
                                    If PercorsoBricsCAD.Substring(Len(PercorsoBricsCAD) - 1, 1) <> "\" Then
                                        PercorsoBricsCAD = PercorsoBricsCAD & "\"
                                    End If
                                    ProfiloCorrente = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Bricsys\Bricscad\V" & VersBricscad & "\" & key_name & "\Profiles\", "CurProfile", Nothing)
                                    If ProfiloCorrente = "" Then
                                        ProfiloCorrente = "default"
                                    End If
                                    PopolaListView("BricsCAD", "32bit", "V" & VersBricscad, key_name, PercorsoBricsCAD, ProfiloCorrente, "", "")
                                    CadTrovato = "si"
                                End If
                            Next key_name
                        End If
                    End Using
                    VersBricscad = VersBricscad + 1
                Loop

                VersBricscad = MinVersione
                Do While VersBricscad <= maxversione
                    KeySearched = "SOFTWARE\Wow6432Node\Bricsys\Bricscad\V" & VersBricscad
                    Using RegistryKey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeySearched, True)
                        If Not RegistryKey Is Nothing Then
                            Dim key_name As String
                            For Each key_name In RegistryKey.GetSubKeyNames
                                PercorsoBricsCAD = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Bricsys\Bricscad\V" & VersBricscad & "\" & key_name & "\", "InstallDir", Nothing)
                                If PercorsoBricsCAD <> "" Then 'Vuol dire che il prodotto è istallato
                                    If PercorsoBricsCAD.Substring(Len(PercorsoBricsCAD) - 1, 1) <> "\" Then
                                        PercorsoBricsCAD = PercorsoBricsCAD & "\"
                                    End If
                                    ProfiloCorrente = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Wow6432Node\Bricsys\Bricscad\V" & VersBricscad & "\" & key_name & "\Profiles\", "CurProfile", Nothing)
                                    If ProfiloCorrente = "" Then
                                        ProfiloCorrente = "default"
                                    End If
                                    PopolaListView("BricsCAD", "32bit", "V" & VersBricscad, key_name, PercorsoBricsCAD, ProfiloCorrente, "", "")
                                    CadTrovato = "si"
                                End If
                            Next key_name
                        End If
                    End Using
                    VersBricscad = VersBricscad + 1
                Loop
            End If

            '************************************************************************
            '-Individuare carico AutoCAD!                                          *
            '************************************************************************
            If ValoreComando2 = "AutoCAD" Or ValoreComando2 = "" Then
                ' AutoCAD releases sit under HKLM\SOFTWARE\Autodesk\AutoCAD\<release
                ' code>\<product key>. Only product keys beginning with ACAD- that have a
                ' ProductName are considered.
                KeySearched = "SOFTWARE\Autodesk\AutoCAD"
                Using RegistryKey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeySearched, True)
                    If Not (RegistryKey Is Nothing) Then
                        For Each VersioneCodice As String In RegistryKey.GetSubKeyNames
                            Dim KeySearched1 As String = "SOFTWARE\Autodesk\AutoCAD\" & VersioneCodice
                            Using RegistryKey1 As RegistryKey = Registry.LocalMachine.OpenSubKey(KeySearched1, True)
                                ' Each subkey of a release code is a product key. Its ProductName,
                                ' Language and AcadLocation values describe one installation.
                                For Each VersioneCriptata As String In RegistryKey1.GetSubKeyNames
                                    Dim NomeProdotto As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Autodesk\AutoCAD\" & VersioneCodice & "\" & VersioneCriptata, "ProductName", Nothing)
                                    If Mid(VersioneCriptata, 1, 5) = "ACAD-" And NomeProdotto <> "" Then
                                        ' ProductName "AutoCAD 2015" splits at the first " 2" into
                                        ' "AutoCAD". Mid then starts at position 7 + 2 = 9 and
                                        ' takes four characters, "2015", as the year.
                                        nomeCad = Split(NomeProdotto, " 2")(0)
                                        VersioneAutoCAD = Mid(NomeProdotto, Len(nomeCad) + 2, 4)
                                        ' The year is compared numerically with the fourth and
                                        ' fifth FindCAD.txt entries, bounds included.
                                        If ((Val(VersioneAutoCAD) >= MinAnnoAutoCAD) And (Val(VersioneAutoCAD) <= maxAnnoAutoCAD)) Then
                                            LanguageAutoCAD = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Autodesk\AutoCAD\" & VersioneCodice & "\" & VersioneCriptata, "Language", Nothing)
                                            PercorsoAutoCAD = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Autodesk\AutoCAD\" & VersioneCodice & "\" & VersioneCriptata, "AcadLocation", Nothing)
                                            If LanguageAutoCAD <> "" And PercorsoAutoCAD <> "" Then
                                                ' The profile column shows Tutti because the AutoCAD
                                                ' setup covers every profile. The two hidden columns
                                                ' keep the release code and product key that the
                                                ' registry paths need.
                                                PopolaListView(nomeCad, "32 o 64 bit", VersioneAutoCAD, LanguageAutoCAD, PercorsoAutoCAD, "Tutti", VersioneCodice, VersioneCriptata)
                                                CadTrovato = "si"
                                            End If
                                        End If
                                    End If
                                Next VersioneCriptata
                            End Using
                        Next VersioneCodice
                    End If
                End Using
            End If
            ' Adjust the column widths.
            ListView1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            ' Width 0 hides the key-code columns, while their text stays readable as SubItems(6)
            ' and SubItems(7).
            ListView1.Columns(6).Width = 0
            ListView1.Columns(7).Width = 0
            ListView1.EndUpdate()
            ' When nothing is found, install runs show an error and disable Button1, and -U runs
            ' stay silent.
            If CadTrovato = "no" Then
                If ValoreComando1 <> "-U" Then
                    Dim Errore As String = StringaLocalizzata("Nel sistema non è stato trovato nessun CAD compatibile installato!")
                    MsgBox(Errore, MsgBoxStyle.Critical)
                    Label2.Text = "ERROR = " & Errore
                    Label2.Visible = True
                    Button1.Enabled = False
                End If
            Else
                ' Only the first row decides automatic setup, which runs when it is the only row
                ' and the sixth entry is no. For AutoCAD a CAD filter argument must also be given,
                ' while BricsCAD does not need one. Otherwise Label2 is hidden and the user
                ' chooses from the list.
                CadScelto = ListView1.Items(0).Text
                If CadScelto = "AutoCAD" And ValoreComando1 <> "-U" Then
                    PercorsoAutoCAD = ListView1.Items(0).SubItems(4).Text
                    LanguageAutoCAD = ListView1.Items(0).SubItems(3).Text
                    VersioneAutoCAD = ListView1.Items(0).SubItems(1).Text
                    CodiceAutoCAD = ListView1.Items(0).SubItems(6).Text
                    CodiceAutoCADCriptato = ListView1.Items(0).SubItems(7).Text
                    If ValoreComando1 <> "-U" And ValoreComando2 <> "" Then
                        'Se non ci sono piu di un programma trovato (es: carico di AutoCAD2010) 
                        'allora carico automaticamente altrimenti visualizzo le scelte:
                        If ListView1.Items.Count = 1 And LoaderAppurl = "no" Then
                            Me.Hide()
                            ' Runs with the form hidden, and End stops the process right after the
                            ' setup.
                            ImpostaRegistroSistemaAutoCAD(PercorsoAutoCAD, LanguageAutoCAD, VersioneAutoCAD, CodiceAutoCAD, CodiceAutoCADCriptato, PercorsoFileLoadAutoCAD)
                            End
                        Else
                            Me.Label2.Visible = False
                        End If
                    End If
                End If
                If CadScelto = "BricsCAD" And ValoreComando1 <> "-U" Then
                    Bit = ListView1.Items(0).SubItems(2).Text
                    PercorsoBricsCAD = ListView1.Items(0).SubItems(4).Text & "Support\on_doc_load.lsp"
                    LanguageBricsCAD = ListView1.Items(0).SubItems(3).Text
                    VersioneBricsCAD = ListView1.Items(0).SubItems(1).Text
                    ProfiloCorrente = ListView1.Items(0).SubItems(5).Text
                    'Se non ci sono piu di un programma trovato (es: carico di bricscad15 64bit) 
                    'allora carico automaticamente altrimenti visualizzo le scelte:
                    If ListView1.Items.Count = 1 And LoaderAppurl = "no" Then
                        Me.Hide()
                        CompilaIcadLSP(PercorsoBricsCAD, VersioneBricsCAD, LanguageBricsCAD, ProfiloCorrente, Bit)
                        End
                    Else
                        Me.Label2.Visible = False
                    End If
                End If
            End If
            ' In removal mode every listed row is processed, whatever its checkbox. BricsCAD rows
            ' lose the plug-in block if their on_doc_load.lsp exists. Rows named exactly AutoCAD
            ' lose the Startup entry through RimuoviAppAutoCAD, and other AutoCAD product names
            ' are not matched here.
            If ValoreComando1 = "-U" Then
                Dim ErrBricsCAD As String = "no"
                Dim ErrAutoCAD As String = "no"
                For Each lvi As ListViewItem In ListView1.Items
                    CadScelto = lvi.Text
                    If CadScelto = "BricsCAD" Then
                        PercorsoBricsCAD = lvi.SubItems(4).Text & "Support\on_doc_load.lsp"
                        If Dir(PercorsoBricsCAD) <> "" Then
                            RimuoviAppBricsCAD(PercorsoBricsCAD)
                        End If
                        ErrBricsCAD = "si"
                    End If
                    If CadScelto = "AutoCAD" Then
                        PercorsoAutoCAD = lvi.SubItems(4).Text
                        LanguageAutoCAD = lvi.SubItems(3).Text
                        VersioneAutoCAD = lvi.SubItems(1).Text
                        CodiceAutoCAD = lvi.SubItems(6).Text
                        CodiceAutoCADCriptato = lvi.SubItems(7).Text
                        RimuoviAppAutoCAD(CodiceAutoCAD, CodiceAutoCADCriptato)
                        ErrAutoCAD = "si"
                    End If
                Next
                ' ErrBricsCAD and ErrAutoCAD are set for every BricsCAD or "AutoCAD" row processed,
                ' not on failure. So this notice appears whenever anything was handled.
                If ErrBricsCAD = "si" Or ErrAutoCAD = "si" Then
                    MsgBox(StringaLocalizzata("Purtroppo non è stato possibile eliminare eventuali percorsi di ricerca impostati da") & " '" & NomeApp.Text & "'." & Chr(13) & StringaLocalizzata("Questi percorsi di ricerca non generano alcun problema a BricsCAD") & "." & Chr(13) & Chr(13) & StringaLocalizzata("Eventualmente è possibile eliminarli manualmente avviando il comando") & ": " & Chr(13) & "- " & StringaLocalizzata("in BricsCAD: 'Impostazioni-->Impostazioni-->Opzioni Programma-->File'") & Chr(13) & "- " & StringaLocalizzata("in AutoCAD: 'Opzioni-->File-->Percorsi di ricerca dei file di supporto'"), MsgBoxStyle.Information)
                End If
                Me.Hide()
                End
            End If
        End If

        ' Only the default run, with no arguments, calls Me.Show here. Paths that ended with End
        ' never reach this point.
        If ValoreComando1 = "I" And ValoreComando2 = "" Then
            Me.Show()
        End If

    End Sub
    ''' <summary>
    ''' Every close attempt, including the title-bar button, asks for confirmation. Yes ends the
    ''' process with End, and No or Cancel set e.Cancel so the form stays open.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Questione As DialogResult
        Questione = MsgBox(StringaLocalizzata("ATTENZIONE!!") & Chr(13) & Chr(13) & StringaLocalizzata("Sei sicuro di voler chiudere questa finestra senza installare l'applicazione") & " '" & NomeApp.Text & "'?" & Chr(13) & StringaLocalizzata("In questo caso l'applicazione non potrà funzionare...") & Chr(13) & Chr(13) & StringaLocalizzata("Continuare con la chiusura?"), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Exclamation)
        If Questione = MsgBoxResult.Yes Then
            End 'Esce dal programma 
        Else
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Shows a fixed credits box. Only its first phrase and its closing sentence go through
    ''' StringaLocalizzata.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        MsgBox(StringaLocalizzata("Realizzato da") & " SelviVel" & " di Solvator Galvirel" & Chr(13) & "web: http://www.selvivel.example" & Chr(13) & "email: infoweb@selvivel.example" & Chr(13) & Chr(13) & StringaLocalizzata("Tutti i diritti sono riservati."), MsgBoxStyle.OkOnly)
    End Sub
    ''' <summary>
    ''' Translates an interface string through FindCAD.lng beside the executable, read as
    ''' Windows-1252. Each line has the form source=translation, the file is reopened on every call,
    ''' and the last matching line wins. Without the file or a match, the input is returned
    ''' unchanged. For example, a line Nome=Name makes StringaLocalizzata("Nome") return "Name". No
    ''' return type is declared, so callers receive an Object holding the string.
    ''' </summary>
    Public Function StringaLocalizzata(ByVal Stringa As String)
        Dim fnm As String
        Dim NewStringa As String
        Dim tr As IO.StreamReader = Nothing
        NewStringa = Stringa
        fnm = Application.StartupPath & "\FindCAD.lng"
        If Dir(fnm) <> "" Then
            tr = New IO.StreamReader(fnm, GetEncoding(1252))
            Dim Readline As String = tr.ReadLine
            ' Readline is Nothing at end of file, which VB compares equal to "". The loop
            ' therefore stops at the end or at the first blank line, and entries after a blank
            ' line are never read.
            While Readline <> ""
                If Split(Readline, "=")(0) = Stringa Then
                    ' The translation is the text between the first and second '='; anything after
                    ' a further '=' is dropped.
                    NewStringa = Split(Readline, "=")(1)
                End If
                Readline = tr.ReadLine
            End While
            tr.Close()
        End If
        Return NewStringa
    End Function
End Class
