Imports VALRETIATool
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports SolidEdgeFramework_VALRETIA

Friend Class ToolCommands

    Friend m_NLS As VALRETIA.Framework.Text.NLS
    Private m_SEAppl As SolidEdgeFramework_VALRETIA.Application
    Private m_CommandID As Integer = -1

    Private WithEvents m_SECommand As Command
    Private WithEvents m_SEMouse As Mouse

    Public Property SEApplication As SolidEdgeFramework_VALRETIA.Application
        Get
            Return m_SEAppl
        End Get
        Set(value As SolidEdgeFramework_VALRETIA.Application)
            m_SEAppl = value
        End Set
    End Property

    'Start any command for this group
    Public Sub StartCommand(CmdID As Integer)
        Dim RC As Integer

        ' Only RC > 0 falls back to the English name, so a translation is used whenever lookup
        ' reports no positive error code.
        gsLocalToolName = m_NLS.GetNLString("Cmd1.CmdText", RC) 'tool name from language file
        If RC > 0 Then
            gsLocalToolName = "Intersection Point 2D" 'tool name won't be translated when error
        End If

        ' The shared language object is published before the application check, so it is set
        ' even when no command starts.
        gCmdNLS = m_NLS 'tool nls are for language strings for any command dialog
        ' Without an application no command object is created and the ID is reset to -1.
        If m_SEAppl Is Nothing Then
            m_CommandID = -1
            Exit Sub
        End If
        m_CommandID = CmdID 'ID for sub command


        'Each "Command" has it's own object which will be used in the instance
        'Save it to the right command
        m_SECommand = m_SEAppl.CreateCommand(2)
        ' Assigning a WithEvents field attaches its handlers, and also detaches those of the
        ' previously held command and mouse on a restart.
        m_SEMouse = m_SECommand.Mouse

        'Step 0 for start
        gnState = CommandStep.STEP_START
        m_SECommand.Start()

    End Sub

    '--------------------------------------------------------------------------------------------
    '------------------------------ Graphic command handler -------------------------------------
    '-------------- a way to do each command in one class module ------------------------------
    '--------------------------------------------------------------------------------------------
    ' Only call shared functions, so each command can be a single method in one module
    'Extended events, when command is activated/ dectivated/ terminated or a graphic event occurs

    Private Sub Cmd_Activate() Handles m_SECommand.Activate
        InitCommand(m_SEAppl, m_SEMouse)
    End Sub
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate
        DeactivateCommand(m_SEAppl, m_SEMouse)
    End Sub
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate
        TerminateCommand(m_SEAppl, m_SEMouse)
    End Sub
    Private Sub Mouse_MouseClick(sButton As Short, sShift As Short, dX As Double, dY As Double, dZ As Double, pWindowDispatch As Object, lKeyPointType As Integer, pGraphicDispatch As Object) Handles m_SEMouse.MouseClick
        ' Only the button, shift state, key point type and picked graphic are forwarded; the
        ' coordinates and window are dropped.
        DoMouseClick(m_SEAppl, m_SEMouse, sButton, sShift, lKeyPointType, pGraphicDispatch)
    End Sub

