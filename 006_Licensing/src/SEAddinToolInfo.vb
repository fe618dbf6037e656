' Loads a tool assembly from a path and wraps what it finds: the exported tool-info class, the
' tool class, and any global-preference classes, which are found by simple type name or by
' Category attribute. The constructor runs GetToolObject, then ReadToolInfo, then casts the tool
' object to the interface generation (0, 1 or 2) that ReadToolInfo detected. Callers then use
' CheckLicense and DoInitialize; DoInitialize fills seven command lists that share one index per
' command. The shared ToolsRegistryBase and CurrentSEVersion feed every instance's version check,
' registry path and help file name, so they must be set before instances are built.
Imports SolidEdgeFramework_VALRETIA
Imports log4net
Imports System.Reflection
Imports Microsoft.Win32
Imports System.ComponentModel

Friend Class SEAddinToolInfo
    ''' <summary>
    ''' One logger per instance, named after SEAddinToolInfo through reflection on the running
    ''' method.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Outcome of a license check: CheckLicense stores the value returned by TestLicense1 here, and
    ''' ReadToolInfo forces LicenseOK for tools whose index is 0.
    ''' </summary>
    Friend Enum LicenseStatusEnum
        LicenseInvalid = -1
        LicenseOK = 0
        LicenseNotFound = 1
        LicenseVersionFail = 2
        LicenseDateFail = 3
        LicenseNoTool = 4
    End Enum

    ''' <summary>
    ''' Starts every command list empty, so DoInitialize can append to them and the Add calls never
    ''' meet Nothing.
    ''' </summary>
    Public Sub New()
        Groups = New List(Of String)
        Commands = New List(Of String)
        ToolTipTexts = New List(Of String)
        StatusBarTexts = New List(Of String)
        Icons = New List(Of String)
        CommandStyles = New List(Of Integer)
        HelpContexts = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' Builds the wrapper for one assembly file; Culture is passed to the tool info's SetLanguage,
    ''' so the names read afterwards are in that language where the tool supports it.
    ''' </summary>
    Public Sub New(ByVal ToolFileName As String, ByVal Culture As String)
        Me.New()
        Dim ToolInfoObject As Object = Nothing
        Dim ToolObject As Object = Nothing

        'get the right object out of the assembly
        GetToolObject(ToolFileName, ToolInfoObject, ToolObject)

        ' _IsAddinTool is True only when both the info object and the tool object were created, so
        ' a plain DLL or a half-built tool stops here with _Tool left Nothing.
        If _IsAddinTool = False Then Exit Sub ' no need to check further.....

        'Get the tool info
        ReadToolInfo(ToolInfoObject, Culture)

        'find the right tool interface
        If _ToolInterfaceVersion = 2 Then
            ' ReadToolInfo sets _ToolInterfaceVersion. When it stays -1 (no known info interface,
            ' or UseExactType off), no branch matches and _Tool remains Nothing, which
            ' DoInitialize then skips.
            _Tool = CType(ToolObject, VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)
        ElseIf _ToolInterfaceVersion = 1 Then
            _Tool = CType(ToolObject, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)
        ElseIf _ToolInterfaceVersion = 0 Then
            _Tool = CType(ToolObject, VALRETIATool.VALRETIAToolInterfaces.IPBUTool)
        End If

    End Sub

#Region "Shared"

    ' INI Variablen
    Public Shared Property ToolsRegistryBase As String
    ''' <summary>
    ''' Shared by all instances; 0 means unset, and then ReadToolInfo accepts any tool version and
    ''' GetEnabled/SetEnabled skip the registry.
    ''' </summary>
    Public Shared Property CurrentSEVersion As Integer ' 0 = Not set or set to 0

    ''' <summary>
    ''' When True, ReadToolInfo detects the interface generation by trying typed casts, newest
    ''' first; when False it only reads a few values by late binding, and the interface version
    ''' stays -1.
    ''' </summary>
    Public Shared Property UseExactType As Boolean = True
#End Region

