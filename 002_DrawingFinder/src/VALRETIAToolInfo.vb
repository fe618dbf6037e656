' Answers the host's tool-information queries with fixed constants and a localized name and
' description. The NLS object is created on the first GetLanguage or SetLanguage call. GetLanguage
' applies the default culture only on that first creation and afterwards just returns the cached
' culture. SetMyLanguage points NLS at the Languages folder, applies the culture and then reloads
' the name and description. _ToolName is Shared, so ToolName reports the latest language applied
' by any instance, including in ToolCommands' message box titles.
Imports DrawingFinder.VALRETIATool
Public Class VALRETIAToolInfo
    Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo
    Private _ToolDescription As String = MY_DESC
    Private Shared _ToolName As String = MY_NAME
    Private _NLS As VALRETIA.Framework.Text.NLS
    Private _culture As String

    Friend Shared ReadOnly Property ToolName As String
        Get
            Return _ToolName
        End Get
    End Property

    Public Function GetLanguage() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If
        Dim ret As String = _culture
        Return ret
    End Function

    Public Sub SetLanguage(Language As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.SetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
        End If
        _culture = SetMyLanguage(Language)
    End Sub
    Public Function GetToolShortName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolShortName
        Return MY_SHORT_NAME
    End Function

    Public Function GetToolName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolName
        Return VALRETIAToolInfo.ToolName
    End Function

    Public Function GetToolDescription() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolIndex
        Return MY_TOOL_INDEX
    End Function

    Public Function GetToolKey() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolKey
        Return MY_TOOL_UID
    End Function

    Public Function GetToolSEVersion() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolSEVersion
        Return MY_SE_VERSION
    End Function

    Private Function SetMyLanguage(Culture As String) As String

        _NLS.LangFilePath = ""
        _NLS.AppName = MY_SHORT_NAME
        _NLS.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        ' On success the result is the language NLS reports. If loading fails, a non-default
        ' culture is retried as en-US, giving en-US, or an empty string if that also fails. A
        ' failing default culture keeps what NLS reports.
        Dim ret As String = _NLS.Language
        If _NLS.LastError <> "" Then
            MsgBox("Language file error: " + _NLS.LastError, MsgBoxStyle.Exclamation, MY_NAME)
            If Culture <> MY_TOOL_DEFAULT_LANGUAGE Then
                _NLS.Language = MY_TOOL_DEFAULT_LANGUAGE
                If _NLS.LastError <> "" Then
                    MsgBox("Language file error: " + _NLS.LastError, MsgBoxStyle.Exclamation, MY_NAME)
                    ret = ""
                Else
                    ret = MY_TOOL_DEFAULT_LANGUAGE
                End If
            End If
        End If
        Dim RC As Integer
        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", RC)
        ' A positive code means the lookup failed, so the built-in name is kept; the same holds
        ' for the description below.
        If RC > 0 Then
            _ToolName = MY_NAME
        End If
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then
            _ToolDescription = MY_DESC
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Codes 1 to 3 get their own text and other nonzero codes an empty one. FoundError is only
    ''' ever set to True here, so it accumulates over several calls.
    ''' </summary>
    Private Sub ShowLangFileError(RC As Integer, Tip As String, ByRef FoundError As Boolean)
        Dim msg As String = ""
        If RC <> 0 Then
            If RC = 1 Then
                msg = "Key: " + Tip + " not found"
            ElseIf RC = 2 Then
                msg = "Substitute error: " + Tip
            ElseIf RC = 3 Then
                msg = "Value error: " + Tip
            End If
            MsgBox(msg, MsgBoxStyle.Exclamation, MY_NAME)
            FoundError = True
        End If
    End Sub
End Class
