''' <summary>
''' The License manager's own options, shaped like the tools' MyProgramOptions (e.g. 007's): the
''' per-user settings in ToolPrivateProperties (window positions, table layouts, last licence
''' folder), kept in an XML file under the user's application data.
''' </summary>
Friend Class MyProgramOptions
    Private _Options As New VALRETIA.Framework.Config.ProgramOptions(MY_NAME)
    Private _PrivateConfig As ToolPrivateProperties

    Private Const MY_NAME As String = "Licensing"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    Friend ReadOnly Property PrivateConfig() As ToolPrivateProperties
        Get
            Return _PrivateConfig
        End Get
    End Property

    ''' <summary>
    ''' GPath is the folder of global options; the License manager has none of its own, so only
    ''' the private options are set up.
    ''' </summary>
    Public Sub New(ByVal GPath As String)
        InitProfiles()
    End Sub

    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

    ''' <summary>
    ''' InitializePrivate writes the defaults when the user file does not exist yet.
    ''' </summary>
    Private Sub InitProfiles()
        _Options.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.OptTypeXML
        _PrivateConfig = New ToolPrivateProperties
        _Options.PrivatePath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        _Options.AddPrivateOption(_PrivateConfig)
        _Options.InitializePrivate()
    End Sub
End Class
