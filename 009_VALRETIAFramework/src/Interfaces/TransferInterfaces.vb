
Namespace Interfaces

    ''' <summary>
    ''' The fields of a transfer (export of model data to files): the element fields written per
    ''' node and the structure fields written per BOM line, with the classes a transfer passes
    ''' around. ProgramOptions stores the browsable properties of these classes; the members that
    ''' only exist at run time are not browsable.
    ''' </summary>
    Public Interface ITransferOptions
        Property ElementFields As List(Of TransferField)
        Property StructureFields As List(Of TransferField)

        ''' <summary>Where a value comes from: source element (e.g. PROP, FILE, BL), name and value type.</summary>
        Class SourceField
            Public Property SourceElement As String = ""
            Public Property SourceName As String = ""
            Public Property SourceType As String = ""
        End Class

        ''' <summary>One configured output field.</summary>
        Class TransferField
            Inherits SourceField

            Public Sub New()
            End Sub

            ''' <summary>A field of the given source; a TransferField is copied with all its settings.</summary>
            Public Sub New(ByVal Source As SourceField)
                SourceElement = Source.SourceElement
                SourceName = Source.SourceName
                SourceType = Source.SourceType
                Dim Field As TransferField = TryCast(Source, TransferField)
                If Field IsNot Nothing Then
                    Name = Field.Name
                    FieldID = Field.FieldID
                    SourceDefault = Field.SourceDefault
                    TargetFormat = Field.TargetFormat
                    Translator = Field.Translator
                End If
            End Sub

            Public Property Name As String = ""
            Public Property SourceDefault As String = ""
            ''' <summary>Format of the value (number/date format, "{0}" pattern, default unit or "A=1;B=2" table).</summary>
            Public Property TargetFormat As String = ""

            ''' <summary>Position of the field in its list (set when the lists are initialised).</summary>
            <System.ComponentModel.Browsable(False)>
            Public Property FieldID As Integer

            <System.ComponentModel.Browsable(False)>
            Public ReadOnly Property SourceNameString As String
                Get
                    Return SourceName
                End Get
            End Property

            ''' <summary>The table of a TRANSLATE field, built from TargetFormat.</summary>
            <System.ComponentModel.Browsable(False)>
            Public Property Translator As Dictionary(Of String, String)

            Public Overrides Function ToString() As String
                Return String.Format("{0}: {1}.{2} ({3})", Name, SourceElement, SourceName, SourceType)
            End Function
        End Class

        ''' <summary>The value of one field for one element or BOM line: as read and as written.</summary>
        Class TransferFieldData
            Public Property FieldID As Integer
            Public Property InValue As String = ""
            Public Property OutValue As String = ""
        End Class

        ''' <summary>One element (node) of a transfer.</summary>
        Class TransferElement
            Public Property ID As String = ""
            Public Property Rev As String = ""
            Public Property HasBom As Boolean
        End Class
    End Interface

    ''' <summary>Where and how the files of a transfer are written.</summary>
    Public Interface ITransferOutputOptions
        ''' <summary>OutputAll: nodes only; OutputIndividual (Both): node and BOM files; OutputPerAll: one file with both.</summary>
        Enum eOutputMode
            OutputAll = 0
            OutputIndividual = 1
            Both = 1
            OutputPerAll = 2
        End Enum

        Enum eOutputNodeMode
            OneNodeFile = 0
            OneFile = 0
            NodeFilePerNode = 1
        End Enum

        Enum eOutputBomMode
            SingleStructureFile = 0
            OneFile = 0
            SeparateStuctureFiles = 1
        End Enum

        Property TargetPath As String
        Property DeleteExistingFiles As Boolean
        Property OutputGeneralMode As eOutputMode
        Property OutputEncoding As String
        Property DoTrailingSeparators As Boolean

        Property NodeFilePattern As String
        Property OutputNodesMode As eOutputNodeMode
        Property NodeSectionName As String
        Property EnableNodeHeader As Boolean
        Property OneFieldPerLine As Boolean
        Property EnableFieldTitles As Boolean
        Property NodeTitleSeparator As String
        Property NodeFieldSeparator As String

        Property BomFilePattern As String
        Property OutputBomMode As eOutputBomMode
        Property BomSectionName As String
        Property EnableBomHeader As Boolean
        Property OneBomFieldPerLine As Boolean
        Property EnableBomTitles As Boolean
        Property BomTitleSeparator As String
        Property BomFieldSeparator As String
    End Interface

    ''' <summary>Reads the elements of a transfer and their field values.</summary>
    Public Interface ITransferInputParser
        ReadOnly Property TConfig As ITransferOptions
        Property TopElement As ITransferOptions.TransferElement
        Property ElementList As List(Of ITransferOptions.TransferElement)
        Property UniqueAsmElementList As List(Of ITransferOptions.TransferElement)
        Property NodeCount As Integer
        Property BomLevelMax As Integer
        Property FormatProvider As System.Globalization.CultureInfo
        Property ErrText As String
        Function ReadInputItems() As Boolean
        Function ReadInputNodeValuesForItem(ByVal Item As ITransferOptions.TransferElement) As List(Of ITransferOptions.TransferFieldData)
        Function ReadInputBomValuesForItem(ByVal Item As ITransferOptions.TransferElement) As List(Of List(Of ITransferOptions.TransferFieldData))
    End Interface

    ''' <summary>Writes the files of a transfer: InitOutput, WriteNodes, WriteBom, then FinalizeOuput.</summary>
    Public Interface ITransferOutputFormatter
        Property ErrText As String
        Function InitOutput(ByVal OOptions As ITransferOutputOptions, ByVal InParser As ITransferInputParser) As Boolean
        Function WriteNodes(ByVal TOptions As ITransferOptions, ByVal InParser As ITransferInputParser) As Boolean
        Function WriteBom(ByVal TOptions As ITransferOptions, ByVal InParser As ITransferInputParser) As Boolean
        Function FinalizeOuput() As Boolean
    End Interface

End Namespace
