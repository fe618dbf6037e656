' Holds the tool's identity constants and small helpers used by the other files: status bar access
' that ignores host errors, version parsing, language and registry path building, late-bound COM
' type lookup and COM release. g_logging is a logger whose methods are all empty, so logging calls
' through it do nothing.
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA

#Region "S_Commands"
Module ToolBase
   Public Const MY_SE_VERSION As Integer = 219
   Public Const MY_SE_VERSION_STR As String = "219"
   Public Enum CommandId
      ExpToFiles
      '#GENERATE_START
      '#GENERATE_END
   End Enum
   '#GENERATE_START
   Public Const MY_TOOL_INDEX As Integer = 12
   Public Const MY_SHORT_NAME As String = "ExpERP"
   Public Const MY_NAME As String = "Export ERP"
   Public Const MY_DESC As String = "Exports metadata to files for ERP import"
   Public Const MY_TOOL_UID As String = "{74DE1C5B-B42A-4EB0-81FE-496BB8003600}"
   Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"
   Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"
   Public Const MY_TOOL_COMMAND_COUNT As Integer = 1
   Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = True
   '#GENERATE_END
   Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version 219\Tools"
   Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

#Region "Dummy log"      'to avoid til IPB_TransferNonDlg conflict
   Friend g_logging As New DummyLogging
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
#End Region

#Region "SE Utility"
   Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer
      ' Parse the product version string, e.g. at SPR 49601
      Dim parts() As String = Appl.Version.Split("."c)

      ' Expecting three or four fields: "211 MPx.0 Commercial" or "998 MPx.0.0 64-bit Commercial", [ License Manager info ]
      If parts.Length >= 3 Then
         Try
            Dim v As Integer
            v = CInt(parts(2))
            Return v
         Catch ex As Exception
            Return -1
         End Try
      End If
      Return -1
   End Function

   ''' <summary>
   ''' Host errors are ignored, so a status bar update never interrupts the caller.
   ''' </summary>
   Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
      Try
         SEAppl.StatusBar = text
      Catch ex As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Returns an empty string when the host cannot be read.
   ''' </summary>
   Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
      Dim StatusBarContent As String = ""
      Try
         StatusBarContent = SEAppl.StatusBar
      Catch ex As Exception
      End Try
      Return StatusBarContent
   End Function

#End Region
   ''' <summary>
   ''' If the start folder itself is named tools, in any letter case, Languages is taken beside it
   ''' rather than inside it: C:\X\Tools gives C:\X\Languages, while C:\X\Bin gives
   ''' C:\X\Bin\Languages.
   ''' </summary>
   Friend Function GetLanguageSource(ByVal Startpath As String) As String
      Dim lngSrc As String = ""
      Dim DI As New IO.DirectoryInfo(Startpath)
      Dim BasePath As String
      If DI.Name.ToLower = "tools" Then
         BasePath = DI.Parent.FullName
      Else
         BasePath = DI.FullName
      End If
      BasePath = BasePath & "\Languages"

      lngSrc = BasePath

      DI = Nothing

      Return lngSrc

   End Function
   ''' <summary>
   ''' With MY_SE_VERSION 219 this gives "VALRETIA\SE Tools\Version 219\Tools\ExpERP".
   ''' </summary>
   Friend Function RegistryPath() As String
      Return "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\ExpERP"
   End Function

   ''' <summary>
   ''' Reads the object's Type property through late-bound reflection, so any object exposing it
   ''' works; 0 is returned when the property is missing or the call fails.
   ''' </summary>
   Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
      Try
         Return SEObject.GetType.InvokeMember("Type", System.Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing)
      Catch ex As Exception
         Return 0
      End Try
   End Function

   'frees COM objects
   'do not use a global list.
   Friend Sub ReleaseCOM(ByVal this As Object)
      ' Only non-null COM objects are released; other values are left untouched.
      If Not (this Is Nothing) AndAlso Marshal.IsComObject(this) Then Marshal.ReleaseComObject(this)
      this = Nothing
   End Sub
End Module
#End Region
