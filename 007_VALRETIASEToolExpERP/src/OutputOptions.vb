Imports VALRETIA.Framework.Interfaces

''' <summary>
''' Class-level category under which these options are grouped.
''' </summary>
<System.ComponentModel.Category("VALRETIAToolGlobalPreferences")> _
Public Class OutputOptions
  Implements VALRETIA.Framework.Interfaces.ITransferOutputOptions


  ''' <summary>
  ''' Defaults for a new options object. NodeFilePattern, BomFilePattern, NodeTitleSeparator and
  ''' BomTitleSeparator keep no default and stay Nothing. All header, title and one-per-line flags
  ''' start False.
  ''' </summary>
  Public Sub New()
    ShowReadyMessage = True
    TargetPath = "c:\temp\ERP"
    SkipElementsWithBOMExclude = False
    OutputGeneralMode = ITransferOutputOptions.eOutputMode.Both
    ' OutputEncoding is a free string here, while FileWriter takes an OutEncodings value.
    OutputEncoding = "UTF-8"
    OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.OneFile
    OutputBomMode = ITransferOutputOptions.eOutputBomMode.OneFile
    NodeSectionName = ""
    BomSectionName = ""
    ' Both separators default to "|". The title separators have no default, so set them whenever
    ' titles are enabled.
    NodeFieldSeparator = "|"
    BomFieldSeparator = "|"
    DoTrailingSeparators = False
    ' Defaults to True.
    DeleteExistingFiles = True

  End Sub

  ''' <summary>
  ''' getter/setter for version number of options (a file without it reads as 0)
  ''' </summary>
  <System.ComponentModel.Category("Class")> _
  <System.ComponentModel.Description("Version of these preferences, do NOT change")> _
  <System.ComponentModel.DisplayName("FilePrefsVersion")> _
  Public Property FilePrefsVersion As Integer = 0

  ''' <summary>
  ''' getter for version number of options
  ''' </summary>
  <System.ComponentModel.Browsable(False)> _
  Public ReadOnly Property ToolPrefsVersion As Integer = 0

  Public Property TargetPath As String Implements ITransferOutputOptions.TargetPath
  Public Property DeleteExistingFiles As Boolean Implements ITransferOutputOptions.DeleteExistingFiles
  Public Property OutputGeneralMode As VALRETIA.Framework.Interfaces.ITransferOutputOptions.eOutputMode Implements ITransferOutputOptions.OutputGeneralMode
  Public Property OutputEncoding As String Implements ITransferOutputOptions.OutputEncoding
  Public Property DoTrailingSeparators As Boolean Implements ITransferOutputOptions.DoTrailingSeparators

  ''' <summary>
  ''' Description and Category are what the Windows Forms PropertyGrid shows as help text and group.
  ''' These two properties are not part of ITransferOutputOptions.
  ''' </summary>
  <System.ComponentModel.Description("Show Message after export")> _
  <System.ComponentModel.Category("General")> _
  Public Property ShowReadyMessage As Boolean

  <System.ComponentModel.Description("No output of parts/sub assemblies with Reports/BOM=no (Occurrence properties)")> _
  <System.ComponentModel.Category("General")> _
  Public Property SkipElementsWithBOMExclude As Boolean


  '-------------------------------- Nodes --------------

  Public Property NodeFilePattern As String Implements ITransferOutputOptions.NodeFilePattern
  Public Property OutputNodesMode As VALRETIA.Framework.Interfaces.ITransferOutputOptions.eOutputNodeMode Implements ITransferOutputOptions.OutputNodesMode

  ''' <summary>
  ''' Section name for unique file
  ''' </summary>
  Public Property NodeSectionName As String Implements ITransferOutputOptions.NodeSectionName

  ''' <summary>
  ''' should we output title for every node (.UNIQUE)
  ''' </summary>
  Public Property EnableNodeHeader As Boolean Implements ITransferOutputOptions.EnableNodeHeader

  ''' <summary>
  ''' Whether or not each field should be printed on a separate line
  ''' </summary>
  Public Property OneFieldPerLine As Boolean Implements ITransferOutputOptions.OneFieldPerLine
  ''' <summary>
  ''' Whether or not to display field titles of all Fields
  ''' </summary>
  Public Property EnableFieldTitles As Boolean Implements ITransferOutputOptions.EnableFieldTitles
  ''' <summary>
  ''' char separator between field name and value (used if EnableFieldTitles=True)
  ''' </summary>
  Public Property NodeTitleSeparator As String Implements ITransferOutputOptions.NodeTitleSeparator
  ''' <summary>
  ''' Separator between fields
  ''' </summary>
  Public Property NodeFieldSeparator As String Implements ITransferOutputOptions.NodeFieldSeparator


  '-----------------------Bom ---------------------------------
  Public Property BomFilePattern As String Implements ITransferOutputOptions.BomFilePattern
  Public Property OutputBomMode As VALRETIA.Framework.Interfaces.ITransferOutputOptions.eOutputBomMode Implements ITransferOutputOptions.OutputBomMode

  Public Property BomSectionName As String Implements ITransferOutputOptions.BomSectionName
  Public Property EnableBomHeader As Boolean Implements ITransferOutputOptions.EnableBomHeader
  Public Property OneBomFieldPerLine As Boolean Implements ITransferOutputOptions.OneBomFieldPerLine
  Public Property EnableBomTitles As Boolean Implements ITransferOutputOptions.EnableBomTitles
  Public Property BomTitleSeparator As String Implements ITransferOutputOptions.BomTitleSeparator
  Public Property BomFieldSeparator As String Implements ITransferOutputOptions.BomFieldSeparator

End Class
