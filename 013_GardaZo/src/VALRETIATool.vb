' Implements the tool interface that the host framework calls. InitializeToolEx checks the host's
' major version, loads the localized texts of the single command into parallel arrays indexed by
' command number, and records which environments, by category id, offer that command. The getters
' return those array entries by index. StartCommand creates ToolCommands once and hands it the
' current NLS object and application before starting it. The getters need InitializeToolEx to have
' run; after TerminateTool clears the arrays, only GetCommandCount checks for that.
Imports SolidEdgeConstants_VALRETIA
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text

Public Class VALRETIATool
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool

    ''' <summary>
    ''' Pairs a lowercased environment category id with the indexes of the commands offered there.
    ''' </summary>
    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collections.ObjectModel.Collection(Of Integer)
    End Structure

    '/* *** Number of tool commands ************** */
    Private Const MY_TOOL_COMMAND_COUNT As Integer = 1

    Dim _IsInitialized As Boolean = False
    Dim _CommandsUnlocked As Boolean = False
    Dim _HelpFile As String = ""

    ' These should be all of the following themes with a number indicating the number of elements in this index ->  Dimension(n)
    ' If you are going to add commands to this tool then add to each theme an element i.e. -> Dimension(n +1)
    Dim m_CommandTexts(MY_TOOL_COMMAND_COUNT - 1) As String
    Dim m_CommandToolTip(MY_TOOL_COMMAND_COUNT - 1) As String
    Dim m_CommandDescriptions(MY_TOOL_COMMAND_COUNT - 1) As String
    Dim m_CommandGroups(MY_TOOL_COMMAND_COUNT - 1) As String
    Dim m_CommandIcons(MY_TOOL_COMMAND_COUNT - 1) As String
    Dim m_CommandStyles(MY_TOOL_COMMAND_COUNT - 1) As Integer

    ''' <summary>
    ''' Declared with one element but replaced by a three-element array in InitializeToolEx.
    ''' </summary>
    Dim m_Environments(MY_TOOL_COMMAND_COUNT - 1) As strucEnvCommands

    Dim m_MyCommand As ToolCommands
    Dim m_Nls As NLS

    Dim m_culture As String
    Friend LanguagesPath As String

    Private m_SEApplication As SolidEdgeFramework_VALRETIA.Application

    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeTool
        Return InitializeToolEx(Language, SEApplication, "")
    End Function
    ''/* *** Initialize tool ************** */
    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
        Dim bError As Boolean = False
        Dim NlsErrors As Integer

        Try
            ' A failed cast is ignored, which leaves the application Nothing.
            m_SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try
        '/* *** check versions ************** */
        If m_SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(m_SEApplication, MY_SE_VERSION)
        End If

        If m_Nls Is Nothing Then
            m_Nls = New NLS
        End If

        If Language = "" Then
            m_culture = MY_TOOL_DEFAULT_LANGUAGE
        Else
            m_culture = Language
        End If

        ' An empty culture name returned by SetMyLanguage counts as a language error.
        If SetMyLanguage(m_culture) = "" Then
            bError = True
        End If

        ' Each text is read by key, and any nonzero error code is shown and sets bError, which
        ' later blocks initialization.
        m_CommandTexts(0) = m_Nls.GetNLString("Cmd1.CmdText", NlsErrors)
        ShowLangFileError(NlsErrors, "Cmd1.CmdText", bError)
        m_CommandToolTip(0) = m_Nls.GetNLString("Cmd1.CmdToolTip", NlsErrors)
        ShowLangFileError(NlsErrors, "Cmd1.CmdToolTip", bError)
        m_CommandDescriptions(0) = m_Nls.GetNLString("Cmd1.CmdDesc", NlsErrors)
        ShowLangFileError(NlsErrors, "Cmd1.CmdDesc", bError)
        m_CommandGroups(0) = m_Nls.GetNLString("Cmd1.CmdGroup", NlsErrors)
        ShowLangFileError(NlsErrors, "Cmd1.CmdGroup", bError)
        m_CommandIcons(0) = m_Nls.GetNLString("Cmd1.CmdIcon", NlsErrors)
        ShowLangFileError(NlsErrors, "Cmd1.CmdIcon", bError)
        m_CommandStyles(0) = m_Nls.GetNLInt("Cmd1.CmdStyle", NlsErrors)
        ShowLangFileError(NlsErrors, "Cmd1.CmdStyle", bError)

        ' Three environments, each offering command 0; the ids are stored lowercase because
        ' GetEnvironmentCommands lowercases its argument before comparing.
        m_Environments = New strucEnvCommands(2) {}
        m_Environments(0).EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower()
        m_Environments(0).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        m_Environments(0).CommandIdxs.Add(0)

        m_Environments(1).EnvCatid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower()
        m_Environments(1).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        m_Environments(1).CommandIdxs.Add(0)

        m_Environments(2).EnvCatid = "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower()
        m_Environments(2).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        m_Environments(2).CommandIdxs.Add(0)

        ' The tool counts as initialized only if every text loaded without error and the version
        ' check passed.
        _IsInitialized = (bError = False) And _CommandsUnlocked
        Return _IsInitialized
    End Function
    '/* *** Terminate tool ************** */
    Public Function TerminateTool() As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.TerminateTool
        ' bError is never assigned, so TerminateTool returns True.
        Dim bError As Boolean

        m_CommandTexts = Nothing
        m_CommandDescriptions = Nothing
        m_CommandGroups = Nothing
        m_CommandIcons = Nothing
        m_CommandStyles = Nothing

        If m_Environments IsNot Nothing Then
            For i As Integer = 0 To m_Environments.Length - 1
                m_Environments(i).CommandIdxs = Nothing
            Next
        End If

        m_Environments = Nothing

        m_Nls = Nothing

        m_SEApplication = Nothing

        Return Not bError
    End Function
    ''/* *** Get command count ************** */
    Public Function GetCommandCount() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandCount
        ' The other getters index the arrays directly and throw on Nothing or on an index outside
        ' 0 to MY_TOOL_COMMAND_COUNT - 1.
        If m_CommandTexts Is Nothing Then Return 0
        Return m_CommandTexts.Length
    End Function
    '/* *** Get command text ************** */
    Public Function GetCommandText(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandText
        Return m_CommandTexts(i)
    End Function
    '/* *** Get command description ************** */
    Public Function GetCommandDescription(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
        ' The interface's description is served from the tooltip text; the status bar getter below
        ' serves the Cmd1.CmdDesc text.
        Return m_CommandToolTip(i)
    End Function
    ''/* *** Get command status bar ************** */
    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
        Return m_CommandDescriptions(i)
    End Function
    '/* *** Get command group ************** */
    Public Function GetCommandGroup(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
        Return m_CommandGroups(i)
    End Function
    '/* *** Get command icon file ************** */
    Public Function GetCommandIconFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
        Return m_CommandIcons(i)
    End Function
    '/* *** Get command style ************** */
    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle
        Return m_CommandStyles(i)
    End Function
    '/* *** get help context ************** */
    Public Function GetHelpContext(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
        ' Help contexts are one-based: command 0 maps to context 1.
        Return i + 1
    End Function
    '/* *** Get help file ************** */
    Public Function GetHelpFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
        Return _HelpFile
    End Function
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
        _HelpFile = HelpFile
    End Sub
    '/* *** Start command ************** */
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.StartCommand
        ' A locked tool or an index at or beyond MY_TOOL_COMMAND_COUNT ends the call silently; a
        ' missing document ends it with a message box.
        If _CommandsUnlocked = False Then Exit Sub
        If Not CmdIndex < MY_TOOL_COMMAND_COUNT Then Exit Sub
        If SEDocument Is Nothing Then
            MsgBox("Keine Referenz auf SE Dokument")
            Exit Sub
        End If
        ' One ToolCommands instance is kept across starts, but it receives the current NLS object
        ' and application on every start.
        If m_MyCommand Is Nothing Then m_MyCommand = New ToolCommands()
        m_MyCommand.ToolNLS = m_Nls
        m_MyCommand.ToolApplication = m_SEApplication

        m_MyCommand.StartCommand(CmdIndex)
    End Sub
    '/* *** Which command update UI (get updated) ************** */
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
        ' Returns the command count, 1, whatever index is asked for.
        Return MY_TOOL_COMMAND_COUNT
    End Function
    '/* *** Which commands are assigned to which environment ************** */
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collections.ObjectModel.Collection(Of Integer) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetEnvironmentCommands
        ' Matches the category id case-insensitively and returns Nothing for an unknown id;
        ' m_Environments must already be filled by InitializeToolEx.
        GetEnvironmentCommands = Nothing
        For i As Integer = 0 To m_Environments.Length - 1
            If EnvCatid.ToLower = m_Environments(i).EnvCatid Then
                Return m_Environments(i).CommandIdxs
            End If
        Next
    End Function
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim sVersions As String
        CheckSEVersion = False
        ' A test version of 0 never matches.
        If TestVersion = 0 Then Exit Function
        If Application Is Nothing Then
            CheckSEVersion = False
        Else
            sVersions = Application.Version
            ' Only the text before the first dot is compared, so a version string beginning with
            ' 219 followed by a dot matches MY_SE_VERSION 219; a non-numeric part makes CInt throw
            ' to the caller.
            sVersions = sVersions.Split("."c)(0)
            CheckSEVersion = (CInt(sVersions) = TestVersion)
        End If
    End Function
    Private Function SetMyLanguage(ByVal Culture As String) As String

        m_Nls.LangFilePath = ""
        m_Nls.AppName = MY_SHORT_NAME

        m_Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)

        m_Nls.Language = Culture

        ' When assigning the culture leaves LastError non-empty, the default culture is set
        ' instead, with no message; the result is whatever Language then reports.
        If m_Nls.LastError = "" Then
        Else
            m_Nls.Language = MY_TOOL_DEFAULT_LANGUAGE
        End If
        Return m_Nls.Language
    End Function
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim strMsg As String = ""
        ' Codes 1 to 3 get specific messages; any other nonzero code shows an empty message but
        ' still marks the error, and code 0 does nothing.
        If Not RC = 0 Then
            Select Case RC
                Case 1
                    strMsg = "Key: " + Tip + " not found"
                Case 2
                    strMsg = "Substitute error: " + Tip
                Case 3
                    strMsg = "Value error: " + Tip
            End Select
            MsgBox(strMsg, MsgBoxStyle.Exclamation, "Weld2D")
            FoundError = True
        End If
    End Sub

End Class
