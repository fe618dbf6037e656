Module ToolBase
    '--------------------------------------------------------------
    '--------------------------------------------------------------

    '---------------------------------------------------------------
    ' Verschiedene Informationen (Pflicht)
    '
    Public Const MY_SE_VERSION As Integer = 219  ' SE Version (z.B. 103 = Solid Edge V19) für die die Dll läuft (im Versionscheck)
    ''' <summary>
    ''' This must stay the text form of MY_SE_VERSION. PRIVATE_REG_SUB_PATH also spells the same
    ''' number by hand, so a version change needs all three edited.
    ''' </summary>
    Public Const MY_SE_VERSION_STR As String = "219"  ' SE Version für die die Dll läuft (als string eingesetzt)
    Public Const MY_TOOL_INDEX As Integer = 1           ' Index identifiziert Tool im Eintrag "Tools" Ordner der Konfig-Datei
    ''' <summary>
    ''' This short name is the language file name for NLS, the options name and the last registry
    ''' key segment, so renaming it changes where texts and options are looked up.
    ''' </summary>
    Public Const MY_SHORT_NAME As String = "DimEd"     ' SHORT NAME des Tools (entweder Verzeichnisname oder Dll name)
    Public Const MY_NAME As String = "Dimension Editor" ' Name des Tools
    Public Const MY_DESC As String = "Easy change of special dimension display" ' Beschreibung des Tools
    Public Const MY_TOOL_UID As String = "{E4BCB700-2476-40d2-8B57-9B8AB3C25F4E}" ' generierte Uid für Identifizierung des Tools
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"  ' language setting (de-DE, en-EN, ... used in language file name)
    Public Const LOG_FILE_NAME As String = "DimEd.log"  ' Für Logging-Anwendung, wenn verwendet

    ' --- set a consistent path for storing configuration files, user or private options, at own applications likely better know path
    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version 219\Tools"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    ''' <summary>
    ''' VALRETIATool declares its own private constant with this name, and that one sizes its command
    ''' arrays.
    ''' </summary>
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1 ' maximum Anzahl von Kommandos, die für dieses Tool benötigt werden.


    '-------------------------------------------------
    ' initialize instances of user options and private options with settings for this tool
    ' - here you can add more initialization stuff for your project
    '
    Public Sub InitToolOptions(ByVal Opt As VALRETIA.Framework.Config.ProgramOptions)

        ' --- default all data in registry
        ' --- or use a text file
        ' --- default is an xml text file in the user profile path
        Opt.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.OptTypeXML
        If (Opt.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.OptTypeReg) Then
            Opt.PrivatePath = ToolBase.PRIVATE_REG_SUB_PATH
            ' use after private options to export or save as text
            Dim NewPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ToolBase.PRIVATE_CONFIG_FILE_SUB_PATH)
        Else
            ' Private options live per user under ApplicationData, in the VALRETIA\VALRETIA_Tools subfolder.
            Opt.PrivatePath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH)
        End If

        ' --- Optionen Objekt mit default Werten erzeugen, wiederholter Aufruf mit PrivatePath == "" ist möglich (jeweils full qualified name)
        Opt.AddPrivateOption(New ToolPrivateProperties())


        ' --- Namen der Tool-spezifischen Optionen (private options) für alle Files
        ' private Optionen für jeden User separat wenn UserFilePath clientspezifisch
        ' public Options (PublicOptionsFileName) über Terminal-Server gemeinsam
        If Not Opt.InitializePrivate() Then
            ' --- problem reading a private properties file, corrupted option data
            System.IO.File.Delete(Opt.PrivateFileName)

            ' --- read again
            Opt.InitializePrivate()
            ' This is reached only when the first InitializePrivate failed; the private file has
            ' been deleted before this second read.
            Opt.ReadUserChanges()
        End If

    End Sub


    ' --------------------------------------------------------------------------------
    ' Anzahl der Pmt selbst bestimmen
    ' 
    ' Parameter:    Appl     Solid-Edge Application
    '
    ' Rückgabe:     Integer Anzahl
    '              
    ' Seiteneffekte:
    '             
    '
    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer
        Dim Pmtarray() As String = Appl.Version.Split(New Char() {CChar(".")})
        ' Fewer than three fields returns -1 rather than throwing.
        If Pmtarray.Length >= 3 Then
            Try
                ' A non-numeric third field makes CInt throw, which is turned into -1.
                GetSEMPVersion = CInt(Pmtarray(2))
            Catch Exc As Exception
                GetSEMPVersion = -1
            End Try
        Else
            GetSEMPVersion = -1
        End If
    End Function


    ' --------------------------------------------------------------------------------
    ' Neue Version für XML-Language-Files
    ' finde RealsusPath für Language-Files im Unterverzeichnis "Languages"
    ' Sucht auch noch ein Verzeichnisstufe höher
    ' 
    ' Parameter:    Startpath   RealsusPath des Programms aufrufen
    '
    ' Rückgabe:     String mit LanguageFilePath
    '              
    ' Seiteneffekte:
    '             Suchen auf 2 Ebenen (1. Unterpfad "Languages")
    '
    Friend Function GetLanguageSource(ByVal Startpath As String) As String

        Dim PathLang As String = ""
        Dim Info As New System.IO.DirectoryInfo(Startpath)
        Dim PathBasis As String

        ' The comparison ignores case, so "Tools" and "TOOLS" also step up one level. For example,
        ' ...\VALRETIA\Tools gives ...\VALRETIA\Languages, while ...\VALRETIA\Bin gives ...\VALRETIA\Bin\Languages.
        If Info.Name.ToLower() = "tools" Then
            PathBasis = Info.Parent.FullName
        Else
            PathBasis = Info.FullName
        End If
        PathBasis = PathBasis & "\Languages"
        PathLang = PathBasis
        Info = Nothing

        ' Whether the directory exists is left to the caller.
        Return PathLang
    End Function

    Friend Function RegistryPath() As String
        Dim RegSubPath As String
        ' For example, this gives "VALRETIA\SE Tools\Version 219\Tools\DimEd". It is
        ' PRIVATE_REG_SUB_PATH with the short name appended.
        RegSubPath = "VALRETIA\SE Tools\Version " & CStr(ToolBase.MY_SE_VERSION) & "\Tools\" & ToolBase.MY_SHORT_NAME
        Return RegSubPath
    End Function

    ' --------------------------------------------------------------------------------
    ' Freigeben von Com-Objekt
    ' 
    Friend Sub ReleaseCOM(ByVal this As Object)
        ' Only COM objects are released; ReleaseComObject throws ArgumentException for others.
        If Not this Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

End Module
