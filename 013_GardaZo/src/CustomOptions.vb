''' <summary>
''' The tool's per-user options (Config: bead size in mm, form floating and position), kept in the
''' private options file %APPDATA%\VALRETIA\VALRETIA_Tools\Weld2D.xml through ProgramOptions.
''' </summary>
Friend Class CustomOptions
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    ''' <summary>
    ''' Created with the instance, before New runs, so the constructor only configures and loads it;
    ''' every later read or save of Config goes through this one object.
    ''' </summary>
    Private ReadOnly _Options As New VALRETIA.Framework.Config.ProgramOptions(MY_SHORT_NAME)

    ''' <summary>
    ''' ReadOnly and created once, so the object registered in New stays the one the store reads
    ''' into and saves from; callers change its properties, never the reference.
    ''' </summary>
    Friend ReadOnly Property Config As New Weld2DConfig

    Public Sub New()
        _Options.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.OptTypeXML
        ' ApplicationData is the current user's roaming application-data folder, so each Windows
        ' user keeps their own options.
        _Options.PrivatePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        ' Config is registered after the store type and path are set and before InitializePrivate,
        ' the same order the framework example uses.
        _Options.AddPrivateOption(Config)
        _Options.InitializePrivate()
    End Sub

    Public Sub ReadMyUserChanges()
        _Options.ReadUserChanges()
    End Sub

    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub
End Class

''' <summary>The stored values (section Weld2D of the options file).</summary>
Friend Class Weld2DConfig
    <System.ComponentModel.Category("Weld2D"), System.ComponentModel.DisplayName("BeadSize"), System.ComponentModel.Description("Bead size in mm")>
    Public Property BeadSize As Double = 5
    <System.ComponentModel.Category("Weld2D"), System.ComponentModel.DisplayName("FormFloat"), System.ComponentModel.Description("Is formular floating")>
    Public Property Floating As Boolean = True
    <System.ComponentModel.Category("Weld2D"), System.ComponentModel.DisplayName("FormLeft"), System.ComponentModel.Description("Position left")>
    Public Property PositionLeft As Integer = 0
    <System.ComponentModel.Category("Weld2D"), System.ComponentModel.DisplayName("FormTop"), System.ComponentModel.Description("Position top")>
    Public Property PositionTop As Integer = 0
End Class
