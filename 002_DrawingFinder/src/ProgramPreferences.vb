Imports log4net
Imports System.ComponentModel
Imports System.IO
Imports VALRETIA.Framework.Config
Imports PB.Tools.Plant3D
Imports VALRETIATool
Imports System.Xml.Serialization

''' <summary>
''' ContainerClass for the program options
''' </summary>
''' <remarks>Handles global/private options</remarks>
Friend Class MyProgramOptions

#Region "Private variables"

    ' Logger
    Private ReadOnly logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Owns the file names and the registered option objects. Every read and save of
    ''' preferences goes through this object.
    ''' </summary>
    Private _Options As VALRETIA.Framework.Config.ProgramOptions

    Private _PrivateOptions As ToolPrivateOptions
    Private _PrivateCommandBarOptions As ToolCommonCommandBarOptions
    Private _GlobalOptions As ToolGlobalOptions

    ''' <summary>
    ''' Set to True before the global file is loaded and cleared again on a version mismatch.
    ''' GlobalPrefsError reads it together with _GlobalPrefError.
    ''' </summary>
    Private _GlobalPrefFound As Boolean = False
    Private _GlobalPrefError As Boolean = False

    Private _GlobalPath As String

    ' CONST for names
    Private Const MY_NAME As String = "DftMgr"
    Friend Const GLOBAL_CONFIG_FILE_NAME As String = "DftMgr.xml"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_FILE_NAME As String = "DftMgr.xml"

#End Region
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="GPath"></param>
    Public Sub New(ByVal GPath As String)
        ' The option types must be set before InitProfiles registers and initializes the
        ' options. SaveToUserUpgradePath copies GlobalOptType from here.
        _Options = New VALRETIA.Framework.Config.ProgramOptions(MY_NAME) With {
            .GlobalOptType = ProgramOptions.OptTypeGlobal.OptTypeXML,
            .PrivateOptType = ProgramOptions.OptTypePrivate.OptTypeXML
        }
        ' This has to come before InitProfiles, because InitProfiles builds the global file
        ' name from it. An empty path skips global preferences entirely.
        GlobalPath = GPath

        InitProfiles()
    End Sub
