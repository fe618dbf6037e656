' Reads a Solid Edge part or assembly into transfer elements and field values for the transfer
' framework. The constructor passes the legal source names and target types to the TransferOptions
' and sorts its element and structure fields into lists by source. The caller then sets TopElement
' and calls ReadInputItems. That call checks IDs, walks an assembly's occurrence tree with
' SEAsmTree, and builds one SETransferElement per file found, keyed both by ID and by occurrence
' info. ReadInputNodeValuesForItem and ReadInputBomValuesForItem depend on that state: the first
' returns one value per element field, the second one row of structure values per child of a
' unique assembly.
Imports VALRETIA
Imports VALRETIA.Base
Imports SolEx = SolidEdgePart_VALRETIA
Imports SolEf = SolidEdgeFramework_VALRETIA
Imports SolEa = SolidEdgeAssembly_VALRETIA


Public Class SEModelParser
    Implements Framework.Interfaces.ITransferInputParser

#Region "Private Attributes"
    ''' <summary>
    ''' Cast from the options given to the constructor; its ElementFields and StructureFields decide
    ''' every value read below.
    ''' </summary>
    Private _TrOptions As TransferOptions = Nothing
    Private _TopElement As SETransferElement
    ''' <summary>
    ''' Accepted elements keyed by ID, where the first element holding an ID keeps it; ElementList
    ''' and NodeCount are read from here.
    ''' </summary>
    Private _NodeElements As Dictionary(Of String, Framework.Interfaces.ITransferOptions.TransferElement)

    'Dictionary for node elements by SE Occurrence elements
    Private _TransferDictByElement As Dictionary(Of OccElementInfo, SETransferElement)
    ''' <summary>
    ''' Elements that failed the ID check or were reported as duplicates; ReadInputItems lists them
    ''' in its error summary.
    ''' </summary>
    Private _FailedNodeElements As List(Of SETransferElement)

    ''' <summary>
    ''' Created only when the top element is an assembly; ReadInputBomValuesForItem searches its
    ''' UniqueAsmNodes.
    ''' </summary>
    Private _AsmParser As SEAsmTree
    ''' <summary>
    ''' Holds only the member names of ValidPropertyIDs, not their numeric values.
    ''' </summary>
    Private _AllowedProperties() As String = System.Enum.GetNames(GetType(ValidPropertyIDs))

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    'Element fields by type
    Private _PropertyFields As List(Of Framework.Interfaces.ITransferOptions.TransferField)
    Private _MaterialFields As List(Of Framework.Interfaces.ITransferOptions.TransferField)
    Private _FileFields As List(Of Framework.Interfaces.ITransferOptions.TransferField)

    'Bill of material fields by type
    Private _BOMLineFields As List(Of Framework.Interfaces.ITransferOptions.TransferField)
    ''' <summary>
    ''' Filled by InitClass from BL.OCC and BL.USER fields; when non-empty, ReadInputItems turns on
    ''' OccInfo.DoOccUserProperties before traversal.
    ''' </summary>
    Private _BOMLineExtraFields As List(Of Framework.Interfaces.ITransferOptions.TransferField)
    Private _BOMParentFields As List(Of Framework.Interfaces.ITransferOptions.TransferField)

    ' legal source element names of TransferOptions
    Private _SrcNodeElements() As String = {"FILE", "PROP", "CPROP", "MAT", "NODE", "CONSTANT", "CONST"}
    ''' <summary>
    ''' InitClass tests these arrays by index, so reordering them changes which list a field goes
    ''' into; NODE, CONSTANT and CONST are accepted as legal but sorted into no list.
    ''' </summary>
    Private _SrcBOMElements() As String = {"BL", "PARENT", "BL.FILE", "BL.PROP", "BL.CPROP", "BL.OCC", "BL.USER", "PARENT.FILE", "PARENT.PROP", "PARENT.CPROP", "CONSTANT", "CONST"}

    ' and target types of fields
    Private _SrcTypes() As String = {"STRING", "DOUBLE", "DATE", "UOM", "TRANSLATE", "BOOL"}

#End Region


#Region "Local automatic properties"
    ''' <summary>
    ''' Members without a value follow the one before, so Category is 0, Manager 1, Company 2,
    ''' Material 9, DocumentNumber 10 through Comments 17, LastAutor 19 and CreationDate 20.
    ''' </summary>
    Enum ValidPropertyIDs
        Category
        Manager
        Company
        UserName = 5
        DocumentID = 7
        Hardware = 8
        Status = 4
        Material = 9
        DocumentNumber
        Revision
        ProjectName
        Title
        Subject
        Author
        Keywords
        Comments
        LastAutor = 19
        CreationDate
    End Enum

    ReadOnly Property TConfig As Framework.Interfaces.ITransferOptions Implements Framework.Interfaces.ITransferInputParser.TConfig
        Get
            Return _TrOptions
        End Get
    End Property

    Property TopElement As Framework.Interfaces.ITransferOptions.TransferElement Implements Framework.Interfaces.ITransferInputParser.TopElement
        Get
            Return _TopElement
        End Get
        Set(value As Framework.Interfaces.ITransferOptions.TransferElement)
            _TopElement = value
        End Set
    End Property

    Property ElementList As List(Of Framework.Interfaces.ITransferOptions.TransferElement) Implements Framework.Interfaces.ITransferInputParser.ElementList
        Get
            ' Returns a new list built from the dictionary values, so changes to it do not reach
            ' the parser.
            Return _NodeElements.Values.ToList
        End Get
        Set(value As List(Of Framework.Interfaces.ITransferOptions.TransferElement))
            Throw New NotImplementedException("no write to Element list")
        End Set
    End Property
    ''' <summary>
    ''' Set to an empty list by InitClass and filled by ReadInputItems with one element per unique
    ''' assembly node whose file matched.
    ''' </summary>
    Property UniqueAsmElementList As List(Of Framework.Interfaces.ITransferOptions.TransferElement) Implements Framework.Interfaces.ITransferInputParser.UniqueAsmElementList

    Property NodeCount As Integer Implements Framework.Interfaces.ITransferInputParser.NodeCount
        Get
            Return _NodeElements.Count
        End Get
        Set(value As Integer)

        End Set
    End Property

    Property BomLevelMax As Integer Implements Framework.Interfaces.ITransferInputParser.BomLevelMax
    Property FormatProvider As Globalization.CultureInfo Implements Framework.Interfaces.ITransferInputParser.FormatProvider
    Property ErrText As String Implements Framework.Interfaces.ITransferInputParser.ErrText
    ''' <summary>
    ''' Copied to SEAsmTree.SkipBomExclusions just before the traversal starts.
    ''' </summary>
    Property SkipNotToBOMElements As Boolean = False

