' Dialog that shows the global preferences of one add-in tool, with one tab and PropertyGrid per
' preference type, and can save them. The caller sets Tools, ToolKey, MsgNLS, ProgramOptions and
' EditMode, then calls InitForm. InitForm locates the preferences file, decides whether it may be
' edited, loads each type into a ProgramOptions store and checks versions. Grid edits enable Save
' when editing is allowed, and Save rotates backups before writing. The form's bounds are read
' from and written to the host's private config on load and close.
Option Explicit On

Imports System.IO
Imports VALRETIA.Framework.Config
Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework

Friend NotInheritable Class Preferences

#Region "Private Member"

    ''' <summary>
    ''' Host program options; its private config stores this dialog's position and size.
    ''' </summary>
    Private _ProgramOptions As MyProgramOptions
    Private _Tools As SEAddinTools
    Private _ToolKey As Integer
    Private _EditMode As Boolean
    Private _MsgNLS As NLS
    ''' <summary>
    ''' Option store for the tool's preferences, created in DoInitForm; it holds them as private
    ''' options when saving is enabled and as global options otherwise.
    ''' </summary>
    Private _ToolOptions As ProgramOptions
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' Whether the loaded file may be edited and saved; it starts from EditMode and is cleared when
    ''' the file lies under the default global preferences path.
    ''' </summary>
    Private _EnableSave As Boolean = False
    Private _ValueWasChanged As Boolean = False

#End Region


#Region "Public Properties"

    Friend Property ProgramOptions() As MyProgramOptions
        Get
            Return _ProgramOptions
        End Get
        Set(ByVal value As MyProgramOptions)
            _ProgramOptions = value
        End Set
    End Property

    Friend Property Tools() As SEAddinTools
        Get
            Return _Tools
        End Get
        Set(ByVal value As SEAddinTools)
            _Tools = value
        End Set
    End Property

    Friend Property ToolKey() As Integer
        Get
            Return _ToolKey
        End Get
        Set(ByVal value As Integer)
            _ToolKey = value
        End Set
    End Property

    Friend ReadOnly Property IsInitialized() As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property

    Friend Property EditMode() As Boolean
        Get
            Return _EditMode
        End Get
        Set(ByVal value As Boolean)
            _EditMode = value
        End Set
    End Property

    Friend Property MsgNLS() As NLS
        Get
            Return _MsgNLS
        End Get
        Set(ByVal value As NLS)
            _MsgNLS = value
        End Set
    End Property

#End Region

#Region "Ctor/Dtor of Form"

    ''' <summary>
    ''' Call this only after Tools, ToolKey, MsgNLS and EditMode are set, since the setup reads all
    ''' of them.
    ''' </summary>
    Friend Sub InitForm()
        DoInitForm()
    End Sub


#End Region

#Region "Event Handling"

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        InitFormPosition()
    End Sub 'Form_Load

    Private Sub Preferences_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Stores the current bounds and passes them through CorrectWindowPositions, then persists
        ' the host's user settings on every close.
        With ProgramOptions.PrivateConfig()
            .PrefsFormTop = Me.Top
            .PrefsFormLeft = Me.Left
            .PrefsFormWidth = Me.Width
            .PrefsFormHeight = Me.Height
            WindowsForms.CorrectWindowPositions(Me, .PrefsFormTop, .PrefsFormLeft, .PrefsFormWidth, .PrefsFormHeight)
        End With
        ProgramOptions.SaveMyUserChanges()
    End Sub

    Private Sub BntAbort_Click(ByVal sender As System.Object, _
     ByVal e As System.EventArgs) _
              Handles BntAbort.Click
    End Sub

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Dim nls As Integer

        ' Nothing is written unless the user confirms; an exception from the backup or the save is
        ' only shown as a message.
        If MsgBox(MsgNLS.GetNLString("Preferences.PrefSaveWarning", nls), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Try
                ' The current file is moved to .bak0 first, so SaveUserChanges writes a fresh file
                ' and the previous one stays recoverable.
                BackupOptionFile(_ToolOptions.PrivateFileName)
                _ToolOptions.SaveUserChanges()
            Catch exc As Exception
                MsgBox(exc.Message, MsgBoxStyle.Exclamation)
            End Try
        End If

    End Sub

#End Region

#Region "Private Procs"

    Private Sub InitFormPosition()
        'Set maximized form position of active screen
        With ProgramOptions.PrivateConfig()
            ' The stored bounds go through CorrectWindowPositions before being applied, the same
            ' step FormClosing runs before storing them.
            WindowsForms.CorrectWindowPositions(Me, .PrefsFormTop, .PrefsFormLeft, .PrefsFormWidth, .PrefsFormHeight)
            Me.Top = .PrefsFormTop
            Me.Left = .PrefsFormLeft
            Me.Width = .PrefsFormWidth
            Me.Height = .PrefsFormHeight
        End With
    End Sub

    Private Sub DoInitForm()
        Dim i As Integer
        Dim and_not_found As Boolean

        Dim curInfo As SEAddinToolInfo

        Dim prefpath As String = ""
     
        Dim found_defprefpath As Boolean
        Dim defprefpath As String

        Dim obj As Object
        Dim option_text As String

        Dim file_version As Integer
        Dim real_version As Integer

        BtnSave.Text = MsgNLS.GetNLString("Preferences.ButtonSave", i)
        BntAbort.Text = MsgNLS.GetNLString("Preferences.ButtonAbort", i)

        BtnSave.Enabled = False
        _IsInitialized = False

        curInfo = Tools.Item(ToolKey)
        Me.Text = MsgNLS.GetNLString("Preferences.PrefTitle", i, curInfo.ToolName)
        ' An empty result is treated as no file found at the global preferences path.
        prefpath = curInfo.ToolGlobalPrefsFile(Tools.GlobalPreferencesPath)

        found_defprefpath = (prefpath <> "")
        If Not found_defprefpath Then
            ' Without a found file, the expected path is still built for display and messages.
            prefpath = Path.Combine(Tools.GlobalPreferencesPath, curInfo.ToolGlobalPrefsFile)
        End If

        ' True when the path lies under the default global preferences path, compared
        ' case-insensitively; a file found there is opened read-only.
        and_not_found = prefpath.ToLower.StartsWith(Tools.DefaultGlobalPreferencesPath.ToLower)

        _ToolOptions = New ProgramOptions(curInfo.ToolShortName)
        _ToolOptions.GlobalOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypeGlobal.OptTypeXML
        _ToolOptions.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.OptTypeXML

        _EnableSave = EditMode

        ' A file found under the default path opens read-only, and one found elsewhere keeps
        ' EditMode. If no file is found, an expected path under the default path only gets a
        ' warning; otherwise the copy in the default folder is used read-only, with a warning if
        ' that copy is missing too.
        If found_defprefpath Then
            If and_not_found Then
                _EnableSave = False
                LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefReadOnly", i, curInfo.ToolGlobalPrefsFile)
            Else
                LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefFound", i, curInfo.ToolGlobalPrefsFile)
            End If
        Else
            If and_not_found Then
                MsgBox(MsgNLS.GetNLString("Preferences.PrefDefaultNotFound", i, prefpath), MsgBoxStyle.Exclamation)
            Else
                defprefpath = prefpath
                prefpath = curInfo.ToolGlobalPrefsFile(Tools.DefaultGlobalPreferencesPath)
                ' The fallback also requires the file to exist on disk, not just a non-empty path.
                found_defprefpath = (prefpath <> "") AndAlso File.Exists(prefpath)
                If found_defprefpath Then
                    MsgBox(MsgNLS.GetNLString("Preferences.PrefNotFound", i, defprefpath), MsgBoxStyle.Exclamation)
                    and_not_found = True
                    _EnableSave = False
                    LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefReadOnly", i, curInfo.ToolGlobalPrefsFile)
                Else
                    prefpath = Path.Combine(Tools.GlobalPreferencesPath, curInfo.ToolGlobalPrefsFile)
                    MsgBox(MsgNLS.GetNLString("Preferences.PrefDefaultNotFound", i, prefpath), MsgBoxStyle.Exclamation)
                End If
            End If
        End If

        LblPrefPath.Text = prefpath
        BtnSave.Enabled = _EnableSave

        ' Editable mode uses the global preferences folder as the private location, which is the
        ' side BtnSave_Click backs up and saves; read-only mode loads the file as a global option
        ' file.
        If found_defprefpath Then
            If _EnableSave Then
                _ToolOptions.PrivatePath = Tools.GlobalPreferencesPath
            Else
                _ToolOptions.GlobalFileName = prefpath
            End If

            option_text = ""
            ' Tabs are rebuilt from scratch on each call.
            TabControl1.TabPages.Clear()
            For i = 0 To curInfo.ToolGlobalPrefTypes.Count - 1
                ' A type that cannot be constructed gets no tab and no option entry, and the loop
                ' moves on to the next type.
                Try
                    obj = Activator.CreateInstance(curInfo.ToolGlobalPrefTypes(i))
                Catch exc As Exception
                    obj = Nothing
                End Try
                If Not obj Is Nothing Then
                    If _EnableSave Then
                        _ToolOptions.AddPrivateOption(obj)
                    Else
                        _ToolOptions.AddGlobalOption(obj)
                    End If

                    TabControl1.TabPages.Add(curInfo.ToolGlobalPrefNames(i))

                    TabControl1.TabPages(TabControl1.TabPages.Count - 1).Controls.Add(New PropertyGrid)

                    With CType(TabControl1.TabPages(TabControl1.TabPages.Count - 1).Controls(0), PropertyGrid)
                        .Dock = DockStyle.Fill
                        .HelpBackColor = Color.LightBlue
                        .SelectedObject = obj

                        .PropertySort = PropertySort.Categorized
                        AddHandler .PropertyValueChanged, AddressOf PropValueChanged
                    End With
                End If
            Next

            If _EnableSave Then
                ' The store's error text is kept for the read-error message below.
                _IsInitialized = _ToolOptions.InitializePrivate()
                option_text = _ToolOptions.PrivateError
            Else
                _IsInitialized = _ToolOptions.InitializeGlobal(False)
                option_text = _ToolOptions.GlobalError
            End If

            If _IsInitialized Then
                Dim errmsg As String
                Dim actobj As Object

                errmsg = ""

                ' Every type is compared, including ones skipped above, and all mismatches are
                ' collected into one message.
                For i = 0 To curInfo.ToolGlobalPrefTypes.Count - 1
                    If _EnableSave Then
                        actobj = _ToolOptions.GetPrivateOptionByType(curInfo.ToolGlobalPrefTypes(i))
                    Else
                        actobj = _ToolOptions.GetGlobalOptionByType(curInfo.ToolGlobalPrefTypes(i))
                    End If

                    ' The members are late-bound, and the defaults of -1 and -2 differ so that a
                    ' type lacking either member, or a missing object, counts as a mismatch.
                    ' Example: no FilePrefsVersion and a ToolPrefsVersion of 3 gives 3 against -2.
                    real_version = -1
                    Try
                        real_version = actobj.ToolPrefsVersion
                    Catch exc As Exception
                    
                    End Try

                    file_version = -2
                    Try
                        file_version = actobj.FilePrefsVersion
                    Catch exc As Exception

                    End Try

                    If file_version <> real_version Then
                        errmsg = errmsg & MsgNLS.GetNLString("Preferences.PrefWrongVersionInfo", 0, real_version.ToString, file_version.ToString)
                    End If

                Next

                If String.IsNullOrEmpty(errmsg) Then
                    _IsInitialized = True
                Else
                    _IsInitialized = False
                    ' A mismatch marks the form as not initialized and shows the collected lines
                    ' under a header naming the global file.
                    errmsg = MsgNLS.GetNLString("Preferences.PrefWrongVersion", i, _ToolOptions.GlobalFileName) & vbNewLine & errmsg
                    MsgBox(errmsg, MsgBoxStyle.Exclamation)
                End If

            Else
                If found_defprefpath Or and_not_found Then
                    MsgBox(MsgNLS.GetNLString("Preferences.PrefReadError", i, LblPrefPath.Text, option_text), MsgBoxStyle.Exclamation)
                End If
            End If

        End If

    End Sub

    Private Sub PropValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs)

        ' An edit to FilePrefsVersion puts the object's ToolPrefsVersion into the grid's active
        ' editing control, ignores any error, and does not enable Save.
        If e.ChangedItem.Label = "FilePrefsVersion" Then
            Try
                CType(s, PropertyGrid).ActiveControl.Text = CType(s, PropertyGrid).SelectedObject.ToolPrefsVersion
            Catch exc As Exception

            End Try
        Else
            ' Any other edit enables Save, but only when the file was opened as editable.
            _ValueWasChanged = True
            If _EnableSave Then
                BtnSave.Enabled = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Keeps up to ten backups, from .bak0 (newest) to .bak9 (oldest). With .bak0 and .bak1
    ''' present, .bak9 is deleted if it exists, .bak1 becomes .bak2, .bak0 becomes .bak1, and the
    ''' file becomes .bak0.
    ''' </summary>
    Private Sub BackupOptionFile(ByVal Filename As String)
        Dim i As Integer
        Dim bakname As String

        i = 9
        bakname = Filename & ".bak" & i.ToString
        If File.Exists(bakname) Then
            File.Delete(bakname)
        End If
        For i = 8 To 0 Step -1
            bakname = Filename & ".bak" & i.ToString
            If File.Exists(bakname) Then
                File.Move(bakname, Filename & ".bak" & (i + 1).ToString)
            End If
        Next
        ' After the loop, bakname holds the .bak0 name; the file is moved, not copied, so it is
        ' absent until the caller writes it again.
        File.Move(Filename, bakname)
    End Sub


#End Region

End Class
