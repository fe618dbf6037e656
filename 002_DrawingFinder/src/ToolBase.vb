' Holds the tool's identity constants, its one command enum, module-wide state and small helpers
' shared by the other classes. The version and short name constants are combined into the registry
' path and are handed out by the tool info. The status bar and COM Type accessors catch every
' exception and fall back to empty text or 0. The directory helpers treat a start folder named
' tools, in any case, as a subfolder and step up to its parent.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports DrawingFinder.VALRETIATool

Friend Module ToolBase

    ''' <summary>
    ''' Members count from 0, and ToolCommands builds one definition per member and indexes its list
    ''' by these values, so new members must follow in order without gaps.
    ''' </summary>
    Public Enum ECommandId
        Cmd1
    End Enum

    Public Const MY_SE_VERSION = 219
    Public Const MY_SE_MAX_VERSION As Integer = 219
    Public Const MY_TOOL_INDEX = 10

    Public Const MY_SHORT_NAME = "DftMgr"
    Public Const MY_NAME = "Drawing Finder"
    Public Const MY_DESC = "List of all drafts of this Assembly or Part"

    Public Const MY_TOOL_UID = "{956D0F7F-2A1F-4709-B44D-F27BD21DBDFD}"

    Friend Const GLOBAL_PREF_CLASS_CAT = "VALRETIAToolGlobalPreferences"

    Public Const MY_TOOL_DEFAULT_LANGUAGE = "en-US"

    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS = False
    Public Const MY_TOOL_HAS_COMMANDS = True

    Public Const FORM_DEF_X = 10
    Public Const FORM_DEF_Y = 120

    Private Const PRIVATE_CONFIG_FILE_SUB_PATH = "VALRETIA\VALRETIA_Tools"
    Public ToolPostActionInfo As PostActionInfo

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Every DummyLogging method has an empty body, so calls through g_logging have no effect.
    ''' </summary>
    Friend g_logging As DummyLogging = New DummyLogging

#Region "COMMON"
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, text As String)
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception

        End Try
    End Sub
    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        Dim ret As String = ""
        Try
            ret = SEAppl.StatusBar
        Catch ex As Exception

        End Try
        Return ret
    End Function

    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim Ret As String = ""

        Dim di As New System.IO.DirectoryInfo(Startpath)

        Dim CtrPath As String
        ' For example, a start path ending in Tools gives its parent plus \Languages, while one
        ' ending in Bin gives Bin\Languages.
        If di.Name.ToLower = "tools" Then
            CtrPath = di.Parent.FullName
        Else
            CtrPath = di.FullName
        End If
        CtrPath = CtrPath & "\Languages"
        Ret = CtrPath
        di = Nothing
        Return Ret
    End Function

    Friend Function GetBaseDirectory(ByVal Startpath As String) As String
        Dim Ret As String = ""

        Dim di As New System.IO.DirectoryInfo(Startpath)

        Dim CtrPath As String
        If di.Name.ToLower = "tools" Then
            CtrPath = di.Parent.FullName
        Else
            CtrPath = di.FullName
        End If
        Ret = CtrPath
        di = Nothing
        Return Ret
    End Function



    Friend Function RegistryPath() As String
        ' For example, "VALRETIA\SE Tools\Version 219\Tools\DftMgr".
        Dim path As String = "VALRETIA\SE Tools\Version " & CStr(MY_SE_VERSION) & "\Tools\" & MY_SHORT_NAME
        Return path
    End Function
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        Try
            ' Reads the object's Type property late-bound through reflection; a missing property,
            ' a Nothing object or any other failure yields 0.
            Return SEObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Friend Sub ReleaseCOM(ByVal this As Object)
        ' Only runtime callable wrappers are released; Nothing and plain managed objects pass
        ' through untouched.
        If this IsNot Nothing AndAlso Marshal.IsComObject(this) Then
            Marshal.ReleaseComObject(this)
        End If
    End Sub
#End Region

    Friend Class DummyLogging
        Friend LoggingModule As String
        Friend Sub IndentLog()
        End Sub
        Friend Sub UnindentLog()
        End Sub
        Friend Sub WriteLog(ByVal msg As String)
        End Sub
        Friend Sub WriteLog(ByVal m As String, ByVal l As Integer, ByVal msg As String)
        End Sub
        Friend Sub WriteLog(ByVal l As Integer, ByVal msg As String)
        End Sub
    End Class
End Module
