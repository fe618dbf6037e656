' Builds and runs the tool's command set for the Solid Edge add-in host. The constructor builds
' one CommandInfo and wires its step controller. The command's caption, tooltip, group, icon,
' style and status text come from the language file under the Cmd1.* keys. It also maps six
' environment CATIDs to that command. StartCommand ends any started SECommand before creating a
' new one, so at most one command held here is started at a time. GetActivation decides from the
' active document type whether the command is enabled. SetFormMode and GetCurrentLocation move a
' form between floating and docked in the Solid Edge window, sharing the TopDelta and LeftDelta
' offsets between calls.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports SolidEdgeConst = SolidEdgeFramework_VALRETIA.SolidEdgeConstants
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.SolidEdge
Imports VALRETIA.Framework

''' <summary>
''' This interface is used by the application to create commands. Commands can be called from:
'''    - Menues
'''    - Toolbars
'''    - Command explorer in Solid Edge
''' </summary>
''' <remarks></remarks>
Friend Class ToolCommands

    ''' <summary>
    ''' Indexed by command id: StartCommand bounds-checks against its Count, and VALRETIATool reads
    ''' captions from it through CommandInfos.
    ''' </summary>
    Private _ToolCommands As List(Of CommandInfo)
    Private _Environments As List(Of EnvCommands)
    ''' <summary>
    ''' _RunningCommand is the command last started. _PreviousCommand receives a command while it is
    ''' being terminated; TerminateRunningCommand clears it afterwards, StartCommand leaves it set.
    ''' </summary>
    Private _RunningCommand As SECommand = Nothing
    Private _PreviousCommand As SECommand = Nothing

    Private _HelpFile As String
    Private _TestActivation As Boolean


#Region "Initialization of Tools"
    Private Function InitCommandList() As List(Of CommandInfo)

        Dim FoundError As Boolean = False
        Dim NewCommandList As New List(Of CommandInfo)
        Dim NewCommand As CommandInfo

        ' With TestActivation True, GetActivation checks the active document instead of enabling
        ' every command.
        TestActivation = True

        ' Creates exactly one command, index 0, so its language keys all start with Cmd1.
        For Ix = 0 To 0
            NewCommand = New CommandInfo(Ix, Me)

            With NewCommand
                .CommandText = GetLangText(Ix, "cmdText", FoundError)
                .CommandToolTip = GetLangText(Ix, "CmdToolTip", FoundError)
                .CommandGroup = GetLangText(Ix, "CmdGroup", FoundError)
                .CommandIcon = GetLangText(Ix, "CmdIcon", FoundError)
                .CommandStyle = GetLangInt(Ix, "CmdStyle", FoundError)
                .CommandStatusText = GetLangText(Ix, "CmdStatusText", FoundError)
            End With
            NewCommandList.Add(NewCommand)
        Next

        ' The list holds only one entry, so CmdInfo.ExportERP must be 0 to index it.
        ' RunAndTerminate and a fresh CmdStepController are set before ToolComand_ExportERP
        ' registers the command's step delegates on that controller.
        NewCommandList(CmdInfo.ExportERP).RunAndTerminate = True
        NewCommandList(CmdInfo.ExportERP).ToolSteps = New CmdStepController()
        ToolComand_ExportERP.InitStepDelegates(NewCommandList(CmdInfo.ExportERP).ToolSteps)

        Return NewCommandList

    End Function

    Private Function GetLangText(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As String
        Dim RC As Integer
        Dim Tip As String
        Dim LangValue As String

        ' Builds the language key from the one-based command number, e.g. index 0 and name CmdIcon
        ' give Cmd1.CmdIcon.
        Tip = String.Format("Cmd{0}.{1}", (index + 1).ToString(), name)
        LangValue = ToolBase.GetNLString(Tip, RC)
        ' Or keeps an earlier error: once FoundError is True, no later successful lookup resets
        ' it.
        FoundError = FoundError Or ShowLangFileError(RC, Tip)
        Return LangValue
    End Function

    Private Function GetLangInt(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As Integer
        Dim RC As Integer
        Dim Tip As String
        Dim LangValue As Integer

        Tip = String.Format("Cmd{0}.{1}", (index + 1).ToString(), name)
        LangValue = ToolBase.GetNLInt(Tip, RC)
        FoundError = FoundError Or ShowLangFileError(RC, Tip)
        Return LangValue
    End Function

    ''' <summary>
    ''' Returns False only for RC 0; any other code shows a message box and returns True. A code
    ''' other than the three listed leaves Txt empty, so the box has no text.
    ''' </summary>
    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String)

        Dim Txt As String
        Dim FoundError = False

        Txt = ""
        Select Case RC
            Case 0
                Return FoundError
            Case Text.NLS.NLERR_NO_STRING
                Txt = "Key: " & Tip & " not found"
            Case Text.NLS.NLERR_NO_INSERT_VALUE
                Txt = "Substitute error: " & Tip
            Case Text.NLS.NLERR_NO_VALID_NUMBER
                Txt = "Value error: " & Tip
        End Select

        MsgBox(Txt, MsgBoxStyle.Exclamation, "ExpERP")
        FoundError = True

        Return FoundError
    End Function

#End Region
#Region "Linkage between Toolmanager and commandsteps, which also are usable for macros"

#End Region

    ''' <summary>
    ''' Both lists are built once here; callers get the same instances through CommandInfos and
    ''' Environments.
    ''' </summary>
    Public Sub New()
        _ToolCommands = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub

    Friend ReadOnly Property CommandInfos() As Generic.List(Of CommandInfo)
        Get
            Return _ToolCommands
        End Get
    End Property

    Friend ReadOnly Property Environments() As Generic.List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property

    ''' <summary>
    ''' Each entry maps a lowercased environment CATID to the command ids offered there, and all six
    ''' list only the ExportERP command. VALRETIATool.GetEnvironmentCommands lowercases its argument
    ''' before comparing, which makes the lookup case-insensitive.
    ''' </summary>
    Private Function InitEnvironmentList() As System.Collections.Generic.List(Of EnvCommands)
        Dim Environments As New Generic.List(Of EnvCommands)

        'Part environment
        Environments.Add(New EnvCommands() With {.Catid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower(), _
                                   .CommandIDs = New Collections.ObjectModel.Collection(Of Integer) From {CmdInfo.ExportERP}})

        'Draft Environment
        Environments.Add(New EnvCommands() With {.Catid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower(), _
                                   .CommandIDs = New Collections.ObjectModel.Collection(Of Integer) From {CmdInfo.ExportERP}})

        'Assy Environment
        Environments.Add(New EnvCommands() With {.Catid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower(), _
                                   .CommandIDs = New Collections.ObjectModel.Collection(Of Integer) From {CmdInfo.ExportERP}})

        'SM Environment
        Environments.Add(New EnvCommands() With {.Catid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower(), _
                                       .CommandIDs = New Collections.ObjectModel.Collection(Of Integer) From {CmdInfo.ExportERP}})

        'OpenGL Environment
        Environments.Add(New EnvCommands() With {.Catid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower(), _
                                       .CommandIDs = New Collections.ObjectModel.Collection(Of Integer) From {CmdInfo.ExportERP}})

        'CmdCenter Environment 
        Environments.Add(New EnvCommands() With {.Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower(), _
                                       .CommandIDs = New Collections.ObjectModel.Collection(Of Integer) From {CmdInfo.ExportERP}})

        Return Environments

    End Function

    ''' <summary>
    ''' Get the running command
    ''' </summary>
    Friend ReadOnly Property CurrentCommand As SECommand
        Get
            ' Returns the running command only while IsStarted is True; a command whose IsStarted
            ' is False reads as Nothing.
            If _RunningCommand Is Nothing = False Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The Solid Edge Version maintenance pack number
    ''' </summary>
    ''' <returns>The highest maintenance pack number of the installed Solid Edge Version</returns>
    ''' <remarks>Not exposed in the Interface</remarks>
    Public ReadOnly Property SolidEdgeMaintenancePack As Integer
        Get
            ' Uses the application stored by VALRETIATool, so it needs InitializeToolEx to have
            ' received one.
            Return ToolBase.GetSEMPVersion(VALRETIATool.SEApplication)
        End Get
    End Property

    ''' <summary>
    ''' The help filename with complete path 
    ''' </summary>
    Public Property HelpFile As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            _HelpFile = value
        End Set
    End Property

    ''' <summary>
    ''' Test activation of commands
    ''' </summary>
    ''' <remarks>Not exposed in the Interface</remarks>
    Public Property TestActivation As Boolean
        Get
            Return _TestActivation
        End Get
        Set(value As Boolean)
            _TestActivation = value
        End Set
    End Property

    ''' <summary>
    ''' The main tool interface function starting a tool command
    ''' </summary>
    ''' <param name="CmdID"></param>
    ''' <remarks></remarks>
    Public Sub StartCommand(ByVal CmdID As Integer)
        ' Rejects ids outside 0 to Count - 1 with a message; with one command only 0 passes.
        If (CmdID < 0) Or (CmdID > _ToolCommands.Count - 1) Then
            MsgBox("command not implemented " & CmdID.ToString)
            Exit Sub
        End If

        'a command is already started
        If _RunningCommand Is Nothing = False Then
            ' Only a started command is shut down: its first dialog is hidden, then
            ' _RunningCommand is cleared before TerminateCommand runs, so CurrentCommand already
            ' returns Nothing during termination. A command that exists but is not started is
            ' simply replaced.
            If _RunningCommand.IsStarted = True Then
                If _RunningCommand.TCommandInfo.HasDialog Then
                    _RunningCommand.TCommandInfo.Dialogs(0).Hide()
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
            End If
        End If

        _RunningCommand = New SECommand

        _RunningCommand.StartCommand(_ToolCommands(CmdID))

    End Sub

    ''' <summary>
    ''' Allow to get the termination state set from the Tools menu item 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TerminateRunningCommand()
        If _RunningCommand Is Nothing = False Then
            If _RunningCommand.IsStarted Then
                ' The message only warns; termination of the running command goes ahead either
                ' way.
                If Not _PreviousCommand Is Nothing AndAlso _PreviousCommand.IsStarted Then
                    MsgBox("Error command is still running")
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing

                _PreviousCommand.TerminateCommand()
                _PreviousCommand = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the activation state for a command
    ''' </summary>
    ''' <param name="CmdId"></param>
    ''' <param name="SEAppl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer

        ' When TestActivation is False, every id, known or not, reports Enabled.
        If TestActivation = False Then
            Return CmdStatus.Enabled
        End If

        Select Case CmdId
            Case CmdInfo.ExportERP
                ' Assembly, part and sheet metal documents always enable the export.
                If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument _
                   Or SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument _
                    Or SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Then
                    Return CmdStatus.Enabled
                End If

                ' A draft enables it only when it links to at least one model, e.g. a drawing with
                ' two model links is Enabled and one with none is Disabled.
                If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then

                    Dim oModLinks As ModelLinks = Nothing

                    ' If reading the links throws, Exit Function returns the Integer default 0.
                    ' The Finally releases the COM object on every path, including the Returns
                    ' inside the Try.
                    Try
                        oModLinks = CType(SEAppl.ActiveDocument, DraftDocument).ModelLinks
                        If oModLinks.Count > 0 Then
                            Return CmdStatus.Enabled
                        Else
                            Return CmdStatus.Disabled
                        End If

                    Catch ex As Exception
                        Exit Function
                    Finally
                        ToolBase.ReleaseCOM(oModLinks)
                    End Try

                End If

                ' Reached for other document types. An id with no Case falls out of the Select and
                ' returns 0.
                Return CmdStatus.Disabled

        End Select

    End Function


    ''' <summary>
    ''' toggle between modeless form and Solid Edge form
    ''' </summary>
    ''' <param name="ThisForm"></param>
    ''' <param name="SEAppl"></param>
    ''' <param name="Change"></param>
    ''' <param name="FrmLeft"></param>
    ''' <param name="FrmTop"></param>
    ''' <remarks></remarks>
    Public Sub SetFormMode(ByRef ThisForm As Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, _
                           ByVal Change As Boolean, ByVal FrmFloating As Boolean, _
                           ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        ' Floating places the form in screen coordinates. Change means the form's current position
        ' replaces the stored FrmLeft and FrmTop.
        If FrmFloating Then
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If
            ' SetParent with 0 makes the form a top-level window again.
            SetParent(ThisForm.Handle, 0)
            GetFormScreenPosition(FrmLeft, FrmTop)
            ' (0, 0), also the off-screen marker from GetFormScreenPosition, is replaced by
            ' FORM_DEF_X 10 and FORM_DEF_Y 120.
            If FrmLeft = 0 And FrmTop = 0 Then
                FrmLeft = ToolPrivateProperties.FORM_DEF_X
                FrmTop = ToolPrivateProperties.FORM_DEF_Y
            End If
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
        Else

            ' Docked makes the form a child of the Solid Edge main window; without an application
            ' object nothing changes.
            If SEAppl Is Nothing = False Then
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                SetParent(ThisForm.Handle, SEAppl.hWnd)
                ' On a plain restore, the stored position is checked against the application
                ' window and replaced by the defaults when it lies outside.
                If Change = False Then
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = ToolPrivateProperties.FORM_DEF_X
                        FrmTop = ToolPrivateProperties.FORM_DEF_Y
                    End If
                End If

                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft

                ' Records how far the form's reported position differs from the one just assigned;
                ' GetCurrentLocation adds these deltas back when saving a docked position.
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left
                If Change Then
                    ' The local names are swapped: xPos holds the top and yPos the left, and they
                    ' go to GetFormAppPosition's yPos and xPos parameters, so the check still
                    ' compares left with left.
                    Dim xPos As Integer = FrmTop + TopDelta
                    Dim yPos As Integer = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, yPos, xPos)
                    If yPos = 0 And xPos = 0 Then
                        yPos = ToolPrivateProperties.FORM_DEF_X
                        xPos = ToolPrivateProperties.FORM_DEF_Y
                    End If
                    ThisForm.Top = xPos
                    ThisForm.Left = yPos
                    ' The final position goes back through the ByRef parameters so the caller can
                    ' store it.
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Get the current form location
    ''' </summary>
    ''' <param name="ThisForm"></param>
    ''' <param name="FrmFloating"></param>
    ''' <param name="FrmLeft"></param>
    ''' <param name="FrmTop"></param>
    ''' <remarks></remarks>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, _
                                    ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        ' A floating form reports its own position; a docked one adds TopDelta and LeftDelta from
        ' the last SetFormMode call.
        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub

    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        Dim rct As RECT
        ' GetWindowRect returns 0 on failure, giving an empty rectangle that GetFormAppPosition
        ' treats as no window. Otherwise the corners become a size, e.g. Left 100, Top 50, Right
        ' 900, Bottom 650 give an 800 by 600 rectangle at (100, 50).
        If GetWindowRect(WinHandle, rct) = 0 Then
            Return New Rectangle
        Else
            Return New Rectangle(rct.Left, rct.Top, rct.Right - rct.Left, rct.Bottom - rct.Top)
        End If
    End Function

