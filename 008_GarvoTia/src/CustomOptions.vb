''' <summary>
''' The tool's per-user options (GenTolData: form position, floating, last class), kept in the
''' private options file %APPDATA%\VALRETIA\VALRETIA_Tools\GenTol.xml through ProgramOptions.
''' </summary>
Friend Class CustomOptions
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private ReadOnly _Options As New VALRETIA.Framework.Config.ProgramOptions(MY_SHORT_NAME)

    Friend ReadOnly Property Data As New GenTolData

    Public Sub New()
        _Options.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.OptTypeXML
        _Options.PrivatePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        _Options.AddPrivateOption(Data)
        _Options.InitializePrivate()
    End Sub

    Public Sub ReadMyUserChanges()
        _Options.ReadUserChanges()
    End Sub

    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub
End Class
