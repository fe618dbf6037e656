' The interfaces between the suite's add-in (and the License manager) and its tools, one namespace
' per interface generation. Shaped from SEAddinToolInfo's calls (006) and the tools' Implements
' clauses: generation 0 is the oldest; 1 adds the extended initialisation, help and command
' handling; 2 initialises with the add-in object instead of the application.

Namespace VALRETIAToolInterfaces
    ''' <summary>
    ''' The generation-1 and generation-2 info interfaces inherit this one without adding members,
    ''' so every info call a host can make through any generation is declared here.
    ''' </summary>
    Public Interface IPBUToolInfo
        Function GetLanguage() As String
        Sub SetLanguage(ByVal Language As String)
        Function GetToolShortName() As String
        Function GetToolName() As String
        Function GetToolDescription() As String
        Function GetToolIndex() As Integer
        Function GetToolKey() As String
        Function GetToolSEVersion() As Integer
    End Interface

    ''' <summary>
    ''' Each command query takes a Short index i; this generation declares no command count.
    ''' </summary>
    Public Interface IPBUTool
        Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean
        Function GetCommandText(ByVal i As Short) As String
        Function GetCommandDescription(ByVal i As Short) As String
        Function GetCommandGroup(ByVal i As Short) As String
        Function GetCommandIconFile(ByVal i As Short) As String
        Function GetCommandStyle(ByVal i As Short) As Integer
    End Interface
End Namespace

Namespace VALRETIAToolInterfaces1
    Public Interface IPBUToolInfo
        Inherits VALRETIAToolInterfaces.IPBUToolInfo
    End Interface

    ''' <summary>
    ''' This interface does not inherit the generation-0 IPBUTool; it redeclares InitializeTool and
    ''' the command queries. A type that implements only this interface is therefore not a
    ''' generation-0 IPBUTool.
    ''' </summary>
    Public Interface IPBUTool
        Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean
        ''' <summary>
        ''' Takes the same language and application arguments as InitializeTool, plus GlobalPath.
        ''' </summary>
        Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean
        Function TerminateTool() As Boolean
        Function GetCommandCount() As Integer
        Function GetCommandText(ByVal i As Short) As String
        Function GetCommandDescription(ByVal i As Short) As String
        Function GetCommandStatusBar(ByVal i As Short) As String
        Function GetCommandGroup(ByVal i As Short) As String
        Function GetCommandIconFile(ByVal i As Short) As String
        Function GetCommandStyle(ByVal i As Short) As Integer
        Function GetHelpContext(ByVal i As Short) As Integer
        Function GetHelpFile(ByVal i As Short) As String
        Sub SetHelpFile(ByVal HelpFile As String)
        Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object)
        Function GetUpdatedUICommand(ByVal i As Short) As Integer
        ''' <summary>
        ''' Answers for one environment, named by a category-id string, with a collection of
        ''' integers.
        ''' </summary>
        Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer)
    End Interface
End Namespace

Namespace VALRETIAToolInterfaces2
    Public Interface IPBUToolInfo
        Inherits VALRETIAToolInterfaces.IPBUToolInfo
    End Interface

    ''' <summary>
    ''' Inherits generation 1, so a generation-2 tool must implement InitializeTool,
    ''' InitializeToolEx and all other generation-1 members as well as InitializeToolEx2.
    ''' </summary>
    Public Interface IPBUTool
        Inherits VALRETIAToolInterfaces1.IPBUTool
        Function InitializeToolEx2(ByVal Language As String, ByRef SEAddin As Object, ByVal GlobalPath As String) As Boolean
    End Interface
End Namespace
