Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Namespace Text

    ''' <summary>
    ''' Holds the texts of one application and culture as lowercase "section.key" entries. LastError
    ''' and LastErrorCode describe only the most recent call or property change.
    ''' </summary>
    Public Class NLS


        Private Const DEFAULT_LANG As String = "de-DE"

        Public Const NLERR_NO_ERROR As Integer = 0
        Public Const NLERR_NO_STRING As Integer = 1
        Public Const NLERR_NO_INSERT_VALUE As Integer = 2
        Public Const NLERR_NO_VALID_NUMBER As Integer = 3

        Private _AppName As String
        Private _Language As String

        Private _LangFileName As String
        Private _LangFilePath As String


        Private _LastError As String
        Private _LastErrorCode As Integer

        ''' <summary>
        ''' Keys are stored lowercase as "section.key" and looked up lowercased. Add rejects a
        ''' second copy of a key, so the first occurrence in the file wins.
        ''' </summary>
        Private _MyStrings As New SortedList

        ''' <summary>
        ''' Class NLS. This class implements native language support for one application in one language
        ''' </summary>
        Public Sub New()

            _Language = DEFAULT_LANG
            _LangFileName = ""
            _LangFilePath = ""
            _LastError = ""

        End Sub


        Public Sub New(ByVal App As String, ByVal Language As String, ByVal Path As String)

            _LastError = ""
            _AppName = App
            _Language = Language
            ' App and Language must be set before Path, because the LangFilePath setter builds the
            ' file name from them and loads at once.
            LangFilePath = Path

            ' Ein NeuAufbau des Filenamens erst einmal?
            _LangFileName = BuildLangFileName()
            ' Unlike the Language setter, this does not fall back to de-DE; if no file matches,
            ' the list stays empty and every lookup returns "?key?".
            LoadLangStrings()

        End Sub

        Public Property AppName() As String
            Get
                Return _AppName
            End Get
            Set(ByVal value As String)

                ' Init Error Condition
                _LastError = ""

                _AppName = value
                ' Sprachfile neu laden
                _MyStrings.Clear()
                ' Übersetzungen neu laden
                If Not BuildLangFileName() = Nothing Then
                    LoadLangStrings()
                End If

            End Set
        End Property

        Public Property Language() As String
            Get
                Return _Language
            End Get
            Set(ByVal value As String)

                ' Init Error Condition
                _LastError = ""

                ' A two-letter value may be widened by BuildLangFileName to the culture actually
                ' found, e.g. "en" becomes "en-GB" if App_lan_en-GB.txt exists.
                _Language = value
                ' Sprachfile neu laden
                _MyStrings.Clear()
                ' Übersetzungen neu laden
                ' First directly search for the requested file
                ' Check if directory exists
                If BuildLangFileName() IsNot Nothing Then
                    ' Check if file was found
                    If LoadLangStrings() = -1 Then
                        ' reset to default language 
                        _Language = DEFAULT_LANG
                        'Now try to load this culture
                        If Not BuildLangFileName() = Nothing Then
                            LoadLangStrings()
                        End If
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property LangFileName() As String
            Get
                Return _LangFileName
            End Get
        End Property

        Public Property LangFilePath() As String
            Get
                ' Drops the "\" that the setter appends, so callers get the path as they passed
                ' it.
                If _LangFilePath = "" Then Return ""
                Return _LangFilePath.Substring(0, _LangFilePath.Length - 1)
            End Get
            Set(ByVal value As String)
                ' Init Error Condition
                _LastError = ""

                ' Pfad zur Pfad
                _LangFilePath = value
                ' Sprachfile neu laden
                _MyStrings.Clear()
                ' Übersetzungen neu laden

                If Not _LangFilePath = "" Then
                    ' Append '\' if not available
                    If Not Right(_LangFilePath, 1) = "\" Then
                        ' File names are concatenated directly onto the path, so it must end in
                        ' "\".
                        _LangFilePath &= "\"
                    End If

                    If Not BuildLangFileName() = Nothing Then
                        LoadLangStrings()
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property LastError() As String
            Get
                Return _LastError
            End Get
        End Property

        Public ReadOnly Property LastErrorCode() As Integer
            Get
                Return _LastErrorCode
            End Get
        End Property


        Public ReadOnly Property TranslationsCount() As Integer
            Get
                Return _MyStrings.Count
            End Get
        End Property

        ''' <summary>
        ''' Ermtteln des Namens des Sprachfiles, z.B.: a04_lan_de-DE.txt
        ''' </summary>
        ''' <returns>File name (string) or nothing</returns>
        Public Function BuildLangFileName() As String

            ' Besides returning the name, this sets _LangFileName and may overwrite _Language with
            ' the culture of the file found.
            Dim ResultCulture As String = ""

            'Function checks for a LanguageFile to the given parameters.
            If _AppName = Nothing Or _LangFilePath = Nothing Then
                _LangFileName = Nothing
            Else
                'If the Language-Property is empty then the default language should be taken.
                If _Language = Nothing Then _Language = DEFAULT_LANG

                _LangFileName = GetLangFilename(_AppName, _Language, _LangFilePath, ResultCulture)
                ' ResultCulture is empty when nothing was found, so the requested language is
                ' kept.
                If Not ResultCulture = "" Then
                    _Language = ResultCulture
                End If
            End If
            Return _LangFileName
        End Function

        ''' <summary>
        ''' Translate
        ''' </summary>
        ''' <param name="KeySection"> Section of the language definition file</param>
        ''' <param name="key">Key of the text within the section</param>
        ''' <returns>Translated text</returns>
        Public Function NLTranslate(ByVal KeySection As String, ByVal Key As String) As String
            Dim iRC As Integer
            ' Section and key are joined with "." and lowercased later, e.g. ("Main","Title")
            ' looks up "main.title". The return code is discarded; read LastErrorCode instead.
            Return GetNLString(KeySection + "." + Key, iRC, New String() {})
        End Function

        Public Function NLTranslate(ByVal KeySection As String, ByVal Key As String, _
                                   ByVal RText1 As String) As String
            Dim iRC As Integer
            Return GetNLString(KeySection + "." + Key, iRC, New String() {RText1})
        End Function

        Public Function NLTranslate(ByVal KeySection As String, ByVal Key As String, _
                                   ByVal RText1 As String, _
                                   ByVal RText2 As String) As String
            Dim iRC As Integer
            Return GetNLString(KeySection + "." + Key, iRC, New String() {RText1, RText2})
        End Function


        Public Function NLTranslate(ByVal KeySection As String, ByVal Key As String, _
                                   ByVal RText1 As String, _
                                   ByVal RText2 As String, _
                                   ByVal RText3 As String) As String
            Dim RC As Integer
            Return GetNLString(KeySection + "." + Key, RC, New String() {RText1, RText2, RText3})
        End Function


        Public Function NLTranslate(ByVal KeySection As String, ByVal Key As String, _
                                   ByVal RText1 As String, _
                                   ByVal RText2 As String, _
                                   ByVal RText3 As String, _
                                   ByVal RText4 As String) As String
            Dim iRC As Integer
            Return GetNLString(KeySection + "." + Key, iRC, New String() {RText1, RText2, RText3, RText4})
        End Function

        Public Function NLTranslate(ByVal KeySection As String, ByVal Key As String, _
                                   ByVal RText1 As String, _
                                   ByVal RText2 As String, _
                                   ByVal RText3 As String, _
                                   ByVal RText4 As String, _
                                   ByVal RText5 As String) As String
            Dim iRC As Integer
            Return GetNLString(KeySection + "." + Key, iRC, New String() {RText1, RText2, RText3, RText4, RText5})
        End Function

        Public Function NLTranslate(ByVal KeySection As String, ByVal Key As String, _
                                  ByVal RText1 As String, _
                                  ByVal RText2 As String, _
                                  ByVal RText3 As String, _
                                  ByVal RText4 As String, _
                                  ByVal RText5 As String, _
                                  ByVal RText6 As String) As String
            Dim iRC As Integer
            Return GetNLString(KeySection + "." + Key, iRC, New String() {RText1, RText2, RText3, RText4, RText5, RText6})
        End Function
        ''' <summary>
        ''' Translate
        ''' </summary>
        ''' <param name="Key">Key of the text (section.key)</param>
        ''' <param name="RC">Return code (NLERR_...)</param>
        ''' <param name="SubData">Data for the substitution tags (n)</param>
        ''' <returns>Translated text</returns>
        Public Function GetNLString(ByVal Key As String, ByRef RC As Integer, ByVal ParamArray SubData As String()) As String

            ' Declarations

            Dim iCtr As Integer
            Dim sKey As String
            Dim sLangString As String = ""
            Dim sLangText As String = ""
            Dim aParts() As String
            Dim iNoOfSubData As Integer


            ' Init Error Condition
            _LastError = ""
            _LastErrorCode = NLERR_NO_ERROR
            ' Init Result String
            GetNLString = ""
            RC = _LastErrorCode

            ' Get length of Substitute data list
            If IsNothing(SubData) Then
                iNoOfSubData = 0
            Else
                iNoOfSubData = SubData.Length
            End If

            ' Key in Kleinbuchstaben umwandeln
            sKey = Key.ToLower
            'Now try to find this String in LangFile
            If _MyStrings.ContainsKey(sKey) Then
                sLangString = CStr(_MyStrings.GetByIndex(_MyStrings.IndexOfKey(sKey)))
            Else
                _LastErrorCode = NLERR_NO_STRING
                RC = _LastErrorCode
                _LastError = String.Format("Text with key '{0}' not found", sKey)
                ' The key is returned in its original casing between "?" so a missing translation
                ' stays visible instead of leaving an empty label.
                Return "?" & Key & "?"
            End If


            ' Parse Text and check Substitute Arguments and other formatting tags
            aParts = sLangString.Split(Chr(Asc("\")))

            ' The first part is always literal text. Example: "a\\nb" splits into "a", "", "nb"
            ' and gives the literal text a\nb, because the empty middle part adds "\" and the next
            ' part is then copied as is.
            For iCtr = 0 To aParts.Length - 1
                ' A part that follows text ending in "\" is copied without reading its code; this
                ' also happens when a substituted value ends in "\".
                If aParts(iCtr) = "" And (iCtr > 0 And iCtr < aParts.Length - 1) Then
                    ' Open String Pattern, so add new string delimeter
                    sLangText &= "\"

                ElseIf iCtr > 0 And Not sLangText.EndsWith("\") Then
                    ' Interprete possible Substitute Argument
                    ' Possible Arguments: 
                    ' \nText  .. New Line Character (with CRLF)
                    ' \sText  .. Space char before text
                    ' \tText  .. Tab char before text
                    ' \lText  .. Line feed 
                    ' \rText  .. Carriage Return
                    ' \(n)Text .. Substitution data n before text
                    ' \*      .. Skip further Text
                    If aParts(iCtr).StartsWith("n") Then
                        ' \n adds CR+LF, \l only LF, \r only CR.
                        sLangText &= vbNewLine & aParts(iCtr).Substring(1)
                    ElseIf aParts(iCtr).StartsWith("s") Then
                        sLangText &= " " & aParts(iCtr).Substring(1)
                    ElseIf aParts(iCtr).StartsWith("t") Then
                        sLangText &= vbTab & aParts(iCtr).Substring(1)
                    ElseIf aParts(iCtr).StartsWith("l") Then
                        sLangText &= Chr(10) & aParts(iCtr).Substring(1)
                    ElseIf aParts(iCtr).StartsWith("r") Then
                        sLangText &= Chr(13) & aParts(iCtr).Substring(1)
                    ElseIf aParts(iCtr).StartsWith("(") Then
                        ' Example: "\(0)files" with SubData {"3"} gives "3files".
                        sLangText &= getInsert(aParts(iCtr).Substring(1), SubData, RC)
                        ' getInsert resets RC to 0 on success, so RC and LastErrorCode reflect
                        ' only the last (n) in the text.
                        _LastErrorCode = RC
                    ElseIf aParts(iCtr).StartsWith("*") Then
                        ' Everything after \* is dropped, e.g. "Done\*debug" gives "Done".
                        Exit For
                    Else
                        ' An unknown code letter is kept and only the backslash is lost, e.g. "\x"
                        ' gives "x".
                        sLangText &= aParts(iCtr)
                    End If
                Else
                    sLangText &= aParts(iCtr)
                End If

            Next

            GetNLString = sLangText
        End Function

        ''' <summary>
        ''' Translate into a number
        ''' </summary>
        ''' <param name="Key">Key of the text (section.key)</param>
        ''' <param name="RC">Return code (NLERR_...)</param>
        ''' <returns>Number found for the key, 0 on error</returns>
        Public Function GetNLInt(ByVal Key As String, ByRef RC As Integer) As Integer

            ' Init Error Condition
            _LastError = ""
            _LastErrorCode = NLERR_NO_ERROR
            ' Init Result number
            GetNLInt = 0

            RC = _LastErrorCode

            ' Declarations
            Dim sKey As String
            Dim sLangString As String

            ' Key in Kleinbuchstaben umwandeln
            sKey = Key.ToLower
            'Now try to find this String in LangFile
            If _MyStrings.ContainsKey(sKey) Then
                ' The raw value is parsed; backslash codes are not processed here.
                sLangString = _MyStrings.GetByIndex(_MyStrings.IndexOfKey(sKey)).ToString

            Else
                _LastErrorCode = NLERR_NO_STRING
                RC = _LastErrorCode
                _LastError = String.Format("Text with key '{0}' not found", sKey)
                Return 0
            End If
            Try
                ' On a parse failure the result stays 0, which is also a valid number, so check
                ' RC.
                GetNLInt = Integer.Parse(sLangString)
            Catch ex As Exception
                _LastErrorCode = NLERR_NO_VALID_NUMBER
                _LastError = String.Format("Found string is not a valid number: {0}", sLangString)
                RC = _LastErrorCode
            End Try
        End Function


        ''' <summary>
        ''' Aufbau des Sprachfilenamens
        ''' </summary>
        ''' <param name="sApp">Bezeichnung des Programms</param>
        ''' <param name="sCulture">Kulturbereich</param>
        Private Function LangFileString(sApp As String, sCulture As String) As String
            Return sApp & "_lan_" & sCulture & ".txt"
        End Function

        ''' <summary>
        ''' Aufbau des Suchstrings für den Sprachfilenamen
        ''' </summary>
        ''' <param name="sApp">Bezeichnung des Programms</param>
        ''' <param name="sCulture">Kulturbereich</param>
        Private Function LangSearchFileString(sApp As String, sCulture As String) As String
            ' Matches any country of the same language, e.g. ("App","de-AT") gives
            ' "App_lan_de-??.txt".
            Return sApp & "_lan_" & sCulture.Substring(0, 2) & "-??.txt"
        End Function

        ''' <summary>
        ''' Herausfinden des Namens des Sprachfiles
        ''' </summary>
        ''' <param name="ResultCulture">vollständige Culture, wenn in sCulture nur language gegeben ist (nur 2-Buchstaben)</param>
        Private Function GetLangFilename(ByVal Appl As String, ByVal Culture As String, ByVal Path As String, ByRef ResultCulture As String) As String

            Dim File As String

            ResultCulture = ""
            GetLangFilename = ""
            ' A missing directory yields "" without setting _LastError.
            If Directory.Exists(Path) Then
                ' First try whether filename exists
                File = LangFileString(Appl, Culture)
                If System.IO.File.Exists(Path + File) Then
                    ' File with concrete culture found
                    ResultCulture = Culture
                    GetLangFilename = File
                Else
                    Try
                        Dim fi As FileInfo
                        ' If several files match, the last one enumerated wins.
                        For Each s As String In Directory.GetFiles(Path, LangSearchFileString(Appl, Culture), System.IO.SearchOption.TopDirectoryOnly)
                            fi = New FileInfo(s)
                            GetLangFilename = fi.Name
                            ' Takes the five characters before ".txt", e.g. "A04_lan_en-GB.txt"
                            ' gives "en-GB".
                            ResultCulture = s.Substring(s.IndexOf(".txt", StringComparison.OrdinalIgnoreCase) - 5, 5)
                        Next

                        ' In case of nothing found
                        If GetLangFilename = "" Then
                            _LastError = "No file found, looking for:" & vbNewLine & _
                                         File & " or " & _
                                         LangSearchFileString(Appl, Culture) & vbNewLine & _
                                         "in" & vbNewLine & _
                                         Path
                        End If

                    Catch ex As Exception
                        GetLangFilename = ""
                        ResultCulture = ""
                        _LastError = ex.Message
                    End Try
                End If
            End If

            Return GetLangFilename
        End Function

        ''' <summary>
        ''' Called by GetNLString to find the text for the (n) notation
        ''' </summary>
        ''' <param name="sData">a string that reads "x) <some text>" where x is a number. this routine parses that string
        ''' and returns the text for the provided number x from the substitution array Subs followed by the rest of the text
        ''' </param>
        ''' <param name="Subs">Substitution data</param>
        ''' <param name="RC">Return code (NLERR_...)</param>
        Private Function getInsert(ByVal sData As String, ByVal Subs As String(), ByRef RC As Integer) As String
            Dim aParts() As String
            Dim InsertNo As Integer

            RC = 0

            Try
                If sData = "" Then
                    getInsert = "("
                    RC = NLERR_NO_INSERT_VALUE
                    _LastError = "No '(' found"
                Else
                    ' Only the first ")" ends the number; the text after it is kept behind the
                    ' inserted value.
                    aParts = Split(sData, ")")
                    If aParts(0) = "" Then
                        getInsert = "(?)" & sData.Substring(1)
                        RC = NLERR_NO_INSERT_VALUE
                        _LastError = "No ')' found"
                    Else
                        Try
                            InsertNo = Integer.Parse(aParts(0))
                        Catch ex As Exception
                            InsertNo = -1
                        End Try

                        If InsertNo < 0 Then
                            getInsert = "(?" & aParts(0) & "?" & sData.Substring(aParts(0).Length)
                            RC = NLERR_NO_INSERT_VALUE
                            _LastError = "Must be a number (0..), found: " & aParts(0)
                        ElseIf InsertNo <= Subs.Length - 1 Then
                            ' Example: "1)kB" with Subs {"a","b"} gives "bkB".
                            getInsert = Subs(InsertNo) & sData.Substring(aParts(0).Length + 1)
                        Else
                            ' Example: "2)x" with only two values gives "?(2)<-Data?x".
                            getInsert = "?(" & aParts(0) & ")<-Data?" & sData.Substring(aParts(0).Length + 1)
                            RC = NLERR_NO_INSERT_VALUE
                            _LastError = "No data for substitution " & InsertNo.ToString
                        End If
                    End If
                End If
            Catch ex As Exception
                getInsert = "Error in method getInsert(): " & Err.Description
                RC = NLERR_NO_INSERT_VALUE
            End Try
        End Function
#Region "Lang-File-Handling"

        ''' <summary>
        ''' GET THE LANGUAGE STRINGS FROM THE LANG FILE
        ''' </summary>
        ''' <returns>Number of loaded strings, -1 if no file was found</returns>
        Private Function LoadLangStrings() As Integer
            'Function which gets all the Language strings and stores them within a list

            If Not _LangFilePath = Nothing Then

                If My.Computer.FileSystem.FileExists(_LangFilePath & _LangFileName) Then

                    Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(_LangFilePath & _LangFileName)
                        MyReader.TextFieldType = FieldType.Delimited
                        ' Each line is key=value; only the first two fields are kept, so text
                        ' after a second "=" in a value is not stored.
                        MyReader.SetDelimiters("=")

                        ' Skip Comments
                        MyReader.CommentTokens = {"'", ";"}

                        Dim currentRow As String()
                        Dim sCurrentSection As String = ""

                        If _MyStrings.Count > 0 Then
                            ' Delete all Strings (e.g. outdated when new Filename, Path or Language)
                            _MyStrings.Clear()
                        End If

                        'Loop through all fields in the file. 
                        'If any lines are corrupt, report an error and continue parsing. 
                        While Not MyReader.EndOfData
                            ' Sections in square brackets []
                            Try
                                currentRow = MyReader.ReadFields()

                                If currentRow.Length = 1 And currentRow(0).StartsWith("[") Then
                                    ' found new section
                                    Dim iIndex As Integer = currentRow(0).IndexOf("]")
                                    If iIndex <= 0 Then
                                        ' A section without "]" takes the rest of the line after
                                        ' "[".
                                        sCurrentSection = currentRow(0).Substring(1, currentRow(0).Length - 1).ToLower
                                    Else
                                        ' Keys before any section get an empty section, e.g.
                                        ' ".title".
                                        sCurrentSection = currentRow(0).Substring(1, iIndex - 1).ToLower
                                    End If

                                ElseIf currentRow.Length > 1 Then
                                    Dim sKey1 As String = currentRow(0).ToLower
                                    Dim sValue As String = currentRow(1)
                                    Try
                                        _MyStrings.Add(sCurrentSection & "." & sKey1, sValue)
                                    Catch ex As Exception
                                        ' LineNumber already points past the row just read, hence
                                        ' the -1.
                                        _LastError &= vbNewLine & "Line " & CStr(MyReader.LineNumber - 1) & " in " & LangFileName & vbNewLine & ex.Message
                                    End Try
                                End If

                            Catch ex As MalformedLineException
                                _LastError &= vbNewLine & "Line " & ex.Message & " is not valid and will be skipped."
                                MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                            End Try

                        End While
                    End Using

                    ' Can be 0 for a file without entries, which differs from -1 for a missing
                    ' file.
                    Return _MyStrings.Count
                Else
                    ' Messages are appended to _LastError, so one load can report several lines.
                    _LastError &= vbNewLine & "no file for culture: " & _Language & " in" & vbNewLine & _LangFilePath & vbNewLine & vbNewLine & "looking for file: " & _LangFileName
                    Return -1
                End If
            Else
                _LastError &= vbNewLine & "no path to language file "
                Return -1
            End If
        End Function
#End Region


    End Class

End Namespace