#Region "Private"

    Private _IsAddinTool As Boolean = False
    Private _HasValidVersion As Boolean = False
    Private _HasValidID As Boolean = False
    ''' <summary>
    ''' Interface generation of the tool: 2, 1, 0, or -1 when no known info interface matched. It
    ''' selects the cast, the init call and the command reader throughout.
    ''' </summary>
    Private _ToolInterfaceVersion As Integer = -1
    Private _AsmName As String
    Private _AsmVersion As String
    Private _ToolGUID As Guid = New Guid
    Private _ShortName As String = ""
    Private _ToolName As String = ""
    Private _ToolDescription As String = ""
    ''' <summary>
    ''' Licensing index read from the tool: above 0 needs a license, 0 needs none and is marked
    ''' LicenseOK, and -1 (unset) also needs none but never gets a valid ID once a key is parsed.
    ''' </summary>
    Private _ToolIndex As Integer = -1
    ''' <summary>
    ''' Caller-assigned index used only while the tool reports _ToolIndex 0; see ToolKeyIndex.
    ''' </summary>
    Private _ToolKeyIndex As Integer = 0
    Private _DefaultLanguage As String = ""
    Private _CurrentLanguage As String = ""
    Private _ToolSEVersion As Integer
    Private _Initialized As Boolean = False
    Private _Enabled As Boolean = True
    ''' <summary>
    ''' Starts as LicenseNotFound; only ReadToolInfo (index 0) or CheckLicense change it.
    ''' </summary>
    Private _LicenseStatus As LicenseStatusEnum = LicenseStatusEnum.LicenseNotFound
    Private _ToolHelpFile As String = ""
    ''' <summary>
    ''' The tool object after the cast to its interface generation, or Nothing; its members are also
    ''' called late-bound (GetCommandCount).
    ''' </summary>
    Private _Tool As Object
    ''' <summary>
    ''' Stay Nothing unless GetToolObject found a tool-info class; then they hold matching lists of
    ''' preference types and their display names.
    ''' </summary>
    Private _Prefs As List(Of Type) = Nothing
    Private _PrefDisplayNames As List(Of String) = Nothing

    Private Const USER_ROOT As String = "HKEY_CURRENT_USER"
    Private Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"
    ''' <summary>
    ''' Format for the per-version subkey; with version "12" it gives "Version 12".
    ''' </summary>
    Private Const REG_KEY_TOOLS_VERSION As String = "Version {0}"
    Private Const REG_KEY_TOOLS As String = "Tools"
    Private Const REG_VAL_TOOL_ENABLED As String = "Enabled"

    ''' <summary>
    ''' The seven command lists are filled together, one entry each per command, so index i in every
    ''' list describes command i.
    ''' </summary>
    Private _Groups As List(Of String)
    Private _Commands As List(Of String)
    Private _ToolTipTexts As List(Of String)
    Private _StatusBarTexts As List(Of String)
    Private _Icons As List(Of String)
    Private _CommandStyles As List(Of Integer)
    Private _HelpContexts As List(Of Integer)
    Private _CommandCount As Integer = 0

    ''' <summary>
    ''' Compared with the simple (namespace-free) name of each exported type in GetToolObject.
    ''' </summary>
    Friend Const VALRETIA_TOOL_INFO_INTERFACE_NAME As String = "VALRETIAToolInfo"
    Friend Const VALRETIA_TOOL_INTERFACE_NAME As String = "VALRETIATool"
    ''' <summary>
    ''' Category attribute value that marks an exported class as a global-preferences class.
    ''' </summary>
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"
#End Region

#Region "Properties"
    Public ReadOnly Property IsAddinTool As Boolean
        Get
            Return _IsAddinTool
        End Get
    End Property

    Public ReadOnly Property ToolInterfaceVersion As Integer
        Get
            Return _ToolInterfaceVersion
        End Get
    End Property

    Public ReadOnly Property AsmName() As String
        Get
            Return _AsmName
        End Get
    End Property

    Public ReadOnly Property AsmVersion() As String
        Get
            Return _AsmVersion
        End Get
    End Property

    Public ReadOnly Property AsmVersionNumber() As String
        Get
            Try
                Return _AsmVersion.Split(CChar(","))(1).Split("="c)(1)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    Public ReadOnly Property ToolIndex As Integer
        Get
            Return _ToolIndex
        End Get
    End Property

    ''' <summary>
    ''' Reading gives the tool's own index when it is above 0, else the caller-assigned value.
    ''' Writing is kept only when the tool index is exactly 0. For example, index 7 always reads 7;
    ''' index 0 after setting 3 reads 3; index -1 ignores writes and reads 0.
    ''' </summary>
    Public Property ToolKeyIndex As Integer
        Get
            If _ToolIndex > 0 Then
                Return _ToolIndex
            Else
                Return _ToolKeyIndex
            End If

        End Get
        Set(value As Integer)
            If _ToolIndex = 0 Then
                _ToolKeyIndex = value
            End If
        End Set
    End Property

    Public Property Groups() As List(Of String)
        Get
            Return _Groups
        End Get
        Set(ByVal Value As List(Of String))
            _Groups = Value
        End Set
    End Property
    Public Property Commands() As List(Of String)
        Get
            Return _Commands
        End Get
        Set(ByVal Value As List(Of String))
            _Commands = Value
        End Set
    End Property

    Public Property ToolTipTexts() As List(Of String)
        Get
            Return _ToolTipTexts
        End Get
        Set(ByVal Value As List(Of String))
            _ToolTipTexts = Value
        End Set
    End Property
    Public Property StatusBarTexts() As List(Of String)
        Get
            Return _StatusBarTexts
        End Get
        Set(ByVal Value As List(Of String))
            _StatusBarTexts = Value
        End Set
    End Property
    Public Property Icons() As List(Of String)
        Get
            Return _Icons
        End Get
        Set(ByVal Value As List(Of String))
            _Icons = Value
        End Set
    End Property
    Public Property CommandStyles() As List(Of Integer)
        Get
            Return _CommandStyles
        End Get
        Set(ByVal Value As List(Of Integer))
            _CommandStyles = Value
        End Set
    End Property

    Public Property HelpContexts() As List(Of Integer)
        Get
            Return _HelpContexts
        End Get
        Set(ByVal Value As List(Of Integer))
            _HelpContexts = Value
        End Set
    End Property

    Public ReadOnly Property HasValidVersion As Boolean
        Get
            Return _HasValidVersion
        End Get
    End Property

    Public ReadOnly Property HasValidID As Boolean
        Get
            Return _HasValidID
        End Get
    End Property

    ''' <summary>
    ''' True only when the tool fits the running version (tool version 0 counts as fitting any), the
    ''' license check passes, and the stored enabled flag is set. A tool built for version 11 is
    ''' False under version 12 even if the registry says enabled.
    ''' </summary>
    Public ReadOnly Property Enabled As Boolean
        Get
            If (CBool(_ToolSEVersion = 0) Or (_CurrentSEVersion = _ToolSEVersion)) And IsLicensed Then
                Return _Enabled
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only tools reporting a positive index take part in licensing; CheckLicense skips all others.
    ''' </summary>
    Public ReadOnly Property NeedsLicense As Boolean
        Get
            Return ToolIndex > 0
        End Get
    End Property

    Public ReadOnly Property LicenseStatus() As LicenseStatusEnum
        Get
            Return _LicenseStatus
        End Get
    End Property

    ''' <summary>
    ''' Tools that need no license always count as licensed; the others need LicenseOK from
    ''' CheckLicense.
    ''' </summary>
    Public ReadOnly Property IsLicensed As Boolean
        Get
            If NeedsLicense Then
                Return _LicenseStatus = LicenseStatusEnum.LicenseOK
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IsInitalised As Boolean
        Get
            Return _Initialized
        End Get
    End Property

    Public ReadOnly Property ToolKey As String
        Get
            ' "B" format puts the GUID in braces with hyphens; an unparsed key gives the all-zero
            ' GUID in that form.
            Return _ToolGUID.ToString("B")
        End Get
    End Property

    Public ReadOnly Property ToolShortName As String
        Get
            Return _ShortName
        End Get
    End Property
    Public ReadOnly Property ToolName As String
        Get
            Return _ToolName
        End Get
    End Property
    Public ReadOnly Property ToolDescription As String
        Get
            Return _ToolDescription
        End Get
    End Property

    Public ReadOnly Property ToolSEVersion As Integer
        Get
            Return _ToolSEVersion
        End Get
    End Property

    Public ReadOnly Property CommandCount As Integer
        Get
            Return _CommandCount
        End Get
    End Property

    Public ReadOnly Property DefaultLanguage As String
        Get
            Return _DefaultLanguage
        End Get
    End Property

    Public ReadOnly Property Language As String
        Get
            Return _CurrentLanguage
        End Get
    End Property

    Public ReadOnly Property ToolHelpFile As String
        Get
            Return _ToolHelpFile
        End Get
    End Property

    ''' <summary>
    ''' Just the file name (short name plus ".xml"), without a folder and without checking that it
    ''' exists.
    ''' </summary>
    Public ReadOnly Property ToolGlobalPrefsFile As String
        Get
            Return GetGlobalPrefsFileName()
        End Get
    End Property
    ''' <summary>
    ''' Full path in PrefsPath, or "" when that file does not exist there.
    ''' </summary>
    Public ReadOnly Property ToolGlobalPrefsFile(ByVal PrefsPath As String) As String
        Get
            Return GetGlobalPrefFilePath(PrefsPath)
        End Get
    End Property

    Public ReadOnly Property ToolGlobalPrefTypes As List(Of Type)
        Get
            Return _Prefs
        End Get
    End Property
    Public ReadOnly Property ToolGlobalPrefNames As List(Of String)
        Get
            Return _PrefDisplayNames
        End Get
    End Property
    Public ReadOnly Property ToolHasGlobalPrefs() As Boolean
        Get
            ' Counts the preference types found by GetToolObject; _Prefs is only assigned when a
            ' tool-info class was found.
            Return (_Prefs.Count > 0)
        End Get
    End Property

    Public ReadOnly Property Tool As Object
        Get
            Return _Tool
        End Get
    End Property

#End Region

#Region "Public Functions"
    Public Overrides Function ToString() As String
        ' Produces for example "ABC(Tool Name), V12" from short name ABC, name "Tool Name" and
        ' tool version 12.
        Return Me.ToolShortName & "(" & Me.ToolName & "), V" & Me.ToolSEVersion
    End Function

#End Region

#Region "Friends"
    ''' <summary>
    ''' Only tools needing a license are checked. A Nothing license store gives LicenseNotFound;
    ''' otherwise TestLicense1 gets the index, the tool version, the braced GUID key and the current
    ''' local time, and its result becomes the status.
    ''' </summary>
    Friend Sub CheckLicense(ByVal Lics As VALRETIATools_Licenses)
        If NeedsLicense Then
            If Lics Is Nothing Then
                _LicenseStatus = LicenseStatusEnum.LicenseNotFound
            Else
                _LicenseStatus = Lics.TestLicense1(ToolIndex, ToolSEVersion, ToolKey, Now)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Initializes the tool once, through the init call its interface generation provides (v0 gets
    ''' the application, v1 the application plus GlobPath, v2 the add-in object plus GlobPath), then
    ''' resolves the help file and reads all commands. Init failures are logged and leave
    ''' _Initialized False.
    ''' </summary>
    Friend Sub DoInitialize(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal SEAddin As SolidEdgeFramework_VALRETIA.ISEAddInEx, ByVal GlobPath As String, ByVal HelpPath As String)

        If _Initialized = False AndAlso _Tool IsNot Nothing Then
            If _ToolInterfaceVersion = 0 Then
                Try
                    _Initialized = CType(_Tool, VALRETIATool.VALRETIAToolInterfaces.IPBUTool).InitializeTool(_CurrentLanguage, SEAppl) 'Load the tool with the correct language
                    If _Initialized Then
                        ' v0 tools have no help-file call, so the help file is always searched for
                        ' in HelpPath.
                        _ToolHelpFile = GetHelpFile(HelpPath, _CurrentLanguage, _ShortName, _CurrentSEVersion)
                    End If

                Catch ex As Exception
                    logger.ErrorFormat("Init failed for {0}:{1}", _ShortName, ex.Message)
                End Try
            ElseIf _ToolInterfaceVersion = 1 Then
                Dim Tl As VALRETIATool.VALRETIAToolInterfaces1.IPBUTool = CType(_Tool, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)
                Try
                    _Initialized = Tl.InitializeToolEx(_CurrentLanguage, SEAppl, GlobPath)
                    If _Initialized Then
                        _ToolHelpFile = Tl.GetHelpFile(0) 'if called with displaymode>0 the default (normal decode mode will be used to find a help file). For further modes, see notes.

                        ' An empty answer from the tool means it has no help file of its own; the
                        ' one found in HelpPath is then passed back so the tool uses the same
                        ' file.
                        If _ToolHelpFile = "" Then
                            _ToolHelpFile = GetHelpFile(HelpPath, _CurrentLanguage, ToolShortName, _CurrentSEVersion)
                            Tl.SetHelpFile(_ToolHelpFile)
                        End If

                    End If
                Catch ex As Exception
                    logger.ErrorFormat("Init failed for {0}:{1}", _ShortName, ex.Message)
                End Try
                Tl = Nothing
            ElseIf _ToolInterfaceVersion = 2 Then
                Dim Tl As VALRETIATool.VALRETIAToolInterfaces2.IPBUTool = CType(_Tool, VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)
                Try
                    _Initialized = Tl.InitializeToolEx2(_CurrentLanguage, SEAddin, GlobPath)
                    If _Initialized Then
                        _ToolHelpFile = Tl.GetHelpFile(0) 'if called with displaymode>0 the default (normal decode mode will be used to find a help file). For further modes, see notes.

                        If _ToolHelpFile = "" Then
                            _ToolHelpFile = GetHelpFile(HelpPath, _CurrentLanguage, ToolShortName, _CurrentSEVersion)
                            Tl.SetHelpFile(_ToolHelpFile)
                        End If

                    End If
                Catch ex As Exception
                    logger.ErrorFormat("Init failed for {0}:{1}", _ShortName, ex.Message)
                End Try
                Tl = Nothing
            End If
        End If
        ' Late-bound call; when _Tool is Nothing or lacks the method, the exception makes the
        ' count 0 and no commands are read.
        Try
            _CommandCount = _Tool.GetCommandCount
        Catch ex As Exception
            _CommandCount = 0
        End Try
        ' The command loop runs on each call, even when _Initialized was already True, and appends
        ' to the lists each time.
        If _CommandCount > 0 Then
            ' Indexes are zero-based Shorts: a count of 3 reads commands 0, 1 and 2. Interface -1
            ' falls to the v0 reader, which then records placeholder entries for each command.
            For Command As Short = 0 To CShort(_CommandCount - 1)
                If Me.ToolInterfaceVersion = 2 Then
                    GetToolCommandsV12(_Tool, Command)
                ElseIf Me.ToolInterfaceVersion = 1 Then
                    GetToolCommandsV11(_Tool, Command)
                Else
                    GetToolCommandsV10(_Tool, Command)
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the enabled flag from the machine-wide Tools key of the running version and caches it
    ''' in _Enabled. With no current version set it reports, and stores, False.
    ''' </summary>
    Public Function GetEnabled() As Boolean
        If _CurrentSEVersion > 0 Then
            ' For base "Software\Vendor" and version 12 the key read is
            ' "HKEY_LOCAL_MACHINE\Software\Vendor\Version 12\Tools\<short name>".
            _Enabled = GetToolEnabled(CurrentSEVersion, ToolsRegistryPath(False, CStr(_CurrentSEVersion)) & "\" & REG_KEY_TOOLS)
        Else
            _Enabled = False
        End If
        Return _Enabled
    End Function

    ''' <summary>
    ''' Writes the flag to the same registry key GetEnabled reads and updates _Enabled only if the
    ''' write worked. With no current version set, only _Enabled changes and the function returns
    ''' its default, False.
    ''' </summary>
    Friend Function SetEnabled(ByVal Enabled As Boolean) As Boolean
        If _CurrentSEVersion > 0 Then
            SetEnabled = SetToolEnabled(Enabled, CurrentSEVersion, ToolsRegistryPath(False, CStr(_CurrentSEVersion)) & "\" & REG_KEY_TOOLS)
            If SetEnabled Then _Enabled = Enabled
        Else
            _Enabled = Enabled
        End If
    End Function

    ''' <summary>
    ''' Builds a full registry key path under the user or machine root, adding a "Version n" subkey
    ''' unless the version string is "0". An empty or Nothing ToolsRegistryBase throws
    ''' ArgumentException; a non-numeric version string makes CDbl throw.
    ''' </summary>
    Friend Shared Function ToolsRegistryPath(ByVal FromUser As Boolean, ByVal CurrentSEVersion As String) As String
        If ToolsRegistryBase = "" Then Throw New System.ArgumentException
        Dim Root As String
        If FromUser Then
            Root = USER_ROOT
        Else
            Root = MACHINE_ROOT
        End If
        If CDbl(CurrentSEVersion) = 0 Then
            ToolsRegistryPath = Root & "\" & ToolsRegistryBase
        Else
            ToolsRegistryPath = Root & "\" & ToolsRegistryBase & "\" & String.Format(REG_KEY_TOOLS_VERSION, CurrentSEVersion)
        End If
    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' Fills the caption, tooltip, description and image file for command c from the live tool. It
    ''' returns False when the tool does not implement its generation's interface or the generation
    ''' is -1. ImageFile is left unchanged in those cases.
    ''' </summary>
    Friend Function GetCurrentToolTexts(ByVal c As Short, ByRef Caption As String, ByRef ToolTip As String, ByRef Description As String, ByRef ImageFile As String) As Boolean
        Caption = ""
        ToolTip = ""
        Description = ""

        If _ToolInterfaceVersion = 0 Then
            Dim Tl As VALRETIATool.VALRETIAToolInterfaces.IPBUTool = TryCast(_Tool, VALRETIATool.VALRETIAToolInterfaces.IPBUTool)
            If Tl IsNot Nothing Then
                Caption = Tl.GetCommandText(c)
                ' v0 tools have no separate tooltip text, so the caption is reused; description
                ' holds the command description here but the status-bar text in v1 and v2.
                ToolTip = Caption
                Description = Tl.GetCommandDescription(c)
                ImageFile = Tl.GetCommandIconFile(c)
                Return True
            Else
                Return False
            End If
        ElseIf _ToolInterfaceVersion = 1 Then
            Dim Tl As VALRETIATool.VALRETIAToolInterfaces1.IPBUTool = TryCast(_Tool, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)
            If Tl IsNot Nothing Then
                Caption = Tl.GetCommandText(c)
                ToolTip = Tl.GetCommandDescription(c)
                Description = Tl.GetCommandStatusBar(c)
                ImageFile = Tl.GetCommandIconFile(c)
                Return True
            Else
                Return False
            End If
        ElseIf _ToolInterfaceVersion >= 2 Then
            Dim Tl As VALRETIATool.VALRETIAToolInterfaces2.IPBUTool = TryCast(_Tool, VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)
            If Tl IsNot Nothing Then
                Caption = Tl.GetCommandText(c)
                ToolTip = Tl.GetCommandDescription(c)
                Description = Tl.GetCommandStatusBar(c)
                ImageFile = Tl.GetCommandIconFile(c)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads command c from a v0 tool and appends exactly one entry to each of the seven lists, so
    ''' their indexes stay aligned. Each read has its own fallback: "?" for group and text, "" for
    ''' icon, style 5, and "Error" for the description. Nothing from the tool also becomes "?" or
    ''' "". Help context is always 1, and the tooltip repeats the command text.
    ''' </summary>
    Private Sub GetToolCommandsV10(ByVal Tool As Object, ByVal c As Short)
        Dim Tl As VALRETIATool.VALRETIAToolInterfaces.IPBUTool
        Dim CommandName As String
        Dim CommandText As String = ""
        Dim CommandStyle As Integer
        Try
            Tl = CType(Tool, VALRETIATool.VALRETIAToolInterfaces.IPBUTool)

            Try
                CommandName = Tl.GetCommandGroup(c)
            Catch ex As Exception
                CommandName = "?"
            End Try
            _Groups.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))

            Try
                CommandText = Tl.GetCommandText(c)
            Catch ex As Exception
                CommandText = "?"
            End Try
            CommandText = CStr(IIf(CommandText Is Nothing, "?", CommandText))
            _Commands.Add(CommandText)

            Try
                CommandName = Tl.GetCommandIconFile(c)
            Catch ex As Exception
                CommandName = ""
            End Try
            _Icons.Add(CStr(IIf(CommandName Is Nothing, "", CommandName)))

            Try
                CommandStyle = Tl.GetCommandStyle(c)
            Catch ex As Exception
                CommandStyle = 5
            End Try
            _CommandStyles.Add(CommandStyle)

            Try
                CommandName = Tl.GetCommandDescription(c)
            Catch ex As Exception
                CommandName = "Error"
            End Try
            _StatusBarTexts.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))
            _ToolTipTexts.Add(CommandText)

            _HelpContexts.Add(1)
        Catch ex As Exception
            _Groups.Add("?")
            _Commands.Add("?")
            _Icons.Add("")
            _CommandStyles.Add(5)
            _ToolTipTexts.Add("Error cannot read Command " & c.ToString)
            _StatusBarTexts.Add("?")
            _HelpContexts.Add(1)
        End Try
    End Sub
    ''' <summary>
    ''' Same list filling as the v0 reader, but the tooltip comes from the command description, the
    ''' status bar from GetCommandStatusBar, and the help context from the tool, falling back to 1.
    ''' </summary>
    Private Sub GetToolCommandsV11(ByVal Tool As Object, ByVal c As Short)
        Try
            Dim Tl As VALRETIATool.VALRETIAToolInterfaces1.IPBUTool = CType(Tool, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)
            Dim CommandName As String
            Dim CommandStyle As Integer

            Try
                CommandName = Tl.GetCommandGroup(c)
            Catch ex As Exception
                CommandName = "?"
            End Try
            _Groups.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))

            Try
                CommandName = Tl.GetCommandText(c)
            Catch ex As Exception
                CommandName = "?"
            End Try
            _Commands.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))

            Try
                CommandName = Tl.GetCommandIconFile(c)
            Catch ex As Exception
                CommandName = ""
            End Try
            _Icons.Add(CStr(IIf(CommandName Is Nothing, "", CommandName)))

            Try
                CommandStyle = Tl.GetCommandStyle(c)
            Catch ex As Exception
                CommandStyle = 5
            End Try
            _CommandStyles.Add(CommandStyle)

            Try
                CommandName = Tl.GetCommandDescription(c)
            Catch ex As Exception
                CommandName = "Error"
            End Try
            _ToolTipTexts.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))
            Try
                CommandName = Tl.GetCommandStatusBar(c)
            Catch ex As Exception
                CommandName = "Error"
            End Try
            _StatusBarTexts.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))
            Try
                ' CommandStyle is reused here to hold the help context before it is added.
                CommandStyle = Tl.GetHelpContext(c)

            Catch ex As Exception
                CommandStyle = 1
            End Try
            _HelpContexts.Add(CommandStyle)

        Catch ex As Exception
            _Groups.Add("?")
            _Commands.Add("?")
            _Icons.Add("")
            _CommandStyles.Add(5)
            _ToolTipTexts.Add("Error cannot read Command " & c.ToString)
            _StatusBarTexts.Add("?")
            _HelpContexts.Add(1)
        End Try
    End Sub
    ''' <summary>
    ''' Identical to the v1 reader except that it casts to the v2 interface.
    ''' </summary>
    Private Sub GetToolCommandsV12(ByVal Tool As Object, ByVal c As Short)
        Try
            Dim Tl As VALRETIATool.VALRETIAToolInterfaces2.IPBUTool = CType(Tool, VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)
            Dim CommandName As String
            Dim CommandStyle As Integer

            Try
                CommandName = Tl.GetCommandGroup(c)
            Catch ex As Exception
                CommandName = "?"
            End Try
            _Groups.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))

            Try
                CommandName = Tl.GetCommandText(c)
            Catch ex As Exception
                CommandName = "?"
            End Try
            _Commands.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))

            Try
                CommandName = Tl.GetCommandIconFile(c)
            Catch ex As Exception
                CommandName = ""
            End Try
            _Icons.Add(CStr(IIf(CommandName Is Nothing, "", CommandName)))

            Try
                CommandStyle = Tl.GetCommandStyle(c)
            Catch ex As Exception
                CommandStyle = 5
            End Try
            _CommandStyles.Add(CommandStyle)

            Try
                CommandName = Tl.GetCommandDescription(c)
            Catch ex As Exception
                CommandName = "Error"
            End Try
            _ToolTipTexts.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))
            Try
                CommandName = Tl.GetCommandStatusBar(c)
            Catch ex As Exception
                CommandName = "Error"
            End Try
            _StatusBarTexts.Add(CStr(IIf(CommandName Is Nothing, "?", CommandName)))
            Try
                CommandStyle = Tl.GetHelpContext(c)

            Catch ex As Exception
                CommandStyle = 1
            End Try
            _HelpContexts.Add(CommandStyle)

        Catch ex As Exception
            _Groups.Add("?")
            _Commands.Add("?")
            _Icons.Add("")
            _CommandStyles.Add(5)
            _ToolTipTexts.Add("Error cannot read Command " & c.ToString)
            _StatusBarTexts.Add("?")
            _HelpContexts.Add(1)
        End Try

    End Sub
    ''' <summary>
    ''' Loads the assembly at thisFile and scans its public types. It creates the info and tool
    ''' objects by their exact simple names and collects classes tagged as global preferences. When
    ''' several types share a wanted name, the later one in the export order replaces the earlier.
    ''' Load failures are logged, shown in a message box, and leave both ByRef objects unchanged.
    ''' </summary>
    Private Sub GetToolObject(ByVal thisFile As String, ByRef ToolInfoObject As Object, ByRef ToolObject As Object)
        Dim Asm As System.Reflection.Assembly
        Dim AllTypes() As Type
        Dim t1 As Type
        Dim Prefs As New List(Of Type), PreferncesTypeNames As New List(Of String)
        logger.Debug(System.Reflection.MethodBase.GetCurrentMethod.Name)
        'step 1 load the assembly - there may be multiple tools here
        Try
            Asm = System.Reflection.Assembly.LoadFrom(thisFile)
        Catch ex As Exception
            logger.Fatal("Can not load managed assembly: " & ex.Message)
            MsgBox(ex.Message)
            Exit Sub
        End Try

        'load all the types to find our type
        Try
            AllTypes = Asm.GetExportedTypes 'get all types in our assembly
        Catch ex As Exception
            logger.Fatal(ex.Message)
            MsgBox("Error loading DLL:" & vbCrLf & thisFile & vbCrLf & ex.Message)
            Exit Sub
        End Try

        'we need to find the tools key - only Icon Files are multiple per Key....
        Dim i As Integer
        For i = 0 To AllTypes.Length - 1
            t1 = Asm.GetType(AllTypes(i).FullName)
            If AllTypes(i).Name = VALRETIA_TOOL_INFO_INTERFACE_NAME Then
                Try
                    ' Name and full name of the assembly are only recorded once the info class
                    ' could be created.
                    ToolInfoObject = Activator.CreateInstance(t1)
                    'we haven been loaded so lets get the AsmVersion etc to create the registry key
                    _AsmName = Asm.ManifestModule.Name
                    _AsmVersion = Asm.FullName
                Catch ex As Exception
                    logger.Error("Error loading ToolInfo:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                    MsgBox("Error loading ToolInfo:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                End Try
            ElseIf AllTypes(i).Name = VALRETIA_TOOL_INTERFACE_NAME Then
                Try
                    ToolObject = Activator.CreateInstance(t1)

                Catch ex As Exception
                    logger.Error("Error loading Tool:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                    MsgBox("Error loading Tool:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                End Try
            ElseIf IsToolGlobalOptClass(AllTypes(i)) Then
                Prefs.Add(AllTypes(i))
                PreferncesTypeNames.Add(GetDisplayName(AllTypes(i)))
            End If
        Next

        ' Without an info class the assembly is not treated as a tool: the tool object and any
        ' preference types found are dropped, and _IsAddinTool stays False.
        If ToolInfoObject Is Nothing Then
            logger.Debug(System.Reflection.MethodBase.GetCurrentMethod.Name & " (No VALRETIATool): " & AllTypes.Length.ToString & " types in " & Asm.FullName)
            ToolObject = Nothing
            AllTypes = Nothing
            Asm = Nothing
        Else
            _IsAddinTool = ToolInfoObject IsNot Nothing And ToolObject IsNot Nothing
            logger.Debug(System.Reflection.MethodBase.GetCurrentMethod.Name & " (VALRETIATool): " & AllTypes.Length.ToString & " types in " & Asm.FullName)
            _Prefs = Prefs
            _PrefDisplayNames = PreferncesTypeNames
        End If
    End Sub

    ''' <summary>
    ''' Reads identity, language and version data from the info object, picks the interface
    ''' generation, then derives the license default, the version match and the ID validity. The
    ''' names fall back to the short name when the tool gave none.
    ''' </summary>
    Private Sub ReadToolInfo(ByVal ToolInfoObject As Object, ByVal Culture As String)
        Dim ToolInfo As Object = Nothing
        Dim t As String = ""

        If UseExactType Then
            ToolInfo = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo)
            If ToolInfo IsNot Nothing Then
                _ToolInterfaceVersion = 2
                t = GetToolInformation(CType(ToolInfo, VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo), Culture)
            Else
                ToolInfo = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo)
                If ToolInfo IsNot Nothing Then
                    _ToolInterfaceVersion = 1
                    t = GetToolInformation(CType(ToolInfo, VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo), Culture)
                Else
                    ToolInfo = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo)
                    If ToolInfo IsNot Nothing Then
                        _ToolInterfaceVersion = 0
                        t = GetToolInformation(CType(ToolInfo, VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo), Culture)
                    Else
                        _ToolInterfaceVersion = -1
                    End If
                End If
            End If
            ' supplemental information from the tool - back compatible
            If Me.ToolShortName = "" Then
                Try
                    _ToolIndex = ToolInfoObject.GetToolIndex
                    _ShortName = ToolInfoObject.GetToolShortName
                    _ToolSEVersion = ToolInfoObject.GetToolSEVersion

                    t = ToolInfoObject.GetToolKey()
                Catch ex As Exception
                    ' just an old tool.....
                End Try
            End If
        Else
            ' supplemental information from the tool
            Try
                _ToolIndex = ToolInfoObject.GetToolIndex
                _ShortName = ToolInfoObject.GetToolShortName
                _ToolSEVersion = ToolInfoObject.GetToolSEVersion

                t = ToolInfoObject.GetToolKey()
            Catch ex As Exception
                ' just an old tool.....
            End Try

        End If

        ' Index 0 marks a tool that needs no license, so it is OK at once; other indexes keep
        ' LicenseNotFound until CheckLicense runs.
        If _ToolIndex = 0 Then _LicenseStatus = LicenseStatusEnum.LicenseOK

        If CDbl(_CurrentSEVersion) = 0 Then
            _HasValidVersion = True
        Else
            ' Tool version 0 fits any running version; otherwise the versions must match exactly,
            ' e.g. tool 12 under 12 is valid, under 13 not.
            _HasValidVersion = CBool(_ToolSEVersion = 0) Or (_ToolSEVersion = _CurrentSEVersion)
        End If

        ' The key must be a braced GUID. With a valid key, any index of 0 or more plus a non-empty
        ' short name gives a valid ID. Without one, only index 0 tools can still be valid, e.g.
        ' index 5 with key "" is invalid.
        If Guid.TryParseExact(t, "B", _ToolGUID) Then
            If _ToolIndex >= 0 Then
                _HasValidID = _ShortName <> String.Empty
            Else
                _HasValidID = False
            End If
        Else
            If _ToolIndex = 0 Then
                _HasValidID = _ShortName <> String.Empty
            Else
                _HasValidID = False
            End If
        End If

        If _ToolName = "" Then _ToolName = _ShortName
        If _ToolDescription = "" Then _ToolDescription = _ShortName
    End Sub


    ''' <summary>
    ''' All three overloads read the same values in the same order. The default language is taken
    ''' before SetLanguage(culture), the current one after it, so both show what the tool accepted.
    ''' Any exception stops the reads there and returns "" as key, while values already read stay
    ''' set.
    ''' </summary>
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo, ByVal culture As String) As String
        Dim ToolKey As String
        Try
            With ToolInfo
                _DefaultLanguage = .GetLanguage()
                .SetLanguage(culture)
                _ToolIndex = .GetToolIndex
                _ShortName = .GetToolShortName()
                _ToolSEVersion = .GetToolSEVersion()
                _ToolName = .GetToolName()
                _ToolDescription = .GetToolDescription()
                _CurrentLanguage = .GetLanguage()
                ToolKey = .GetToolKey()
            End With
        Catch ex As Exception
            ToolKey = ""
        End Try
        Return ToolKey

    End Function
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo, ByVal culture As String) As String
        Dim ToolKey As String
        Try
            With ToolInfo
                _DefaultLanguage = .GetLanguage()
                .SetLanguage(culture)
                _ToolIndex = .GetToolIndex
                _ShortName = .GetToolShortName()
                _ToolSEVersion = .GetToolSEVersion()
                _ToolName = .GetToolName()
                _ToolDescription = .GetToolDescription()
                _CurrentLanguage = .GetLanguage()
                ToolKey = .GetToolKey()
            End With
        Catch ex As Exception
            ToolKey = ""
        End Try
        Return ToolKey

    End Function
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo, ByVal culture As String) As String
        Dim ToolKey As String
        Try
            With ToolInfo
                _DefaultLanguage = .GetLanguage()
                .SetLanguage(culture)
                _ToolIndex = .GetToolIndex
                _ShortName = .GetToolShortName()
                _ToolSEVersion = .GetToolSEVersion()
                _ToolName = .GetToolName()
                _ToolDescription = .GetToolDescription()
                _CurrentLanguage = .GetLanguage()
                ToolKey = .GetToolKey()
            End With
        Catch ex As Exception
            ToolKey = ""
        End Try
        Return ToolKey

    End Function

    ''' <summary>
    ''' Looks in HelpPath for the first file that exists among: full language, two-letter language,
    ''' "EN", then no language. For ShortName "ABC", version 12 and language "de-DE" the tries are
    ''' ABC12_de-DE.chm, ABC12_de.chm, ABC12_EN.chm, ABC12.chm. It returns the full path found, or
    ''' "". Language must have at least two characters once the first try fails.
    ''' </summary>
    Private Function GetHelpFile(ByVal HelpPath As String, ByVal Language As String, ByVal ShortName As String, SEMainVersion As Integer) As String
        Dim HelpFileName As String
        logger.Debug(System.Reflection.MethodBase.GetCurrentMethod.Name)

        HelpFileName = ShortName & SEMainVersion.ToString & "_" & Language & ".chm"
        If Not System.IO.File.Exists(System.IO.Path.Combine(HelpPath, HelpFileName)) Then
            HelpFileName = ShortName & SEMainVersion.ToString & "_" & Language.Substring(0, 2) & ".chm"
            If Not System.IO.File.Exists(System.IO.Path.Combine(HelpPath, HelpFileName)) Then
                HelpFileName = ShortName & SEMainVersion.ToString & "_" & "EN" & ".chm"
                If Not System.IO.File.Exists(System.IO.Path.Combine(HelpPath, HelpFileName)) Then
                    HelpFileName = ShortName & SEMainVersion.ToString & ".chm"
                    If Not System.IO.File.Exists(System.IO.Path.Combine(HelpPath, HelpFileName)) Then
                        Return ""
                    End If
                End If
            End If
        End If
        logger.Info("User Help: " & HelpFileName)
        Return System.IO.Path.Combine(HelpPath, HelpFileName)
    End Function
    Private Function GetGlobalPrefFilePath(ByVal GlobalPath As String) As String
        'look in local/Common_appdata
        Dim gfile As String
        gfile = System.IO.Path.Combine(GlobalPath, GetGlobalPrefsFileName)
        If System.IO.File.Exists(gfile) Then
            Return gfile
        Else
            Return ""
        End If
    End Function
    Private Function GetGlobalPrefsFileName() As String
        Return _ShortName & ".xml"
    End Function

    ''' <summary>
    ''' Only classes whose Category attribute equals the global-preferences category count; other
    ''' types, and classes with no attributes at all, return False.
    ''' </summary>
    Private Function IsToolGlobalOptClass(ByVal t As Type) As Boolean
        If t.IsClass Then
            Dim attributes As AttributeCollection = TypeDescriptor.GetAttributes(t)
            If attributes.Count > 0 Then
                Return (CType(attributes(GetType(System.ComponentModel.CategoryAttribute)), System.ComponentModel.CategoryAttribute).Category = GLOBAL_PREF_CLASS_CAT)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the DisplayName attribute when it is present and non-empty, else the plain type name;
    ''' non-classes give "".
    ''' </summary>
    Private Function GetDisplayName(ByVal t As Type) As String
        Dim dname As String = ""
        If t.IsClass Then
            Dim attributes As AttributeCollection = TypeDescriptor.GetAttributes(t)
            dname = t.Name
            If attributes.Count > 0 Then
                Try
                    Dim a As System.ComponentModel.DisplayNameAttribute = CType(attributes(GetType(System.ComponentModel.DisplayNameAttribute)), System.ComponentModel.DisplayNameAttribute)
                    If a.DisplayName <> "" Then
                        dname = a.DisplayName
                    End If
                Catch ex As Exception
                    ' bogus - should not happen, if the class does contain the attributes it is pointless.....
                End Try

            End If
        End If
        Return dname

    End Function

    ''' <summary>
    ''' A tool version of 0 or less is taken as the running version. A tool for another version is
    ''' always disabled without reading the registry. Otherwise the Enabled value under the tool's
    ''' short-name subkey is parsed with CBool, so "True" and "False" as written by SetToolEnabled
    ''' round-trip.
    ''' </summary>
    Private Function GetToolEnabled(ByVal CurrentSEVersion As Integer, ByVal RegistryPath As String) As Boolean
        Dim ToolVersion As Integer
        If _ToolSEVersion <= 0 Then
            ToolVersion = CurrentSEVersion
        Else
            ToolVersion = _ToolSEVersion
        End If
        If ToolVersion = CurrentSEVersion Then
            Dim SubKey As String = RegistryPath & "\" & Me.ToolShortName
            Try
                ' A missing value yields the default "true". A missing key makes GetValue return
                ' Nothing, so ToString throws and the catch below treats the tool as enabled.
                Dim val As String = Registry.GetValue(SubKey, REG_VAL_TOOL_ENABLED, "true").ToString
                If val Is Nothing Then
                    Return True
                Else
                    Return CBool(val)
                End If
            Catch ex As NullReferenceException
                Return True
            End Try
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes "True" or "False" under the tool's short-name subkey, creating the key if needed. It
    ''' returns False on any exception, such as lacking write rights to the machine key.
    ''' </summary>
    Private Function SetToolEnabled(ByVal Enable As Boolean, ByVal CurrentSEVersion As Integer, ByVal RegistryPath As String) As Boolean
        Dim SubKey As String = RegistryPath & "\" & Me.ToolShortName
        Try
            Registry.SetValue(SubKey, REG_VAL_TOOL_ENABLED, Enable.ToString)
            Return True ' seems all ok so far....
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

End Class
