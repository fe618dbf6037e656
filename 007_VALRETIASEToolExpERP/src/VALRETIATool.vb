' Implements the add-in interface the host calls to set up, describe, run and tear down the tool's
' commands. InitializeToolEx stores the Solid Edge application in a shared field, checks its major
' version, and loads language resources and program options. It builds ToolCommands only when the
' version check passes; other classes then read the shared SEApplication, MyNls and MyOptions. The
' Get* calls answer per command index from ToolCommands and fall back to empty values while no
' commands exist. StartCommand and GetUpdatedUICommand act only while commands are unlocked, and
' TerminateTool saves user options and drops the shared references.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports SolidEdgeConst = SolidEdgeFramework_VALRETIA.SolidEdgeConstants
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.SolidEdge
Imports VALRETIA.Framework

Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' This class implements the Tool Interface
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool

    Public Const VALRETIA_TOOL_INTERFACE As Integer = 1

    Private logger As log4net.ILog = Nothing

    Private _Commands As ToolCommands
    Private _IsInitialized As Boolean = False
    Private _CommandsUnlocked As Boolean = False
    Private _InitErrorText As String = ""

    Private _HelpFile As String = ""

    ''' <summary>
    ''' Keep the Solid Edge application object alive.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property


    ''' <summary>
    ''' Handles all string resources in multiple languages of the application.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _Nls As Text.NLS
    Friend Shared ReadOnly Property MyNls() As Text.NLS
        Get
            Return _Nls
        End Get
    End Property

    Private Shared _Options As MyProgramOptions
    Friend Shared ReadOnly Property MyOptions() As MyProgramOptions
        Get
            Return _Options
        End Get
    End Property

    Private SE_Teamcenter As Object

    ''' <summary>
    ''' Initializes 
    ''' </summary>
    ''' <param name="Language"></param>
    ''' <param name="SEApplication"></param>
    ''' <returns></returns>
    ''' <remarks>Language string e.g. en_US or de_DE</remarks>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        ' Same as InitializeToolEx with an empty global path passed on to MyProgramOptions.
        Return InitializeToolEx(Language, SEApplication, "")
    End Function

    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        Dim FoundError As Boolean = False

        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        ' If the host object cannot be converted, the exception is swallowed and the shared field
        ' keeps its earlier value, Nothing on a first start.
        Try
            _SEApplication = SEAppl
        Catch ex As Exception
        End Try

        'Check the Solid Edge version
        If _SEApplication Is Nothing Then
            'Console Start can not test the Version while starting. So allow to run.
            _CommandsUnlocked = True
        Else
            ' Commands unlock only when the major version is 219; without an application object
            ' they stay unlocked so a console start can run.
            _CommandsUnlocked = CheckSEVersion(_SEApplication, 219)
        End If

        ' The language object is created once and kept across repeated initialisations.
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS

        Dim CultureId As String
        If Language = "" Then
            CultureId = "en-US"
        Else
            CultureId = Language
        End If
        ' SetMyLanguage falls back to en-US itself; an empty result marks initialisation as
        ' failed.
        If SetMyLanguage(CultureId) = "" Then
            FoundError = True

        End If

        ' get do program options loading
        _Options = New MyProgramOptions(GlobalPath, _Nls)

        'initialize the program options
        Dim RC As Integer
        ' Missing global preferences are kept in _InitErrorText, which GetCommandStatusBar puts
        ' before every status text, and the file name and error are shown in a message box.
        If _Options.HasGlobalPrefs = False Then
            _InitErrorText = _Options.GlobalPrefsError & "." & vbCr & vbCr & VALRETIATool.MyNls.GetNLString("Preferences.GetHelp", RC)
            MsgBox(_Nls.GetNLString("Preferences.Configuration", _
                                     RC,
                                     _Options.GlobalPrefsFilename & vbCrLf & vbCrLf & _
                                     _Options.GlobalPrefsError & vbCrLf & vbCrLf & _
                                     _Nls.GetNLString("Preferences.GetHelp", RC)),
                                     MsgBoxStyle.Exclamation, _Nls.GetNLString("VALRETIATool.ToolName", RC))
            FoundError = True
        End If

        ' If the version check failed, no command list exists and the host sees one command with
        ' empty captions.
        If _CommandsUnlocked Then
            _Commands = New ToolCommands()
            _Commands.HelpFile = _HelpFile
        End If

        ' The indent is raised to 2 for these log lines only and reset to 0 afterwards.
        Framework.IO.VALRETIAIndentConverter.Indent = 2
        logger.Info("Start VALRETIA Tool")
        logger.Info("global options : " & _Options.GlobalPrefsFilename)
        logger.Info("private options: " & _Options.PrivatePrefsFilename)
        Framework.IO.VALRETIAIndentConverter.Indent = 0

        ' Initialised means no error and unlocked. Any error also locks the commands, so
        ' StartCommand and GetUpdatedUICommand go inactive even when _Commands already exists.
        _IsInitialized = Not FoundError And _CommandsUnlocked
        If FoundError Then
            _CommandsUnlocked = False
        End If

        Return _IsInitialized

    End Function

    ''' <summary>
    ''' Saves user option changes first, which needs the _Options set by InitializeToolEx; _Options
    ''' itself is kept.
    ''' </summary>
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool

        ' Save the user's preferences
        _Options.SaveMyUserChanges()

        _Nls = Nothing

        _SEApplication = Nothing

        _Commands = Nothing

        _IsInitialized = False

        Return True

    End Function

    ''' <summary>
    ''' All commando creation functions.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        ' Reports one command even without a command list, so the host still queries index 0 and
        ' gets empty texts with the init error as status.
        If _Commands Is Nothing Then
            Return 1

        Else
            Return _Commands.CommandInfos.Count
        End If
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
        If _Commands Is Nothing Then Return ""
        Return _Commands.CommandInfos(i).CommandText
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
        If _Commands Is Nothing Then Return ""
        Return _Commands.CommandInfos(i).CommandToolTip
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar
        ' Without commands the status bar shows only the init error; with both, the error comes
        ' first, separated by a carriage return.
        If _Commands Is Nothing Then Return _InitErrorText
        If _InitErrorText = "" Then
            Return _Commands.CommandInfos(i).CommandStatusText
        Else
            Return _InitErrorText + vbCr + _Commands.CommandInfos(i).CommandStatusText
        End If

    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
        If _Commands Is Nothing Then Return ""
        Return _Commands.CommandInfos(i).CommandGroup
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
        If _Commands Is Nothing Then Return ""
        Return _Commands.CommandInfos(i).CommandIcon
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
        If _Commands Is Nothing Then Return 0
        Return _Commands.CommandInfos(i).CommandStyle
    End Function

    ''' <summary>
    ''' Help contexts are one-based: command 0 uses context 1.
    ''' </summary>
    Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext
        Return i + 1
    End Function

    Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile
        Return _HelpFile
    End Function

    Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile
        _HelpFile = HelpFile
        ' _Commands exists whenever _IsInitialized is True, since that requires unlocked commands;
        ' before initialisation the path is only kept here for InitializeToolEx to pass on.
        If _IsInitialized Then
            _Commands.HelpFile = _HelpFile
        End If
    End Sub

    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        If _CommandsUnlocked = True Then
            ' Only index 0 is started here; higher indexes are ignored without a message, and
            ' negative ones reach the range check in ToolCommands.
            If CmdIndex < 1 Then
                If SEDocument Is Nothing Then
                    MsgBox("Keine Referenz auf SE Dokument")
                    Exit Sub
                End If

                ' Rebuilds the command list lazily if it was dropped, e.g. by TerminateTool.
                If _Commands Is Nothing Then
                    _Commands = New ToolCommands()
                End If

                _Commands.StartCommand(CmdIndex)
            End If
        End If
    End Sub
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand

        If _CommandsUnlocked = True Then
            ' Unlocked commands always have a list here, because InitializeToolEx builds it
            ' whenever it leaves them unlocked.
            Return _Commands.GetActivation(i, _SEApplication)
        Else
            Return CmdStatus.NotVisible
        End If

    End Function

    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands

        Dim CommandIDs As System.Collections.ObjectModel.Collection(Of Integer) = Nothing
        ' Returns Nothing when there are no commands or no environment matches; the argument is
        ' lowercased to compare with the lowercased CATIDs from ToolCommands.
        If _Commands Is Nothing Then Return CommandIDs
        For Each Env As EnvCommands In _Commands.Environments
            If EnvCatid.ToLower() = Env.Catid Then
                CommandIDs = Env.CommandIDs
                Exit For
            End If
        Next
        Return CommandIDs

    End Function

    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim CheckResult As Boolean = False
        ' A TestVersion of 0 accepts any application, even a missing one.
        If TestVersion = 0 Then
            CheckResult = True
        Else
            If Application Is Nothing Then
                CheckResult = False
            Else
                ' Compares only the part before the first dot, e.g. a version string beginning
                ' 219. yields 219 and passes; a non-numeric first part makes CInt throw.
                CheckResult = CInt(Application.Version.Split(CChar("."))(0)) = TestVersion
            End If
        End If

        Return CheckResult

    End Function

    ''' <summary>
    ''' Sets the language for the command captions.
    ''' </summary>
    ''' <param name="Culture">An ISO language string.</param>
    ''' <returns>The valid language string</returns>
    ''' <remarks>Don't forget to set the language of your other ressources!</remarks>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        'The AppName is required to find the correct language file.
        _Nls.LangFilePath = ""
        ' AppName and the language source folder are set before Language, because setting Language
        ' loads the file for that culture.
        _Nls.AppName = "ExpERP"
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        ' Any load error retries with en-US; the returned value is whatever _Nls reports as its
        ' language after the attempt.
        If _Nls.LastError <> "" Then
            _Nls.Language = "en-US"
        End If

        Return _Nls.Language

    End Function

End Class
