' Connects the tool to a host command. StartCommand loads user settings and, when an application
' is set, creates and starts a command whose Activate, Deactivate, Terminate and Idle events drive
' the tool's form. Activate creates the form on first use and hands it the command, application
' and NLS object. Deactivate hides the form, Terminate closes and disposes it, and Idle keeps a
' floating form shown or hidden in step with the application window. TerminateCommand saves the
' settings and releases the command; SEApplication must be set before StartCommand for any of this
' to run.
Imports VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeConstants_VALRETIA



Class ToolCommands

    ' Der COM Bezug muss auch hier extern bekannt sein 

    Private m_SEAppl As SolidEdgeFramework_VALRETIA.Application
    Friend m_NLS As Framework.Text.NLS
    ''' <summary>
    ''' Stays -1 when StartCommand runs without an application.
    ''' </summary>
    Private m_CommandID As Integer = -1
    Private WithEvents m_SECommand As Command  ' SolidEdgeFramework.Command
    Private m_Form As frmMain
    Private m_IsDeactivated As Boolean


    ' Oberfläche
    Public Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Set(ByVal Value As SolidEdgeFramework_VALRETIA.Application)
            m_SEAppl = Value
        End Set
        Get
            SEApplication = m_SEAppl
        End Get
    End Property
    Sub StartCommand(ByVal CmdID As Integer)

        ' Load config file
        ReadUserSettings()

        If m_SEAppl Is Nothing Then
            m_CommandID = -1

        Else
            m_CommandID = CmdID
            m_SECommand = m_SEAppl.CreateCommand(2)
            m_IsDeactivated = False

            ' Start the command
            m_SECommand.Start()
        End If

    End Sub
    Sub TerminateCommand()

        ' Konfiguartionsdaten sichern
        SaveUserSettings()

        ' Just in case the command is still running.
        If Not m_SECommand Is Nothing Then
            ' Ends the command if it is still running before its COM reference is released.
            m_SECommand.Done = True
        End If

        ' The command should be done
        ReleaseCOM(m_SECommand)
        m_SECommand = Nothing

    End Sub
    Public Sub FormToTop(ByVal Hide As Boolean)

        ' And evaluates both sides, so Config must exist even without a form; the ReadUserSettings
        ' call in StartCommand provides it.
        If Not m_Form Is Nothing And Config.Data.FormFloating Then
            If Hide Then
                m_Form.Hide()
            Else
                m_Form.Show()
                ' Switching TopMost on and straight off brings the form to the front once without
                ' keeping it above other windows.
                m_Form.TopMost = True
                m_Form.TopMost = False
            End If
        End If

    End Sub

    Private Sub Cmd_Activate() Handles m_SECommand.Activate

        Try

            If m_Form Is Nothing Then
                ' Zuerst eine neue Instanz einrichten
                m_Form = New frmMain
            End If

            'Commandblock setzen
            m_Form.SECmd = m_SECommand

            'Application setzen
            m_Form.SEAppl = m_SEAppl

            m_Form.MainNLS = m_NLS
            m_IsDeactivated = False
            m_Form.Show()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Assumes Activate has already created m_Form; the flag stops Idle from showing the form
    ''' again.
    ''' </summary>
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate

        ' Ausblenden ...
        m_Form.Hide()
        m_IsDeactivated = True

    End Sub
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate

        'Formular schließen und freigeben
        m_Form.Close()
        m_Form.MainNLS = Nothing
        m_Form.SECmd = Nothing
        m_Form.SEAppl = Nothing
        m_Form.Dispose()
        m_Form = Nothing

    End Sub
    Private Sub Cmd_Idle(ByVal lCount As Integer, ByRef pbMore As Boolean) Handles m_SECommand.Idle

        ' While the command is active, a minimised application hides a floating form, and any
        ' other window state shows it and brings it forward on each idle call.
        If m_IsDeactivated Then
            'Do nothing
        Else
            'Falls ein Formular sich selbst hochstuft
            If m_SEAppl.WindowState = SeWindowState.seWindowStateMinimize Then
                FormToTop(True)
            Else
                FormToTop(False)
            End If
        End If

    End Sub

End Class
