' Connects the tool to its Solid Edge host through IPBUTool. The host calls one of the
' InitializeTool variants, all of which feed Initialize, then asks for command metadata by index,
' starts commands, and finally calls TerminateTool. Initialize fills Shared state that other
' classes read through the Friend Shared properties: the application, add-in wrapper, version,
' texts, options, commands and managed mode. The Teamcenter state and the managed mode are
' refreshed again on later calls. Application events drive post-command actions: StartCommand
' clears the queue, BeforeCommandRun forwards the command id, and AfterCommandRun opens the queued
' drafts.
Imports VALRETIATool.VALRETIAToolInterfaces2
Imports VALRETIAToolInterfaces2 = VALRETIATool.VALRETIAToolInterfaces2
Imports VALRETIAToolInterface1
Imports VALRETIA.Framework
Imports log4net.LogManager

''' <summary>
''' Interface for Solid EDge
''' </summary>
Public Class VALRETIATool
    Implements VALRETIAToolInterfaces2.IPBUTool

    Public Const VALRETIA_TOOL_INTERFACE As Integer = 2

    ''' <summary>
    ''' Set by Initialize and cleared by TerminateTool; other classes reach it through
    ''' SEApplication.
    ''' </summary>
    Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Shared _SolidAddin As SolidEdgeAddin
    Shared _SolidEdgeVersion As Integer
    Shared _SolidEdgeMPack As Integer
    Shared _ToolCommands As ToolCommands
    Shared _Nls As VALRETIA.Framework.Text.NLS
    Shared _ToolOptions As MyProgramOptions
    ''' <summary>
    ''' Connection text built from the managed mode, refreshed by Initialize and
    ''' GetUpdatedUICommand.
    ''' </summary>
    Shared _UnlockMessage As String = ""

    Private logger As log4net.ILog = Nothing

    Private _IsInitialized As Boolean = False
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""
    Private _culture As String
    Shared _ManagedMode As ModelInfoFactory.EManagedMode

    ''' <summary>
    ''' Assigning this WithEvents field attaches BeforeCommandRun and AfterCommandRun; setting it to
    ''' Nothing detaches them.
    ''' </summary>
    Private WithEvents _EdgeAppEvents As SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event
    Private _TCConnection As SE_Teamcenter.ETCMode
    ''' <summary>
    ''' When True, Initialize and StartCommand skip re-reading the Teamcenter state;
    ''' GetUpdatedUICommand reads it regardless.
    ''' </summary>
    Private _TCModeOffline As Boolean


    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property

    Friend Shared ReadOnly Property SolidEdgeVersion() As Integer
        Get
            Return _SolidEdgeVersion
        End Get
    End Property

    Friend Shared ReadOnly Property SolidEdgeMPack() As Integer
        Get
            Return _SolidEdgeMPack
        End Get
    End Property


    Friend Shared ReadOnly Property ToolAddin() As SolidEdgeAddin
        Get
            Return _SolidAddin
        End Get
    End Property

    Friend Shared ReadOnly Property ToolNls() As VALRETIA.Framework.Text.NLS
        Get
            Return _Nls
        End Get
    End Property
    Friend Shared ReadOnly Property ToolOptions() As MyProgramOptions
        Get
            Return _ToolOptions
        End Get
    End Property

    Friend Shared ReadOnly Property MyCommands() As ToolCommands
        Get
            Return _ToolCommands
        End Get
    End Property


    Friend Shared ReadOnly Property ManagedMode() As ModelInfoFactory.EManagedMode
        Get
            Return _ManagedMode
        End Get
    End Property

    Friend Shared ReadOnly Property ConnectionMessage() As String
        Get
            Return _UnlockMessage
        End Get
    End Property

    ''' <summary>
    ''' Solid Edge will call this the first time
    ''' </summary>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.InitializeTool

        ' A host object that is not a SolidEdgeFramework_VALRETIA.Application becomes Nothing through
        ' TryCast.
        If SEApplication Is Nothing Then
            InitializeTool = Initialize(Language, Nothing, Nothing, "")
        Else
            InitializeTool = Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), "")
        End If

    End Function

    ''' <summary>
    ''' Like InitializeTool, but forwards GlobalPath to the options; when no host object is given,
    ''' "" is passed instead.
    ''' </summary>
    Public Function InitializeToolEx(ByVal Language As String, ByRef SEApplication As Object, ByVal GlobalPath As String) As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.InitializeToolEx

        If SEApplication Is Nothing Then
            InitializeToolEx = Initialize(Language, Nothing, Nothing, "")
        Else
            InitializeToolEx = Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), GlobalPath)
        End If

    End Function

    ''' <summary>
    ''' The add-in is kept for the MyAddin wrapper, and its Application serves as the host
    ''' application.
    ''' </summary>
    Public Function InitializeToolEx2(ByVal Language As String, ByRef SEAddin As Object, ByVal GlobalPath As String) As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.InitializeToolEx2
        If SEAddin Is Nothing Then
            InitializeToolEx2 = Initialize(Language, Nothing, Nothing, "")
        Else
            Dim _SEAddin As SolidEdgeFramework_VALRETIA.AddIn = TryCast(SEAddin, SolidEdgeFramework_VALRETIA.AddIn)
            InitializeToolEx2 = Initialize(Language, _SEAddin, TryCast(_SEAddin.Application, SolidEdgeFramework_VALRETIA.Application), GlobalPath)
        End If
    End Function

    Private Function Initialize(ByVal Language As String, ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn, ByVal SEAppl As Object, ByVal GlobalPath As String) As Boolean

        'first start logging
        Dim _ErrorInLanguage As Boolean = False

        ' Created first because later steps, such as CheckSEVersion, write to it.
        logger = GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        _SEApplication = TryCast(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        ' With an add-in the MyAddin wrapper is used; otherwise a SolidEdgeAddin is built around
        ' the application, which may be Nothing.
        If SEAddin IsNot Nothing Then
            _SolidAddin = New MyAddin(SEAddin)
        Else
            _SolidAddin = New SolidEdgeAddin(_SEApplication)
        End If

        ' Reads the version through the wrapper; a failure leaves the Shared version fields
        ' unchanged.
        GetAppVersion(_SolidAddin)
        ' With neither an add-in nor an application, commands are unlocked without a version
        ' check.
        If SEAddin Is Nothing And SEAppl Is Nothing Then
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(_SEApplication, 219, 219)

            ' Events are hooked only after the version check passes.
            If _CommandsUnlocked Then _EdgeAppEvents = _SEApplication.ApplicationEvents
        End If

        ' A fresh post-action queue for each initialization, shared through ToolBase with the
        ' event handlers.
        ToolBase.ToolPostActionInfo = New PostActionInfo

        ' An existing NLS object is reused.
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS

        If Language = "" Then
            _culture = "en-US"
        Else
            _culture = Language
        End If

        ' SetMyLanguage already falls back to en-US; only an empty result counts as a language
        ' error, which makes the final result False without stopping initialization here.
        If SetMyLanguage(_culture) = "" Then _ErrorInLanguage = True

        ' Options
        _ToolOptions = New MyProgramOptions(GlobalPath)
        If _ToolOptions.HasGlobalPrefs = False And 0 = 1 Then
            _CommandsUnlocked = False
            MsgBox(_Nls.GetNLString("MessageText.ErrorPreferenceFile", 0, _ToolOptions.GlobalPrefsError), MsgBoxStyle.Exclamation, "DftMgr")
        Else
            _CommandsUnlocked = True
        End If

        ' Initialization stops early only when a host is present; without one it continues.
        If _CommandsUnlocked = False And SEApplication IsNot Nothing Then
            Initialize = False
            Exit Function
        End If
        ' The command list gets the help file stored by an earlier SetHelpFile call.
        If _CommandsUnlocked Then
            _ToolCommands = New ToolCommands
            _ToolCommands.HelpFile = _HelpFile
        End If

        _ManagedMode = ModelInfoFactory.EManagedMode.Unmanaged

        ' Any exception from the option query is swallowed, leaving UseBiDMLicense False, so the
        ' mode then depends only on the Teamcenter state.
        Dim UseBiDMLicense As Boolean = False
        Try
            _SEApplication.Get_Set_UseBiDM_SEOption(True, UseBiDMLicense)
        Catch ex As Exception
            'nothing to do
        End Try

        If Not _TCModeOffline Then _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
        SE_Teamcenter.SEVersion = _SolidEdgeVersion

        _ManagedMode = GetManagedMode(_TCConnection, UseBiDMLicense)
        _UnlockMessage = ToolHelper.GetConnectMessage(_ManagedMode, _TCConnection, _Nls)

        ' Indents only the following debug lines and is reset to 0 afterwards.
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 2
        logger.Debug("Start VALRETIA Tool")
        logger.Debug("global options : " & _ToolOptions.GlobalPrefsFilename)
        logger.Debug("private options: " & _ToolOptions.PrivatePrefsFilename)
        logger.Debug("private common options: " & _ToolOptions.PrivateCommonPrefsFilename)
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0

        ' True only with a working language and unlocked commands.
        _IsInitialized = Not _ErrorInLanguage And _CommandsUnlocked

        Initialize = _IsInitialized
    End Function

    ''' <summary>
    ''' Terminate the tool
    ''' </summary>
    Public Function TerminateTool() As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.TerminateTool

        ' Relies on Initialize having created _ToolOptions.
        _ToolOptions.SaveMyUserChanges()

        _Nls = Nothing
        ' The field is cleared before release so the WithEvents handlers are detached before the
        ' COM object is released.
        Dim appEvents As SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event = _EdgeAppEvents
        _EdgeAppEvents = Nothing
        ToolBase.ReleaseCOM(appEvents)
        _SEApplication = Nothing
        _ToolCommands = Nothing
        _IsInitialized = False

        Return True

    End Function

    ''' <summary>
    ''' Returns 0 before initialization and after termination, so the host enumerates no commands.
    ''' </summary>
    Public Function GetCommandCount() As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandCount
        If _ToolCommands Is Nothing Then
            GetCommandCount = 0
        Else
            GetCommandCount = _ToolCommands.CommandDefinitions.Count
        End If
    End Function

    ''' <summary>
    ''' Precondition: i must lie from 0 to GetCommandCount - 1; this and the following getters index
    ''' the command list directly.
    ''' </summary>
    Public Function GetCommandText(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandText
        Return _ToolCommands.CommandDefinitions.Item(i).CommandText
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandDescription
        Return _ToolCommands.CommandDefinitions.Item(i).CommandToolTip
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandStatusBar
        Return _ToolCommands.CommandDefinitions.Item(i).CommandStatusText
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandGroup
        Return _ToolCommands.CommandDefinitions.Item(i).CommandGroup
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandIconFile
        Return _ToolCommands.CommandDefinitions.Item(i).CommandIcon
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandStyle
        Return _ToolCommands.CommandDefinitions.Item(i).CommandStyle
    End Function

    ''' <summary>
    ''' Maps the zero-based command index to a one-based help context: index 0 gives 1.
    ''' </summary>
    Public Function GetHelpContext(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetHelpContext
        Return i + 1
    End Function

    Public Function GetHelpFile(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetHelpFile
        Return _HelpFile
    End Function

    ''' <summary>
    ''' Applied to the commands now only if initialized; StartCommand copies the value again before
    ''' each command, so a value set earlier still takes effect.
    ''' </summary>
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements VALRETIAToolInterfaces2.IPBUTool.SetHelpFile
        _HelpFile = HelpFile
        If _IsInitialized Then _ToolCommands.HelpFile = _HelpFile
    End Sub

    ''' <summary>
    ''' A missing document shows a message and returns; the command list is created lazily if
    ''' TerminateTool or a failed Initialize left it empty.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements VALRETIAToolInterfaces2.IPBUTool.StartCommand
        If Not _TCModeOffline Then _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)


        If _CommandsUnlocked Then
            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument")
                Exit Sub
            End If

            If _ToolCommands Is Nothing Then _ToolCommands = New ToolCommands

            ' An out-of-range index is ignored without a message.
            If CmdIndex < _ToolCommands.CommandDefinitions.Count Then
                _ToolCommands.HelpFile = _HelpFile
                ' Cleared first so that AfterCommandRun sees only the actions this command queues.
                ToolBase.ToolPostActionInfo.ClearActions()
                _ToolCommands.StartCommand(CmdIndex)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each call re-reads the Teamcenter state and the option, then rebuilds the managed mode; the
    ''' message is rebuilt only while the NLS object exists, which TerminateTool clears.
    ''' </summary>
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetUpdatedUICommand

        Dim serveronly As Boolean = False
        _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
        Try
            _SEApplication.Get_Set_UseBiDM_SEOption(True, serveronly)
        Catch ex As Exception
            'nothing to do
        End Try


        _ManagedMode = GetManagedMode(_TCConnection, serveronly)
        If _Nls IsNot Nothing Then _UnlockMessage = ToolHelper.GetConnectMessage(_ManagedMode, _TCConnection, _Nls)

        Return 1 'don't know what is all about here
    End Function

    ''' <summary>
    ''' Only the argument is lowercased, so a match needs Catid stored in lowercase; returns Nothing
    ''' when no environment matches.
    ''' </summary>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements VALRETIAToolInterfaces2.IPBUTool.GetEnvironmentCommands

        For Each env As EnvCommands In _ToolCommands.Environments
            If EnvCatid.ToLower = env.Catid Then
                Return env.CommandIDs
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Later checks override earlier ones: logged-in beats on or offline, which beats BuildIn.
    ''' Example: BuildInOn True with Tc UserLoggedIn gives TeamcenterLoggedIn; TeamcenterOn maps to
    ''' the TeamcenterOffline mode.
    ''' </summary>
    Private Function GetManagedMode(ByVal Tc As SE_Teamcenter.ETCMode, ByVal BuildInOn As Boolean) As ModelInfoFactory.EManagedMode
        GetManagedMode = ModelInfoFactory.EManagedMode.Unmanaged
        If BuildInOn Then GetManagedMode = ModelInfoFactory.EManagedMode.BuildIn
        If Tc = SE_Teamcenter.ETCMode.TeamcenterOn Or Tc = SE_Teamcenter.ETCMode.TeamcenterOffline Then GetManagedMode = ModelInfoFactory.EManagedMode.TeamcenterOffline
        If Tc = SE_Teamcenter.ETCMode.UserLoggedIn Then GetManagedMode = ModelInfoFactory.EManagedMode.TeamcenterLoggedIn
    End Function

    ''' <summary>
    ''' Any exception leaves the previous values, which are 0 before the first successful read.
    ''' </summary>
    Private Sub GetAppVersion(ByVal SEAddin As SolidEdgeAddin)
        Try
            _SolidEdgeVersion = SEAddin.SolidEdgeMainVersion
            _SolidEdgeMPack = SEAddin.SolidEdgeMaintenancePack
        Catch ex As Exception

        End Try
    End Sub
    Private Sub GetAppVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application)
        Dim versionNumbers() As String = Application.Version.Split("."c)
        _SolidEdgeVersion = -1
        _SolidEdgeMPack = -1
        If Application IsNot Nothing Then
            If versionNumbers.Length >= 0 Then
                _SolidEdgeVersion = versionNumbers(0)
            End If
            If versionNumbers.Length >= 3 Then
                _SolidEdgeMPack = versionNumbers(2)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The major version is the text before the first dot. A nonzero TestVersion requires an exact
    ''' match; otherwise the major version must not exceed MaxVersion. Example: with TestVersion 0
    ''' and MaxVersion 12, major 10 passes and 13 fails with a fatal log entry.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer, ByVal MaxVersion As Integer) As Boolean
        Dim _TM As String
        Dim _RelVersion As Integer = 0
        CheckSEVersion = False
        If Application Is Nothing Then
            Exit Function
        End If

        _TM = Application.Version
        _RelVersion = _TM.Split(".")(0)

        If TestVersion <> 0 Then
            CheckSEVersion = _RelVersion = TestVersion
            If Not CheckSEVersion Then logger.FatalFormat("Version of Solid Edge must be {0}", TestVersion)
        Else
            If _RelVersion <= MaxVersion Then
                CheckSEVersion = True
            Else
                logger.FatalFormat("Highest supported version of Solid Edge is {0}", MaxVersion)
            End If
        End If
    End Function

    ''' <summary>
    ''' Loads language texts for the culture from the tool's directory; if NLS reports an error, it
    ''' retries with en-US and returns the language actually in effect.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        _Nls.LangFilePath = ""
        _Nls.AppName = "DftMgr"

        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture

        ' Error: Change language to en-US
        If _Nls.LastError <> "" Then
            _Nls.Language = "en-US"
        End If

        Return _Nls.Language
    End Function

    ''' <summary>
    ''' RC 0 does nothing, and 1, 2 and 3 select a message; any other nonzero code shows an empty
    ''' message and still sets FoundError.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim errtxt As String = ""

        If RC = 0 Then Exit Sub

        If RC = 1 Then
            errtxt = "Key: " & Tip & " not found"
        ElseIf RC = 2 Then
            errtxt = "Substitute error: " & Tip
        ElseIf RC = 3 Then
            errtxt = "Value error: " & Tip
        End If

        MsgBox(errtxt, MsgBoxStyle.Exclamation, "DftMgr")
        FoundError = True

    End Sub

    ''' <summary>
    ''' Lets the post-action info record which command is starting, so AfterCommandRun can decide
    ''' whether actions belong to it.
    ''' </summary>
    Private Sub EdgeAppEvents_BeforeCommandRun(theCommandID As Integer) Handles _EdgeAppEvents.BeforeCommandRun
        ToolBase.ToolPostActionInfo.BeforeCommandRun(theCommandID)
    End Sub

    Private Sub EdgeAppEvents_AfterCommandRun(theCommandID As Integer) Handles _EdgeAppEvents.AfterCommandRun

        Dim _Documents As Object = Nothing

        ' Runs only for a command that has queued post actions.
        If ToolBase.ToolPostActionInfo.IsPostActionsNeeded(theCommandID) Then
            Try
                If SEApplication IsNot Nothing Then
                    _Documents = SEApplication.Documents
                    ' Alerts are turned off so opening several drafts does not stop on host
                    ' dialogs.
                    SEApplication.DisplayAlerts = False
                    ' The inner Finally releases Documents and restores alerts even if an Open
                    ' fails.
                    Try
                        For Each s As String In ToolBase.ToolPostActionInfo.DraftsToOpen
                            _Documents.Open(s)
                        Next
                    Finally
                        ToolBase.ReleaseCOM(_Documents)
                        SEApplication.DisplayAlerts = True
                    End Try
                End If
            Finally
                ' The queue is cleared even after a failure, so stale drafts are not reopened
                ' after the next command.
                ToolBase.ToolPostActionInfo.ClearActions()
            End Try
        End If

    End Sub

End Class
