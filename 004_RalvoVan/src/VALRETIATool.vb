Option Strict On
Imports System.Windows.Forms
Imports System.IO
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework.Config
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Collections.ObjectModel

''' <summary>
''' Entry point called through IPBUTool. The Shared fields are common to every instance in this DLL,
''' so ToolCommands reaches the application and options through the properties below.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool

    ''' <summary>
    ''' This constant hides the module constant of the same name. It sizes the command arrays, and
    ''' StartCommand rejects any index not below it.
    ''' </summary>
    Private Const MY_TOOL_COMMAND_COUNT As Integer = 1    ' corresponding to data arrays in Tool SubClass (also enables/disables command execution)

    '----------------------------------------------------------------------
    ' Globale Objekte, die Dllübergreifend bereitstehen, 
    ' damit die Sub-Tools die gleichen Objekte oder Instanzen benutzen
    '

    '-----------------------------------------------------------------------
    '  Private Module Variablen
    ' --------------------------------------------------------------------   
    Private _IsInitialized As Boolean = False        ' VALRETIA Tool is ready for Operation
    ''' <summary>
    ''' This is set in InitializeToolEx and gates both StartCommand and GetUpdatedUICommand.
    ''' </summary>
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""

    '----------------------------------------------------------------------
    ' Informationen für alle Commands
    '
    ' Command-Information pro Kommando
    Private m_CommandTexts(MY_TOOL_COMMAND_COUNT - 1) As String          ' 0. Kommando
    ''' <summary>
    ''' All command arrays share one index; entry 0 is command 0. GetCommandCount reads only the
    ''' length of m_CommandTexts.
    ''' </summary>
    Private m_CommandToolTip(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandDescriptions(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandGroups(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandIcons(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandStyles(MY_TOOL_COMMAND_COUNT - 1) As Integer
    ' Environments für jedes Kommando
    Private Structure strucEnvCommands
        ''' <summary>
        ''' The id is stored in lower case, and GetEnvironmentCommands lowercases its argument
        ''' before comparing.
        ''' </summary>
        Friend EnvCatid As String
        ''' <summary>
        ''' These hold indices into the command arrays, not command ids.
        ''' </summary>
        Friend CommandIdxs As Collection(Of Integer)
    End Structure
    ''' <summary>
    ''' InitializeToolEx replaces this array with ReDim 0 To 11, giving twelve entries.
    ''' </summary>
    Private m_Environments(0 To MY_TOOL_COMMAND_COUNT - 1) As strucEnvCommands
    '----------------------------------------------------------------------
    ' Kommando
    Private Shared m_MyCommand As ToolCommands

    Private m_culture As String

    ' ------------------------------------
    ' fast accessing variables, make ReadOnly and loaded only when needed
    '
    ' variables which are common or global for more commands(activities), can be shared throu all classes of this DLL projects
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private Shared _SolidEdgeMPack As Integer      'int tells version or bit pattern
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Private Shared _ToolOptions As VALRETIA.Framework.Config.ProgramOptions

    ' --------------------------------------------------------------------
    ' Windows Message Konstanten
    Private Const WM_ERASEBKGND As Long = &H14S
    Private Const WM_SETFOCUS As Long = &H7S



    ' ----------------------------------------------------------------
    '  Read only Eigenschaften
    ' 
    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property
    Friend Shared ReadOnly Property SolidEdgeMPack() As Integer
        Get
            Return _SolidEdgeMPack
        End Get
    End Property
    Friend Shared ReadOnly Property ToolNls() As VALRETIA.Framework.Text.NLS
        Get
            Return _Nls
        End Get
    End Property
    Friend Shared ReadOnly Property ToolOptions() As VALRETIA.Framework.Config.ProgramOptions
        Get
            Return _ToolOptions
        End Get
    End Property
    ' reference to commands with event handler (has no effect on life time of VALRETIATool class)
    Friend Shared ReadOnly Property ToolCommandHandler() As ToolCommands
        Get
            ' This is Nothing until the first StartCommand and cleared again in TerminateTool.
            Return m_MyCommand
        End Get
    End Property

    ' ---------------------------------------------------------------
    ' Starten des Tools mit Lesen von Objekten und Texte 
    '
    ' Zweck:
    ' Wird mit Aufruf der SETOOLInterface benötigt um Alle Daten zu initialisieren
    ' und für die Commands bereitzuhalten.
    '
    ' Parameter:
    ' Language    in der Resource heterogen angesprochen
    ' SEAppl      Solidedge Object übergeben
    '
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        ' The empty GlobalPath is passed straight through to InitializeToolEx.
        Return InitializeToolEx(Language, SEApplication, "")
    End Function

    ' ---------------------------------------------------------------
    ' Starten des Tools mit Lesen von Objekten und Texte mit altem oder angepasstem Installationsdateipfad  
    '
    ' Zweck:
    ' Wird mit Aufruf der SETOOLInterface benötigt um Alle Daten zu initialisieren
    ' und für die Commands bereitzuhalten.
    '
    ' Parameter:
    ' Language    in der Resource heterogen angesprochen
    ' SEAppl      Solidedge Object übergeben
    '
    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx

        ' ------------------------------------------------------------
        ' Deklarierungen
        ' ===========================================================         
        '

        Dim ExitWithError As Boolean = False
        Dim RC As Integer
        Dim Nummer As Integer


        ' --------------------------------------------------------        
        ' Global Application Object übernehmen für Solid Edge zugriffe 
        Try
            ' A failed cast is ignored and leaves _SEApplication at its previous value. On the
            ' first call that value is Nothing.
            _SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
            _SolidEdgeMPack = GetSEMPVersion(_SEApplication)
        Catch ex As Exception
            ' do nothing
        End Try

        ' --------------------------------------------------------           
        ' Check Solid Edge Version
        If SEApplication Is Nothing Then
            ' Without an application all commands are unlocked, so the tool menu still works.
            _CommandsUnlocked = True  ' when VALRETIATool Menu used to unlock all commands, possible with SE object = Nothing
        Else
            ' Otherwise the major version of the running application must equal MY_SE_VERSION
            ' exactly.
            _CommandsUnlocked = CheckSEVersion(_SEApplication, MY_SE_VERSION)
        End If

        ' Nls-Objekt remains if DLL do not close
        If _Nls Is Nothing Then
            ' The Shared NLS object survives TerminateTool only if it is not cleared there; it is
            ' recreated here when missing.
            _Nls = New VALRETIA.Framework.Text.NLS
        End If

        ' ------------------------------------
        ' language selection section
        '
        If Language = "" Then
            ' define a default language
            m_culture = MY_TOOL_DEFAULT_LANGUAGE
        Else
            ' use a defined language
            m_culture = Language
        End If

        ' Most likely here we know the language selection chosen by user before, we want the language string
        Dim AppLanguage As String = SetMyLanguage(m_culture)
        ' An empty culture from SetMyLanguage marks the start as failed, but loading continues.
        If AppLanguage = "" Then
            ExitWithError = True
        End If

        '------- create instance of Options class for this project
        _ToolOptions = New VALRETIA.Framework.Config.ProgramOptions(MY_SHORT_NAME)
        ' define own options to be saved for this project session
        InitToolOptions(_ToolOptions)


        ' -----------------------------------
        ' Werte für den Aufbau der Toolbar/Menu, sprachabhängig
        ' Alle benötigten Command-Resourcen abrufen, die m_CommandText-Array füllen
        ' Muss bei jedem neuen Start erneut erfolgen, weil Resource sprachabhängig sein kann
        ' ************************************************
        ' Menu-Text
        m_CommandTexts(0) = _Nls.GetNLString("Cmd1.CmdText", RC)
        ' Each failing key shows a message and sets ExitWithError. All keys are still read, so
        ' every missing one is reported in a single start.
        ShowLangFileError(RC, "Cmd1.CmdText", ExitWithError)
        ' ToolTip-Text
        m_CommandToolTip(0) = _Nls.GetNLString("Cmd1.CmdToolTip", RC)
        ShowLangFileError(RC, "Cmd1.CmdToolTip", ExitWithError)
        ' Statusbar-Text
        m_CommandDescriptions(0) = _Nls.GetNLString("Cmd1.CmdDesc", RC)
        ShowLangFileError(RC, "Cmd1.CmdDesc", ExitWithError)
        ' Gruppe
        m_CommandGroups(0) = _Nls.GetNLString("Cmd1.CmdGroup", RC)
        ShowLangFileError(RC, "Cmd1.CmdGroup", ExitWithError)
        ' Icon
        m_CommandIcons(0) = _Nls.GetNLString("Cmd1.CmdIcon", RC)
        ShowLangFileError(RC, "Cmd1.CmdIcon", ExitWithError)
        ' The style is read as an integer. A non-numeric value is reported through its return code
        ' like a missing key.
        m_CommandStyles(0) = _Nls.GetNLInt("Cmd1.CmdStyle", RC)
        ShowLangFileError(RC, "Cmd1.CmdStyle", ExitWithError)

        ' Environments für Kommando (die assoziiert als Index in der m_CommandName-Array stehen)
        ' - hier können wenn gewünscht die Kategorien (Module) eingeschränkt werden
        ReDim m_Environments(0 To 11)

        ' -----------------------------------
        Nummer = 0
        ' Each block fills the next slot. The twelve blocks exactly fill 0 To 11, so adding an
        ' environment needs the ReDim bound raised too. Every environment lists command 0 only.
        m_Environments(Nummer).EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{27B34941-FFCD-4768-9102-0B6698656CEA}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' -----------------------------------
        m_Environments(Nummer).EnvCatid = "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}".ToLower
        ' Die Indizes aller Commands die in diesem Environment laufen, in dem Kommando-Array
        m_Environments(Nummer).CommandIdxs = New Collection(Of Integer)
        ' Indizes in Array der sichtbaren Kommandos
        m_Environments(Nummer).CommandIdxs.Add(0)
        ' Danach loopen
        Nummer = Nummer + 1

        ' ===========================================================

        If _CommandsUnlocked Then
        End If

        ' Update on Status if start-section was successful 
        _IsInitialized = Not ExitWithError And _CommandsUnlocked

        ' True only when there was no text or language error and the version check passed. On
        ' False the arrays are still filled.
        Return _IsInitialized

    End Function

    ' ---------------------------------------------------------------
    ' Es werden alle geladenen Files und alle Objekte zerstört
    ' 
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        ' RV is set to True once cleanup has finished.
        Dim RV As Boolean
        Dim Nummer As Integer

        ' Alle Optionen speichern
        ToolOptions.SaveUserChanges()

        ' --------------------------------------
        ' Remove own objects variables and arrays
        m_CommandTexts = Nothing
        m_CommandDescriptions = Nothing
        m_CommandGroups = Nothing
        m_CommandIcons = Nothing
        m_CommandStyles = Nothing
        ' The collections are cleared before the array itself is dropped. After this,
        ' GetCommandCount returns 0.
        If m_Environments IsNot Nothing Then
            For Nummer = 0 To m_Environments.Length - 1
                m_Environments(Nummer).CommandIdxs = Nothing
            Next
        End If
        m_Environments = Nothing

        ' InitializeToolEx creates a new NLS object when this is Nothing.
        _Nls = Nothing

        ' -----------------------------------
        ' Global Application Object zerstören
        _SEApplication = Nothing
        ' Only the reference is dropped; a later StartCommand creates a new handler.
        m_MyCommand = Nothing

        RV = True
        Return RV
    End Function

    ' ----------------------------------------------------------------
    ' Alle Informationen für die Commands (gefüllt durch InitializeTool())
    '
    ' Anzahl der Commands, die das Tool hat (Anzahl von einer Array-Variablen)
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        ' This is Nothing after TerminateTool, which then reports 0 commands.
        If m_CommandTexts Is Nothing Then
            Return 0
        Else
            Return m_CommandTexts.Length
        End If
    End Function

    ' -----------------------------------------
    ' Name oder kurze Beschreibung (Menü, tooltip, statbar)
    '
    Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
        ' i is zero-based and must be below GetCommandCount; otherwise the array access throws
        ' IndexOutOfRangeException.
        Return m_CommandTexts(i)
    End Function

    ' Längere Beschreibung des Commands
    Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
        ' This returns the text loaded from Cmd1.CmdToolTip.
        Return m_CommandToolTip(i)
    End Function

    ' ToolTip text
    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar
        ' This returns the text loaded from Cmd1.CmdDesc.
        Return m_CommandDescriptions(i)
    End Function

    ' Namen der Unterteilung in Menus der Command
    Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
        Return m_CommandGroups(i)
    End Function

    ' Unterschiedliche oder gleiches Icon für alle Commands
    Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
        Return m_CommandIcons(i)
    End Function

    ' Anzeigeart des Commands in UI
    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
        Return m_CommandStyles(i)
    End Function

    ' HelpContext-ID des Commands
    Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext
        ' The help context is the index plus one; for example, command 0 maps to context 1.
        Return i + 1
    End Function
    ' eigene Implementierung des HelpFiles getrennt von HelpContext-ID (aber selbe Nummer eintragen)
    Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile
        ' Every command gets the same file, whatever i is.
        Return _HelpFile
    End Function
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile

        ' set helpfile for commands or tools to the current set in VALRETIATool
        _HelpFile = HelpFile
    End Sub

    ' Startet ein Kommando vom Start der Applikation und für neue Kontexte
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        ' A locked tool or an index outside the arrays is ignored silently. A missing document is
        ' reported.
        If _CommandsUnlocked AndAlso (CmdIndex < MY_TOOL_COMMAND_COUNT) Then
            If SEDocument Is Nothing Then
                ' Serious error leaves function
                MsgBox("Keine Referenz auf SE Dokument")
                Exit Sub
            End If

            ' start cmd 1
            If m_MyCommand Is Nothing Then
                ' One Shared handler serves every start, so starting again reuses its event
                ' hookup.
                m_MyCommand = New ToolCommands
            End If
            ' Kommando global starten, für alle Events aktiv und allgemein aufrufbar
            m_MyCommand.StartCommand(CmdIndex)
        End If
    End Sub

    ' Aktualisieren der Tool-Information zu dem Command (1 = Enabled, 0 = Disabled)
    ' irgendwann im Betrieb erneuter Abruf um die Ansteuerung der Tools
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        ' The enabled state depends only on the version check, not on i or the document.
        If _CommandsUnlocked Then
            Return 1
        Else
            ' 0 = Nicht benutzbar
            Return 0
        End If
    End Function

    ' --------------------------------------------------------------------------------
    ' Nur sichtbare Kommandos zurückgeben, nicht sichtbare innere Commands nicht aufführen
    ' (es können immer nur 8 Commands übergeben werden)
    '
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        ' Stays Nothing when no id matches, so that environment gets no commands.
        Dim MyCol As Collection(Of Integer) = Nothing

        For Nummer = 0 To m_Environments.Length - 1
            ' EnvCatid must not be Nothing, and m_Environments must still be filled; after
            ' TerminateTool the loop throws.
            If EnvCatid.ToLower = m_Environments(Nummer).EnvCatid Then
                ' Die Indizes aller Commands die sichtbar dann in dem Environment laufen, in dem Kommando-Array
                MyCol = m_Environments(Nummer).CommandIdxs
                Exit For
            End If
        Next
        ' wenn EnvCatid nicht da, kein Commando anzeigen

        Return MyCol
    End Function

    '--------------------------------------------------------------------
    ' Eigene Interfaces
    ' ----------------------
    ' Solid Edge Version prüfen
    ' (0 steht für alle Versionen)
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean

        Dim V0 As Integer
        Dim RV As Boolean = True

        ' A TestVersion of 0 skips the check and returns True.
        If TestVersion <> 0 Then

            If Application Is Nothing Then
                RV = False
            Else
                ' Solid Edge ist installiert die Version prüfen
                V0 = CInt(Application.Version.Split(New Char() {CChar(".")})(0))
                ' Only the first dot-separated field is compared; for example, "219.1.2" against
                ' 219 gives True. A non-numeric field throws here uncaught.
                RV = V0 = TestVersion
            End If
        End If

        Return RV
    End Function

    ' -----------------------------------------------------------------------------
    ' Language to be used for Resourcen und Messages für den User
    '
    ' Parameter:    Language   (Culture in Form "en-US" )
    '
    ' Rückgabe:     VB-Language-Culture Identifier
    '              
    ' Seiteneffekte:
    '              Saves current language culture in Language private property
    '              Lädt Sprachvariablen
    '
    Private Function SetMyLanguage(ByVal Culture As String) As String
        ' See my_Nls object is not destroyed after each call
        ' Same Nls Pointer 

        ' -- die Sprache der Languagefile ist in den Ressourcen in Bezug zum Formulierungsfile festgelegt

        ' define directory path for Language Files of this project
        _Nls.LangFilePath = ""
        ' define the short file name (be sure to exclude ".xml" extension)
        _Nls.AppName = MY_SHORT_NAME

        ' Finden eines gültigen Suchpfades auch wenn Language .dll im Unterordner "tools", das AppExecPath eigentlich im Unterordner "tools"
        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)

        ' setting the language from sub file names get the culture corresponding to the language key END need to be callen after setting the file
        _Nls.Language = Culture   ' sollt die Sprache dann so eingestllt sein, dass auch die cultureinfo brauchbar ist
        ' no language file (xml or old pb1) -> means we have a problem
        If _Nls.LastError <> "" Then
            ' Language file could not be set always reset to en-US               
            _Nls.Language = "en-US"  ' try to it again force en-US              
        End If

        ' Unlike the version in VALRETIAToolInfo, this shows no message and repeats en-US even when
        ' en-US was requested. The caller gets whatever NLS reports afterwards.
        Return _Nls.Language
    End Function

    ' ---------------------------------------------------------------------------
    ' Display Startup Issues
    ' 
    ' 1.-2. Pflichtparameter
    ' 1. RC           Returncodes von _Nls
    '                 0 = kein Fehler, 1 = Key nicht gefunden, 2 = Substitute error,  3 = Value error
    ' 2. Tipfehler    'Aufruf fehlerhaft, 
    ' 
    ' 3.Parameter
    ' 3. FoundError   Flag is set to True on error
    '
    ' Return          Nothing
    '
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim Message As String = ""

        If (RC <> 0) Then
            If (RC = 1) Then
                Message = "Key: " & Tip & " not found"
            ElseIf (RC = 2) Then
                Message = "Substitute error: " & Tip
            ElseIf (RC = 3) Then
                Message = "Value error: " & Tip
            End If
            ' The title uses the short name. FoundError is only ever set to True, so ExitWithError
            ' accumulates over all keys.
            MsgBox(Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, MY_SHORT_NAME)
            FoundError = True
        End If

    End Sub

End Class
