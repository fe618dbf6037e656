' Loads and saves the ExpERP settings through a ProgramOptions instance. Per-user private
' properties are kept as XML under the user's application data folder. Optional global output and
' transfer options are read from ExpERP.xml in the folder given to the constructor. The
' constructor runs InitProfiles once: it sets up the private defaults first, and then loads and
' validates the global options only if a global folder is set and the file exists. Callers check
' HasGlobalPrefs and GlobalPrefsError before using PrefsOutput or PrefsTransfer, which stay
' Nothing when no global file was loaded.
Imports VALRETIA.Framework.Config
Imports VALRETIA.Framework.Text

Friend Class MyProgramOptions
   ''' <summary>
   ''' The class's own private MY_NAME, not the module-level constant, is in scope here, so the
   ''' options are created under the name "ExpERP".
   ''' </summary>
   Private _Options As New ProgramOptions(MY_NAME)
   Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

   Friend Const GLOBAL_CONFIG_FILE_NAME As String = "ExpERP.xml"

   Private _Localization As NLS
   Private _PrivateConfig As ToolPrivateProperties
   Private _GlobalOutputConfig As OutputOptions
   Private _GlobalTransferConfig As TransferOptions

   ''' <summary>
   ''' Stays False unless the global file was found, initialized and passed ValidateGlobalOptions.
   ''' _GlobalPrefsError then holds the reason it failed, or stays empty when no global folder was
   ''' given.
   ''' </summary>
   Private _GlobalPrefFound As Boolean = False
   Private _GlobalPrefsError As String = ""

   Private _GlobalPath As String

   Private Const MY_NAME As String = "ExpERP"

   Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
   Private Const PRIVATE_CONFIG_FILE_NAME As String = "ExpERP.xml"

   Friend Property GlobalPath() As String
      Get
         Return _GlobalPath
      End Get
      Set(ByVal value As String)
         _GlobalPath = value
      End Set
   End Property
   Friend ReadOnly Property PrivateConfig() As ToolPrivateProperties
      Get
         Return _PrivateConfig
      End Get
   End Property
   Friend ReadOnly Property PrefsOutput() As OutputOptions
      Get
         Return _GlobalOutputConfig
      End Get
   End Property
   Friend ReadOnly Property PrefsTransfer() As TransferOptions
      Get
         Return _GlobalTransferConfig
      End Get
   End Property
   Friend ReadOnly Property HasGlobalPrefs() As Boolean
      Get
         Return _GlobalPrefFound
      End Get
   End Property
   Friend ReadOnly Property GlobalPrefsError() As String
      Get
         Return _GlobalPrefsError
      End Get
   End Property
   Friend ReadOnly Property GlobalPrefsFilename() As String
      Get
         Return _Options.GlobalFileName
      End Get
   End Property
   Friend ReadOnly Property PrivatePrefsFilename() As String
      Get
         Return _Options.PrivateFileName
      End Get
   End Property

   Public Sub New(ByVal GPath As String)
      GlobalPath = GPath
      InitProfiles()
   End Sub
   ''' <summary>
   ''' With this overload LocalText looks texts up in Loc; the first overload leaves _Localization
   ''' as Nothing, so the built-in default texts are used.
   ''' </summary>
   Public Sub New(ByVal GPath As String, ByVal Loc As NLS)
      _Localization = Loc
      GlobalPath = GPath
      InitProfiles()
   End Sub

   ''' <summary>
   ''' If the private settings are still not initialized after reading, the private file is deleted,
   ''' regenerated with defaults and read again, so the user continues with factory settings.
   ''' </summary>
   Public Sub ReadMyUserChanges()
      _Options.ReadUserChanges()
      If Not _Options.PrivateInitialized Then
         IO.File.Delete(_Options.PrivateFileName)
         _Options.InitializePrivate()    'generates defaults
         _Options.ReadUserChanges()      'read factory default
      End If
   End Sub
   Public Sub SaveMyUserChanges()
      _Options.SaveUserChanges()
   End Sub
   Private Sub InitProfiles()
      _Options.GlobalOptType = ProgramOptions.OptTypeGlobal.OptTypeXML
      _Options.PrivateOptType = ProgramOptions.OptTypePrivate.OptTypeXML
      _PrivateConfig = New ToolPrivateProperties
      _Options.PrivatePath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
      _Options.AddPrivateOption(_PrivateConfig)
      _Options.InitializePrivate()    'generates defaults if not existing

      ' An empty GlobalPath skips global loading entirely, leaving HasGlobalPrefs False with no
      ' error text.
      If GlobalPath <> "" Then
         _Options.GlobalFileName = GlobalPath & "\" & GLOBAL_CONFIG_FILE_NAME
         If IO.File.Exists(_Options.GlobalFileName) Then
            Try
               _GlobalOutputConfig = New OutputOptions
               _GlobalTransferConfig = New TransferOptions
               ' Both option objects are registered before InitializeGlobal runs. GlobalError is
               ' copied before validation, so a non-empty load error also makes
               ' ValidateGlobalOptions return False even when all fields are valid.
               _Options.AddGlobalOption(_GlobalOutputConfig)
               _Options.AddGlobalOption(_GlobalTransferConfig)
               _Options.InitializeGlobal(False)
               _GlobalPrefsError = _Options.GlobalError
               _GlobalPrefFound = _Options.GlobalInitialized
               If _GlobalPrefFound Then _GlobalPrefFound = ValidateGlobalOptions()
            Catch ex As Exception
               _GlobalPrefsError = LocalText("Preferences.DataError", "Error in data: {0}", ex.Message)
               logger.Fatal(_GlobalPrefsError)
            End Try
         Else
            _GlobalPrefsError = LocalText("Preferences.NoPreferenceFile", "Preferences not found")
         End If
      End If
   End Sub

   ''' <summary>
   ''' Checks stop at the first failure and write its reason into _GlobalPrefsError: the target
   ''' directory must exist, at least one element field is needed, and structure fields are needed
   ''' only when OutputGeneralMode is non-zero. Example: mode 0 with no structure fields passes,
   ''' while mode 1 with none fails with "No Structure fields defined".
   ''' </summary>
   Private Function ValidateGlobalOptions() As Boolean
      Dim OptOut As OutputOptions = _GlobalOutputConfig

      'check out path
      Dim Outpath As String
      Try
         Outpath = OptOut.TargetPath
         If Not IO.Directory.Exists(Outpath) Then
            _GlobalPrefsError = String.Format("Target Path not found: {0}", Outpath)
            Return False
         End If
      Catch ex As Exception
         _GlobalPrefsError = String.Format("Error in Target Path : {0}", Outpath)
      End Try
      ' Also catches an error text left by InitializeGlobal or by the catch above.
      If _GlobalPrefsError <> "" Then
         Return False
      End If
      OptOut = Nothing

      Dim RanOpts As TransferOptions = _GlobalTransferConfig
      If RanOpts.ElementFields.Count = 0 Then
         _GlobalPrefsError = String.Format("No Element fields defined ")
         Return False
      End If

      If _GlobalOutputConfig.OutputGeneralMode <> 0 Then
         If RanOpts.StructureFields.Count = 0 Then
            _GlobalPrefsError = String.Format("No Structure fields defined ")
            Return False
         End If
      End If

      RanOpts = Nothing
      Return True

   End Function

   ''' <summary>
   ''' When a localization object is set, DefaultText is ignored and the key's localized text is
   ''' returned.
   ''' </summary>
   Private Function LocalText(ByVal MsgKey As String, ByVal DefaultText As String) As String
      If _Localization IsNot Nothing Then
         Return _Localization.GetNLString(MsgKey, 0)
      End If
      Return DefaultText
   End Function

   ''' <summary>
   ''' Without localization, ExText1 fills the {0} slot, e.g. "Error in data: {0}" with "bad value"
   ''' gives "Error in data: bad value".
   ''' </summary>
   Private Function LocalText(ByVal MsgKey As String, ByVal DefaultText As String, ByVal ExText1 As String) As String
      If _Localization IsNot Nothing Then
         Return _Localization.GetNLString(MsgKey, 0, ExText1)
      End If
      Return String.Format(DefaultText, ExText1)
   End Function


End Class
