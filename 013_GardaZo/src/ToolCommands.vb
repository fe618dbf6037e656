' Drives one interactive host command and its frmSchweissnaht form. StartCommand reads the user
' options and creates and starts a host command. Assigning that command to the WithEvents field
' routes its Activate, Deactivate, Idle and Terminate events to the handlers below, which call
' InitCommand, ReactivateCommand, DeactivateCommand and TerminateCommand in Weld2D and show, hide
' or dispose the form. _IsStarted and _IsDeactivated tell a first activation from a return after
' deactivation.
Imports SolidEdgeConstants_VALRETIA

Friend Class ToolCommands

    Private m_SEAppl As SolidEdgeFramework_VALRETIA.Application
    Private m_NLS As VALRETIA.Framework.Text.NLS

    Dim _IsDeactivated As Boolean = False
    Dim _IsStarted As Boolean = False
    ''' <summary>
    ''' -1 when no application was set at StartCommand; otherwise the index passed in.
    ''' </summary>
    Dim m_CommandID As Integer = -1 ' <-- used for some UI commands

    Private WithEvents m_SECommand As SolidEdgeFramework_VALRETIA.Command

    Friend m_Form As frmSchweissnaht

#Region " Properties "
    Public Property ToolApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return m_SEAppl
        End Get
        Set(ByVal value As SolidEdgeFramework_VALRETIA.Application)
            m_SEAppl = value
        End Set
    End Property
    Public Property ToolNLS() As VALRETIA.Framework.Text.NLS
        Get
            Return m_NLS
        End Get
        Set(ByVal value As VALRETIA.Framework.Text.NLS)
            m_NLS = value
        End Set
    End Property
#End Region '" Properties "

    '------------------------------------------------------------------------------
    '   Procedure Name   : StartCommand
    '
    Public Sub StartCommand(ByVal CmdID As Integer)
        ' ********************************************************************************************
        'get customer changes.
        ' ********************************************************************************************
        ConfUser.ReadMyUserChanges()
        ' ********************************************************************************************

        If m_SEAppl Is Nothing Then
            ' Without an application no command is created, so none of the event handlers below
            ' can run.
            m_CommandID = -1
            Exit Sub
        Else
            m_CommandID = CmdID
            _IsDeactivated = False
            _IsStarted = False

            ' A fresh command object on each start; the flags are reset first so the coming
            ' Activate counts as a first activation.
            m_SECommand = m_SEAppl.CreateCommand(2)
            m_SECommand.Start()
        End If
    End Sub
    Public Sub FormToTop(ByVal Hide As Boolean)
        If m_Form IsNot Nothing And ConfUser.Config.Floating Then
            If Hide Then
                m_Form.Hide()
                Exit Sub
            Else
                m_Form.Show()
                ' Setting TopMost and clearing it again lifts the form above other windows once
                ' without pinning it there.
                m_Form.TopMost = True
                m_Form.TopMost = False
            End If
        End If
    End Sub
#Region "Command Events "
    Private Sub Cmd_Activate() Handles m_SECommand.Activate
        Try
            If _IsStarted = False Then
                _IsDeactivated = False
            End If
            ' Published before the rest of the activation, since Weld2D reads its messages through
            ' gCmdNLS.
            gCmdNLS = m_NLS

            Call InitCommand(m_SEAppl)
            If m_Form Is Nothing Then m_Form = New frmSchweissnaht
            m_Form.SECmd = m_SECommand
            m_Form.SEAppl = m_SEAppl
            ' ReactivateCommand runs only when a Deactivate has arrived since the last activation.
            If _IsDeactivated Then
                Call ReactivateCommand(m_SEAppl)
                _IsDeactivated = False
            End If
            _IsStarted = True
            m_Form.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''--------------------------------------------------------------------------
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate
        DeactivateCommand(m_SEAppl)
        If m_Form IsNot Nothing Then m_Form.Hide()
        _IsDeactivated = True
    End Sub
    ''--------------------------------------------------------------------------
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate

        ' ***************************************************************************
        ' save user changes
        ' ***************************************************************************
        ConfUser.SaveMyUserChanges()
        ' ***************************************************************************

        Call TerminateCommand(m_SEAppl)
        ' Options are saved and the drawing environment restored before the form is closed; the
        ' form's command and application references are cleared before Dispose.
        gCmdNLS = Nothing
        _IsDeactivated = False
        If m_Form IsNot Nothing Then m_Form.Close()
        _IsStarted = False
        If m_Form IsNot Nothing Then
            m_Form.SECmd = Nothing
            m_Form.SEAppl = Nothing
            m_Form.Dispose()
            m_Form = Nothing
        End If
    End Sub
    ''--------------------------------------------------------------------------
    Private Sub Cmd_Idle(ByVal lCount As Integer, ByRef pbMore As Boolean) Handles m_SECommand.Idle
        ' While the command is deactivated or a step has hidden the form, idle calls leave it
        ' alone; otherwise the form is hidden while the host is minimized and brought forward on
        ' every other idle call.
        If Not _IsDeactivated And Not gIsHiddenByStep Then
            If m_SEAppl.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMinimize Then
                If m_Form IsNot Nothing Then m_Form.Hide()
            Else
                FormToTop(False)
            End If
        End If
    End Sub

#End Region '"Command Events "
End Class
