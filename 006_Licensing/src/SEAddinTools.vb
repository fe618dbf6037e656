' Discovers tool assemblies for an add-in of the SE host, and resolves the language, help
' locations and global preferences folder those tools use. It also applies license state to the
' tools. Setting ToolPath resets all tool data and derives the help folder, the help URLs and the
' preferences path from that directory, so the language and version lookup in the constructor must
' have run first. LoadPBUSETools then scans the Tools folder for DLLs, registers each tool by
' index and short name, checks licenses and optionally initializes enabled tools. Settings come
' from registry paths built by SEAddinToolInfo.ToolsRegistryPath, and most registry or file errors
' are swallowed, so callers get default values instead of exceptions. A network preferences folder
' is mirrored to a per-user offline copy, which is used when the network folder cannot be reached.
Imports System.Reflection
Imports System.Text
Imports Licensing.VALRETIATools_Licenses
Imports VALRETIA.Framework.Text
Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports log4net
Imports Microsoft.Win32

Friend Class SEAddinTools
    ''' <summary>
    ''' Values are enumerated in ascending key order. Tools with a fixed index from 1 to 99
    ''' therefore come before automatically numbered ones, which start at 100.
    ''' </summary>
    Private _SEAddinTools As New SortedList(Of Integer, SEAddinToolInfo)
    ''' <summary>
    ''' Maps each tool short name to the first tool info loaded with it. ReadTools uses it to detect
    ''' duplicate names, and a later higher-version replacement at the same index does not update
    ''' this entry.
    ''' </summary>
    Private _SEAddinToolNames As New Dictionary(Of String, SEAddinToolInfo)
    ''' <summary>
    ''' True when running inside the host as an add-in. It switches HideNewVersionMessage between
    ''' the flag read by IsMyVersionMessageHidden and the one read by
    ''' IsAllUsersVersionMessageHidden.
    ''' </summary>
    Private _AddinActive As Boolean = False
    ''' <summary>
    ''' Major part of the installed host version, or 0 when it could not be read. It selects
    ''' version-specific registry paths and help folders, and from 110 upward it switches
    ''' GetLanguage to the runtime language ID.
    ''' </summary>
    Private _SEMainVersion As Integer
    Private _SEVersion As Version
    ''' <summary>
    ''' Parsed from the DisplayVersion of the uninstall entry. It is never Nothing after
    ''' construction, because the constructor substitutes an empty Version; the Minor of 0 in that
    ''' Version then names the default release-info folder.
    ''' </summary>
    Private _SetupVersion As Version
    Private _Culture As String
    Private _CultureSE As String
    ''' <summary>
    ''' Readable trace of where each culture candidate came from, for example "OS: en-US, SE:
    ''' fr-FR", exposed as CultureResult.
    ''' </summary>
    Private _CultureSource As String
    ''' <summary>
    ''' Fallback culture for help: when a page is missing in the selected culture, the help lookups
    ''' retry the same path built with this culture.
    ''' </summary>
    Private ReadOnly _DefaultCulture As String = "de-DE"
    Private _ToolErrors As String = ""
    Private _RibbonTabName As String = MENU_NAME
    Private _ToolPath As String
    ''' <summary>
    ''' Typed Object but only ever assigned strings. It is empty after a reset, and otherwise holds
    ''' the Preferences folder beside the Tools folder.
    ''' </summary>
    Private _GlobalPrefsPathDefault As Object = ""
    Private _GlobalPrefPath As String = ""
    ''' <summary>
    ''' Raw registry value of the global preferences path as read by GetGlobalPath, before any
    ''' fallback. It holds the default path when the value does not exist, and is empty when an
    ''' empty path is stored.
    ''' </summary>
    Private _GlobalPrefPathSaved As String = ""
    Private _GlobalPathExists As Boolean
    Private _GlobalPathFallbackToDefault As Boolean
    Private _GlobalPathOnNetwork As Boolean
    Private _GlobalOfflinePath As String
    Private _GlobalIsOffline As Boolean
    ''' <summary>
    ''' Whole hours since the last recorded sync of the offline copy. It is computed only while the
    ''' network folder is unreachable.
    ''' </summary>
    Private _OfflineHours As Integer
    Private _ToolLicenses As VALRETIATools_Licenses
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Private Const MENU_NAME As String = "VALRETIA Tools"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"      'Unterverzeichnis zu Environment.SpecialFolder.ApplicationData
    Private Const PRIVATE_CONFIG_OFFLINE_SUB_PATH As String = "Offline"         'Unterverzeichnis zu PRIVATE_CONFIG_FILE_SUB_PATH
    Private Const REG_KEY_TOOLS_BASE As String = "Software\VALRETIA\SE Tools"
    Private Const REG_VAL_STD_CULTURE As String = "DefaultCulture"
    Private Const REG_VAL_HELP_URL As String = "HelpURL"
    ''' <summary>
    ''' Used when the HelpURL registry value is missing. It does not start with file:, so
    ''' GetWebHelpURL takes the web branch.
    ''' </summary>
    Private Const REG_VAL_HELP_URL_DEFAULT As String = "https://www.help-portal.example/setools"
    ''' <summary>
    ''' With main version 110 and culture en-US this yields /PBUSETOOLS110/en-US. Tool help passes
    ''' an empty version, giving /PBUSETOOLS/en-US.
    ''' </summary>
    Private Const DEFAULT_HELP_URL_SUBDIR_FORMAT As String = "/PBUSETOOLS{0}/{1}"   'Unterverzeichnisse (Locale=1/2)) zur Hilfe-URL SE-Tools und ab R5 je RELEASE_FILE_NAME_FORMAT (1/2)
    Private Const RELEASE_FILE_NAME_FORMAT As String = "ReleaseInfo_{0}"            'Verzeichnisname in DEFAULT_HELP_URL_SUBDIR_FORMAT(0/1)
    Private Const REG_VAL_TEST_MODE As String = "AddinTest"
    Private Const REG_VAL_GLOB_PREF_PATH As String = "GlobalPreferencesPath"
    Private Const REG_VAL_GLOB_OFFLINE As String = "GlobalsOffline"
    Private Const REG_VAL_GLOB_SYNC_Date As String = "GlobalsLastSyncDate"
    Private Const REG_VAL_NO_VERS_MESSAGE As String = "HideNewVersionMessage"
    ''' <summary>
    ''' Read from the machine hive; its DisplayVersion string becomes SetupVersion.
    ''' </summary>
    Friend Const REG_VALRETIA_UNINST As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools"
    Friend Const REG_VALRETIA_VERS As String = "DisplayVersion"
    ''' <summary>
    ''' {0} receives the host's major version, so 110 gives the key ending in Version 110.
    ''' AutoUpdatePrefs reads its Global subkey.
    ''' </summary>
    Friend Const REG_SE_BASE As String = "HKEY_CURRENT_USER\Software\Siemens\Solid Edge\Version {0}"
    Private Const REG_VAL_GLOB_COPY_PREFS As String = "CopyPrefDuringSEStartup"      'in REG_SE_BASE\Global (DWORD 0/1) - DoNotSave CopyPreferenceFile and DeletePreferenceFile

    ''' <summary>
    ''' Reads the host and setup versions first, then the language. The culture chosen here is what
    ''' the ToolPath setter later uses to build help URLs.
    ''' </summary>
    Public Sub New()
        _SEAddinTools = New SortedList(Of Integer, SEAddinToolInfo)
        ' Shared setting that every ToolsRegistryPath call relies on, so it must be set before
        ' GetLanguage and any other registry access.
        SEAddinToolInfo.ToolsRegistryBase = REG_KEY_TOOLS_BASE

        'Version Environment
        Try
            _SEVersion = GetCurrentSEVersion()
            _SEMainVersion = _SEVersion.Major
            _SetupVersion = GetSetupVersion()
            ' Keeps SetupVersion non-null, so Minor and ToString can be used when building help
            ' URLs and storing the version message flag.
            If _SetupVersion Is Nothing Then _SetupVersion = New Version
        Catch ex As Exception
            _SEMainVersion = 0
        End Try

        'check environment settings
        GetLanguage(_SEMainVersion)
    End Sub
    ''' <summary>
    ''' Marks add-in mode up front; LoadPBUSETools also sets it when it receives a non-null add-in.
    ''' </summary>
    Public Sub New(ByVal InAddin As Boolean)
        Me.New()
        _AddinActive = InAddin
    End Sub

    'ToolInfos
    Public ReadOnly Property Tools As List(Of SEAddinToolInfo)
        Get
            ' Returns a new list in ascending key order on each call, so changes to the list do
            ' not affect the tool table.
            Return _SEAddinTools.Values.ToList
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return _SEAddinTools.Count
        End Get
    End Property

    Public ReadOnly Property Culture As String
        Get
            Return _Culture
        End Get
    End Property
    Public ReadOnly Property CultureSE As String
        Get
            Return _CultureSE
        End Get
    End Property
    ''' <summary>
    ''' True when the tools follow the host language rather than a stored DefaultCulture. It also
    ''' stays True when both were empty and the OS culture was taken instead.
    ''' </summary>
    Public ReadOnly Property UseCultureFromSolidEdge As Boolean
        Get
            Return _UseSECulture
        End Get
    End Property
    Public ReadOnly Property CultureResult As String
        Get
            Return _CultureSource
        End Get
    End Property
    Public ReadOnly Property RibbonTabName As String
        Get
            Return _RibbonTabName
        End Get
    End Property

    ''' <summary>
    ''' The setter wipes all tool, error, license and global-path state before deriving new paths.
    ''' LoadPBUSETools has to run again afterwards to repopulate the tools.
    ''' </summary>
    Public Property ToolPath As String
        Get
            Return _ToolPath
        End Get
        Set(ByVal Value As String)
            'Clear tool data
            _SEAddinTools.Clear()
            _SEAddinToolNames.Clear()
            _ToolErrors = ""
            _ToolLicenses = Nothing

            'clear global prefs path and online flag
            _GlobalPrefPath = ""
            _GlobalPrefPathSaved = ""
            _GlobalPrefsPathDefault = ""
            _GlobalPathExists = False
            _GlobalIsOffline = False
            _GlobalOfflinePath = ""

            ' A path whose last segment is Tools (any case) is taken as the tools folder, and its
            ' parent as the root. Any other existing folder is the root, with the tools below it.
            ' For example, C:\X\Tools and C:\X both give tools C:\X\Tools and root C:\X.
            If My.Computer.FileSystem.DirectoryExists(Value) Then
                Dim LicensePath As String
                If My.Computer.FileSystem.GetName(Value).ToLower = "tools" Then
                    LicensePath = System.IO.Directory.GetParent(Value).FullName
                    _ToolPath = Value
                Else
                    LicensePath = Value
                    _ToolPath = My.Computer.FileSystem.CombinePath(Value, "Tools")
                End If

                'Help Path Tool
                _HelpPath = System.IO.Path.Combine(LicensePath, "Docs")
                ' The Docs help folder and the Preferences folder both sit beside the Tools folder
                ' under the same root.
                logger.Debug("Local Help: " & _HelpPath)

                'Help Path Web
                GetWebHelpURL(_Culture)
                ' The URLs logged here were just rebuilt from the HelpURL registry value, using
                ' the current culture and SEMainVersion.
                logger.Debug("Base Help URL         : " & _HelpURLBase)
                logger.Debug("Release Help URL      : " & _HelpURLRelease)
                logger.Debug("Release Info          : " & _HelpURLReleaseInfo)
                logger.Debug("Tools Help URL        : " & _HelpURLTools)
                logger.Debug("Tools Help default URL: " & _HelpURLToolsDefault)

                _GlobalPrefsPathDefault = System.IO.Path.Combine(LicensePath, "Preferences")
                ' Resolves the configured folder, the offline copy or the default folder. For a
                ' reachable network folder this also copies its files into the offline copy.
                _GlobalPrefPath = GetGlobalPath(SEMainVersion, _GlobalPrefsPathDefault)
            Else
                ' For a missing directory the given path itself becomes the error text, and
                ' ReadTools will later report that no directory is set.
                _ToolErrors = Value
                _ToolPath = ""
                _HelpPath = ""
                _GlobalPrefPath = ""
            End If
        End Set
    End Property

    Public ReadOnly Property GlobalPreferencesPath As String
        Get
            Return _GlobalPrefPath
        End Get
    End Property
    Public ReadOnly Property DefaultGlobalPreferencesPath As String
        Get
            Return _GlobalPrefsPathDefault
        End Get
    End Property
    Public ReadOnly Property SavedGlobalPreferencesPath As String
        Get
            Return _GlobalPrefPathSaved
        End Get
    End Property
    Public ReadOnly Property GlobalPathExists As Boolean
        Get
            Return _GlobalPathExists
        End Get
    End Property
    Public ReadOnly Property GlobalPathFallbackToDefault As Boolean
        Get
            Return _GlobalPathFallbackToDefault
        End Get
    End Property
    Public ReadOnly Property GlobalPathIsOnNetwork As Boolean
        Get
            Return _GlobalPathOnNetwork
        End Get
    End Property
    Public ReadOnly Property GlobalPathOffline As String
        Get
            Return _GlobalOfflinePath
        End Get
    End Property
    Public ReadOnly Property GlobalPathIsOffline As Boolean
        Get
            Return _GlobalIsOffline
        End Get
    End Property
    Public ReadOnly Property OfflineHours As Integer
        Get
            Return _OfflineHours
        End Get
    End Property

    ''' <summary>
    ''' License state filled in by LoadPBUSETools from the license object; the setters let other
    ''' code update it afterwards.
    ''' </summary>
    Friend Property ToolLicenseMode As VALRETIATools_Licenses.eLicenseForm
        Get
            Return _ToolLicenseMode
        End Get
        Set(ByVal value As VALRETIATools_Licenses.eLicenseForm)
            _ToolLicenseMode = value
        End Set
    End Property
    Friend Property NeedsAnyLicense As Boolean
        Get
            Return _NeedsAnyLicense
        End Get
        Set(ByVal value As Boolean)
            _NeedsAnyLicense = value
        End Set
    End Property
    Friend Property LicenseCount As Integer
        Get
            Return _LicenseCount
        End Get
        Set(ByVal value As Integer)
            _LicenseCount = value
        End Set
    End Property
    Friend Property LicenseDaysLeft As Integer
        Get
            Return _LicenseDaysLeft
        End Get
        Set(ByVal value As Integer)
            _LicenseDaysLeft = value
        End Set
    End Property
    ''' <summary>
    ''' Days-left level at which a warning is due: 5 for demo and 14 for subscription licenses.
    ''' LoadPBUSETools leaves it untouched for other license forms.
    ''' </summary>
    Friend Property LicenseWarnThreshold As Integer
        Get
            Return _LicenseWarnThreshold
        End Get
        Set(ByVal value As Integer)
            _LicenseWarnThreshold = value
        End Set
    End Property
    ''' <summary>
    ''' True means no license warning is pending. LoadPBUSETools sets it to False only when a
    ''' license object was supplied.
    ''' </summary>
    Friend Property LicenseWarningShown As Boolean
        Get
            Return _LicenseWarningShown
        End Get
        Set(ByVal value As Boolean)
            _LicenseWarningShown = value
        End Set
    End Property
    Friend Property LicenseErrorText As String
        Get
            Return _LicenseErrorText
        End Get
        Set(ByVal value As String)
            _LicenseErrorText = value
        End Set
    End Property

    Private _HelpPath As String
    ''' <summary>
    ''' Help locations are web or file URLs built by GetWebHTMLHelpPath or GetLocalHTMLHelpPath. In
    ''' local mode each one stays empty when its folder was not found.
    ''' </summary>
    Private _HelpURLBase As String
    Private _HelpURLRelease As String
    ''' <summary>
    ''' Release help folder in the default culture, used only as the second candidate in
    ''' GetReleaseHelpURL. GetLocalHTMLHelpPath always leaves it empty.
    ''' </summary>
    Private _HelpURLReleaseDefault As String
    Private _HelpURLTools As String
    Private _HelpURLToolsDefault As String
    Private _HelpURLReleaseInfo As String

    Public ReadOnly Property HelpPath As String
        Get
            Return _HelpPath
        End Get
    End Property
    Public ReadOnly Property HelpURLBase As String
        Get
            Return _HelpURLBase
        End Get
    End Property
    Public ReadOnly Property HelpURLRelease As String
        Get
            Return _HelpURLRelease
        End Get
    End Property
    Public ReadOnly Property HelpURLTools As String
        Get
            Return _HelpURLTools
        End Get
    End Property
    Public ReadOnly Property HelpURLToolsDefault As String
        Get
            Return _HelpURLToolsDefault
        End Get
    End Property
    Public ReadOnly Property HelpURLReleaseInfo As String
        Get
            Return _HelpURLReleaseInfo
        End Get
    End Property

    Public ReadOnly Property SEMainVersion As Integer
        Get
            Return _SEMainVersion
        End Get
    End Property
    Public ReadOnly Property SEVersion As Version
        Get
            Return _SEVersion
        End Get
    End Property
    Public ReadOnly Property SetupVersion As Version
        Get
            Return _SetupVersion
        End Get
    End Property

    ''' <summary>
    ''' The all-users flag is checked first. In add-in mode a per-user flag can also hide the
    ''' message, but it only counts while its stored version equals SetupVersion.
    ''' </summary>
    Public Property HideNewVersionMessage As Boolean
        Get
            HideNewVersionMessage = False
            HideNewVersionMessage = IsAllUsersVersionMessageHidden()
            If _AddinActive Then
                If Not HideNewVersionMessage Then HideNewVersionMessage = IsMyVersionMessageHidden()
            End If
        End Get
        Set(value As Boolean)
            ' The flag is written to the per-user or the all-users location depending on add-in
            ' mode. The value is inverted because the helpers take "show" rather than "hide", and
            ' registry errors are ignored.
            Try
                If _AddinActive Then
                    SetShowMyVersionMessage(Not value)
                Else
                    SetShowAllUsersVersionMessage(Not value)
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public ReadOnly Property ToolErrors() As String
        Get
            Return _ToolErrors
        End Get
    End Property

    ''' <summary>
    ''' Read from the registry on every access, so a change takes effect without a restart. Only the
    ''' string 1 counts; a missing key makes GetValue return Nothing, whose ToString throws, so the
    ''' Catch returns False.
    ''' </summary>
    Public ReadOnly Property TestMode() As Boolean
        Get
            Dim TestValue As String = "0"
            Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, 0)
            Try
                TestValue = Registry.GetValue(RegPath, REG_VAL_TEST_MODE, "0").ToString
            Catch ex As Exception
                Return False
            End Try
            Return TestValue = "1"
        End Get
    End Property
    ''' <summary>
    ''' Reads the DWORD from the host's Global key for the currently installed version. A value of 1
    ''' means True, and a missing value or key reads as 0.
    ''' </summary>
    Public ReadOnly Property AutoUpdatePrefs As Boolean
        Get
            Dim value As Integer = 0
            Dim regpath As String = GetSERegBase() & "\Global"
            Try
                value = Registry.GetValue(regpath, REG_VAL_GLOB_COPY_PREFS, 0)
            Catch ex As Exception
                Return False
            End Try
            Return value = 1
        End Get
    End Property

    ''' <summary>
    ''' An empty path is stored as is, which makes GetGlobalPath use the default folder. Any other
    ''' path first passes through GetUNCPath, and the converted form is stored.
    ''' </summary>
    Friend Sub SetGlobalPath(ByVal NewPath As String)
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(False, SEMainVersion)
        Try
            If NewPath = "" Then
                Registry.SetValue(RegPath, REG_VAL_GLOB_PREF_PATH, NewPath)
            Else
                NewPath = VALRETIANetwork.GetUNCPath(NewPath)
                Registry.SetValue(RegPath, REG_VAL_GLOB_PREF_PATH, NewPath)
            End If
            ' Re-resolves immediately, so GlobalPreferencesPath and the exists, fallback and
            ' offline flags reflect the new setting. If the registry write throws, this step is
            ' skipped and the old state stays.
            _GlobalPrefPath = GetGlobalPath(_SEMainVersion, _GlobalPrefsPathDefault)
        Catch ex As Exception
        End Try
    End Sub

    Private _UseSECulture As Boolean
    ''' <summary>
    ''' An empty NewLang means "follow the host language". Any other value fixes the culture
    ''' regardless of the host.
    ''' </summary>
    Friend Sub SetLanguagePreference(ByVal NewLang As String)
        If NewLang = "" Then
            _Culture = _CultureSE
            _UseSECulture = True
        Else
            _Culture = NewLang
            _UseSECulture = False
        End If
        ' Only the help URLs are rebuilt here. ReadTools passes the culture to each
        ' SEAddinToolInfo only when tools are loaded.
        GetWebHelpURL(_Culture)

        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, 0)
        Try
            ' The empty string for "follow the host" is stored too, and GetLanguage reads it back
            ' as that same choice.
            Registry.SetValue(RegPath, REG_VAL_STD_CULTURE, NewLang)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' StartURL returns the preferred candidate, and the result is the first candidate that exists,
    ''' or empty. File URLs are checked on disk and web URLs with InternetHelper.URLExists.
    ''' </summary>
    Friend Function GetReleaseHelpURL(ByRef StartURL As String) As String
        'Generate release info help URL
        'e.g. Local tools, releaseinfo
        'Startpage
        Dim ReturnURL As String
        Dim LocalHelpCheck As String = "file:"
        Dim LocalHelpStart As Integer = LocalHelpCheck.Length
        StartURL = ""
        'local  file
        If HelpURLBase.ToLower.StartsWith(LocalHelpCheck) Then
            'file:///
            If HelpURLBase.ToLower.StartsWith(LocalHelpCheck & "///") Then LocalHelpStart += 3
            ' StartURL always gets the first candidate, even when that page does not exist.
            ' Callers can therefore know which page was wanted even when a fallback is returned.
            StartURL = HelpURLRelease & "/" & HelpURLReleaseInfo & "/index.html"
            ReturnURL = StartURL

            'Fallbacks
            If Not IO.File.Exists(ReturnURL.Substring(LocalHelpStart)) Then
                'Fallback default culture
                ReturnURL = _HelpURLReleaseDefault & "/" & HelpURLReleaseInfo & "/index.html"
                ' If the default-culture page is missing too, the ReleaseInfo_0 page of the
                ' current culture is tried; GetLocalHTMLHelpPath also treats that folder as the
                ' default release folder.
                If Not IO.File.Exists(ReturnURL.Substring(LocalHelpStart)) Then
                    'Fallback default version
                    ReturnURL = HelpURLRelease & "/" & String.Format(RELEASE_FILE_NAME_FORMAT, 0) & "/index.html"
                    If Not IO.File.Exists(ReturnURL.Substring(LocalHelpStart)) Then ReturnURL = ""
                End If
            End If
        Else
            'web site
            StartURL = HelpURLRelease & "/" & HelpURLReleaseInfo & "/index.html"
            ReturnURL = StartURL
            ' Same three candidates as the local branch, tested with InternetHelper.URLExists
            ' instead of the file system.
            If Not InternetHelper.URLExists(ReturnURL) Then
                'Fallback default culture
                ReturnURL = _HelpURLReleaseDefault & "/" & HelpURLReleaseInfo & "/index.html"
                If Not InternetHelper.URLExists(ReturnURL) Then
                    'Fallback default version
                    ReturnURL = HelpURLRelease & "/" & String.Format(RELEASE_FILE_NAME_FORMAT, 0) & "/index.html"
                    If Not InternetHelper.URLExists(ReturnURL) Then ReturnURL = ""
                End If
            End If
        End If
        Return ReturnURL
    End Function
    ''' <summary>
    ''' A non-empty ToolHelpFile wins outright and is returned unchecked, as both the start URL and
    ''' the result. Otherwise the tool help is searched, first locally or on the web depending on
    ''' the HelpURLBase scheme.
    ''' </summary>
    Friend Function GetCommandHelpURL(ByVal ToolName As String, ByVal ToolHelpFile As String, ByVal ToolVersion As Integer, ByVal CommandName As String, ByRef StartURL As String) As String
        'Generate tool help URL
        'e.g. Local tools, commands
        Dim ReturnURL As String
        Dim LocalHelpCheck As String = "file:"
        Dim LocalHelpStart As Integer = LocalHelpCheck.Length
        Dim ToolHelp As String = ""
        Dim Fallback_Version As Boolean = False
        If ToolHelpFile = "" Then
            If HelpURLBase.ToLower.StartsWith(LocalHelpCheck) Then
                'file:///
                If HelpURLBase.ToLower.StartsWith(LocalHelpCheck & "///") Then LocalHelpStart += 3
                ' Candidates in order: the ToolName_Version folder in the selected culture, the
                ' same folder in the default culture, an unversioned ToolName folder in the
                ' default culture, and ToolName.html in the release-info folder. For example, tool
                ' Bom version 3 first tries .../PBUSETOOLS/en-US/Bom_3/index.html.
                StartURL = HelpURLTools & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
                ToolHelp = StartURL
                If Not System.IO.File.Exists(ToolHelp.Substring(LocalHelpStart)) Then
                    'Fallback prefer default culture
                    ToolHelp = HelpURLToolsDefault & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
                    If Not System.IO.File.Exists(ToolHelp.Substring(LocalHelpStart)) Then
                        'Fallback other version
                        ToolHelp = HelpURLToolsDefault & "/" & ToolName & "/index.html"
                        If Not System.IO.File.Exists(ToolHelp.Substring(LocalHelpStart)) Then
                            'Fallback release helpfile
                            Fallback_Version = True
                            ToolHelp = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & ".html"
                            If Not System.IO.File.Exists(ToolHelp.Substring(LocalHelpStart)) Then ToolHelp = ""

                        End If
                    End If
                End If
                ' Local mode: the command page replaces index.html in a folder match, so
                ' .../Bom_3/index.html becomes .../Bom_3/Export.html. That file is not checked for
                ' existence.
                If CommandName = "" Or ToolHelp = "" Then
                    ReturnURL = ToolHelp
                Else
                    If Fallback_Version Then
                        ' For the release-info fallback, ToolName and CommandName are joined, for
                        ' example BomExport.html. If that page is missing, the command becomes an
                        ' anchor on ToolName.html.
                        Dim CurrentURL As String = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & CommandName & ".html"
                        If Not System.IO.File.Exists(CurrentURL.Substring(LocalHelpStart)) Then
                            ReturnURL = ToolHelp & "#" & CommandName
                        Else
                            ReturnURL = CurrentURL
                        End If
                    Else
                        ReturnURL = ToolHelp.Replace("index.html", CommandName & ".html")
                    End If
                End If
            Else
                'web site
                StartURL = HelpURLTools & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
                ToolHelp = StartURL
                If Not InternetHelper.URLExists(ToolHelp) Then
                    'Fallback prefer default culture
                    ToolHelp = HelpURLToolsDefault & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
                    If Not InternetHelper.URLExists(ToolHelp) Then
                        'Fallback other version
                        ToolHelp = HelpURLToolsDefault & "/" & ToolName & "/index.html"
                        If Not InternetHelper.URLExists(ToolHelp) Then
                            'Fallback release helpfile
                            Fallback_Version = True
                            ToolHelp = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & ".html"
                            If Not InternetHelper.URLExists(ToolHelp) Then ToolHelp = ""
                        End If
                    End If
                End If
                If ToolHelp = "" Then
                    ReturnURL = ToolHelp
                Else
                    If CommandName = "" Then
                        ReturnURL = ToolHelp
                    Else
                        If Fallback_Version Then
                            Dim CurrentURL As String = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & CommandName & ".html"
                            If Not InternetHelper.URLExists(CurrentURL) Then
                                ReturnURL = ToolHelp & "#" & CommandName
                            Else
                                ReturnURL = CurrentURL
                            End If
                        Else
                            ' Web mode passes the command as a query, giving
                            ' .../Bom_3/index.html?Export.html, instead of replacing the file name
                            ' as local mode does.
                            ReturnURL = ToolHelp & "?" & CommandName & ".html"
                        End If
                    End If
                End If

            End If
        Else
            'help for specific file
            StartURL = ToolHelpFile
            ReturnURL = ToolHelpFile
        End If
        Return ReturnURL
    End Function
    ''' <summary>
    ''' Builds a file: URL from the Docs folder without checking that the file exists, for example
    ''' file:C:\X\Docs\bom.chm. An empty ToolHelp yields an empty string.
    ''' </summary>
    Friend Function GetLocalHelpURL(ByVal ToolName As String, ByVal ToolHelp As String) As String
        Dim ReturnURL As String
        If ToolHelp = "" Then
            ReturnURL = ""
        Else
            ReturnURL = "file:" & System.IO.Path.Combine(_HelpPath, ToolHelp)
        End If
        Return ReturnURL
    End Function

    ''' <summary>
    ''' Needs ToolPath to be set first. With an empty ToolPath it does nothing, apart from possibly
    ''' switching on add-in mode.
    ''' </summary>
    Friend Sub LoadPBUSETools(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal SEAddin As ISEAddInEx,
                              ByVal ThisLicenses As VALRETIATools_Licenses,
                              ByVal Initialize As Boolean, ByVal MyNLS As NLS)
        If SEAddin IsNot Nothing Then _AddinActive = True

        If _ToolPath <> "" Then
            _RibbonTabName = GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.RibbonTabName", MENU_NAME)
            ' The tab name, including this suffix, is part of the text hashed by GetToolsHashCode,
            ' so changing it changes that hash.
            _RibbonTabName &= " BETA"

            ' TestMode reads the registry each time it is evaluated. When it is set, the logger of
            ' this class is switched to Debug level.
            logger.Info("Test mode = " & TestMode.ToString)
            If TestMode Then
                CType(logger.Logger, log4net.Repository.Hierarchy.Logger).Level = log4net.Core.Level.Debug
            End If

            logger.Info("Read tools...")
            If TestMode Then logger.Debug("Look for Tools in: " & ToolPath)
            ' Empties both lookup tables so that ReadTools does not hit duplicate keys when tools
            ' are loaded again.
            If Count <> 0 Then
                Clear()
            End If
            _ToolErrors = ReadTools(_Culture, True)
            logger.Info(Count.ToString & " Tools found.")
            If _ToolErrors <> "" Then logger.Warn("Errors: " & _ToolErrors)
            ' Has to run after ReadTools, because it walks the loaded tools. It returns whether
            ' any of them requires a license.
            NeedsAnyLicense = SetAllToolLicenses(ThisLicenses)
            ' Defaults for when no license object is given: no warning pending, zero licenses and
            ' no error text.
            LicenseWarningShown = True
            LicenseErrorText = ""
            LicenseCount = 0
            If ThisLicenses IsNot Nothing Then
                ToolLicenseMode = ThisLicenses.LicenseForm
                LicenseWarningShown = False
                ' Valid licenses of a form other than Normal get days left and a count. Invalid
                ' licenses reset the mode to Undefined with 0 days, and report the error text only
                ' if some tool needs a license. Valid Normal licenses count as one license and
                ' leave LicenseDaysLeft unchanged.
                If ThisLicenses.ValidLicenses And Not (ThisLicenses.LicenseForm = eLicenseForm.Normal) Then
                    LicenseDaysLeft = ThisLicenses.DaysToLicenseEnd(Now)
                    LicenseCount = ThisLicenses.LicenseCount
                    ' When the period has ended, only a warning is logged and LicenseWarnThreshold
                    ' keeps its previous value. Otherwise a demo with 3 days left gets threshold
                    ' 5, and a subscription with 20 days left gets 14.
                    If LicenseDaysLeft <= 0 Then
                        logger.Warn("License period expired")
                    ElseIf ThisLicenses.LicenseForm = eLicenseForm.Demo Then
                        LicenseWarnThreshold = 5
                    ElseIf ThisLicenses.LicenseForm = eLicenseForm.Subscription Then
                        LicenseWarnThreshold = 14
                    End If
                ElseIf Not ThisLicenses.ValidLicenses Then
                    LicenseDaysLeft = 0
                    ToolLicenseMode = eLicenseForm.Undefined
                    If NeedsAnyLicense Then
                        LicenseErrorText = ThisLicenses.LicenseErrorText
                        logger.Warn(String.Format("Invalid License: {0}", ThisLicenses.LicenseErrorText))
                    End If
                Else
                    LicenseCount = 1
                End If
            End If

            'Tools Initialize
            logger.Info("InitTools...")
            ' Tools are initialized only when Initialize is True, and only if they are enabled.
            ' Each failure is logged and shown in a blocking message box. With MyNLS Nothing the
            ' text is the bare default without the tool name, because the default text takes no
            ' parameters.
            For Each ThisTool As SEAddinToolInfo In _SEAddinTools.Values
                If Initialize And ThisTool.Enabled Then
                    ThisTool.DoInitialize(SEAppl, SEAddin, _GlobalPrefPath, _HelpPath)
                    If Not ThisTool.IsInitalised Then
                        logger.Warn(GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.ToolInitFail", "Init failed: ", ThisTool.ToolName))
                        MsgBox(GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.ToolInitFail", "Init failed: ", ThisTool.ToolName), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    End If
                End If
                logger.Info("Tool (" & ThisTool.ToolIndex.ToString & ") " & ThisTool.ToolName & vbTab & _
                            "Key: " & ThisTool.ToolKeyIndex.ToString & vbTab &
                            "Enabled: " & ThisTool.Enabled.ToString &
                            vbTab & "AssemblyName: " & ThisTool.AsmName &
                            vbTab & "Version:" & ThisTool.AsmVersion &
                            vbTab & "UID:" & ThisTool.ToolKey &
                            vbTab & "License: " & ThisTool.LicenseStatus.ToString &
                            vbTab & "initialized: " & ThisTool.IsInitalised.ToString)
                If ThisTool.Enabled Then
                    logger.Debug(ThisTool.ToolShortName & " has " & ThisTool.CommandCount & " commands, Init " & IIf(ThisTool.IsInitalised, "OK", "failed"))
                    If ThisTool.ToolGlobalPrefTypes.Count > 0 Then
                        logger.Debug(" -- Global Preference Types: ")
                        For Each GPT As Type In ThisTool.ToolGlobalPrefTypes
                            logger.Debug(" --> " & GPT.Name)
                        Next
                    End If
                Else
                    logger.Debug(ThisTool.ToolShortName & " is disabled")
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown index instead of throwing, unlike Item.
    ''' </summary>
    Friend Function GetToolInfoByIndex(Index As Integer) As SEAddinToolInfo
        If _SEAddinTools.ContainsKey(Index) Then
            Return _SEAddinTools.Item(Index)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Case-sensitive lookup by short name. After a higher-version replacement in ReadTools, this
    ''' returns the first-loaded info rather than the one in the tool table.
    ''' </summary>
    Friend Function GetToolInfoByShortName(Name As String) As SEAddinToolInfo
        If _SEAddinToolNames.ContainsKey(Name) Then
            Return _SEAddinToolNames.Item(Name)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Re-evaluates the Enabled state of every tool in key order. GetToolsHashCode covers only
    ''' enabled tools, so its value can change after this runs.
    ''' </summary>
    Friend Sub RefreshAllEnabled(ThisVersion As Integer)
        For i As Integer = 0 To _SEAddinTools.Count - 1
            Dim ThisTool As SEAddinToolInfo = _SEAddinTools.Values(i)
            ThisTool.GetEnabled()
        Next
    End Sub
    ''' <summary>
    ''' Builds one string from the ribbon tab name and, for each enabled tool, its key plus each
    ''' command's name, group, icon, style, status text and tooltip, then hashes it. Equal results
    ''' mean an unchanged UI definition. Groups, Icons and the text lists must have at least as many
    ''' entries as Commands, or the indexing throws.
    ''' </summary>
    Friend Function GetToolsHashCode(ForceUpdate As Boolean) As Integer
        'RadiobarMenü- kontext- und TastaturnKurzbefehle aktualisieren
        'Ribbon, Menü, Kontextmenü und Kurzbefehle werden mit Codeüberarerbeitetungen erkannt
        ', aber dynmaosch deaktivierte Tools beim Start nicht
        Dim GetCodeREV As New StringBuilder
        ' ForceUpdate replaces the whole content with the current time as text, so the result
        ' changes with every new second regardless of the tools.
        If ForceUpdate Then
            GetCodeREV.Append(Now.ToString)
        Else
            GetCodeREV.Append(_RibbonTabName)
            For i As Integer = 0 To _SEAddinTools.Count - 1
                Dim ThisTool As SEAddinToolInfo = _SEAddinTools.Values(i)
                If ThisTool.Enabled Then
                    GetCodeREV.Append(ThisTool.ToolKey)
                    For c As Integer = 0 To ThisTool.Commands.Count - 1
                        GetCodeREV.Append(ThisTool.Commands(c))
                        GetCodeREV.Append(ThisTool.Groups(c))
                        GetCodeREV.Append(ThisTool.Icons(c))
                        GetCodeREV.Append(ThisTool.CommandStyles(c).ToString)
                        GetCodeREV.Append(ThisTool.StatusBarTexts(c).ToString)
                        GetCodeREV.Append(ThisTool.ToolTipTexts(c).ToString)
                    Next
                End If
                ThisTool = Nothing
            Next
        End If
        Return GetCodeREV.ToString.GetHashCode
    End Function

    Private _ToolLicenseMode As VALRETIATools_Licenses.eLicenseForm
    Private _NeedsAnyLicense As Boolean
    Private _LicenseCount As Integer
    Private _LicenseDaysLeft As Integer
    Private _LicenseWarnThreshold As Integer
    Private _LicenseWarningShown As Boolean
    Private _LicenseErrorText As String
    ''' <summary>
    ''' Keeps the license object and calls CheckLicense only on tools that need a license. Other
    ''' tools are not touched, and a Nothing license object is passed on as given.
    ''' </summary>
    Friend Function SetAllToolLicenses(ByVal ThisLicenses As VALRETIATools_Licenses) As Boolean
        SetAllToolLicenses = False
        _ToolLicenses = ThisLicenses
        For i As Integer = 0 To _SEAddinTools.Count - 1
            If _SEAddinTools.Values(i).NeedsLicense Then
                SetAllToolLicenses = True
                _SEAddinTools.Values(i).CheckLicense(ThisLicenses)
            End If
        Next
    End Function

    ''' <summary>
    ''' Empties both lookup tables but keeps the errors, paths and license state, unlike the
    ''' ToolPath setter.
    ''' </summary>
    Friend Sub Clear()
        _SEAddinTools.Clear()
        _SEAddinToolNames.Clear()
    End Sub
    ''' <summary>
    ''' Returns the NLS text with up to two parameters filled in. A positive message number from
    ''' GetNLString is treated as a failed lookup, and the key itself is returned. Without an NLS
    ''' object, DefaultText is returned unchanged and the parameters are ignored.
    ''' </summary>
    Friend Function GetNlsWithDefault(ByVal NlsIn As NLS, ByVal NlsKey As String, ByVal DefaultText As String,
                                      ByVal PString1 As String, ByVal PString2 As String) As String
        If NlsIn IsNot Nothing Then
            Dim MsgNum As Integer
            Dim MsgText As String = NlsIn.GetNLString(NlsKey, MsgNum, {PString1, PString2})
            If MsgNum > 0 Then
                Return NlsKey
            Else
                Return MsgText
            End If
        Else
            Return DefaultText
        End If
    End Function
    ''' <summary>
    ''' The shorter overloads pass empty strings for the parameters they lack.
    ''' </summary>
    Friend Function GetNlsWithDefault(ByVal NlsIn As NLS, ByVal NlsKey As String, ByVal DefaultText As String, ByVal PString As String) As String
        Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, PString, "")
    End Function
    Friend Function GetNlsWithDefault(ByVal NlsIn As NLS, ByVal NlsKey As String, ByVal DefaultText As String) As String
        Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, "")
    End Function
    ''' <summary>
    ''' Only the stored string 1 means hidden. A missing value or key, or a read error, leaves the
    ''' message shown.
    ''' </summary>
    Friend Function IsAllUsersVersionMessageHidden() As Boolean
        Dim ShowMessage As String = "0"
        Try
            ShowMessage = Registry.GetValue(SEAddinToolInfo.ToolsRegistryPath(False, 0), REG_VAL_NO_VERS_MESSAGE, "0").ToString
        Catch ex As Exception
        End Try
        Return ShowMessage = "1"
    End Function
    ''' <summary>
    ''' Hidden only if the per-user value parses as a version equal to SetupVersion. The empty
    ''' string written for "show", the default "0", or any other non-version text makes
    ''' Version.Parse throw, so the result stays False. A setup with another version therefore shows
    ''' the message again.
    ''' </summary>
    Friend Function IsMyVersionMessageHidden() As Boolean
        Dim HideMessageBasedOnVersion As Boolean
        Try
            Dim MyVersionFromRegistry As Version = Version.Parse(Registry.GetValue(SEAddinToolInfo.ToolsRegistryPath(True, 0), REG_VAL_NO_VERS_MESSAGE, "0").ToString)
            HideMessageBasedOnVersion = MyVersionFromRegistry.CompareTo(SetupVersion) = 0
        Catch ex As Exception

        End Try
        Return HideMessageBasedOnVersion
    End Function
    ''' <summary>
    ''' Stores 0 to show and 1 to hide, the inverse of the parameter, matching what
    ''' IsAllUsersVersionMessageHidden reads back.
    ''' </summary>
    Friend Sub SetShowAllUsersVersionMessage(ByVal MessageOn As Boolean)
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(False, 0)
        Dim strMessageOn As String = IIf(MessageOn, "0", "1")
        Try
            Registry.SetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, strMessageOn)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Hiding stores the current setup version, so the message stays hidden only until a setup with
    ''' a different version is installed. Showing stores an empty string.
    ''' </summary>
    Friend Sub SetShowMyVersionMessage(ByVal MessageOn As Boolean)
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, 0)
        Try
            If MessageOn Then
                Registry.SetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, "")
            Else
                Registry.SetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, SetupVersion.ToString)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function GetCurrentSEVersion() As Version
        Dim SEInstallData As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
        Dim CurrSE As Version = Nothing
        Try
            SEInstallData = New SolidEdgeInstallData_VALRETIA.SEInstallDataClass
            Dim SESetupVersion As String = SEInstallData.GetVersion
            If SESetupVersion.Contains(" ") Then SESetupVersion = SESetupVersion.Substring(0, SESetupVersion.IndexOf(" "c))
            CurrSE = New Version(SESetupVersion)
        Catch ex As Exception
            CurrSE = New Version("0.0.0.0")
        Finally
            ' Released in Finally, so the COM object is freed on both success and failure.
            If SEInstallData IsNot Nothing Then
                If Marshal.IsComObject(SEInstallData) Then Marshal.ReleaseComObject(SEInstallData)
                SEInstallData = Nothing
            End If
        End Try
        Return CurrSE
    End Function
    ''' <summary>
    ''' Returns Nothing when the uninstall entry or its value is missing, empty or not a version
    ''' string; the constructor turns that into an empty Version.
    ''' </summary>
    Private Function GetSetupVersion() As Version
        Dim AddInVersion As String = ""
        Dim SetupVersion As Version
        Try
            AddInVersion = Registry.GetValue(REG_VALRETIA_UNINST, REG_VALRETIA_VERS, "").ToString
            If AddInVersion <> "" Then
                SetupVersion = New Version(AddInVersion)
            Else
                SetupVersion = Nothing
            End If
        Catch ex As Exception
            SetupVersion = Nothing
        End Try
        Return SetupVersion
    End Function

    ''' <summary>
    ''' Priority is a non-empty DefaultCulture registry value, then the host language, then the OS
    ''' UI culture. For example, an empty registry value with host language fr-FR gives Culture
    ''' fr-FR and UseCultureFromSolidEdge True.
    ''' </summary>
    Private Sub GetLanguage(ByVal SEMainVer As Integer)
        Dim SEInstallData As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
        Dim currentCulture As String = ""
        Dim ToolsCulture As String = ""
        _CultureSE = ""
        _UseSECulture = False
        _Culture = ""
        _CultureSource = ""

        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, 0)
        Try
            ' A missing key makes GetValue return Nothing and ToString throw. The Catch then
            ' leaves ToolsCulture empty and UseSECulture False.
            ToolsCulture = Registry.GetValue(RegPath, REG_VAL_STD_CULTURE, "").ToString
            If ToolsCulture = "" Then
                _UseSECulture = True
                ToolsCulture = ""
            End If
        Catch ex As Exception
        End Try


        currentCulture = CultureInfo.CurrentUICulture.Name
        _CultureSource = "OS: " & currentCulture
        If ToolsCulture <> "" Then _CultureSource &= ", HKEY_CURRENT_USER: " & ToolsCulture
        Try
            SEInstallData = New SolidEdgeInstallData_VALRETIA.SEInstallDataClass
            ' GetCultureInfo turns the numeric language ID into a culture name, and from main
            ' version 110 the runtime language ID overrides it. If only the runtime lookup fails,
            ' the first name remains; if both fail, CultureSE stays empty.
            _CultureSE = System.Globalization.CultureInfo.GetCultureInfo(SEInstallData.GetLanguageID).Name
            If SEMainVer >= 110 Then
                'SE Runtime Langauage if ID
                _CultureSE = System.Globalization.CultureInfo.GetCultureInfo(SEInstallData.GetRuntimeLanguageID).Name
                _CultureSource &= ", SE Runtime: " & _CultureSE
            Else
                _CultureSource &= ", SE: " & _CultureSE
            End If
            If SEInstallData IsNot Nothing AndAlso Marshal.IsComObject(SEInstallData) Then Marshal.ReleaseComObject(SEInstallData)
        Catch ex As Exception
        End Try

        ' When both are empty, the OS culture is copied into ToolsCulture, so the next test takes
        ' the Else branch and uses it.
        If ToolsCulture = "" And _CultureSE = "" Then
            _Culture = currentCulture
            ToolsCulture = currentCulture
        End If
        If ToolsCulture = "" And _CultureSE <> "" Then
            'Initialize from SE
            Try
                ' Writes the empty value explicitly, recording "follow the host" for later runs.
                Registry.SetValue(RegPath, REG_VAL_STD_CULTURE, "")
                _Culture = _CultureSE
            Catch ex As Exception

            End Try
            _UseSECulture = True
        Else
            _Culture = ToolsCulture
        End If
    End Sub

    ''' <summary>
    ''' Decides where global preferences are read from and returns the configured folder, the
    ''' offline copy or DefaultPath. It sets the exists, fallback and offline flags as side effects.
    ''' The network flag and offline path are not reset here, so with an empty setting they keep
    ''' their earlier values.
    ''' </summary>
    Private Function GetGlobalPath(ByVal SEMainVersion As Integer, ByVal DefaultPath As String) As Object
        Dim GlobPrefPath As String = ""
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(False, SEMainVersion)
        _GlobalPathExists = False
        _GlobalPathFallbackToDefault = False
        _GlobalPrefPathSaved = ""
        Try
            ' A missing value defaults to DefaultPath itself, so SavedGlobalPreferencesPath then
            ' holds the default path rather than an empty string.
            GlobPrefPath = Registry.GetValue(RegPath, REG_VAL_GLOB_PREF_PATH, DefaultPath).ToString
            _GlobalPrefPathSaved = GlobPrefPath
            If GlobPrefPath = "" Then
                GlobPrefPath = DefaultPath
                _GlobalPathExists = IO.Directory.Exists(GlobPrefPath)
            Else
                ' For a network folder, the offline copy lives in the user's roaming application
                ' data, under the tools sub path plus Offline.
                _GlobalPathOnNetwork = VALRETIANetwork.IsNetworkPath(GlobPrefPath)
                If _GlobalPathOnNetwork Then
                    _GlobalOfflinePath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    _GlobalOfflinePath = System.IO.Path.Combine(_GlobalOfflinePath, PRIVATE_CONFIG_FILE_SUB_PATH)
                    _GlobalOfflinePath = System.IO.Path.Combine(_GlobalOfflinePath, PRIVATE_CONFIG_OFFLINE_SUB_PATH)
                End If
                If Not IO.Directory.Exists(GlobPrefPath) Then
                    ' If the network folder is unreachable and an offline copy exists, the copy is
                    ' used. Otherwise DefaultPath is used and reported as not existing, even when
                    ' the default folder is present.
                    If _GlobalPathOnNetwork And IO.Directory.Exists(_GlobalOfflinePath) Then
                        ' Saved before ManageOnlineStatus runs, because that call clears
                        ' _GlobalOfflinePath when no last sync date is stored.
                        Dim OfflinePath As String = _GlobalOfflinePath
                        ManageOnlineStatus(False, GlobPrefPath)
                        GlobPrefPath = OfflinePath
                        _GlobalIsOffline = True
                        _GlobalPathExists = True
                    Else
                        GlobPrefPath = DefaultPath
                        _GlobalPathFallbackToDefault = True
                        _GlobalPathExists = False
                    End If
                Else
                    _GlobalPathExists = True
                    If _GlobalPathOnNetwork Then
                        ' Reachable network folder: the offline copy is created if needed and
                        ' refreshed from the network folder each time the path is resolved.
                        If Not IO.Directory.Exists(_GlobalOfflinePath) Then IO.Directory.CreateDirectory(_GlobalOfflinePath)
                        ManageOnlineStatus(True, GlobPrefPath)
                    Else
                        ' A local folder needs no offline copy, so the sync date and offline flag
                        ' are cleared.
                        ClearOnlineStatus()
                    End If
                    _GlobalIsOffline = False
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one from copying or creating directories, ends in
            ' DefaultPath with the fallback flag set.
            GlobPrefPath = DefaultPath
            _GlobalPathFallbackToDefault = True
            _GlobalPathExists = IO.Directory.Exists(GlobPrefPath)
        End Try
        Return GlobPrefPath
    End Function
    ''' <summary>
    ''' In online mode the source folder is copied into the offline copy and the sync is recorded.
    ''' In offline mode the hours since the last recorded sync are computed.
    ''' </summary>
    Private Sub ManageOnlineStatus(ByVal Online As Boolean, ByVal GlobalSourcePath As String)
        'Bei online: VALRETIA_Tools\DefaultGlobal und OnLine/Offline/LastSync aktualisieren
        'zugriff auf GLobalPrefsPath -welches 
        '     - vorher noch nicht online war, wo also die Daten noch geupdatet werden müssen
        ', so auch bei Offline/Lastsync
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, _SEMainVersion)

        If Online Then
            'File.Copy failed, copy all files with individual exception handler
            logger.Info("Global preferences Online")
            ' Only top-level files and the Languages subfolder are mirrored, and existing files
            ' are overwritten. Each file has its own Catch, so one failure does not stop the rest
            ' but does mark the copy as incomplete.
            If IO.Directory.Exists(_GlobalOfflinePath) Then
                Dim AllOK As Boolean = True
                Dim FilesCopied As Integer = 0
                'Copy Preferences
                For Each GlobalFileInfo As IO.FileInfo In New IO.DirectoryInfo(GlobalSourcePath).GetFiles()
                    Try
                        logger.DebugFormat("Copy {0} to {1}", GlobalFileInfo.Name, _GlobalOfflinePath)
                        ' Read-only is cleared on the copied top-level files, because CopyTo with
                        ' overwrite fails on a read-only target. The Languages copies below keep
                        ' their attributes.
                        GlobalFileInfo.CopyTo(System.IO.Path.Combine(_GlobalOfflinePath, GlobalFileInfo.Name), True)
                        'Remove ReadOnly Flag
                        'Version 1.5.0.x remove read only flag 
                        RemoveReadOnlyAttribute(System.IO.Path.Combine(_GlobalOfflinePath, GlobalFileInfo.Name))
                        FilesCopied += 1
                    Catch ex As Exception
                        logger.ErrorFormat("Global preferences Copy Error: {0}", ex.Message)
                        AllOK = False
                    End Try
                Next

                'Language subdirectory
                Dim LanguageOriginalPath As String = System.IO.Path.Combine(GlobalSourcePath, "Languages")
                Dim LanguageOfflinePath As String = System.IO.Path.Combine(_GlobalOfflinePath, "Languages")
                If IO.Directory.Exists(LanguageOriginalPath) Then
                    If Not IO.Directory.Exists(LanguageOfflinePath) Then IO.Directory.CreateDirectory(LanguageOfflinePath)
                    For Each GlobalFileInfo As IO.FileInfo In New IO.DirectoryInfo(LanguageOriginalPath).GetFiles()
                        Try
                            logger.DebugFormat("Copy {0} to {1}", GlobalFileInfo.Name, LanguageOfflinePath)
                            GlobalFileInfo.CopyTo(System.IO.Path.Combine(LanguageOfflinePath, GlobalFileInfo.Name), True)
                            FilesCopied += 1
                        Catch ex As Exception
                            logger.ErrorFormat("Global preferences Copy Error: {0}", ex.Message)
                            AllOK = False
                        End Try
                    Next
                End If
                ' The sync date and offline flag are written only after a complete copy. A partial
                ' copy clears them, so a later offline start finds no sync date and reports 0
                ' offline hours.
                If AllOK Then
                    'Set Update detection flags too
                    Try
                        ' Registry.SetValue stores the DateTime and the Boolean as text. The
                        ' offline branch reads the date back with CDate, which parses it using the
                        ' current culture.
                        Registry.SetValue(RegPath, REG_VAL_GLOB_SYNC_Date, Now)
                        Registry.SetValue(RegPath, REG_VAL_GLOB_OFFLINE, Not (Online))
                    Catch ex As Exception
                    End Try
                    logger.InfoFormat("{0} global preference files copied", FilesCopied.ToString)
                Else
                    ClearOnlineStatus()
                End If
            End If
        Else
            'Office: Check last sync
            'Only set Datenow when running Online and no entry exists
            'When Offline, calculate DateNow minus LastSync in Hours in Browser
            Dim LastSync As String = ""
            Try
                ' GetValue returns an Object, converted implicitly to String here; a missing key
                ' or value leaves the text empty.
                LastSync = Registry.GetValue(RegPath, REG_VAL_GLOB_SYNC_Date, "")
            Catch ex As Exception
            End Try
            If LastSync <> "" Then
                Dim SyncDate As System.DateTime
                Try
                    ' If the stored date cannot be parsed, the offline path and hours are reset
                    ' and SyncDate becomes now, which gives 0 elapsed hours in the Finally block.
                    SyncDate = CDate(LastSync)
                Catch ex As Exception
                    _GlobalOfflinePath = ""
                    _OfflineHours = 0
                    SyncDate = Now
                Finally
                    ' Runs even when the date could not be parsed; SyncDate then holds the current
                    ' time.
                    Dim ElapsedTime As System.TimeSpan
                    Try
                        Registry.SetValue(RegPath, REG_VAL_GLOB_OFFLINE, Not (Online))
                        ' Both times are converted to UTC before subtracting, so a sync 30 hours
                        ' ago gives 30. The fractional Double is rounded when stored in the
                        ' Integer field.
                        ElapsedTime = (Now.ToUniversalTime).Subtract(SyncDate.ToUniversalTime)
                        _OfflineHours = ElapsedTime.TotalHours
                        ' A negative span means the stored date lies in the future, for example
                        ' after a clock change. The sync date is then reset to now, so later
                        ' starts count from here.
                        If _OfflineHours < 0 Then Registry.SetValue(RegPath, REG_VAL_GLOB_SYNC_Date, Now)
                    Catch ex As Exception
                    End Try
                    ' If the Try failed before the subtraction, ElapsedTime is still zero and 0
                    ' days are logged.
                    logger.InfoFormat("Global preferences Offline for {0} days (total {1} hours)", ElapsedTime.Days, ElapsedTime.TotalHours)
                End Try
            Else
                ' No recorded sync: the offline hours are 0 and the offline path field is cleared.
                ' GetGlobalPath has already kept its own copy of that path.
                _GlobalOfflinePath = ""
                _OfflineHours = 0
            End If

        End If
    End Sub
    ''' <summary>
    ''' Clears only the ReadOnly bit and keeps all other attributes. It returns False instead of
    ''' throwing when the file cannot be accessed.
    ''' </summary>
    Private Function RemoveReadOnlyAttribute(path As String) As Boolean
        Try
            Dim attributes As IO.FileAttributes = IO.File.GetAttributes(path)
            attributes = attributes And (Not IO.FileAttributes.ReadOnly)
            IO.File.SetAttributes(path, attributes)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Resets the sync date to empty and the offline flag to False, the values ManageOnlineStatus
    ''' reads back in offline mode.
    ''' </summary>
    Private Sub ClearOnlineStatus()
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, _SEMainVersion)
        Try
            Registry.SetValue(RegPath, REG_VAL_GLOB_SYNC_Date, "")
            Registry.SetValue(RegPath, REG_VAL_GLOB_OFFLINE, False)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Collects every *.dll below StartDir, including subfolders, and skips any path containing
    ''' interop in any case, directory names included. If the listing fails, a message box is shown
    ''' and nothing from it is added.
    ''' </summary>
    Private Sub GetToolFiles(ByVal StartDir As String, ByRef FileList As Collections.ObjectModel.Collection(Of String))
        If TestMode Then logger.Debug(MethodInfo.GetCurrentMethod().Name)
        Try
            For Each ThisFile As String In My.Computer.FileSystem.GetFiles(StartDir, FileIO.SearchOption.SearchAllSubDirectories, "*.dll")
                If ThisFile.ToLower.Contains("interop") Then
                Else
                    FileList.Add(ThisFile)
                End If
            Next
        Catch ex As Exception
            logger.Error("Tools directory?")
            MsgBox("Tools directory? " & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Fills both tool tables from the DLL list and returns the error lines it collected, each
    ''' starting with a line break; an empty result means no problems. UseExactType and the main
    ''' version are set on the shared SEAddinToolInfo state before any tool info is created.
    ''' </summary>
    Private Function ReadTools(ByVal Culture As String, ByVal UseExactType As Boolean) As String
        ' Automatic keys start at 100, because the counter is increased before use. Only keys
        ' below 200 are accepted, so the 101st automatically numbered tool and any after it are
        ' not added and no error is reported.
        Dim CurrentIndex As Integer = 99
        Dim strResult As String = ""

        If TestMode Then logger.Debug(MethodInfo.GetCurrentMethod().Name)
        Dim StartFiles As New Collections.ObjectModel.Collection(Of String)
        If _ToolPath = "" Then
            Return "Directory not set"
        End If
        GetToolFiles(_ToolPath, StartFiles)
        Dim ErrList As String = ""

        SEAddinToolInfo.UseExactType = UseExactType
        SEAddinToolInfo.CurrentSEVersion = _SEMainVersion
        For Each ThisFile As String In StartFiles
            Dim ThisToolInfo As New SEAddinToolInfo(ThisFile, Culture)
            ' DLLs that are not add-in tools are skipped without an error entry.
            If ThisToolInfo.IsAddinTool Then
                If ThisToolInfo.ToolShortName <> "" Then
                    'New 1.5: Double tool names, only load older library
                    'Shortname = tool name from UI, not from DLL name to allow multiple VALRETIA tools
                    'with the same library but different customizations of the library function
                    'e.g. - VALRETIA Explorer
                    '     - Budget libarry tool
                    '     - FavoriteTools library tool
                    Dim IsDouble As Boolean = _SEAddinToolNames.ContainsKey(ThisToolInfo.ToolShortName)
                    ' Only the first tool with a given short name enters the name table; IsDouble
                    ' marks every later tool with that name.
                    If Not IsDouble Then _SEAddinToolNames.Add(ThisToolInfo.ToolShortName, ThisToolInfo)

                    ThisToolInfo.GetEnabled()
                    ' Index 0 requests an automatic key. A tool whose short name is already taken
                    ' is rejected with an error line instead.
                    If ThisToolInfo.ToolIndex = 0 Then
                        If IsDouble Then
                            ErrList &= vbCrLf & """" & ThisToolInfo.ToolShortName & """ double tool name, file: " & ThisFile & "(" & _SEAddinToolNames.Item(ThisToolInfo.ToolShortName).AsmName & ")"
                        Else
                            CurrentIndex += 1
                            If CurrentIndex < 200 Then
                                ThisToolInfo.ToolKeyIndex = CurrentIndex
                                _SEAddinTools.Add(CurrentIndex, ThisToolInfo)
                            End If
                        End If
                    ElseIf ThisToolInfo.ToolIndex < 100 Then
                        ' Any other index below 100 is used as the key itself. A free key takes
                        ' the tool unless its name is a duplicate. An occupied key with the same
                        ' short name keeps the tool with the higher ToolSEVersion, reports equal
                        ' versions and drops lower ones without a message. A different name at
                        ' that key is reported as an index clash.
                        Dim ThisIndex As Integer = ThisToolInfo.ToolIndex
                        Dim IsSub As Boolean = _SEAddinTools.ContainsKey(ThisIndex)
                        If Not IsSub Then
                            If IsDouble Then
                                ErrList &= vbCrLf & """" & ThisToolInfo.ToolShortName & """ double tool name, file: " & ThisFile & "(" & _SEAddinToolNames.Item(ThisToolInfo.ToolShortName).AsmName & ")"
                            Else
                                _SEAddinTools.Add(ThisIndex, ThisToolInfo)
                            End If
                        Else
                            If ThisToolInfo.ToolShortName = _SEAddinTools(ThisIndex).ToolShortName Then
                                If ThisToolInfo.ToolSEVersion > _SEAddinTools(ThisIndex).ToolSEVersion Then
                                    _SEAddinTools.Remove(ThisIndex)
                                    _SEAddinTools.Add(ThisIndex, ThisToolInfo)
                                ElseIf ThisToolInfo.ToolSEVersion = _SEAddinTools(ThisIndex).ToolSEVersion Then
                                    ErrList &= vbCrLf & String.Format("Tool {0} already loaded with same name and version = {1}, file {2} ", ThisToolInfo.AsmName, _SEAddinTools(ThisIndex).AsmName, ThisFile)
                                End If
                            Else
                                ErrList &= vbCrLf & String.Format("Tool {0} already loaded with same index, found tool = {1}, file = {2} ", ThisToolInfo.AsmName, _SEAddinTools(ThisIndex).AsmName, ThisFile)
                            End If
                        End If
                    Else
                        ' Indices of 100 and above are rejected with an error line, since
                        ' automatic numbering uses that range.
                        ErrList &= vbCrLf & String.Format("Tool {0} wrong tool index = {1}, file = {2} ", ThisToolInfo.AsmName, ThisToolInfo.ToolIndex, ThisFile)
                    End If
                Else
                    ErrList &= vbCrLf & String.Format("Tool {0}, Index {1} no tool name found, file = {2} ", ThisToolInfo.AsmName, ThisToolInfo.ToolIndex, ThisFile)
                End If
            End If
        Next
        Return ErrList

    End Function

    ''' <summary>
    ''' A file: prefix in the HelpURL value (any case) builds local paths; anything else, including
    ''' the default used when the value is missing, builds web URLs. SetupVersion and SEMainVersion
    ''' must already be known.
    ''' </summary>
    Private Sub GetWebHelpURL(ByVal Culture As String)
        Dim SEHelpURL As String = ""
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(False, SEMainVersion)
        Try
            ' A missing key makes ToString throw. The Catch leaves SEHelpURL empty, which then
            ' takes the web branch with an empty base.
            SEHelpURL = Registry.GetValue(RegPath, REG_VAL_HELP_URL, REG_VAL_HELP_URL_DEFAULT).ToString
        Catch ex As Exception
        End Try
        If SEHelpURL.ToLower.StartsWith("file:") Then
            GetLocalHTMLHelpPath(SEHelpURL, Culture)
        Else
            GetWebHTMLHelpPath(SEHelpURL, Culture)
        End If
    End Sub
    ''' <summary>
    ''' Builds all URLs without checking them. With base B, version 110 and culture en-US, the
    ''' release URL is B/PBUSETOOLS110/en-US and the tools URL is B/PBUSETOOLS/en-US. The
    ''' release-info folder name comes from SetupVersion.Minor, so Minor 3 gives ReleaseInfo_3.
    ''' </summary>
    Private Sub GetWebHTMLHelpPath(ByVal startURL As String, ByVal culture As String)
        _HelpURLBase = startURL
        _HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, culture)
        _HelpURLReleaseDefault = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, _DefaultCulture)
        _HelpURLTools = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", culture)
        _HelpURLToolsDefault = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", _DefaultCulture)
        _HelpURLReleaseInfo = String.Format(RELEASE_FILE_NAME_FORMAT, SetupVersion.Minor)
    End Sub

    ''' <summary>
    ''' Unlike the web variant, each URL is set only when its folder exists on disk, so missing
    ''' folders leave empty strings.
    ''' </summary>
    Private Sub GetLocalHTMLHelpPath(ByVal StartURL As String, ByVal Culture As String)
        'File
        'file:///D:/VALRETIA/Toolentwicklung/Doc
        _HelpURLBase = ""
        _HelpURLRelease = ""
        _HelpURLReleaseDefault = ""
        _HelpURLTools = ""
        _HelpURLToolsDefault = ""

        Dim StartPath As String = StartURL
        'zum Test des lokalen Pfades
        If StartURL.StartsWith("file:///") Then
            ' Strips the scheme to get a file-system path for the existence checks; the URLs
            ' themselves keep the scheme.
            StartPath = StartURL.Substring("file:///".Length)
        ElseIf StartURL.StartsWith("file:") Then
            StartPath = StartURL.Substring("file:".Length)
        End If
        'also für Release
        _HelpURLReleaseInfo = String.Format(RELEASE_FILE_NAME_FORMAT, SetupVersion.Minor)

        'Check if directory exists
        If System.IO.Directory.Exists(StartPath) Then
            'Basis ist vorhanden
            'Basis setzen
            _HelpURLBase = StartURL.Replace("\"c, "/"c)

            ' The base URL above had its backslashes turned into slashes, so the sub paths
            ' appended with the format constant match its separators.
            Dim PathToTest As String = ""
            'Release überprüfen
            Dim Default_ReleasePath As String = String.Format(RELEASE_FILE_NAME_FORMAT, 0)
            'erstmal Version und Sprache testen
            PathToTest = String.Format("PBUSETOOLS{0}\{1}", SEMainVersion, Culture)
            'Release Info Dir
            If System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest)) Then
                'Culture Path OK
                If System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest, _HelpURLReleaseInfo)) Then
                    ' When the version and culture folder exists, the exact release-info folder is
                    ' preferred and ReleaseInfo_0 is the fallback. If neither exists,
                    ' HelpURLRelease stays empty.
                    _HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, Culture)
                ElseIf System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest, Default_ReleasePath)) Then
                    'Fallback Relase Info aktuelle Sprache aber neueste release
                    _HelpURLReleaseInfo = Default_ReleasePath
                    _HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, Culture)
                End If
            Else
                ' If the culture folder is missing, the same two release-info checks are made in
                ' the default culture, unless the culture already is the default.
                If Culture <> _DefaultCulture Then
                    'also culture default testen
                    PathToTest = String.Format("PBUSETOOLS{0}\{1}", SEMainVersion, _DefaultCulture)
                    '[C:\ProgramData\VALRETIA\VALRETIA_Tools] "HelpURL"="file:///C:/ProgramData/VALRETIA/Docs"
                    If System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest)) Then
                        If System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest, _HelpURLReleaseInfo)) Then
                            _HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, _DefaultCulture)
                        ElseIf System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest, Default_ReleasePath)) Then
                            'Fallback Relase Info default culture aber neueste release
                            _HelpURLReleaseInfo = Default_ReleasePath
                            _HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, _DefaultCulture)
                        End If
                    End If
                End If
            End If
            'Tool Help
            PathToTest = String.Format("PBUSETOOLS{0}\{1}", "", Culture)
            ' Tool help folders carry no version number, only the culture.
            If System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest)) Then
                _HelpURLTools = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", Culture)
            End If
            ' The default-culture tools URL starts as the culture URL. It is replaced only when a
            ' default-culture folder exists, so it may stay empty or keep pointing at the selected
            ' culture.
            _HelpURLToolsDefault = _HelpURLTools
            If Culture <> _DefaultCulture Then
                'also default testen
                PathToTest = String.Format("PBUSETOOLS{0}\{1}", "", _DefaultCulture)
                '[C:\ProgramData\VALRETIA\VALRETIA_Tools] "HelpURL"="file:///C:/ProgramData/VALRETIA/Docs"
                If System.IO.Directory.Exists(System.IO.Path.Combine(StartPath, PathToTest)) Then
                    _HelpURLToolsDefault = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", _DefaultCulture)
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Queries the installed host version again on each call instead of using _SEVersion; major 110
    ''' gives the base key for Version 110.
    ''' </summary>
    Private Function GetSERegBase() As String
        Dim LibraryPath As String
        Dim currSE As Version = GetCurrentSEVersion()
        LibraryPath = String.Format(REG_SE_BASE, currSE.Major)
        Return LibraryPath
    End Function

    Public Function ContainsKey(ToolKey As Integer) As Boolean
        Return _SEAddinTools.ContainsKey(ToolKey)
    End Function
    ''' <summary>
    ''' Position of the key in sorted order, or -1 if the key is absent.
    ''' </summary>
    Public Function IndexOfKey(ToolKey As Integer) As Integer
        Return _SEAddinTools.IndexOfKey(ToolKey)
    End Function
    ''' <summary>
    ''' Throws KeyNotFoundException for an unknown key, whereas GetToolInfoByIndex returns Nothing.
    ''' </summary>
    Public Function Item(ToolKey As Integer) As SEAddinToolInfo
        Return _SEAddinTools(ToolKey)
    End Function
    ''' <summary>
    ''' Keys and Values take a zero-based position in ascending key order, not a tool key.
    ''' </summary>
    Public Function Keys(ByVal index As Integer) As Integer
        Return _SEAddinTools.Keys(index)
    End Function
    Public Function Values(ByVal index As Integer) As SEAddinToolInfo
        Return _SEAddinTools.Values(index)
    End Function

End Class