End Class

Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    Private m_ToolName As String = "Intersection Point 2D"
    Private m_ToolDescription As String = "Generate reference lines to the intersection point of two lines (dimensioning of rounded edges)"
    Private m_Nls As VALRETIA.Framework.Text.NLS
    Private m_culture As String


    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        ' This initializes lazily, so the first call loads en-US. Later calls return the
        ' culture cached by the last SetLanguage.
        If m_Nls Is Nothing Then
            m_Nls = New VALRETIA.Framework.Text.NLS
            m_culture = SetMyLanguage("en-US")
        End If
        Return m_culture
    End Function

    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        If m_Nls Is Nothing Then
            m_Nls = New VALRETIA.Framework.Text.NLS
        End If
        m_culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        ' The same "RndTan" string is used as the NLS AppName in both SetMyLanguage functions.
        Return "RndTan"
    End Function

    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return m_ToolName
    End Function

    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return m_ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return 9
    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{98979CD7-E5FB-4cb8-BB4E-5934A13C2350}"
    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return 219
    End Function

    Private Function SetMyLanguage(Culture As String) As String
        Dim RC As Integer

        m_Nls.LangFilePath = ""
        m_Nls.AppName = "RndTan"
        m_Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        m_Nls.Language = Culture
        ' This returns the language the NLS object actually reports, which may differ from the
        ' requested culture.
        SetMyLanguage = m_Nls.Language
        If m_Nls.LastError <> "" Then
            MsgBox("Language file error: " & m_Nls.LastError, MsgBoxStyle.Exclamation, "Intersection Point 2D")
            'Set to default if language cannot be loaded
            If Culture <> "en-US" Then
                m_Nls.Language = "en-US"
                If m_Nls.LastError <> "" Then
                    MsgBox("Language file error: " & m_Nls.LastError, MsgBoxStyle.Exclamation, "Intersection Point 2D")
                    SetMyLanguage = ""
                Else
                    SetMyLanguage = "en-US" 'no error, return default language
                End If
            End If
        End If
        'Load tool name and desc
        m_ToolName = m_Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then
            m_ToolName = "Intersection Point 2D"
        End If
        m_ToolDescription = m_Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then
            m_ToolDescription = "Generate reference lines to the intersection point of two lines (dimensioning of rounded edges)"
        End If

    End Function

    Private Sub ShowLangFileError(RC As Integer, Tip As String, ByRef FoundError As Boolean)
        Dim sMsg As String = ""

        ' Any nonzero RC counts as an error, including negative values and codes other than 1
        ' to 3. Those show an empty message box. The callers that fall back to default texts
        ' test only RC > 0.
        If RC <> 0 Then
            If RC = 1 Then
                sMsg = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                sMsg = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                sMsg = "Value error: " & Tip
            End If
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Intersection Point 2D") 'Display any found language file error
            FoundError = True
        End If

    End Sub

End Class