#Region "Public properties"
    ''' <summary>
    ''' Get/set property for the path of the global property file
    ''' </summary>
    Friend Property GlobalPath() As String
        Get
            Return _GlobalPath
        End Get
        Set(ByVal value As String)
            _GlobalPath = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for the private config
    ''' </summary>
    Friend Property PrivateConfig() As ToolPrivateOptions
        Get
            Return _PrivateOptions
        End Get
        Set(ByVal value As ToolPrivateOptions)
            ' The old object is kept so it can be unregistered. Setting Nothing clears the
            ' field but leaves the previous object registered with _Options.
            Dim tmp As ToolPrivateOptions = _PrivateOptions
            _PrivateOptions = value
            If _Options IsNot Nothing And _PrivateOptions IsNot Nothing Then
                _Options.RemovePrivateOption(tmp)
                _Options.AddPrivateOption(_PrivateOptions)
            End If
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for the common private commandbar config
    ''' </summary>
    Friend Property CommonCommandBarConfig() As ToolCommonCommandBarOptions
        Get
            Return New ToolCommonCommandBarOptions()
        End Get
        Set(ByVal value As ToolCommonCommandBarOptions)
        End Set
    End Property

    ''' <summary>
    ''' Global tool config
    ''' </summary>
    Friend ReadOnly Property GlobalConfig() As ToolGlobalOptions
        Get
            Return _GlobalOptions
        End Get
    End Property

    ''' <summary>
    ''' Are global prefs found
    ''' </summary>
    Friend ReadOnly Property HasGlobalPrefs() As Boolean
        Get
            Return _GlobalPrefFound
        End Get
    End Property

    ''' <summary>
    ''' Global prefs error text
    ''' </summary>
    Friend ReadOnly Property GlobalPrefsError() As String
        Get
            ' A load error takes precedence over the found flag. _GlobalPrefFound is also
            ' False after a version mismatch, so that case returns the not-found text with the
            ' file name of an existing file.
            If _GlobalPrefError Then
                Return (_Options.GlobalError)
            End If
            If _GlobalPrefFound Then Return ""
            Return "File not found: " & vbCrLf & _Options.GlobalFileName
        End Get
    End Property

    ''' <summary>
    ''' Filename of global prference file
    ''' </summary>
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

    ''' <summary>
    ''' Filename of common private prefence file
    ''' </summary>
    Friend ReadOnly Property PrivateCommonPrefsFilename() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Resolves to the Upgrade folder under ApplicationData\VALRETIA\VALRETIA_Tools. UpgradeGlobalPrefs
    ''' builds the same folder step by step, so keep the two paths in step.
    ''' </summary>
    Friend ReadOnly Property GlobalPrefsUserPath() As String
        Get
            Return Path.Combine(Path.Combine(
                                   System.Environment.GetFolderPath(
                                      System.Environment.SpecialFolder.ApplicationData),
                                   PRIVATE_CONFIG_FILE_SUB_PATH), "Upgrade")
        End Get
    End Property

    Public ReadOnly Property GlobalConfigFilename() As String
        Get
            Return GLOBAL_CONFIG_FILE_NAME
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Read options
    ''' </summary>
    ''' <remarks>also exposed for plant tool plugins</remarks>
    Public Sub ReadMyUserChanges()
        _Options.ReadUserChanges()
        ' File.Delete does not throw when the file is absent. It does throw when the file is
        ' locked or access is denied. The second read loads the freshly initialized defaults,
        ' so the user's private settings are lost.
        If Not _Options.PrivateInitialized Then
            ' Private preferences are old, delete the file and reset to default 
            File.Delete(_Options.PrivateFileName)
            _Options.InitializePrivate()
            _Options.ReadUserChanges()
        End If
    End Sub
    ''' <summary>
    ''' Save all options that changed (are marked dirty)
    ''' </summary>
    ''' <remarks>also exposed for plant tool plugins</remarks>
    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

    ''' <summary>
    ''' Saves the new tool global preferences
    ''' </summary>
    ''' <param name="NewOpt">new prefences file </param>
    ''' <remarks>saves to local user drive save directory 
    ''' <dos>Local\Applications\VALRETIA\VALRETIA_Tools\Upgrade\Plant Tool Addin.xml</dos>
    ''' the newer prferences file will then be copied to
    ''' the location of the original file 
    ''' </remarks>
    Public Sub SaveToUserUpgradePath(ByVal NewOpt As ToolGlobalOptions, ByVal NewVersion As Integer)
        ' Writes NewOpt to the Upgrade folder through a separate ProgramOptions, so the live
        ' _Options and its global file name stay unchanged. If the folder cannot be created, a
        ' message is shown and nothing is written.
        Dim sPath As String = ""

        sPath = GlobalPrefsUserPath
        If Not Directory.Exists(sPath) Then
            Try
                Directory.CreateDirectory(sPath)
            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, VALRETIAToolInfo.ToolName)
                Return
            End Try
        End If

        Dim TmpOptions As VALRETIA.Framework.Config.ProgramOptions = New VALRETIA.Framework.Config.ProgramOptions(MY_NAME) With {
            .GlobalOptType = _Options.GlobalOptType,
            .GlobalFileName = Path.Combine(sPath, GlobalConfigFilename)
        }
        TmpOptions.AddGlobalOption(NewOpt)

        ' Any existing file is renamed with the version as a suffix, for example
        ' DftMgr.xml.Bak2 for NewVersion 2. Saving twice for the same version keeps only the
        ' most recent older file.
        If File.Exists(TmpOptions.GlobalFileName) Then
            ' save current file first so we don't loose settings
            ' first remove last backup file
            Dim bFile As String = TmpOptions.GlobalFileName & ".Bak" & NewVersion.ToString()
            ' File.Move throws if the target already exists, so the old backup has to go
            ' first.
            If File.Exists(bFile) Then File.Delete(bFile)
            ' Now create new backup file
            File.Move(TmpOptions.GlobalFileName, bFile)
        End If

        ' Runs only after any earlier file has been moved aside. This call passes True,
        ' whereas InitProfiles passes False when reading.
        TmpOptions.InitializeGlobal(True)

    End Sub

#Region "Private methods"

    ''' <summary>
    ''' init all the profiles
    ''' </summary>
    Private Sub InitProfiles()
        ' Let's initialize the private config
        _PrivateOptions = New ToolPrivateOptions()
        ' Per-user folder, for example ApplicationData\VALRETIA\VALRETIA_Tools. The private file name
        ' comes from _Options, not from PRIVATE_CONFIG_FILE_NAME.
        _Options.PrivatePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) _
                               & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        ' The object is registered before InitializePrivate so that the initialization covers
        ' it. ReadMyUserChanges later works on this same registration.
        _Options.AddPrivateOption(_PrivateOptions)
        _Options.InitializePrivate()

        ' And now for the global config

        If GlobalPath <> "" Then
            _Options.GlobalFileName = GlobalPath & "\" & GLOBAL_CONFIG_FILE_NAME
            ' If the file is missing, _GlobalOptions stays Nothing and HasGlobalPrefs is
            ' False. Callers of GlobalConfig must handle Nothing.
            If File.Exists(_Options.GlobalFileName) Then
                _GlobalOptions = New ToolGlobalOptions()
                _Options.AddGlobalOption(_GlobalOptions)
                _GlobalPrefFound = True
                ' _GlobalPrefFound is set before loading, so GlobalPrefsError reports the load
                ' error instead of "not found".
                _GlobalPrefError = (Not _Options.InitializeGlobal(False))
                ' ToolPrefsVersion is always 0, because it has no setter and is initialized to
                ' 0. Any file whose FilePrefsVersion is not 0 takes this branch.
                If _GlobalPrefFound AndAlso _GlobalOptions.FilePrefsVersion <> _GlobalOptions.ToolPrefsVersion Then
                    ' wrong version
                    _GlobalPrefFound = False
                    ' remove all options to be used
                    ' options not on the tool level should have been saved to file
                    _Options.RemoveGlobalOption(_GlobalOptions)

                    ' A FilePrefsVersion above ToolPrefsVersion leaves the upgrade loop empty.
                    ' A lower one enters the loop, where every case throws
                    ' NotImplementedException out of the constructor.
                    If UpgradeGlobalPrefs(_GlobalOptions.FilePrefsVersion, _GlobalOptions.ToolPrefsVersion) Then
                        ' upgrade succesfull, now have global options
                        _GlobalOptions =
                            CType(_Options.GetGlobalOptionByType(GetType(ToolGlobalOptions)), ToolGlobalOptions)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when the Upgrade folder cannot be created. Otherwise it shows the
    ''' wrong-version message and returns True.
    ''' </summary>
    Private Function UpgradeGlobalPrefs(ByVal FromVersion As Integer, ByVal ToVersion As Integer) As Boolean
        ' Dummy Tool version
        Dim GDummyFile As String = Environment.GetFolderPath(
            Environment.SpecialFolder.ApplicationData)
        GDummyFile = Path.Combine(GDummyFile, PRIVATE_CONFIG_FILE_SUB_PATH)
        GDummyFile = Path.Combine(GDummyFile, "Upgrade")
        If Not Directory.Exists(GDummyFile) Then
            Try
                Directory.CreateDirectory(GDummyFile)
            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, VALRETIAToolInfo.ToolName)
                Return False
            End Try
        End If

        GDummyFile = Path.Combine(GDummyFile, GlobalConfigFilename)

        Dim iOver As Integer = 0
        Dim GDummyOpt As ToolGlobalOptions = Nothing

        Dim result As Boolean = False
        Dim GConfigFilename As String = _Options.GlobalFileName

        ' When ToVersion - 1 is below FromVersion the loop runs zero times, for example
        ' FromVersion 1 and ToVersion 0.
        For Old As Integer = FromVersion To ToVersion - 1
            Select Case Old
                Case 0
                    ' Convert from version 0 to 1
                    Throw New NotImplementedException("No Options Version 1 defined")
                Case 1
                    ' Convert from version 1 to 2
                    Throw New NotImplementedException("No Options Version 2 defined")
                Case Else
                    Throw New NotImplementedException("Unknown Options Version")
            End Select

        Next
        If GDummyOpt IsNot Nothing Then
            _Options.AddGlobalOption(GDummyOpt)
        End If

        ' The message receives the path of the file in the Upgrade folder and the folder of
        ' the live global file, besides the count iOver.
        MsgBox(VALRETIATool.ToolNls.GetNLString("MessageText.WrongPreferenceVersion", iOver, New String() {GDummyFile, Path.GetDirectoryName(GConfigFilename)}), MsgBoxStyle.Exclamation, VALRETIAToolInfo.ToolName)
        result = True
        Return (result)

    End Function

