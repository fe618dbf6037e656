''' <summary>
''' Wraps the single Solid Edge command object and its events. VALRETIATool keeps one Shared instance and
''' reuses it for every start.
''' </summary>
Friend Class ToolCommands

    ' ------------------------------------------------------------
    ' Eigenschaften, Felder
    ' ===========================================================
    Private _CommandID As Integer = -1

    ' Current Solid Edge command that is executed
    Private WithEvents m_SECommand As SolidEdgeFramework_VALRETIA.Command

    ''' <summary>
    ''' The form is created on the first Activate, reused while the command lives, and disposed in
    ''' Cmd_Terminate.
    ''' </summary>
    Private m_GForm As frmMainGroups

    Private _IsDeactivated As Boolean = False

    ' use ReadOnly properties to secure private variables from unintended change, all writes controlled 
    Friend ReadOnly Property ToolSECommand() As SolidEdgeFramework_VALRETIA.Command
        Get
            Return m_SECommand
        End Get
    End Property


    '---------------------------------------------------
    ' Startet das Kommando (wird von VALRETIATool aufgerufen)
    ' Ruft nur die Methoden des Kommandos auf
    Public Sub StartCommand(ByVal CmdID As Integer)

        _IsDeactivated = False

        ' Without an application no command object is created, and _CommandID becomes -1.
        If VALRETIATool.SEApplication Is Nothing Then
            ' nothing to start
            _CommandID = -1
            Exit Sub
        End If

        ' command for current starting context
        _CommandID = CmdID
        ' Start the command
        m_SECommand = VALRETIATool.SEApplication.CreateCommand(2)

        ' The SE object is started here, but actions executed now and for each new context command is transfered
        m_SECommand.Start()
    End Sub


    '-------------------------------------------------
    ' Terminates the command (is called when command considered closed)
    Public Sub TerminateCommand()
        _IsDeactivated = False

        ' Done is set before the COM reference is released, while the object is still reachable.
        If Not Me.m_SECommand Is Nothing Then
            ' Notify Solid Edge that we are done with the command 
            Me.m_SECommand.Done = True
        End If

        ' If you've Dim'd it WithEvents, you MUST Set it to Nothing!! 
        RalvoVan.ReleaseCOM(Me.m_SECommand)
        Me.m_SECommand = Nothing
    End Sub


    '-------------------------------------------------
    ' Forms sichtbar machen, wenn VALRETIATool Sub UpdateCommandStatus ausführt
    Public Sub FormToTop(ByVal Hide As Boolean)
        ' This does nothing unless a form exists and FormFloating is set. And evaluates both
        ' operands, so the option lookup runs even when there is no form.
        If (m_GForm IsNot Nothing) And VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(RalvoVan.ToolPrivateProperties)).FormFloating Then
            'Visible bestimmen
            If Hide Then
                m_GForm.Hide()
            Else
                ' make and keep form visible after select a command
                m_GForm.Show()  ' use ShowDialog() for modal

                ' Form mithilfe von Trick nach vorn bringen (eigenes bringt meist nichts)
                If m_GForm.DisableFormToTop = False Then
                    ' Switching TopMost on and straight off raises the form once without leaving
                    ' it always on top.
                    m_GForm.TopMost = True
                    m_GForm.TopMost = False
                End If

            End If
        End If
    End Sub


    '---------------------------------------------------
    ' Commando wird aktiviert
    Private Sub Cmd_Activate() Handles m_SECommand.Activate
        ' Zurücksetzen _IsDeactivated für ActiveX Events
        ' If Form is not modal then here we need to show the form again after _IsDeactivated was set
        Try
            ' Only GroupsForm opens a window; any other form type just shows a message.
            If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(RalvoVan.ToolPrivateProperties)).FormType = ToolPrivateProperties.FormTypes.GroupsForm Then
                If m_GForm Is Nothing Then
                    m_GForm = New frmMainGroups
                End If

                ' The command is handed to the form on every activation, because the form may have
                ' been newly created.
                m_GForm.SECmd = m_SECommand

                ' Commando aktivieren und nicht modal
                _IsDeactivated = False
                m_GForm.Show()  ' use ShowDialog() for modal

            Else
                MsgBox("Not implemented")
            End If

        Catch ex As Exception
            ' Exceptions are shown and not rethrown, so the event always returns and
            ' _IsDeactivated is still cleared below.
            MsgBox(ex.Message)
        End Try

        ' Command was activated
        _IsDeactivated = False
    End Sub

    '------------------------------------------------
    ' Command deactivated (hide modeless forms/dialog therefore)
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate
        If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(RalvoVan.ToolPrivateProperties)).FormType = ToolPrivateProperties.FormTypes.GroupsForm Then
            m_GForm.Hide()
        End If
        ' remember we have to process in the Idle Event
        _IsDeactivated = True
    End Sub


    '------------------------------------------------
    ' When command terminates normally (not unexpected in case of a crash, then need to check IsActive in Idle event), close all forms
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate

        ' The order is: close, drop the command reference, dispose, clear. The next Activate then
        ' builds a fresh form.
        If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(RalvoVan.ToolPrivateProperties)).FormType = ToolPrivateProperties.FormTypes.GroupsForm Then
            ' call close for no deeper event
            m_GForm.Close()  ' call close event and later terminate event
            ' Release COM reference to se command object.
            m_GForm.SECmd = Nothing
            ' release all resources because we did not a lot
            m_GForm.Dispose()
            m_GForm = Nothing
        End If

        _IsDeactivated = False
    End Sub


    '-------------------------------------------------------------
    ' Fired when a command has no messages to be processed
    '
    ' Do something here only if there was the notification that we are not active and only show once
    Private Sub Cmd_Idle(ByVal lCount As Integer, ByRef pbMore As Boolean) Handles m_SECommand.Idle
        ' If we are minimized, hide the form.
        ' Otherwise show the form again when there are idle messages.
        ' Visible bestimmen

        If _IsDeactivated = False Then
            ' A window state of 1 hides the form. Otherwise the form is shown only when lCount >
            ' 0; lCount 0 leaves it unchanged.
            If VALRETIATool.SEApplication.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMinimize Then
                FormToTop(True)
            ElseIf lCount > 0 Then
                FormToTop(False)
            Else
                ' nothing needs to be done
            End If
        End If
    End Sub

End Class
