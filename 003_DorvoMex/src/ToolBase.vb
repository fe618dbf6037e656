Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices
Imports Microsoft.Win32



Partial Module ToolBase
    ' Version built into the application.
    Public Const MY_SE_VERSION As Integer = 219

    ''' <summary>
    ''' Text form of the same version number as MY_SE_VERSION; keep both in step.
    ''' </summary>
    Private Const ADDIN_SE_VERSION As String = "219"

    ' Used to look up the localizable part of the help and about information.
    Public Const MY_TOOL_INDEX As Integer = 9

    ' Registry section for this tool (do not change)
    Public Const MY_SHORT_NAME As String = "RndTan"
    Public Const MY_NAME As String = "Intersection Point 2D"
    Public Const MY_DESC As String = "Generate reference lines to the intersection point of two lines (dimensioning of rounded edges)"
    Public Const MY_TOOL_UID As String = "{98979CD7-E5FB-4cb8-BB4E-5934A13C2350}"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    ''' <summary>
    ''' The version is written into this path literally, while RegistryPath builds it from
    ''' MY_SE_VERSION, so both change together.
    ''' </summary>
    Friend Const UREG_TOOLS_BASE As String = "VALRETIA\SE Tools\Version 219\Tools"
    Friend Const UREGV_TOOL_UNLOCK As String = "Unlocked"



#If DEBUG Then
    Public Const REGISTER_IN_SE As Boolean = True
#End If

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    End Function

    Friend Function RegistryPath() As String
        ' Gives "VALRETIA\SE Tools\Version 219\Tools\RndTan", which is UREG_TOOLS_BASE plus
        ' MY_SHORT_NAME.
        RegistryPath = "VALRETIA\SE Tools\Version " & CStr(MY_SE_VERSION) & "\Tools\RndTan"
    End Function


End Module