#End Region

#Region "Properties"
    ''' <summary>
    ''' True when at least one PROP or CPROP element field is configured.
    ''' </summary>
    ReadOnly Property DoPropertyValues() As Boolean
        Get
            Return _PropertyFields.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' True when at least one MAT element field is configured.
    ''' </summary>
    ReadOnly Property DoMaterialValues() As Boolean
        Get
            Return _MaterialFields.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' True when at least one BL, BL.FILE, BL.PROP or BL.CPROP structure field is configured.
    ''' </summary>
    ReadOnly Property DoBomValues() As Boolean
        Get
            Return _BOMLineFields.Count > 0
        End Get
    End Property

    ReadOnly Property DoBomExtraValues() As Boolean
        Get
            Return _BOMLineExtraFields.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes a shared store on SETransferElement, so the catalog set here is seen by
    ''' every parser and element.
    ''' </summary>
    Friend Shared Property Locals As VALRETIA.Framework.Text.NLS
        Get
            Return SETransferElement.Local
        End Get
        Set(value As VALRETIA.Framework.Text.NLS)
            SETransferElement.Local = value
        End Set
    End Property

    ''' <summary>
    ''' With no catalog the default text is returned as is, without formatting; the position that
    ''' the lookup reports is discarded.
    ''' </summary>
    Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String) As Object
        Dim nlsReturnPos As Integer

        If SETransferElement.Local IsNot Nothing Then
            Return Locals.GetNLString(MessageKey, nlsReturnPos)
        Else
            Return MessageDefault
        End If
    End Function

    ''' <summary>
    ''' Without a catalog the default is formatted, e.g. "ID {0} in {1}" with "7" and "a.par" gives
    ''' "ID 7 in a.par"; a malformed pattern returns the raw default followed by "???".
    ''' </summary>
    Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String, ByVal P1 As String, ByVal P2 As String) As Object
        Dim nlsReturnPos As Integer
        If SETransferElement.Local IsNot Nothing Then
            Return Locals.GetNLString(MessageKey, nlsReturnPos, P1, P2)
        Else
            Try
                Return String.Format(MessageDefault, P1, P2)
            Catch ex As Exception
                Return MessageDefault & "???"
            End Try
        End If
    End Function
    ''' <summary>
    ''' Same fallback as the two-parameter version, with a third placeholder.
    ''' </summary>
    Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String, ByVal P1 As String, ByVal P2 As String, P3 As String) As Object
        Dim nlsReturnPos As Integer
        If SETransferElement.Local IsNot Nothing Then
            Return Locals.GetNLString(MessageKey, nlsReturnPos, P1, P2, P3)
        Else
            Try
                Return String.Format(MessageDefault, P1, P2, P3)
            Catch ex As Exception
                Return MessageDefault & "???"
            End Try
        End If
    End Function