Public Class VALRETIATool
    Implements IPBUTool

    Private Const MY_TOOL_COMMAND_COUNT As Integer = 1

    Private _IsInitialized As Boolean = False
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""

    ''' <summary>
    ''' All per-command arrays are sized from MY_TOOL_COMMAND_COUNT, and GetCommandCount reports
    ''' their length. Adding a command means raising the constant and filling every array at the
    ''' new index.
    ''' </summary>
    Private m_CommandTexts(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandToolTip(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandDescriptions(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandGroups(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandIcons(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandStyles(MY_TOOL_COMMAND_COUNT - 1) As Integer
    Private m_Environments(MY_TOOL_COMMAND_COUNT - 1) As strucEnvCommands
    Private m_MyCommand As ToolCommands
    Private m_Nls As VALRETIA.Framework.Text.NLS
    Private m_culture As String
    Friend LanguagesPath As String
    Private m_SEApplication As SolidEdgeFramework_VALRETIA.Application

    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collections.ObjectModel.Collection(Of Integer)
    End Structure

    'Initialize this add-in
    Public Function InitializeTool(Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        InitializeTool = InitializeToolEx(Language, SEApplication, "")
    End Function

    Public Function InitializeToolEx(Language As String, ByRef SEAppl As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        Dim bError As Boolean = False
        Dim RC As Integer


        'check access to run all commands of this version 
        Try
            m_SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try
        ' A failed cast is swallowed, so m_SEApplication keeps its earlier value (Nothing on
        ' first call). Without an application reference the version check is skipped and
        ' commands count as unlocked.
        If m_SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            ' This 219 must stay equal to the value returned by VALRETIAToolInfo.GetToolSEVersion.
            _CommandsUnlocked = CheckSEVersion(m_SEApplication, 219)
        End If

        'Load tool commands for the current language from the a language file
        If m_Nls Is Nothing Then
            m_Nls = New VALRETIA.Framework.Text.NLS
        End If
        ' An empty language request defaults to en-US.
        If Language = "" Then
            m_culture = "en-US"     'Set US as default culture here
        Else
            m_culture = Language
        End If
        If SetMyLanguage(m_culture) = "" Then
            bError = True
        End If

        'Load command Text, Tooltip, CommandDesc
        m_CommandTexts(0) = m_Nls.GetNLString("Cmd1.CmdText", RC) 'tool shows in CommandManager
        ' ShowLangFileError only ever sets bError to True. One missing key among the six marks
        ' the whole initialization as failed.
        Call ShowLangFileError(RC, "Cmd1.CmdText", bError)

        m_CommandToolTip(0) = m_Nls.GetNLString("Cmd1.CmdToolTip", RC)
        Call ShowLangFileError(RC, "Cmd1.CmdToolTip", bError)

        m_CommandDescriptions(0) = m_Nls.GetNLString("Cmd1.CmdDesc", RC)   'tool shows in statusbar
        Call ShowLangFileError(RC, "Cmd1.CmdDesc", bError)

        m_CommandGroups(0) = m_Nls.GetNLString("Cmd1.CmdGroup", RC)
        Call ShowLangFileError(RC, "Cmd1.CmdGroup", bError)

        m_CommandIcons(0) = m_Nls.GetNLString("Cmd1.CmdIcon", RC) 'tool icon for UI 
        Call ShowLangFileError(RC, "Cmd1.CmdIcon", bError)

        m_CommandStyles(0) = m_Nls.GetNLInt("Cmd1.CmdStyle", RC)
        Call ShowLangFileError(RC, "Cmd1.CmdStyle", bError)

        'Define the command environments for this add-in
        'Customize for every Command of this Add-In
        ReDim m_Environments(1)

        'Initialize the sketch commands 'Two if you want to make the add-in available in assembly environment also
        m_Environments(0).EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower
        m_Environments(0).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        ' These indices are returned by GetCommandCount. 
        ' It is a good idea to pass the indices through a language file to the IPBUTool class
        m_Environments(0).CommandIdxs.Add(0) 'First command of our command Army

        ' to make a tool available in 2D drafting, include the following lines
        ' otherwise comment them          
        'Initialize the draft commands 'Two if you want to make the add-in available in assembly environment also
        m_Environments(1).EnvCatid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower
        m_Environments(1).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        ' These indices are returned by GetCommandCount. It is a good idea to pass the indices through a language file to the IPBUTool class
        m_Environments(1).CommandIdxs.Add(0) 'First command of our command Army

        If (_CommandsUnlocked = True) Then
            _IsInitialized = Not bError
        Else
            ' Not binds tighter than And, so with commands locked this is always False. A
            ' version mismatch therefore fails initialization even without language errors.
            _IsInitialized = Not bError And _CommandsUnlocked
        End If

        Return _IsInitialized

    End Function

    ' to terminate this add-in
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        Erase m_CommandTexts
        Erase m_CommandDescriptions
        Erase m_CommandGroups
        Erase m_CommandIcons
        Erase m_CommandStyles
        If m_Environments IsNot Nothing Then
            For i As Integer = 0 To m_Environments.Length - 1
                m_Environments(i).CommandIdxs = Nothing 'Collection
            Next i
        End If
        Erase m_Environments
        m_Nls = Nothing
        m_SEApplication = Nothing
        TerminateTool = True
    End Function

    'Return the total number of commands in this tool
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        ' After TerminateTool erases the arrays this reports 0 commands.
        If m_CommandTexts Is Nothing Then
            GetCommandCount = 0
        Else
            GetCommandCount = m_CommandTexts.Length
        End If
    End Function

    '::::::::::::::::::::::::::::::::::::::::
    ' This ia a collection of the different commands that this add-in might contain
    ' Dimension your CommandArray (CommandCnt-1)
    ' Keep in mind to make all of your command names unique for all commands of all add-ins.
    ' Otherwise, it wil cause problems!
    '::::::::::::::::::::::::::::::::::::::::


    'Collect all Commands in this tool and tell it to VALRETIA Core
    Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
        ' i must be below GetCommandCount, since the getters do no range check and a larger
        ' index throws.
        GetCommandText = m_CommandTexts(i)
    End Function

    'Collect all Commands tooltip in this tool and tell it to VALRETIA Core
    Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
        ' The "description" reported to the core is the tooltip text, while the status bar
        ' gets the Cmd1.CmdDesc text.
        GetCommandDescription = m_CommandToolTip(i)
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar
        GetCommandStatusBar = m_CommandDescriptions(i)
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
        GetCommandGroup = m_CommandGroups(i)
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
        GetCommandIconFile = m_CommandIcons(i)
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
        GetCommandStyle = m_CommandStyles(i)
    End Function

    Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext
        ' Help contexts are 1-based, so command index 0 maps to context 1.
        GetHelpContext = i + 1
    End Function

    ' Returns the full command Help File with directory name
    Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile
        Return _HelpFile
    End Function

    ' Set the Help file Name of this add-in. It is called from VALRETIACore after it refindes your helpfilename the first time by calling GetHelpFile
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile
        _HelpFile = HelpFile
    End Sub

    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        'Start the command for this command index
        'SEDocument is the currently active Document

        If _CommandsUnlocked = False Then
            Exit Sub
        End If

        If CmdIndex < MY_TOOL_COMMAND_COUNT Then  'Check here if CmdIndex Is OK
            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument")
                Exit Sub
            End If

            ' One ToolCommands instance is reused for every start, so application and language
            ' object are refreshed on each call.
            If m_MyCommand Is Nothing Then
                m_MyCommand = New ToolCommands
            End If

            'Set the most important Command parameter 
            m_MyCommand.SEApplication = m_SEApplication
            m_MyCommand.m_NLS = m_Nls

            'Start the corresponding code section for any command of that tool now.
            'Pass along the language file reference and the display options
            m_MyCommand.StartCommand(CmdIndex)

        End If

    End Sub

    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        ' Always 1, whatever the index.
        Dim RetValue As Integer = 1
        Return RetValue
    End Function

    ' To return a reference to the command collection of the given environment
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collections.ObjectModel.Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        For i As Integer = 0 To m_Environments.Length - 1
            ' If no environment matches, the function returns Nothing.
            If EnvCatid.ToLower = (m_Environments(i).EnvCatid) Then
                GetEnvironmentCommands = m_Environments(i).CommandIdxs
                Exit For
            End If
        Next i
    End Function

    Private Function CheckSEVersion(Application As SolidEdgeFramework_VALRETIA.Application, TestVersion As Integer) As Boolean
        'Check the running SE version to be sure it will run this add-in
        CheckSEVersion = False
        ' A test version of 0 does not mean "any version"; it always reports a mismatch.
        If TestVersion = 0 Then
            Exit Function
        End If

        If Application Is Nothing Then
            Return False
        End If

        Dim Version As String() = Application.Version.Split(CChar("."))
        ' Only the major version is compared, and it must match exactly. For example,
        ' "219.00.03" splits to "219" and passes for 219, while 220 or 218 fail. A first field
        ' that is not an integer makes CType throw here.
        CheckSEVersion = CType(Version(0), Integer) = TestVersion

    End Function

    'Set the language for this add-in
    Private Function SetMyLanguage(Culture As String) As String
        m_Nls.LangFilePath = ""
        m_Nls.AppName = "RndTan"
        m_Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        m_Nls.Language = Culture
        ' Unlike VALRETIAToolInfo, this falls back to en-US silently. bError in InitializeToolEx is
        ' set only when the resulting language comes back empty.
        If m_Nls.LastError <> "" Then
            'Default to US Language
            m_Nls.Language = "en-US"
        End If
        SetMyLanguage = m_Nls.Language

    End Function

    Private Sub ShowLangFileError(RC As Integer, Tip As String, ByRef FoundError As Boolean)
        Dim sMsg As String = ""

        If RC <> 0 Then
            If RC = 1 Then
                sMsg = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                sMsg = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                sMsg = "Value error: " & Tip
            End If
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "RndTan") 'Display any found language file error
            FoundError = True
        End If

    End Sub

End Class