#End Region

End Class
''' <summary>
''' Profile class for common commandbar information stored in private options
''' </summary>
Friend Class ToolCommonCommandBarOptions
    ''' <summary>
    ''' Toolbar position values, defaulting to 0.
    ''' </summary>
    Private _TBTop As Integer
    Private _TBLeft As Integer

    Public Sub New()
    End Sub

    Public Property TBTop() As Integer
        Get
            Return _TBTop
        End Get
        Set(ByVal value As Integer)
            _TBTop = value
        End Set
    End Property

    Public Property TBLeft() As Integer
        Get
            Return _TBLeft
        End Get
        Set(ByVal value As Integer)
            _TBLeft = value
        End Set
    End Property
End Class

#Region "Global options class"

''' <summary>
''' XmlSerializer matches the root element name, so renaming "ToolProperties0" stops existing
''' files from loading. XmlSerializer also needs the class to be public with a parameterless
''' constructor.
''' </summary>
<CategoryAttribute("VALRETIAToolGlobalPreferences")>
<XmlRoot("ToolProperties0")>
Public Class ToolGlobalOptions
    ''' <summary>
    ''' XmlSerializer skips read-only properties, so this value is never written to or read from
    ''' the file. It stays 0, the value InitProfiles compares FilePrefsVersion against.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 0
    Private _FilePrefsVersion As Integer = 0
    Private _ExcludeTypes As String

    Public Sub New()
        ' XmlSerializer runs this constructor before applying the file values. A file without
        ' an ExcludeTypes element therefore keeps "Standard;Dummy". The entries are separated
        ' by semicolons.
        ExcludeTypes = "Standard;Dummy"
    End Sub

    ''' <summary>
    ''' getter/setter for version number of options
    ''' </summary>
    <CategoryAttribute("Class")>
    <DescriptionAttribute("Version of these preferences = 1, do NOT change")>
    <DisplayNameAttribute("FilePrefsVersion")>
    Public Property FilePrefsVersion() As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(ByVal value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property

    ''' <summary>
    ''' getter for version number of options
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion() As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property

    ''' <summary>
    '''   getter/setter list of item types to be excluded in the Takeoff form
    ''' </summary>
    <CategoryAttribute("Filters")>
    <DescriptionAttribute("Filter")>
    <DisplayNameAttribute("ExcludeTypes")>
    Public Property ExcludeTypes() As String
        Get
            Return _ExcludeTypes
        End Get
        Set(ByVal value As String)
            _ExcludeTypes = value
        End Set
    End Property

    ''' <summary>
    ''' Shallow copy
    ''' </summary>
    ''' <returns></returns>
    Friend Function ShallowCopy() As ToolGlobalOptions
        ' All fields are value types or strings, so the copy shares no mutable state with the
        ' original.
        Return CType(MemberwiseClone(), ToolGlobalOptions)
    End Function

