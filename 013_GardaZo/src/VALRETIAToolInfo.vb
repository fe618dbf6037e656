''' <summary>
''' Supplies the tool's identity to the host framework. The key, index, short name and host version
''' come from ToolBase constants. The name and description start as English literals and are
''' replaced by localized strings whenever a language is set. GetLanguage creates the NLS object and
''' loads the default culture only on its first call, while SetLanguage reloads every time.
''' SetMyLanguage reports a language-file error and retries with the default culture unless that
''' culture was the one requested; it returns an empty name if the retry also fails, and falls back
''' to MY_NAME or MY_DESC when a key lookup reports an error.
''' </summary>
Public Class VALRETIAToolInfo
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo


    Private _ToolName As String = "Welding Beads 2D"
    Private _ToolDescription As String = "Generate 2D welding bead lines along lines, arcs and circles"
    Private _Nls As VALRETIA.Framework.Text.NLS
    Private _culture As String

    Public Function GetLanguage() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetLanguage
        If _Nls Is Nothing Then
            _Nls = New VALRETIA.Framework.Text.NLS()
            _culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If
        Return _culture
    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.SetLanguage
        If _Nls Is Nothing Then
            _Nls = New VALRETIA.Framework.Text.NLS()
        End If
        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolShortName
        Return MY_SHORT_NAME
    End Function

    Public Function GetToolName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolIndex
        Return MY_TOOL_INDEX
    End Function

    Public Function GetToolKey() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolKey
        Return MY_TOOL_UID
    End Function

    Public Function GetToolSEVersion() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolSEVersion
        Return MY_SE_VERSION
    End Function

    Private Function SetMyLanguage(ByVal Culture As String) As String
        _Nls.LangFilePath = ""
        _Nls.AppName = MY_SHORT_NAME

        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)

        _Nls.Language = Culture

        Dim sLanguage As String = _Nls.Language
        If _Nls.LastError = "" Then
        Else
            MsgBox("Language file error: " + _Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
            If Not Culture = MY_TOOL_DEFAULT_LANGUAGE Then
                _Nls.Language = MY_TOOL_DEFAULT_LANGUAGE
                If _Nls.LastError = "" Then
                    sLanguage = MY_TOOL_DEFAULT_LANGUAGE
                Else
                    MsgBox("Language file error: " + _Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
                    sLanguage = ""
                End If
            End If
        End If

        Dim NlsErrors As Integer

        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", NlsErrors)
        If NlsErrors > 0 Then _ToolName = MY_NAME
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", NlsErrors)
        If NlsErrors > 0 Then _ToolDescription = MY_DESC
        SetMyLanguage = sLanguage
    End Function

    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim strMsg As String = ""
        If Not RC = 0 Then
            Select Case RC
                Case 1
                    strMsg = "Key: " + Tip + " not found"
                Case 2
                    strMsg = "Substitute error: " + Tip
                Case 3
                    strMsg = "Value error: " + Tip
            End Select
            MsgBox(strMsg, MsgBoxStyle.Exclamation, MY_NAME)
            FoundError = True
        End If
    End Sub
End Class
