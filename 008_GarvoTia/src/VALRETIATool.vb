''' <summary>
''' Plugs one command into a host CAD application through the IPBUTool interface. InitializeToolEx
''' must run first: it checks the host's major version, loads the command's localized text, tooltip,
''' status text, group, icon and style into one-element arrays, and builds a table that maps
''' environment CATIDs to command index 0. The host then reads those arrays through the getters and
''' asks GetEnvironmentCommands which commands to show in each environment. StartCommand hands
''' execution to a lazily created ToolCommands object, passing it the shared application and NLS
''' references. TerminateTool releases all of this state.
''' </summary>
Public Class VALRETIATool
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool

    ''' <summary>
    ''' Pairs an environment CATID, stored in lowercase, with the indexes of the commands shown in
    ''' that environment; GetEnvironmentCommands matches on EnvCatid.
    ''' </summary>
    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As System.Collections.ObjectModel.Collection(Of Integer)
    End Structure

    ''' <summary>
    ''' StartCommand uses this as its upper bound, and the per-command arrays below are sized to
    ''' match, with one slot each at index 0.
    ''' </summary>
    Private Const MY_TOOL_COMMAND_COUNT As Integer = 1    ' Anzahl Commands in diesem Tool!

    ''' <summary>
    ''' Only InitializeToolEx sets this; it is true when every language key resolved and the version
    ''' check passed.
    ''' </summary>
    Private _IsInitialized As Boolean = False

    ''' <summary>
    ''' Decided in InitializeToolEx; while it is false, StartCommand does nothing and initialization
    ''' reports failure.
    ''' </summary>
    Private m_CommandsUnlocked As Boolean = False              ' True, wenn Commands enabled
    Private _HelpFile As String = ""
    Private m_CommandTexts(0) As String                        ' Buttontexte
    Private m_CommandStatusTexts(0) As String                  ' Statusleistentexte
    Private m_CommandToolTips(0) As String                     ' Buttontooltips
    Private m_CommandGroups(0) As String                       ' Gruppenzuordnung im Context Icon Menue (Solid Edge)
    Private m_CommandIcons(0) As String
    Private m_CommandStyles(0) As Integer
    Private m_Environments(0) As strucEnvCommands              ' Welche Cmds zu welchen Environments ?

    ''' <summary>
    ''' Created on the first StartCommand and reused afterwards; TerminateTool clears it.
    ''' </summary>
    Private m_MyCommand As ToolCommands

    Private _GlobalPath As String
    ''' <summary>
    ''' Language-text source, also handed to ToolCommands; InitializeToolEx creates it only when it
    ''' is absent.
    ''' </summary>
    Private m_Nls As VALRETIA.Framework.Text.NLS
    Private m_culture As String

    Friend LanguagesPath As String
    Private m_SEApplication As SolidEdgeFramework_VALRETIA.Application


    ''' <summary>
    ''' Passes an empty global path; InitializeToolEx does all the work.
    ''' </summary>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeTool
        Return InitializeToolEx(Language, SEApplication, "")
    End Function

    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
        Dim RC As Integer
        Dim FoundError As Boolean = False
        Dim EnvIdx As Integer

        ' A failed cast is swallowed and leaves m_SEApplication as it was (Nothing on a first
        ' call), which then unlocks the commands below.
        Try
            m_SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception

        End Try

        ' Without a host application there is nothing to check, so commands are unlocked; with
        ' one, the major version must equal 219, so "219.00.03" unlocks and "220.00.00" locks.
        If m_SEApplication Is Nothing Then
            m_CommandsUnlocked = True
        Else
            m_CommandsUnlocked = CheckSEVersion(m_SEApplication, 219)
        End If

        If m_Nls Is Nothing Then m_Nls = New VALRETIA.Framework.Text.NLS

        ' An empty language falls back to en-US; SetMyLanguage may still replace an unusable
        ' culture with en-US.
        If Language = "" Then
            m_culture = "en-US"
        Else
            m_culture = Language
        End If

        If SetMyLanguage(m_culture) = "" Then FoundError = True

        ' Each key "Cmd1.<field>" fills slot 0; RC receives the lookup status, and
        ' ShowLangFileError sets FoundError for any nonzero code, so one bad key fails
        ' initialization while the remaining keys are still read.
        m_CommandTexts(0) = m_Nls.GetNLString("Cmd1.CmdText", RC)
        ShowLangFileError(RC, "Cmd1.CmdText", FoundError)

        m_CommandStatusTexts(0) = m_Nls.GetNLString("Cmd1.CmdStatusText", RC)
        ShowLangFileError(RC, "Cmd1.CmdStatusText", FoundError)

        m_CommandToolTips(0) = m_Nls.GetNLString("Cmd1.CmdToolTip", RC)
        ShowLangFileError(RC, "Cmd1.CmdToolTip", FoundError)


        m_CommandGroups(0) = m_Nls.GetNLString("Cmd1.CmdGroup", RC)
        ShowLangFileError(RC, "Cmd1.CmdGroup", FoundError)

        m_CommandIcons(0) = m_Nls.GetNLString("Cmd1.CmdIcon", RC)
        ShowLangFileError(RC, "Cmd1.CmdIcon", FoundError)

        m_CommandStyles(0) = m_Nls.GetNLInt("Cmd1.CmdStyle", RC)
        ShowLangFileError(RC, "Cmd1.CmdStyle", FoundError)

        ' Twelve slots (0 to 11); the blocks below fill 0 through 10 and EnvIdx ends at 11, so
        ' slot 11 keeps a Nothing EnvCatid and no collection.
        ReDim m_Environments(11)

        EnvIdx = 0

        With m_Environments(EnvIdx)
            ' Lowercased so that GetEnvironmentCommands, which lowercases its argument, matches
            ' regardless of letter case; every environment here lists only command index 0.
            .EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)

        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{27B34941-FFCD-4768-9102-0B6698656CEA}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1
        With m_Environments(EnvIdx)
            .EnvCatid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower
            .CommandIdxs = New System.Collections.ObjectModel.Collection(Of Integer)
            .CommandIdxs.Add(0)
        End With

        EnvIdx += 1

        ' Initialisieren ist okay, wenn keine Fehler gefunden wurden, 
        ' oder keine Fehler gemeldet werden konnten!
        Me._IsInitialized = (Not FoundError) And m_CommandsUnlocked

        ' False when any language key failed or the version check locked commands, even though the
        ' texts may already be filled in.
        Return Me._IsInitialized

    End Function

    ''' <summary>
    ''' Drops every reference, including each environment's collection; afterwards GetCommandCount
    ''' returns 0, and the next InitializeToolEx rebuilds m_Nls. Always returns True.
    ''' </summary>
    Public Function TerminateTool() As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.TerminateTool
        m_CommandTexts = Nothing
        m_CommandStatusTexts = Nothing
        m_CommandToolTips = Nothing
        m_CommandGroups = Nothing
        m_CommandIcons = Nothing
        m_CommandStyles = Nothing
        If m_Environments IsNot Nothing Then
            For EnvIdx As Integer = 0 To m_Environments.Length - 1
                m_Environments(EnvIdx).CommandIdxs = Nothing
            Next
        End If
        m_Environments = Nothing

        m_Nls = Nothing
        m_SEApplication = Nothing
        m_MyCommand = Nothing
        TerminateTool = True

    End Function

    ''' <summary>
    ''' Counts the text array, so it reports 1 after initialization and 0 once TerminateTool has
    ''' cleared it.
    ''' </summary>
    Public Function GetCommandCount() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandCount
        If m_CommandTexts Is Nothing Then
            Return 0
        Else
            Return m_CommandTexts.Length
        End If
    End Function

    ''' <summary>
    ''' The getters index the arrays directly; i must be 0, the only slot, and any other value
    ''' raises IndexOutOfRangeException.
    ''' </summary>
    Public Function GetCommandText(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandText
        Return m_CommandTexts(i)
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
        Return m_CommandToolTips(i)
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
        Return m_CommandStatusTexts(i)
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
        Return m_CommandGroups(i)
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
        Return m_CommandIcons(i)
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle
        Return m_CommandStyles(i)
    End Function

    Public Function GetHelpContext(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
        ' The help context is the index shifted by one, so command 0 gets context 1.
        Return i + 1   ' Dummy
    End Function

    Public Function GetHelpFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
        ' Returns the same file for every index: whatever SetHelpFile stored last, or empty by
        ' default.
        Return _HelpFile
    End Function

    Public Sub SetHelpFile(ByVal HelpFile As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
        _HelpFile = HelpFile

        If _IsInitialized Then
        End If

    End Sub

    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.StartCommand
        ' A locked tool, an index of 1 or more, or a missing document ends the call with no effect
        ' beyond the message; the document is not passed on.
        If Not m_CommandsUnlocked Then Exit Sub
        If CmdIndex >= MY_TOOL_COMMAND_COUNT Then Exit Sub

        If SEDocument Is Nothing Then
            MsgBox("Keine Referenz auf SE Dokument")
            Exit Sub
        End If

        ' The object is reused across calls, but the application and NLS are reassigned each time
        ' so they reflect the latest InitializeToolEx.
        If m_MyCommand Is Nothing Then m_MyCommand = New ToolCommands()

        m_MyCommand.SEApplication = m_SEApplication
        m_MyCommand.m_NLS = m_Nls

        m_MyCommand.StartCommand(CmdIndex)

    End Sub

    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
        ' Returns the same value, 1, for every index.
        Return 1
    End Function

    ''' <summary>
    ''' Returns a collection of commands that should be visible in a particular environment.
    ''' </summary>
    ''' <param name="EnvCatid">The Environment CATID to examine.</param>
    ''' <returns>A Collection of command indexes.</returns>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetEnvironmentCommands
        Dim RC As System.Collections.ObjectModel.Collection(Of Integer) = Nothing

        ' Linear scan in which the first matching CATID wins; the returned collection is the
        ' stored instance, so a caller that changes it also changes later lookups, and an unknown
        ' CATID gives Nothing.
        For EnvIdx As Integer = 0 To m_Environments.Length - 1
            If EnvCatid.ToLower = m_Environments(EnvIdx).EnvCatid Then
                RC = m_Environments(EnvIdx).CommandIdxs
                Exit For
            End If
        Next

        Return RC
    End Function
    ''' <summary>
    ''' Compares only the text before the first dot of the host's version string, converted with
    ''' CInt, against TestVersion; a TestVersion of 0 returns False at once.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, TestVersion As Integer) As Boolean

        Dim RC As Boolean = False
        Dim myVersions() As String
        Dim SEVersion As Integer

        If TestVersion = 0 Then Exit Function

        If Application Is Nothing Then
            RC = False
        Else

            myVersions = Application.Version.Split("."c)
            SEVersion = CInt(myVersions(0))

            RC = SEVersion = TestVersion
        End If

        CheckSEVersion = RC

    End Function

    ''' <summary>
    ''' Points NLS at the language source found from the application directory, then sets the
    ''' culture, and tries en-US if NLS reports an error. The returned culture is whatever NLS now
    ''' holds; InitializeToolEx treats an empty result as an error.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        m_Nls.LangFilePath = ""
        m_Nls.AppName = "GenTol"

        'Angabe Sprachdatei-Pfad
        m_Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)

        'create property
        m_Nls.Language = Culture
        If Not m_Nls.LastError = "" Then m_Nls.Language = "en-US"

        Return m_Nls.Language
    End Function

    ''' <summary>
    ''' Codes 1, 2 and 3 map to missing-key, substitution and value messages, and any other nonzero
    ''' code shows an empty message. In every nonzero case FoundError becomes true and is never
    ''' reset here, so errors accumulate over a run of lookups.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim Msg As String = ""

        If Not RC = 0 Then
            Select Case RC

                Case 1
                    Msg = "Key: " & Tip & " " & "not found"

                Case 2
                    Msg = "Substitute error: " & Tip

                Case 3
                    Msg = "Value error: " & Tip
            End Select

            MsgBox(Msg, MsgBoxStyle.Exclamation, "GenTol")
            FoundError = True
        End If

    End Sub


End Class