#Region "(De)Serialization functions"

    ''' <summary>
    ''' Serialize to a string
    ''' </summary>
    ''' <returns></returns>
    Private Function ToXmlString() As String
        Try
            Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(ToolGlobalOptions))
            Dim strWriter As StringWriter = New StringWriter()
            xmlSerial.Serialize(strWriter, Me)
            strWriter.Close()
            Return strWriter.ToString()
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, "Error xml serializer")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deserialize through a string
    ''' </summary>
    ''' <returns></returns>
    Friend Shared Function FromXmlString(ByVal serialString As String) As ToolGlobalOptions
        Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(ToolGlobalOptions))

        ' In VB, Nothing compares equal to "", so both Nothing and an empty string return the
        ' defaults instead of reaching the deserializer.
        If serialString = "" Then Return New ToolGlobalOptions()
        Dim strReader As StringReader = New StringReader(serialString)
        Dim myOut As ToolGlobalOptions = CType(xmlSerial.Deserialize(strReader), ToolGlobalOptions)
        strReader.Close()
        Return myOut
    End Function

#End Region

End Class

#End Region

#Region "Private options"

''' <summary>
''' Profile class for private tool information
''' </summary>
Public Class ToolPrivateOptions
    ''' <summary>
    ''' The default ListColWidth holds a single 0, so the list length need not match
    ''' ListColumnCount.
    ''' </summary>
    Friend Const ListColumnCount As Integer = 7
    Private _FormFloating As Boolean
    Private _FormTop As Integer
    Private _FormLeft As Integer
    Private _FormWidth As Integer
    Private _FormHeight As Integer

    Private _ListColWidth As List(Of Integer)

    ''' <summary>
    ''' Defaults: a floating form at (1, 1), 800 by 500.
    ''' </summary>
    Public Sub New()
        FormFloating = True
        FormTop = 1
        FormLeft = 1
        FormWidth = 800
        FormHeight = 500
        ListColWidth = New List(Of Integer) From {0}
    End Sub

    ''' <summary>
    ''' getter setter for floating the form
    ''' </summary>
    <CategoryAttribute("ModelDraftList")>
    <DescriptionAttribute("Form floating or bound")>
    <DisplayNameAttribute("FormFloating")>
    Public Property FormFloating() As Boolean
        Get
            Return _FormFloating
        End Get
        Set(ByVal value As Boolean)
            _FormFloating = value
        End Set
    End Property

    ''' <summary>
    ''' getter setter for the top screencoordinate for the form
    ''' </summary>
    <CategoryAttribute("ModelDraftList")>
    <DescriptionAttribute("Form top position")>
    <DisplayNameAttribute("Top")>
    Public Property FormTop() As Integer
        Get
            Return _FormTop
        End Get
        Set(ByVal value As Integer)
            _FormTop = value
        End Set
    End Property

    ''' <summary>
    ''' getter setter for the left screencoordinate for the form
    ''' </summary>
    <CategoryAttribute("ModelDraftList")>
    <DescriptionAttribute("Form left position")>
    <DisplayNameAttribute("Left")>
    Public Property FormLeft() As Integer
        Get
            Return _FormLeft
        End Get
        Set(ByVal value As Integer)
            _FormLeft = value
        End Set
    End Property

    ''' <summary>
    ''' getter setter for width of the form
    ''' </summary>
    <CategoryAttribute("ModelDraftList")>
    <DescriptionAttribute("Form width")>
    <DisplayNameAttribute("Width")>
    Public Property FormWidth() As Integer
        Get
            Return _FormWidth
        End Get
        Set(ByVal value As Integer)
            _FormWidth = value
        End Set
    End Property

    ''' <summary>
    ''' getter setter for the height of the form
    ''' </summary>
    <CategoryAttribute("ModelDraftList")>
    <DescriptionAttribute("Form left position")>
    <DisplayNameAttribute("Height")>
    Public Property FormHeight() As Integer
        Get
            Return _FormHeight
        End Get
        Set(ByVal value As Integer)
            _FormHeight = value
        End Set
    End Property

    ''' <summary>
    ''' getter setter for the column widths of the list
    ''' </summary>
    <CategoryAttribute("ModelDraftList")>
    <DescriptionAttribute("Column width list")>
    <DisplayNameAttribute("ListColWidth")>
    Public Property ListColWidth() As List(Of Integer)
        Get
            Return _ListColWidth
        End Get
        Set(ByVal value As List(Of Integer))
            _ListColWidth = value
        End Set
    End Property


    ''' <summary>
    ''' Shallow copy
    ''' </summary>
    ''' <returns></returns>
    Public Function ShallowCopy() As ToolPrivateOptions
        ' The copy and the original share the same ListColWidth list, so a change to the
        ' widths in one shows in the other.
        Return CType(MemberwiseClone(), ToolPrivateOptions)
    End Function

#Region "(De)Serialization functions"

    ''' <summary>
    ''' Serialize to a string
    ''' </summary>
    ''' <returns></returns>
    Public Function Save() As String
        Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(ToolPrivateOptions))
        Dim strWriter As StringWriter = New StringWriter()
        xmlSerial.Serialize(strWriter, Me)
        strWriter.Close()
        Return strWriter.ToString()
    End Function

    ''' <summary>
    ''' Deserialize through a string
    ''' </summary>
    ''' <returns></returns>
    Public Function Load(ByVal serialString As String) As ToolPrivateOptions
        ' Does not use or change Me; it returns a new instance. Nothing or "" returns the
        ' defaults, and malformed XML throws from Deserialize.
        Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(ToolPrivateOptions))

        If serialString = "" Then Return New ToolPrivateOptions()
        Dim strReader As StringReader = New StringReader(serialString)
        Dim myOut As ToolPrivateOptions = CType(xmlSerial.Deserialize(strReader), ToolPrivateOptions)
        strReader.Close()
        Return myOut
    End Function

#End Region

End Class

#End Region
