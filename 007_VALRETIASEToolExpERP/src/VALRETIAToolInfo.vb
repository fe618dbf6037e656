Imports VALRETIA.Framework
Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' Supplies the tool's name, description, language and identifiers to the tool host.
''' </summary>
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo


    ''' <summary>
    ''' Built-in English texts, used until SetMyLanguage loads texts and again whenever a lookup
    ''' fails.
    ''' </summary>
    Private _ToolName As String = "Export ERP"
    Private _ToolDescription As String = "Exports metadata to files for ERP import"
    Private _NLS As Text.NLS
    Private _culture As String

    ''' <summary>
    ''' Gets the currently used language of the tool.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        ' The first call loads en-US. After SetLanguage it returns the culture that was set.
        If _NLS Is Nothing Then
            _NLS = New Text.NLS()
            _culture = SetMyLanguage("en-US")
        End If

        Return _culture
    End Function

    ''' <summary>
    ''' Sets the language of the tool.
    ''' </summary>
    ''' <param name="Language">ISO Language String ("en-US" or similar)</param>
    Public Sub SetLanguage(ByVal Language As String) Implements IPBUToolInfo.SetLanguage
        If _NLS Is Nothing Then
            _NLS = New Text.NLS()
        End If

        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return "ExpERP"
    End Function

    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return 12
    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{74DE1C5B-B42A-4EB0-81FE-496BB8003600}"
    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return 219 ' last SE version for which this tool is verified
    End Function

    ''' <summary>
    ''' Returns the actual culture of the tool language.
    ''' </summary>
    ''' <param name="Culture">ISO language string ("en_US", "de_DE")</param>
    ''' <returns>A real ISO language string.</returns>
    ''' <remarks>It will also check, wether the language string is correct and, if not load the english
    ''' language as default.
    ''' Caution: You must define all menu commands in the default language (en_US).</remarks>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        Dim RC As Integer
        Dim myCulture As String

        ' Action for language change
        _NLS.LangFilePath = ""
        _NLS.AppName = "ExpERP"
        _NLS.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        myCulture = _NLS.Language

        ' On a load error, falls back to en-US. The result is "" if en-US fails as well. If
        ' en-US was the requested culture, whatever Language reports is kept.
        If _NLS.LastError <> "" Then
            MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
            If Culture <> "en-US" Then
                _NLS.Language = "en-US"
                If _NLS.LastError <> "" Then
                    MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
                    myCulture = ""
                Else
                    myCulture = "en-US"
                End If
            End If
        End If

        ' A positive RC means the lookup failed, and the built-in English text is restored.
        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then _ToolName = "Export ERP"
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then _ToolDescription = "Exports metadata to files for ERP import"

        Return myCulture

    End Function

    ''' <summary>
    ''' Shows an error message for language file errors.
    ''' </summary>
    ''' <param name="RC">The return code of a language call.</param>
    ''' <param name="Tip">The Key of the lang file value.</param>
    ''' <param name="FoundError">Sets this parameter to True, if an error occurred.</param>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim Txt As String
        Txt = ""
        Select Case RC
            Case 0
                Exit Sub
            Case Text.NLS.NLERR_NO_STRING
                Txt = "Key: " & Tip & " not found"
            Case Text.NLS.NLERR_NO_INSERT_VALUE
                Txt = "Substitute error: " & Tip
            Case Text.NLS.NLERR_NO_VALID_NUMBER
                Txt = "Value error: " & Tip
        End Select

        MsgBox(Txt, MsgBoxStyle.Exclamation, "Export ERP")
        FoundError = True

    End Sub

End Class