#End Region


    Public Sub New(ByVal TOptions As Framework.Interfaces.ITransferOptions)
        ' All collections and field lists are built here, so the Do* properties and the read
        ' methods can be used right after construction.
        InitClass(TOptions)
    End Sub


    ''' <summary>
    ''' - Traverse item tree of assembly or part for referenced documents
    ''' - check all elements if documents are valid for ID
    ''' - for multiple occurences of same document only the first element is read
    ''' - apply SE filter
    ''' </summary>
    Public Function ReadInputItems() As Boolean Implements Framework.Interfaces.ITransferInputParser.ReadInputItems

        Dim errFound As Boolean = False
        Dim node As SETransferElement

        Try

            'Save the top element
            If _TopElement IsNot Nothing Then
                If CheckElement(_TopElement) Then
                    ' Added before the assembly files, so the top element keeps its ID if a child
                    ' shares it.
                    _NodeElements.Add(Me.TopElement.ID, Me.TopElement)
                Else
                    Me.ErrText = DirectCast(Me.TopElement, SETransferElement).ErrorText
                    errFound = True
                End If
            Else
                Me.ErrText = GetLocalString("Parse.ParserNoTopElement", "No top occurrence found")
                errFound = True
            End If

            'If the top element is a assembly then read all child occurrences
            If _TopElement IsNot Nothing AndAlso _TopElement.ModelType = SETransferElement.eSEModelType.Assembly Then
                _AsmParser = New SEAsmTree
                ' SEAsmTree is given the version of the running Solid Edge application.
                _AsmParser.SEVersion = New Version(VALRETIATool.SEApplication.Version)
                OccElementInfo.GetOccDocuments = True
                OccInfo.DoOccUserProperties = Me.DoBomExtraValues
                ' These options are assigned before TraverseOccurrenceTree is called, so they
                ' apply to this traversal.
                _AsmParser.UniqueAssembliesTopDown = True
                _AsmParser.FollowOccurrences = True
                _AsmParser.VisitEachNode = True

                If (_AsmParser.SkipBomExclusions = True) Then
                    logger.Info("Preference: Skip elements with ""Reports/Parts List"" = No")
                End If
                _AsmParser.SkipBomExclusions = Me.SkipNotToBOMElements
                _AsmParser.TraverseOccurrenceTree(DirectCast(_TopElement.SEModelDoc, SolEa.AssemblyDocument))


                'report invalid (missing ID) parts and subassembligs
                For Each fileInfo As OccElementInfo In _AsmParser.FileInfos.Values
                    ' Each invalid entry overwrites ErrText, so only the last one remains, and the
                    ' summary built below replaces it when any element was rejected.
                    If Not fileInfo.IsValid Then
                        errFound = True
                        Me.ErrText = fileInfo.OccFullFileName & vbNewLine & fileInfo.OccError
                        logger.ErrorFormat("Level: {0} : {1}, Error: {2} ", fileInfo.AsmLevelFirstFound.ToString, fileInfo.OccFullFileName, fileInfo.OccError)
                    End If
                Next

                AsmParserDebugPrint()

                'create tranfer elements
                Dim hasDoubleFiles As Boolean = False
                For Each ocEl As OccElementInfo In _AsmParser.FileInfos.Values
                    ' One element is built per file in FileInfos, whether or not its ID later
                    ' passes the checks.
                    node = New SETransferElement(ocEl, Me.TConfig, Me.FormatProvider)
                    'If the node has no duplicate ID add the to the list and to the dictionary for access to referenced TransferElement
                    If CheckElement(node) = True Then
                        If Not Me.IsDuplicateElement(node, _NodeElements) Then
                            ' An element with the same ID and the same full file name is not a
                            ' duplicate and is skipped silently, e.g. the top assembly reached
                            ' again.
                            If Not _NodeElements.ContainsKey(node.ID) Then
                                _NodeElements.Add(node.ID, node)
                            End If
                        Else
                            hasDoubleFiles = True
                        End If
                    Else
                        ' A missing ID also sets this flag, so the summary covers both missing and
                        ' duplicate IDs.
                        hasDoubleFiles = True
                    End If
                    ' Every occurrence entry is registered, even a rejected one, so BOM reads can
                    ' still look up the element for each child file.
                    If Not _TransferDictByElement.ContainsKey(ocEl) Then
                        _TransferDictByElement.Add(ocEl, node)
                    End If
                Next
                If hasDoubleFiles Then
                    Me.ErrText = GetLocalString("Parse.InvalidElementsFound", "Found documents with invalid ID.")
                    Dim currentLines As Integer = 0
                    For Each trElement As SETransferElement In _FailedNodeElements
                        ' Only entries that carry ErrorText (missing ID) set errFound;
                        ' duplicate-ID entries add warning lines but leave the result True.
                        AddToErrorText(trElement, 10, ErrText, currentLines, errFound)
                    Next
                End If

                ' Matches by full file name and takes the first element with that name, so each
                ' unique assembly adds at most one element.
                For Each EK As OccInfo In _AsmParser.UniqueAsmNodes
                    For Each trElement As SETransferElement In _NodeElements.Values
                        If EK.OccElement.OccFullFileName = trElement.Fullname Then
                            Me.UniqueAsmElementList.Add(trElement)
                            Exit For
                        End If
                    Next
                Next

            End If

        Catch ex As Exception
            logger.Error(ex)
            ' Any exception ends the read, and its message replaces earlier error text.
            Me.ErrText = ex.Message
            errFound = True
        End Try

        ' True means no hard error was found; duplicate-ID warnings can still appear in ErrText.
        Return Not errFound
    End Function


    ''' <summary>
    ''' Read all property values
    ''' </summary>
    Public Function ReadInputNodeValuesForItem(ByVal Item As Framework.Interfaces.ITransferOptions.TransferElement) As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData) Implements Framework.Interfaces.ITransferInputParser.ReadInputNodeValuesForItem
        Dim FieldValues As New List(Of Framework.Interfaces.ITransferOptions.TransferFieldData)
        Dim fieldValue As Framework.Interfaces.ITransferOptions.TransferFieldData
        Dim sbTargetValues As Text.StringBuilder

        logger.Debug(String.Format("Read data from {0}, {1} fields", Item.ID, _TrOptions.ElementFields.Count))

        'Loop over selected source elements and read the values
        For Each field As Framework.Interfaces.ITransferOptions.TransferField In _TrOptions.ElementFields
            ' Each value carries the FieldID of its field, and the list keeps the order of
            ' ElementFields, which the log loop below relies on to pair them by index.
            fieldValue = New Framework.Interfaces.ITransferOptions.TransferFieldData With {.FieldID = field.FieldID}
            CType(Item, SETransferElement).GetElementValue(field, Me.FormatProvider, fieldValue)
            ' ErrText keeps the first non-empty message; later element errors do not overwrite it.
            If Me.ErrText = "" Then
                Me.ErrText = CType(Item, SETransferElement).ErrorText
            End If
            FieldValues.Add(fieldValue)
        Next

        sbTargetValues = New Text.StringBuilder
        For cnt As Integer = 0 To _TrOptions.ElementFields.Count - 1
            sbTargetValues.AppendFormat("{0}=""{1}""-->""{2}"",", _TrOptions.ElementFields(cnt).Name, FieldValues(cnt).InValue, FieldValues(cnt).OutValue)
        Next
        logger.Debug(sbTargetValues.ToString)
        Return FieldValues
    End Function

    ''' <summary>
    ''' Read all bom values
    ''' </summary>
    Public Function ReadInputBomValuesForItem(ByVal Item As Framework.Interfaces.ITransferOptions.TransferElement) As List(Of List(Of Framework.Interfaces.ITransferOptions.TransferFieldData)) Implements Framework.Interfaces.ITransferInputParser.ReadInputBomValuesForItem
        Dim FieldValues As New List(Of List(Of Framework.Interfaces.ITransferOptions.TransferFieldData))
        Dim AsmOccInfo As OccInfo = Nothing
        Dim sbTargetValues As Text.StringBuilder


        For Each EK As OccInfo In _AsmParser.UniqueAsmNodes
            ' Finds the item's node among the unique assemblies by full file name; a part or an
            ' unmatched item leaves AsmOccInfo Nothing and returns an empty list.
            If EK.OccElement.OccFullFileName = CType(Item, SETransferElement).Fullname Then
                AsmOccInfo = EK
                Exit For
            End If
        Next

        If AsmOccInfo IsNot Nothing Then
            logger.Debug(String.Format("Read data from {0}, {1} fields", Item.ID, _TrOptions.StructureFields.Count))
            'read sub-element values
            Dim SubTrElement As SETransferElement
            Dim lineValues As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData) = Nothing

            For Each subOccInfo As OccInfo In AsmOccInfo.Children.Values
                lineValues = Nothing
                'get the TrElement for the occElement
                SubTrElement = _TransferDictByElement(subOccInfo.OccElement)
                ' Builds one BOM row for this child; the row list is created inside
                ' GetStructureValues and handed back ByRef.
                GetStructureValues(AsmOccInfo, SubTrElement, Me.FormatProvider, lineValues)
                FieldValues.Add(lineValues)
            Next
        End If

        sbTargetValues = New Text.StringBuilder
        sbTargetValues.AppendLine()
        For rowCnt As Integer = 0 To FieldValues.Count - 1
            ' Math.Min is needed because a row ends early when GetStructureValues catches an
            ' exception partway through.
            For cnt As Integer = 0 To Math.Min(_TrOptions.StructureFields.Count, FieldValues(rowCnt).Count) - 1
                sbTargetValues.AppendFormat("{0}='{1}'-->'{2}', ", _TrOptions.StructureFields(cnt).Name, FieldValues(rowCnt)(cnt).InValue, FieldValues(rowCnt)(cnt).OutValue)
            Next
            sbTargetValues.AppendLine()
        Next
        logger.Debug(sbTargetValues.ToString)
        Return FieldValues
    End Function


    Private Sub InitClass(ByVal TOptions As Framework.Interfaces.ITransferOptions)

        ' The options must be the concrete TransferOptions type, otherwise the cast throws
        ' InvalidCastException.
        _TrOptions = DirectCast(TOptions, TransferOptions)
        _TopElement = Nothing
        ' Sets the backing field of BomLevelMax to -1.
        _BomLevelMax = -1
        _ErrText = ""
        _FormatProvider = System.Globalization.CultureInfo.InvariantCulture
        _NodeElements = New Dictionary(Of String, Framework.Interfaces.ITransferOptions.TransferElement)
        _TransferDictByElement = New Dictionary(Of OccElementInfo, SETransferElement)
        _FailedNodeElements = New List(Of SETransferElement)
        UniqueAsmElementList = New List(Of Framework.Interfaces.ITransferOptions.TransferElement)

        _FileFields = New List(Of Framework.Interfaces.ITransferOptions.TransferField)
        _PropertyFields = New List(Of Framework.Interfaces.ITransferOptions.TransferField)
        _MaterialFields = New List(Of Framework.Interfaces.ITransferOptions.TransferField)

        _BOMLineFields = New List(Of Framework.Interfaces.ITransferOptions.TransferField)
        _BOMLineExtraFields = New List(Of Framework.Interfaces.ITransferOptions.TransferField)
        _BOMParentFields = New List(Of Framework.Interfaces.ITransferOptions.TransferField)

        'add the TransferOptions to the TransferConfiguration to get the field lists initialized
        With _TrOptions
            ' InitLists gets the legal source names and types and returns the text stored in
            ' ErrText, which leaves error text in place before any read.
            _ErrText = _TrOptions.InitLists(_SrcNodeElements.ToList, _SrcBOMElements.ToList, _SrcTypes.ToList)
            Dim sbSelectedFields As New Text.StringBuilder
            sbSelectedFields.AppendLine()

            Dim fieldName As String
            For Each readField As Framework.Interfaces.ITransferOptions.TransferField In _TrOptions.ElementFields
                fieldName = readField.SourceElement.ToUpper
                ' Comparison is on the upper-cased source, so "file" and "FILE" both count as FILE
                ' fields.
                If fieldName = _SrcNodeElements(0) Then
                    _FileFields.Add(readField)
                ElseIf fieldName = _SrcNodeElements(1) OrElse fieldName = _SrcNodeElements(2) Then
                    _PropertyFields.Add(readField)
                ElseIf fieldName = _SrcNodeElements(3) Then
                    _MaterialFields.Add(readField)
                End If
                sbSelectedFields.AppendLine(readField.ToString)
            Next
            logger.InfoFormat("Element fields: {0}", sbSelectedFields.ToString)

            sbSelectedFields = New Text.StringBuilder
            sbSelectedFields.AppendLine()
            For Each readField As Framework.Interfaces.ITransferOptions.TransferField In _TrOptions.StructureFields
                Select Case readField.SourceElement.ToUpper
                    ' BL and the BL.FILE, BL.PROP and BL.CPROP sources go to line fields, BL.OCC
                    ' and BL.USER to extra fields, and PARENT sources to parent fields; constants
                    ' go to no list.
                    Case _SrcBOMElements(0), _SrcBOMElements(2), _SrcBOMElements(3), _SrcBOMElements(4)
                        _BOMLineFields.Add(readField)
                    Case _SrcBOMElements(5), _SrcBOMElements(6)
                        _BOMLineExtraFields.Add(readField)
                    Case _SrcBOMElements(1), _SrcBOMElements(7), _SrcBOMElements(8), _SrcBOMElements(9)
                        _BOMParentFields.Add(readField)
                End Select
                sbSelectedFields.AppendLine(readField.ToString)
            Next
            logger.InfoFormat("BOM fields: {0}", sbSelectedFields.ToString)
        End With

    End Sub

    Private Sub GetStructureValues(ByVal AsmOccInfo As OccInfo, ByVal SubTrElement As SETransferElement, ByVal FormatProvider As System.Globalization.CultureInfo, ByRef FieldValues As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData))
        Dim fieldValue As Framework.Interfaces.ITransferOptions.TransferFieldData
        ' The caller's list is always replaced, so one row is returned even if no field is read.
        FieldValues = New List(Of Framework.Interfaces.ITransferOptions.TransferFieldData)

        'get the TrElement for the occElement
        Dim AsmTrElement As SETransferElement = _TransferDictByElement(AsmOccInfo.OccElement)
        logger.Debug(String.Format("Read data from {0}, {1} fields", AsmTrElement.ID, _TrOptions.StructureFields.Count))

        Try
            For Each TrField As Framework.Interfaces.ITransferOptions.TransferField In _TrOptions.StructureFields
                fieldValue = New Framework.Interfaces.ITransferOptions.TransferFieldData With {.FieldID = TrField.FieldID}
                ' The assembly element computes each value from the parent occurrence, the child
                ' element and the occurrence map, which lets it resolve other elements.
                AsmTrElement.GetStructureValue(AsmOccInfo, SubTrElement, TrField, _TransferDictByElement, FormatProvider, fieldValue)

                If Me.ErrText = "" Then
                    Me.ErrText = AsmTrElement.ErrorText
                End If
                FieldValues.Add(fieldValue)
            Next
        Catch ex As Exception
            logger.Error(ex)
            ' A failing field stops the row; fields before it stay in the row and those after it
            ' are left out.
            If Me.ErrText = "" Then
                Me.ErrText = ex.Message
            End If
        End Try

    End Sub

    Private Function CheckElement(ByVal NodeElement As SETransferElement) As Boolean

        ' Only an empty ID fails; the ID text itself is not checked further.
        If NodeElement.ID <> "" Then
            Return True
        Else
            ' With the default text, NodeElement.ID fills the second placeholder, which is empty
            ' at this point.
            Dim msgText As String = GetLocalString("Parse.MissingID", "File {0} has no unique ID {1}", NodeElement.Filename, NodeElement.ID)
            logger.Error(msgText)
            _FailedNodeElements.Add(NodeElement)
            NodeElement.ErrorText = msgText
            Return False
        End If
    End Function

    Private Function IsDuplicateElement(ByVal NodeElement As SETransferElement, ByVal NodesList As Dictionary(Of String, Framework.Interfaces.ITransferOptions.TransferElement))
        Dim doubleFile As Boolean = False
        ' An ID counts as a duplicate only when it is already held by a different full file name.
        If NodesList.ContainsKey(NodeElement.ID) AndAlso DirectCast(NodesList(NodeElement.ID), SETransferElement).Fullname <> NodeElement.Fullname Then
            Dim msgText As String = GetLocalString("Parse.DuplicateID", "ID {0} in {1} is already used in {2}", NodeElement.ID, NodeElement.Filename, DirectCast(NodesList(NodeElement.ID), SETransferElement).Filename)
            logger.Error(msgText)
            _FailedNodeElements.Add(NodeElement)
            ' Set as a warning, not an error, so AddToErrorText does not mark it as a hard
            ' failure.
            NodeElement.WarningText = msgText
            doubleFile = True
        End If

        Return doubleFile
    End Function

    Private Sub AsmParserDebugPrint()
        For Each EK As OccInfo In _AsmParser.UniqueAsmNodes
            For Each KM As OccInfo In EK.AllChildren.Values
                ' Writes one debug line per child that has a quantity description, adding ", BOM"
                ' when the child is included in the BOM.
                Dim bom As String = CType(IIf(KM.IncludeInBom, ", BOM", ""), String)
                If KM.QuantityDescription <> "" Then
                    Debug.Print("#" & EK.OccElement.OccFullFileName & " " & KM.QuantityDescription & bom & " #")
                End If
            Next
        Next
    End Sub

    Private Sub AddToErrorText(ByVal TrElement As SETransferElement, ByVal MaxLines As Integer, ByRef MessageText As String, ByRef CurrentLine As Integer, ByRef ErrorFound As Boolean)
        ' Kept to detect the call in which the line count first goes past MaxLines.
        Dim startLine As Integer = CurrentLine
        'Error has Priority     
        If Not String.IsNullOrEmpty(TrElement.ErrorText) Then
            If CurrentLine < MaxLines Then
                MessageText = MessageText + vbNewLine & " * " & TrElement.ErrorText
            End If
            ' Counted even when past MaxLines, so CurrentLine tracks every message, shown or not.
            CurrentLine += 1
            ErrorFound = True
        End If

        If Not String.IsNullOrEmpty(TrElement.WarningText) Then
            If CurrentLine < MaxLines Then
                MessageText = MessageText + vbNewLine & " * " & TrElement.WarningText
            End If
            CurrentLine += 1
        End If

        ' The "..." is added once, by the call in which the count first passes MaxLines. With 12
        ' single-text elements and MaxLines 10, ten lines are shown, "..." follows the tenth,
        ' and the rest are counted but dropped.
        If startLine <= MaxLines AndAlso CurrentLine > MaxLines Then
            MessageText = MessageText + vbNewLine & "..."
        End If
    End Sub

End Class