#Region "private functions"
    ''' <summary>
    ''' Field order Left, Top, Right, Bottom matches the Win32 RECT layout that GetWindowRect fills.
    ''' </summary>
    Public Structure RECT  'CoOrdinate structure
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    Private Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    ''' <summary>
    ''' Set by SetFormMode when docking and read by GetCurrentLocation; both start at 0.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer

    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)

        Dim checkpoint As System.Drawing.Point
        Dim Found As Boolean

        ' A position that lies on no attached screen is reset to (0, 0), which callers replace
        ' with the default position.
        checkpoint = New Point(xPos, yPos)
        Found = False
        For Each scrn As Screen In Screen.AllScreens
            If scrn.Bounds.Contains(checkpoint) Then
                Found = True
            End If
        Next
        If Found = False Then
            xPos = 0 : yPos = 0
        End If
    End Sub

    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)

        Dim WinRect As Rectangle
        Dim DMSRect As Rectangle
        Dim checkpoint As System.Drawing.Point

        WinRect = GetWindowRectangle(oApp.hWnd)
        ' Tests a point offset 4 right and 65 down from the stored position, taken relative to the
        ' window's top-left corner, against the window shrunk by 10 in width and height. E.g. a
        ' window at (100, 50) sized 800 by 600 and a stored (10, 120) give the point (114, 235),
        ' inside the 790 by 590 area, so the position is kept.
        checkpoint = New Point(xPos + 4 + WinRect.Left, yPos + 65 + WinRect.Top)
        ' An empty rectangle means GetWindowRect failed, so the position is reset.
        If WinRect.Width = 0 And WinRect.Height = 0 Then
            xPos = 0 : yPos = 0
        Else
            If WinRect.Width > 10 Then WinRect.Width = WinRect.Width - 10
            If WinRect.Height > 10 Then WinRect.Height = WinRect.Height - 10
            If WinRect.Contains(checkpoint) = False Then
                xPos = 0 : yPos = 0
            End If

        End If
        WinRect = New Rectangle()
        checkpoint = New Point()
    End Sub
#End Region

#Region "interface to ToolBase library not visible in Tool Interface"

#End Region

End Class
