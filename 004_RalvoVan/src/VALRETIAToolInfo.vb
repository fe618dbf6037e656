Imports System.Windows.Forms

Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' Supplies the name, description, key and version for the tool list. Its texts come from a private
''' NLS instance, separate from the Shared one in VALRETIATool.
''' </summary>
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    ''' <summary>
    ''' These constants stay in place until SetMyLanguage loads a localized text. They are also the
    ''' fallback for a missing key.
    ''' </summary>
    Private _ToolName As String = MY_NAME   ' In Ressourcen nutzerspezifisch
    Private _ToolDescription As String = MY_DESC   ' In Ressourcen nutzerspezifisch
    Private _Nls As VALRETIA.Framework.Text.NLS   ' pointer shall not move to create class one for life time only
    Private _culture As String  ' internal variables are private, expose via read-only property


    '--------------------------------------------------------------------   
    ' IPBUTOOL Methoden
    '-------------------

    ' Sprache für Ressourcen-Zugriff abfragen
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        ' create language source only once when asking for a language
        If _Nls Is Nothing Then
            ' init NLS object only once (if not reading default language in SetLanguage method call)
            _Nls = New VALRETIA.Framework.Text.NLS
            ' Only the first call loads the default language; later calls return the cached
            ' culture. A prior SetLanguage call skips this load.
            _culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If

        ' set language for requested key names in GetNL method call
        GetLanguage = _culture
    End Function


    '----------------------
    ' Sprache für die Strings im Toolinfo einstellen
    Public Sub SetLanguage(ByVal Language As String) Implements IPBUToolInfo.SetLanguage
        If _Nls Is Nothing Then
            _Nls = New VALRETIA.Framework.Text.NLS
        End If
        ' Each call rebuilds the path and reloads the texts, even for the culture already set.
        _culture = SetMyLanguage(Language)   'set new language for requested key names in GetNL method
    End Sub


    '----------------------------------------------------
    ' Liefert ein Short Name des Tools
    Public Overloads Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return MY_SHORT_NAME
    End Function


    '----------------------------------------------------
    ' Gibt den Namen des VALRETIATools zurück 
    ' Sprachabhängig überladen
    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function


    '---------------------------------------------------------------------------------------
    ' Gibt den Namen des VALRETIATools zurück mit den habenden Möglichkeiten sprachlich angepasst
    ' Sprachabhängig überladen
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function


    '----------------------------------------------
    ' Für die interne Anordnung und Ansteuerung
    ' Anzeigereihenfolge
    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        ' MY_TOOL_INDEX identifies this tool in the "Tools" entry of the config file.
        Return MY_TOOL_INDEX
    End Function


    '--------------------------------------------
    ' Gibt den KeyName des VALRETIATools zurück 
    Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        ' This key is the fixed UID from ToolBase and must stay stable for the tool to be
        ' recognized.
        Return MY_TOOL_UID
    End Function


    ' -----------------------------------------------------
    ' Gibt die SEVersion des VALRETIATools als Integer zurück
    Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        ' VALRETIATool.CheckSEVersion compares this same value with the major version of the running
        ' application.
        Return MY_SE_VERSION
    End Function


    ' -----------------------------------------------------------------------------
    ' Language to be used for Resourcen und Messages für den User
    '
    ' Parameter:    Language   (Culture in Form "en-US" )
    '
    ' Rückgabe:     VB-Language-Culture Identifier ("" = not known culture)
    '              
    ' Seiteneffekte:
    '              Saves current language culture in Language private property
    '              Creates CultureInfo (private culture) which determine the language
    '              Lädt Sprachvariablen
    '
    Private Function SetMyLanguage(ByVal Culture As String) As String

        ' -- die Sprache der Languagefile ist in den Ressourcen in Bezug zum Formulierungsfile festgelegt

        ' define directory path for Language Files of this project
        _Nls.LangFilePath = ""
        ' define the short file name (be sure to exclude ".xml" extension)
        _Nls.AppName = MY_SHORT_NAME

        ' Finden eines gültigen Suchpfades auch wenn Language .dll im Unterordner "tools", das AppExecPath eigentlich im Unterordner "tools"
        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)

        ' setting the language from sub file names get the culture corresponding to the language key END need to be callen after setting the file
        _Nls.Language = Culture   ' sollt die Sprache dann so eingestllt sein, dass auch die cultureinfo brauchbar ist
        ' get the selected language culture info in private property for coming calls faster in language selection section
        Dim Result As String = _Nls.Language
        ' no language file (xml or old pb1) -> means we have a problem
        If _Nls.LastError <> "" Then
            ' A failed language load is reported, then en-US is tried once. No retry happens when
            ' en-US itself was requested.
            MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, MY_NAME)
            ' Language file could not be set always reset to en-US               
            If Culture <> "en-US" Then      ' do not try a twice
                ' The retry keeps the same file path and app name, so only the culture part of the
                ' lookup changes.
                _Nls.Language = "en-US"  ' try to it again force en-US
                ' no language file (xml or old pb1) -> means we have a problem
                If _Nls.LastError <> "" Then
                    ' more info as for both languages there are problems
                    MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, MY_NAME)
                    ' Both languages failed; an empty result tells the caller no culture is
                    ' usable.
                    Result = ""
                Else
                    ' The fallback succeeded, so the caller gets en-US instead of the requested
                    ' culture.
                    Result = "en-US"  ' usually a good default language 
                End If
            End If
        End If

        ' get a direct text key
        Dim RC As Integer
        ' Only a positive RC counts as failure; the constant name is then kept. This runs even
        ' when the language load failed.
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        ' check return code for errors, return of success is 0
        If RC > 0 Then
            _ToolName = MY_NAME
        End If
        ' get a direct text key
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        ' check return code for errors, return of success is 0
        If RC > 0 Then
            _ToolDescription = MY_DESC
        End If

        ' The result is the requested culture as NLS reports it, "en-US" after a successful
        ' fallback, or "" when both loads failed.
        Return Result
    End Function

    '------------------------------------------------------------------------------------
    ' Anzeige im VALRETIATool von Fehlern, die in der sprachabhängigen NLS Schlüsselumwandlung als Keys aufgetreten sind     
    '
    ' 1.-2. Pflichtparameter
    ' 1. RC           Returncodes von _Nls
    '                 0 = kein Fehler, 1 = Key nicht gefunden, 2 = Substitute error,  3 = Value error
    ' 2. Tipfehler    'Aufruf fehlerhaft, 
    ' 
    ' 3.Parameter
    ' 3. FoundError   Flag is set to True on error
    '
    ' Return          Nothing
    '
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim Message As String = ""

        ' Any nonzero code sets FoundError. A code other than 1 to 3 shows a box with empty text.
        If (RC <> 0) Then
            If (RC = 1) Then
                Message = "Key: " & Tip & " not found"
            ElseIf (RC = 2) Then
                Message = "Substitute error: " & Tip
            ElseIf (RC = 3) Then
                Message = "Value error: " & Tip
            End If
            MsgBox(Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, MY_NAME)
            ' FoundError is only ever set to True, so one flag collects errors over several calls.
            FoundError = True
        End If

    End Sub

End Class
