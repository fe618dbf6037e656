' Builds the command definitions and the host environments they appear in, and owns the single
' running command handler. The constructor resolves the base directory, then builds definitions
' from language resources, then environments. That order is required because InitEnvironmentList
' reads _CommandDefinitions. StartCommand ends any started command before creating and starting a
' fresh handler, TerminateCommand ends the current one, and CurrentCommand exposes it only while
' it is started. GetActivation tells the host whether a command is enabled.
Imports System.Collections.ObjectModel

Friend Class ToolCommands
    Private _BaseDirectory As String
    Private _CommandDefinitions As List(Of CommandDefinition)
    Private _Environments As List(Of EnvCommands)
    Private _RunningCommand As CommandHandler = Nothing
    Private _PreviousCommand As CommandHandler = Nothing
    Private _HelpFile As String
    Private _TestActivation As Boolean

    'add, delete or change commands here
    Private Function InitCommandList() As List(Of CommandDefinition)
        Dim FoundError As Boolean = False
        Dim CmdDefinitions As New List(Of CommandDefinition)

        ' With TestActivation True, GetActivation checks each id instead of enabling every
        ' command.
        TestActivation = True
        'Create the list of commands
        Dim CDef As CommandDefinition
        For i = 0 To [Enum].GetValues(GetType(ECommandId)).Length - 1
            CDef = New CommandDefinition(i)
            With CDef
                'Comand Texts and tooltips where save in language depending resource folder
                .CommandText = GetLangText(CDef, "CmdText", FoundError)
                .CommandToolTip = GetLangText(CDef, "CmdToolTip", FoundError)
                .CommandGroup = GetLangText(CDef, "CmdGroup", FoundError)
                .CommandIcon = GetLangText(CDef, "CmdIcon", FoundError)
                .CommandStyle = GetLangInt(CDef, "CmdStyle", FoundError)
                .CommandStatusText = GetLangText(CDef, "CmdStatusText", FoundError)
            End With
            CmdDefinitions.Add(CDef)
        Next
        ' Indexing by the enum value works because definitions were added in enum order from 0.
        ' Cmd1 keeps running after start, uses the single-step form behavior and opens a
        ' ModelsAndDrafts dialog.
        CmdDefinitions.Item(ECommandId.Cmd1).RunAndTerminate = False
        CmdDefinitions.Item(ECommandId.Cmd1).Behavior = New ToolBehavior_OneStepUseForm
        CmdDefinitions.Item(ECommandId.Cmd1).DialogTypes.Add(GetType(ModelsAndDrafts))
        CmdDefinitions.Item(ECommandId.Cmd1).DoDialog = True

        Return CmdDefinitions
    End Function
    Private Function InitEnvironmentList() As List(Of EnvCommands)
        Dim ENv As New List(Of EnvCommands)
        ' With no command definitions the list stays empty and no environment gets the command;
        ' otherwise all five category ids get Cmd1.
        If _CommandDefinitions.Count > 0 Then

            ENv.Add(New EnvCommands With {.Catid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower, .CommandIDs = New Collection(Of Integer) From {ECommandId.Cmd1}})
            ENv.Add(New EnvCommands With {.Catid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower, .CommandIDs = New Collection(Of Integer) From {ECommandId.Cmd1}})
            ENv.Add(New EnvCommands With {.Catid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower, .CommandIDs = New Collection(Of Integer) From {ECommandId.Cmd1}})
            ENv.Add(New EnvCommands With {.Catid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower, .CommandIDs = New Collection(Of Integer) From {ECommandId.Cmd1}})
            ENv.Add(New EnvCommands With {.Catid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower, .CommandIDs = New Collection(Of Integer) From {ECommandId.Cmd1}})

        End If

        Return ENv
    End Function

    Private Function GetLangText(CDef As CommandDefinition, name As String, ByRef FoundError As Boolean) As String
        Dim RCode As Integer
        ' The key is the definition's NLS section and the field name joined by a dot, such as
        ' section.CmdText.
        Dim RTip As String = String.Format("{0}.{1}", CDef.CommandNLSSection, name)
        Dim RString As String = VALRETIATool.ToolNls.GetNLString(RTip, RCode)
        FoundError = FoundError Or ShowLangFileError(RCode, RTip)
        Return RString
    End Function
    Private Function GetLangInt(CDef As CommandDefinition, name As String, ByRef FoundError As Boolean) As Integer
        Dim RCode As Integer
        Dim RTip As String = String.Format("{0}.{1}", CDef.CommandNLSSection, name)
        Dim RInt As Integer = VALRETIATool.ToolNls.GetNLInt(RTip, RCode)
        FoundError = FoundError Or ShowLangFileError(RCode, RTip)
        Return RInt
    End Function

    ''' <summary>
    ''' Returns False silently for code 0. Codes 1, 2 and 3 get their own message, any other nonzero
    ''' code shows a box with empty text, and every nonzero code returns True.
    ''' </summary>
    Private Function ShowLangFileError(RC As Integer, Tip As String) As Boolean
        Dim ret As Boolean = False
        Dim msg As String = ""
        If RC <> 0 Then
            If RC = 1 Then
                msg = "Key: " + Tip + " not found"
            ElseIf RC = 2 Then
                msg = "Substitute error: " + Tip
            ElseIf RC = 3 Then
                msg = "Value error: " + Tip
            End If
            MsgBox(msg, MsgBoxStyle.Exclamation, VALRETIAToolInfo.ToolName)
            ret = True
        End If
        Return ret
    End Function
    Friend Sub New()
        _BaseDirectory = GetBaseDirectory(My.Application.Info.DirectoryPath)
        _CommandDefinitions = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub
    Friend ReadOnly Property CommandDefinitions As List(Of CommandDefinition)
        Get
            Return _CommandDefinitions
        End Get
    End Property
    Friend ReadOnly Property Environments As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property
    ''' <summary>
    ''' A handler that exists but is not started, or has finished, gives Nothing.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand As CommandHandler
        Get
            If _RunningCommand IsNot Nothing Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                End If
            End If
            Return Nothing
        End Get
    End Property
    Friend ReadOnly Property BaseDirectory As String
        Get
            Return _BaseDirectory
        End Get
    End Property

    Friend Property HelpFile As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            _HelpFile = value
        End Set
    End Property

    Friend Property TestActivation As Boolean
        Get
            Return _TestActivation
        End Get
        Set(value As Boolean)
            _TestActivation = value
        End Set
    End Property

    Friend Sub StartCommand(ByVal CmdID As Integer)

        ' Only ids 0 to Count-1 are accepted; with the one definition here that is only 0.
        If (CmdID < 0) Or (CmdID > _CommandDefinitions.Count - 1) Then
            MsgBox("command not implemented " + CmdID.ToString)
            Exit Sub
        End If
        If _RunningCommand IsNot Nothing Then
            If _RunningCommand.IsStarted Then
                ' Dialogs are removed only for commands that use a dialog or command bar, and a
                ' failure there is ignored so termination still runs.
                If _RunningCommand.CmdDefinition.DoDialog Or _RunningCommand.CmdDefinition.DoCommandBar Then
                    Try
                        _RunningCommand.RemoveAllDialogs()
                    Catch ex As Exception

                    End Try
                End If
                ' _RunningCommand is cleared before the old handler terminates, so CurrentCommand
                ' returns Nothing during its shutdown.
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing

                _PreviousCommand.TerminateCommand()
            End If
        End If
        ' A handler that exists but never started is simply replaced without being terminated.
        _RunningCommand = New CommandHandler(Me)

        _RunningCommand.StartCommand(_CommandDefinitions.Item(CmdID))
    End Sub

    Friend Sub TerminateCommand()
        If _RunningCommand IsNot Nothing Then
            If _RunningCommand.IsStarted Then
                ' A previous command that is still started only raises a message. Termination of
                ' the current one still goes ahead, and both fields end as Nothing.
                If (_PreviousCommand IsNot Nothing) AndAlso _PreviousCommand.IsStarted Then
                    MsgBox("Error command is still running")
                End If
                _PreviousCommand = _RunningCommand
                ' Unlike in StartCommand, the handler stays in _RunningCommand while it
                ' terminates, so CurrentCommand may still return it if it reports IsStarted.
                _RunningCommand.TerminateCommand()
                _RunningCommand = Nothing
                _PreviousCommand = Nothing
            End If
        End If
    End Sub

    Friend Function GetActivation(CmdId As Integer, SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        If Not TestActivation Then
            'Activate all commands
            Return CommandActivation.ActivateCommand
        End If

        ' An id other than Cmd1 matches no case and falls through, so the function returns the
        ' Integer default 0.
        Select Case CmdId
            Case ECommandId.Cmd1
                Return CommandActivation.ActivateCommand
        End Select
    End Function

End Class
