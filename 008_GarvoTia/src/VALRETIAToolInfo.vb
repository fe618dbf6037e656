' Reports the tool's identity to the hosting tool framework: name, description, short name, index,
' key and version. Name and description are translated through an NLS language object. GetLanguage
' creates that object on its first call and loads the default culture, while SetLanguage loads the
' requested one. Both go through SetMyLanguage, which points the object at the Languages folder,
' falls back to the default culture on error and refreshes the translated strings. Until a
' language is loaded, name and description keep their built-in constants.
Imports VALRETIATool
Imports GarvoTia.ToolBase
Imports System.IO

Imports SolidEdgeFramework_VALRETIA


Public Class VALRETIAToolInfo
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo

    Private m_ToolName As String = MY_NAME
    Private m_ToolDescription As String = MY_DESC
    Private m_Nls As VALRETIA.Framework.Text.NLS
    Private m_culture As String

    Public Function GetLanguage() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetLanguage

        ' The NLS object also marks whether a language was loaded, so the default is set only when
        ' neither GetLanguage nor SetLanguage ran before.
        If m_Nls Is Nothing Then
            m_Nls = New VALRETIA.Framework.Text.NLS
            m_culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If

        GetLanguage = m_culture

    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.SetLanguage

        If m_Nls Is Nothing Then
            m_Nls = New VALRETIA.Framework.Text.NLS
        End If

        m_culture = SetMyLanguage(Language)

    End Sub

    Public Function GetToolShortName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolShortName

        GetToolShortName = MY_SHORT_NAME

    End Function

    Public Function GetToolName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolName

        GetToolName = m_ToolName

    End Function

    Public Function GetToolDescription() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolDescription

        GetToolDescription = m_ToolDescription

    End Function

    Public Function GetToolIndex() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolIndex

        'Return the index of the toolbar button below the VALRETIA logo starting with 2 (Register: 10.1.x.x.x.Tools.[Index])
        GetToolIndex = MY_TOOL_INDEX

    End Function

    Public Function GetToolKey() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolKey

        GetToolKey = MY_TOOL_UID

    End Function

    Public Function GetToolSEVersion() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolSEVersion

        GetToolSEVersion = MY_SE_VERSION

    End Function

    ''' <summary>
    ''' Returns the culture in effect: the requested one; the default, if the requested one fails
    ''' and the default loads; or an empty string if both fail. If the requested culture is already
    ''' the default and fails, the value read back from m_Nls is returned.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        Dim RC As Integer
        Dim RetCul As String

        ' Konfiguration des Sprachobjekts
        m_Nls.LangFilePath = ""
        m_Nls.AppName = MY_SHORT_NAME
        ' GetLanguageSource takes the parent of the application folder when that folder is named
        ' tools, and appends Languages.
        m_Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        m_Nls.Language = Culture

        'Gesetzte Culture verwenden
        RetCul = m_Nls.Language

        If m_Nls.LastError <> "" Then
            MsgBox("Language file error: " & m_Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
            If Culture <> MY_TOOL_DEFAULT_LANGUAGE Then
                'Versuch mit Default
                m_Nls.Language = MY_TOOL_DEFAULT_LANGUAGE
                If m_Nls.LastError <> "" Then
                    MsgBox("Language file error: " & m_Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
                    RetCul = ""
                Else
                    RetCul = MY_TOOL_DEFAULT_LANGUAGE
                End If
            End If
        End If

        'Infostrings holen
        m_ToolName = m_Nls.GetNLString("VALRETIATool.ToolName", RC)
        ' A positive return code means the key was not resolved, so the built-in constant is kept;
        ' the same rule applies to the description below.
        If RC > 0 Then m_ToolName = MY_NAME
        m_ToolDescription = m_Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then m_ToolDescription = MY_DESC

        'Gesetzte Culture zurückgeben
        SetMyLanguage = RetCul

    End Function

    ''' <summary>
    ''' Maps return codes 1, 2 and 3 to a key-not-found, substitution or value message. Any other
    ''' nonzero code shows an empty message. Every nonzero code sets FoundError to True, while zero
    ''' leaves it unchanged.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim sText As String

        sText = ""
        If RC <> 0 Then
            If RC = 1 Then
                sText = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                sText = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                sText = "Value error: " & Tip
            End If

            MsgBox(sText, MsgBoxStyle.Exclamation, MY_NAME)
            FoundError = True
        End If

    End Sub

End Class
