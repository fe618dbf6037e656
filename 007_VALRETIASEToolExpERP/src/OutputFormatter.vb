' Writes parsed element and bill-of-materials data into delimited text files, as the
' ITransferOutputFormatter used by the transfer process. InitOutput must run first: it stores the
' options, builds the file set through GenerateOutputFileNames and the Add* helpers, and checks
' the final targets. WriteNodes and WriteBom then look up files in that set by key: the top
' element ID, a node ID, or "BOM_" plus an ID. FinalizeOuput renames the temp files last. Line
' text is built in the shared _sb buffer, and one-field-per-line output reads its position from
' the shared _LineCount cursor.
Imports System.Text

Imports System.IO
Imports log4net

Imports VALRETIA.Framework.Interfaces
Imports VALRETIA.SolidEdge

Public Class OutputFormatter
    Implements ITransferOutputFormatter

    ''' <summary>
    ''' One logger per class, named after the declaring type.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' File set keyed by element ID or "BOM_"+ID. It is filled by InitOutput and read by
    ''' WriteNodes, WriteBom and FinalizeOuput, so calling those before InitOutput leaves it
    ''' Nothing.
    ''' </summary>
    Private _outFiles As FileOutput
    ''' <summary>
    ''' Same object that InitOutput received. GenerateOutputFileNames may overwrite its node and BOM
    ''' modes, and the writers then see those changes.
    ''' </summary>
    Private _OutOptions As ITransferOutputOptions
    Public Property ErrText As String Implements ITransferOutputFormatter.ErrText

    ''' <summary>
    ''' Buffer for one output line. AddToOutputLine creates it lazily, and GetDataHeader and
    ''' GetDataInOneLine set it back to Nothing after reading it, so each line starts empty.
    ''' </summary>
    Private _sb As StringBuilder
    ''' <summary>
    ''' Position used by GetNextDataLine when it hands out one field per call; callers reset it to 0
    ''' before each record.
    ''' </summary>
    Private _LineCount As Integer

    Public Function InitOutput(OOptions As ITransferOutputOptions, InParser As ITransferInputParser) As Boolean _
        Implements ITransferOutputFormatter.InitOutput
        Dim FileExists = False

        logger.Info("Init Output")
        ' Clears the auto-property's backing field so an error from an earlier run does not carry
        ' over.
        _ErrText = ""
        _OutOptions = OOptions
        _outFiles = GenerateOutputFileNames(OOptions, InParser)
        ' ErrText was already set by GenerateOutputFileNames. Invalid file patterns do not reach
        ' this line, because they raise ArgumentException out of this method instead.
        If _outFiles Is Nothing Then Return False
        'delete existing temp files
        _outFiles.DeleteAllTempFiles()

        ' The loop visits every target, even after an existing file is found, so every target gets
        ' an encoding and every conflict is checked.
        For Each sTarget In _outFiles.OutFiles
            ' Only the final file name is checked here; the temp names are built separately by
            ' ValidateNamePattern.
            If System.IO.File.Exists(sTarget.Filename) Then
                ' With DeleteExistingFiles an existing target is removed; otherwise it is only
                ' flagged, and the whole initialisation fails.
                If OOptions.DeleteExistingFiles Then
                    sTarget.DeleteTarget()
                Else
                    FileExists = True
                End If
            End If

            'set encoding
            Select Case OOptions.OutputEncoding.ToUpper
                ' ToUpper makes the match case-insensitive, so "utf-8" also selects UTF8; an empty
                ' value and any unknown name both fall back to UTF8.
                Case "", "UTF-8"
                    sTarget.TargetWriter.OutEncoding = FileWriter.OutEncodings.UTF8
                Case "CP1252"
                    sTarget.TargetWriter.OutEncoding = FileWriter.OutEncodings.CP1252
                Case "UTF-8-NO-BOM"
                    sTarget.TargetWriter.OutEncoding = FileWriter.OutEncodings.UTF8_NoBOM
                Case Else
                    sTarget.TargetWriter.OutEncoding = FileWriter.OutEncodings.UTF8
            End Select
        Next

        If FileExists Then
            logger.Error("some output files exist")
            ErrText = "output file(s) exist"
        Else
            logger.InfoFormat("write to {0} files", _outFiles.OutFiles.Count)
        End If

        ' Initialisation succeeds only if no existing target was left in place.
        Return Not FileExists
    End Function 'InitOutput

    Public Function WriteNodes(TOptions As ITransferOptions, InParser As ITransferInputParser) As Boolean _
        Implements ITransferOutputFormatter.WriteNodes
        logger.InfoFormat("Write element information: {0} Elements", InParser.ElementList.Count)

        ' The node mode may have been forced to OneNodeFile by GenerateOutputFileNames when
        ' everything goes into one file.
        If _OutOptions.OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.OneNodeFile Then
            'one single file
            Dim dataLines As List(Of ITransferOptions.TransferFieldData) = Nothing
            ' Key matches the one registered by AddAllInOneFile or AddOneNodesFile: the top
            ' element ID without a prefix.
            Dim outFile As TargetFile = _outFiles.GetFile(InParser.TopElement.ID)
            Dim inFiles As ITransferInputParser = InParser

            ' In OutputPerAll, nodes and BOM share one file, so a section name comes before each
            ' part.
            If _OutOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputPerAll Then
                outFile.WriteLine(_OutOptions.NodeSectionName, False)
            End If
            ' The header takes its names from TOptions.ElementFields, while the data lines below
            ' use InParser.TConfig.ElementFields. When the header is disabled, GetDataHeader
            ' returns Nothing.
            outFile.WriteLine(GetDataHeader(_OutOptions.EnableNodeHeader, TOptions.ElementFields, _OutOptions.NodeFieldSeparator), True)

            For Each node In inFiles.ElementList
                dataLines = InParser.ReadInputNodeValuesForItem(node)
                If _OutOptions.OneFieldPerLine Then
                    '1 field per line
                    _LineCount = 0
                    ' One output line per configured field. If the parser returned fewer values
                    ' than there are fields, GetNextDataLine returns Nothing for the extra calls.
                    For Each field In InParser.TConfig.ElementFields
                        outFile.WriteLine(GetNextDataLine(InParser.TConfig.ElementFields, dataLines, _OutOptions.EnableFieldTitles, _OutOptions.NodeTitleSeparator), True)
                    Next field
                Else
                    outFile.WriteLine(GetDataInOneLine(InParser.TConfig.ElementFields, dataLines, _OutOptions.NodeFieldSeparator), True)
                End If
            Next node
            inFiles = Nothing

            ' Every node is written regardless; success depends only on whether the parser
            ' recorded an error text.
            Return InParser.ErrText = ""

        ElseIf _OutOptions.OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.NodeFilePerNode Then
            'write to n files: n parts
            Dim dataLines As List(Of ITransferOptions.TransferFieldData) = Nothing
            Dim inFiles As ITransferInputParser = InParser

            For Each node In inFiles.ElementList
                ' Each node file gets its own header, looked up by node.ID, the key used by
                ' AddIndividualNodeFiles.
                _outFiles.GetFile(node.ID).WriteLine(GetDataHeader(_OutOptions.EnableNodeHeader, TOptions.ElementFields, _OutOptions.NodeFieldSeparator), True)
                dataLines = InParser.ReadInputNodeValuesForItem(node)
                If _OutOptions.OneFieldPerLine Then
                    '1 field per line
                    _LineCount = 0
                    For Each field In InParser.TConfig.ElementFields
                        _outFiles.GetFile(node.ID).WriteLine(GetNextDataLine(InParser.TConfig.ElementFields, dataLines, _OutOptions.EnableFieldTitles, _OutOptions.NodeTitleSeparator), True)
                    Next field
                Else
                    _outFiles.GetFile(node.ID).WriteLine(GetDataInOneLine(InParser.TConfig.ElementFields, dataLines, _OutOptions.NodeFieldSeparator), True)
                End If
            Next node
            inFiles = Nothing

            Return InParser.ErrText = ""
        Else
            ' Any other node mode is rejected here.
            Throw New NotImplementedException("write Nodes")
        End If
    End Function

    Public Function WriteBom(TOptions As ITransferOptions, InParser As ITransferInputParser) As Boolean _
        Implements ITransferOutputFormatter.WriteBom
        logger.InfoFormat("Write structure information: {0} BOMs", InParser.UniqueAsmElementList.Count)
        ' For OutputAll, GenerateOutputFileNames registers no BOM files, so this step reports
        ' success without writing anything.
        If _OutOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputAll Then Return True

        If _OutOptions.OutputBomMode = ITransferOutputOptions.eOutputBomMode.SingleStructureFile Then
            'write structure to one file
            Dim dataLines As List(Of List(Of ITransferOptions.TransferFieldData)) = Nothing
            Dim outFile As TargetFile
            Dim inFiles As ITransferInputParser = InParser

            ' In OutputPerAll the BOM goes into the same file as the nodes, keyed by the plain top
            ' ID; otherwise it goes into the "BOM_"+top ID file from AddOneStructureFile.
            If _OutOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputPerAll Then
                outFile = _outFiles.GetFile(InParser.TopElement.ID)
            Else
                outFile = _outFiles.GetFile("BOM_" & InParser.TopElement.ID)
            End If

            ' With no assemblies the method fails before anything is written, including the
            ' section name and header.
            If Not inFiles.UniqueAsmElementList.Count > 0 Then Return False
            If _OutOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputPerAll Then
                outFile.WriteLine(_OutOptions.BomSectionName, True)
            End If
            outFile.WriteLine(GetDataHeader(_OutOptions.EnableBomHeader, TOptions.StructureFields, _OutOptions.BomFieldSeparator), True)

            For Each asm In inFiles.UniqueAsmElementList
                ' Returns one inner list per BOM line, each holding that line's field values in
                ' order.
                dataLines = InParser.ReadInputBomValuesForItem(asm)
                If _OutOptions.OneBomFieldPerLine Then
                    '1 field per line
                    For Each line In dataLines
                        ' Reset per BOM line, not per assembly, so each BOM line starts again at
                        ' its first field.
                        _LineCount = 0
                        For Each field In line
                            ' The loop runs over the line's own values, so the cursor never passes
                            ' the data count here. Titles are taken from TConfig.StructureFields
                            ' by the same position.
                            outFile.WriteLine(GetNextDataLine(InParser.TConfig.StructureFields, line, _OutOptions.EnableBomTitles,
                                                                        _OutOptions.BomTitleSeparator), True)
                        Next field
                    Next line
                Else
                    '1 line for each BOM line
                    For i = 0 To dataLines.Count - 1
                        ' One separated line per BOM line, for example values "P1","2","pcs" with
                        ' ";" give "P1;2;pcs".
                        outFile.WriteLine(GetDataInOneLine(InParser.TConfig.StructureFields, dataLines(i),
                                                                     _OutOptions.BomFieldSeparator), True)
                    Next i
                End If

            Next asm
            inFiles = Nothing

            ' As in WriteNodes, the result reflects only the parser's error text.
            Return (InParser.ErrText = "")

        ElseIf _OutOptions.OutputBomMode = ITransferOutputOptions.eOutputBomMode.SeparateStuctureFiles Then
            'write to n files
            Dim dataLines As List(Of List(Of ITransferOptions.TransferFieldData)) = Nothing
            Dim inFiles As ITransferInputParser = InParser

            ' Each assembly writes to "BOM_"+its ID. AddIndividualStructureFiles registers that
            ' key only for elements whose HasBom is set.
            For Each asm In inFiles.UniqueAsmElementList
                ' This branch has no empty-list check, so with no assemblies nothing is written
                ' and the result comes from the parser's error text.
                _outFiles.GetFile("BOM_" & asm.ID).WriteLine(GetDataHeader(_OutOptions.EnableBomHeader, TOptions.StructureFields, _OutOptions.BomFieldSeparator), True)
                dataLines = InParser.ReadInputBomValuesForItem(asm)
                If _OutOptions.OneBomFieldPerLine Then
                    '1 field per line
                    For Each line In dataLines
                        _LineCount = 0
                        For Each field In line
                            _outFiles.GetFile("BOM_" & asm.ID).WriteLine(GetNextDataLine(InParser.TConfig.StructureFields, line, _OutOptions.EnableBomTitles,
                                                                        _OutOptions.BomTitleSeparator), True)
                        Next field
                    Next line
                Else
                    '1 line for each BOM line
                    For i = 0 To dataLines.Count - 1
                        _outFiles.GetFile("BOM_" & asm.ID).WriteLine(GetDataInOneLine(InParser.TConfig.StructureFields, dataLines(i),
                                                                     _OutOptions.BomFieldSeparator), True)
                    Next i
                End If

            Next asm
            inFiles = Nothing

            Return (InParser.ErrText = "")
        Else
            ' Any other BOM mode is rejected here.
            Throw New NotImplementedException("write BOM")
        End If
    End Function

    Public Function FinalizeOuput() As Boolean Implements ITransferOutputFormatter.FinalizeOuput
        logger.Info("Finalize all output file")

        'rename the temp files
        _outFiles.RenameAllFiles()
        ErrText = _outFiles.LastFileError
        ' VB treats Nothing as equal to "", so a LastFileError of Nothing also counts as success.
        Return ErrText = ""
    End Function

    Private Function GenerateOutputFileNames(OOptions As ITransferOutputOptions, InParser As ITransferInputParser) As FileOutput

        Dim outfiles As New FileOutput()
        ' Captured once, so every file of one run carries the same timestamp in its name.
        Dim oDateTimeStamp = Now
        logger.InfoFormat("write to {0}", OOptions.TargetPath)
        ' Existence is checked once, before any name is built.
        If Not System.IO.Directory.Exists(OOptions.TargetPath) Then
            ErrText = "Target directory not found"
            ' ErrText is set and no collection is returned, so InitOutput fails.
            Return Nothing
        End If

        'analyze the required file output
        If OOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputPerAll Then
            'this is the simplest case: nodes and structure in one file
            'overwrite the settings, just to make sure
            OOptions.OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.OneNodeFile
            ' These overwrites change the shared options object, so WriteNodes and WriteBom take
            ' the single-file branches in this mode.
            OOptions.OutputBomMode = ITransferOutputOptions.eOutputBomMode.SingleStructureFile

            ' When ElementList is Nothing, no file is registered and an empty set is returned, so
            ' InitOutput succeeds with zero files.
            If Not InParser.ElementList Is Nothing Then
                ' The combined file uses the node file pattern; the BOM pattern is not consulted
                ' in this mode.
                AddAllInOneFile(outfiles, OOptions.TargetPath, OOptions.NodeFilePattern, oDateTimeStamp, InParser)
            End If
        ElseIf (OOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputIndividual) _
            Or (OOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputAll) Then
            'One file per node and one file per structure (or one file per sub assembly)
            If Not InParser.ElementList Is Nothing Then

                'nodes
                If OOptions.OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.OneNodeFile Then
                    'add one file for all elements
                    AddOneNodesFile(outfiles, OOptions.TargetPath, OOptions.NodeFilePattern, oDateTimeStamp, InParser)
                ElseIf (OOptions.OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.NodeFilePerNode) Then
                    'add one file per node
                    AddIndividualNodeFiles(outfiles, OOptions.TargetPath, OOptions.NodeFilePattern, oDateTimeStamp, InParser)
                Else
                    ' Exceptions from here and from the Add* helpers are not caught in this method
                    ' or in InitOutput, so they reach InitOutput's caller.
                    Throw New NotImplementedException("unknown nodes output mode")
                End If

                'structure/BOM
                If Not OOptions.OutputGeneralMode = ITransferOutputOptions.eOutputMode.OutputAll Then
                    ' Reached only for OutputIndividual, since OutputAll skips BOM files.
                    If OOptions.OutputBomMode = ITransferOutputOptions.eOutputBomMode.SingleStructureFile Then
                        'add one structure file
                        AddOneStructureFile(outfiles, OOptions.TargetPath, OOptions.BomFilePattern, oDateTimeStamp, InParser)
                    ElseIf (OOptions.OutputBomMode = ITransferOutputOptions.eOutputBomMode.SeparateStuctureFiles) Then
                        'add one structure file per assembly
                        AddIndividualStructureFiles(outfiles, OOptions.TargetPath, OOptions.BomFilePattern, oDateTimeStamp, InParser)
                    Else
                        Throw New NotImplementedException("Unknown structure output mode")
                    End If
                End If
            Else
                'no elements
                Throw New NotImplementedException("No elements??")
            End If
        Else
            Throw New NotImplementedException("Unknown general nodes output mode")
        End If

        ' The set holds at least one entry per registered node or BOM key, each pairing a final
        ' path with a temp path.
        Return outfiles

    End Function

    ''' <summary>
    ''' add the single output file
    ''' </summary>
    Private Sub AddAllInOneFile(ofiles As FileOutput, TargetPath As String, FilePattern As String, TimeStamp As Date,
                                InParser As ITransferInputParser)
        Dim sNamePattern1 As String
        Dim sNamePattern2 As String = ""
        Dim sFileExtension As String = ""


        ' In VB, a Nothing pattern also compares equal to "", so it gets the default as well.
        If FilePattern = "" Then
            ' Default pattern. Top ID "P100" with Rev "A" gives "P100_A_" plus a 14-digit
            ' timestamp plus ".erp"; the temp name ends in ".temp" instead.
            sNamePattern1 = "{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            sNamePattern1 = FilePattern
        End If
        Try
            If ValidateNamePattern(sNamePattern1, sFileExtension, sNamePattern2) Then
                ' The placeholder strings show the pattern in the log. Because String is not
                ' IFormattable, the date format in {2:...} is ignored for "{Date}".
                logger.InfoFormat("File pattern: {0}", String.Format(sNamePattern1, "{Top ID}", "{Top Rev}", "{Date}"))
                With InParser
                    ' Registers the file under the top element ID with the final path and the temp
                    ' path. Both go through the same String.Format, so a pattern using {3} fails
                    ' here.
                    ofiles.Add(.TopElement.ID,
                                Path.Combine(TargetPath,
                                              String.Format(sNamePattern1, .TopElement.ID, .TopElement.Rev, TimeStamp)),
                                Path.Combine(TargetPath,
                                              String.Format(sNamePattern2, .TopElement.ID, .TopElement.Rev, TimeStamp)))
                End With
            Else
                logger.ErrorFormat("File pattern is invalid: {0}", sNamePattern1)
                Throw New ArgumentException("File pattern is invalid: " & sNamePattern1)
            End If
        Catch ex As Exception
            ' This Catch also catches the ArgumentException from the Else branch and any
            ' FormatException, so callers receive this "Format of..." message in both cases.
            logger.ErrorFormat("Format of file pattern is invalid: {0}", sNamePattern1)
            Throw New ArgumentException("Format of file pattern is invalid: " & sNamePattern1)
        End Try

    End Sub 'AddAllInOneFile

    Private Sub AddOneNodesFile(ofiles As FileOutput, TargetPath As String, FilePattern As String, TimeStamp As Date,
                                InParser As ITransferInputParser)
        Dim sNamePattern1 As String
        Dim sNamePattern2 As String = ""
        Dim sFileExtension As String = ""


        If FilePattern = "" Then
            ' Same arguments and key as AddAllInOneFile: top ID {0}, Rev {1} and timestamp {2}.
            sNamePattern1 = "Nodes_{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            sNamePattern1 = FilePattern
        End If
        Try
            If ValidateNamePattern(sNamePattern1, sFileExtension, sNamePattern2) Then
                logger.InfoFormat("Nodes file pattern: {0}", String.Format(sNamePattern1, "{Top ID}", "{Top Rev}", "{Date}"))
                With InParser
                    ' Keyed by the plain top ID, which WriteNodes looks up in OneNodeFile mode.
                    ofiles.Add(.TopElement.ID,
                                Path.Combine(TargetPath,
                                              String.Format(sNamePattern1, .TopElement.ID, .TopElement.Rev, TimeStamp)),
                                Path.Combine(TargetPath,
                                              String.Format(sNamePattern2, .TopElement.ID, .TopElement.Rev, TimeStamp)))
                End With
            Else
                logger.ErrorFormat("Node file pattern is invalid: {0}", sNamePattern1)
                Throw New ArgumentException("Node file pattern is invalid: " & sNamePattern1)
            End If
        Catch ex As Exception
            ' Wraps both a rejected pattern and a formatting error in the same ArgumentException.
            logger.ErrorFormat("Format of Node file pattern is invalid: {0}", sNamePattern1)
            Throw New ArgumentException("Format of Node file pattern is invalid: " & sNamePattern1)
        End Try
    End Sub

    Private Sub AddIndividualNodeFiles(ofiles As FileOutput, TargetPath As String, FilePattern As String, TimeStamp As Date,
                                       InParser As ITransferInputParser)
        Dim sNamePattern1 As String
        Dim sNamePattern2 As String = ""
        Dim sFileExtension As String = ""

        If FilePattern = "" Then
            ' This pattern takes four arguments: top ID, top Rev, node ID {2} and timestamp {3}. A
            ' custom pattern may use any of them.
            sNamePattern1 = "Node_{0}_{1}_{2}_{3:yyyyMMddHHmmss}.art"
        Else
            sNamePattern1 = FilePattern
        End If
        Try
            If ValidateNamePattern(sNamePattern1, sFileExtension, sNamePattern2) Then
                logger.InfoFormat("Node file pattern: {0}", String.Format(sNamePattern1, "{Top ID}", "{Top Rev}", "{Node ID}", "{Date}"))
                With InParser
                    ' One file per element, keyed by the element's ID, which WriteNodes uses in
                    ' NodeFilePerNode mode.
                    For i = 0 To .ElementList.Count - 1
                        ofiles.Add(.ElementList.Item(i).ID,
                                    Path.Combine(TargetPath,
                                                 String.Format(sNamePattern1, .TopElement.ID, .TopElement.Rev, .ElementList(i).ID, TimeStamp)),
                                    Path.Combine(TargetPath,
                                                 String.Format(sNamePattern2, .TopElement.ID, .TopElement.Rev, .ElementList(i).ID, TimeStamp)))
                    Next i
                End With
            Else
                logger.ErrorFormat("Node file pattern is invalid: {0}", sNamePattern1)
                Throw New ArgumentException("Node file pattern is invalid: " & sNamePattern1)
            End If
        Catch ex As Exception
            logger.ErrorFormat("Format of Node file pattern is invalid: {0}", sNamePattern1)
            Throw New ArgumentException("Format of Node file pattern is invalid: " & sNamePattern1)
        End Try
    End Sub

    Private Sub AddOneStructureFile(ofiles As FileOutput, TargetPath As String, FilePattern As String, TimeStamp As Date,
                                    InParser As ITransferInputParser)
        Dim sNamePattern1 As String
        Dim sNamePattern2 As String = ""
        Dim sFileExtension As String = ""

        If FilePattern = "" Then
            ' Default pattern with the same three arguments as the node file; only the prefix and
            ' meaning differ.
            sNamePattern1 = "Bom_{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            sNamePattern1 = FilePattern
        End If
        Try
            If ValidateNamePattern(sNamePattern1, sFileExtension, sNamePattern2) Then
                logger.InfoFormat("Structure file pattern: {0}", String.Format(sNamePattern1, "{Top ID}", "{Top Rev}", "{Date}"))
                With InParser
                    ' The "BOM_" prefix keeps this key apart from the node file's key, which is
                    ' the plain top ID.
                    ofiles.Add("BOM_" & .TopElement.ID,
                                Path.Combine(TargetPath,
                                              String.Format(sNamePattern1, .TopElement.ID, .TopElement.Rev, TimeStamp)),
                                Path.Combine(TargetPath,
                                              String.Format(sNamePattern2, .TopElement.ID, .TopElement.Rev, TimeStamp)))
                End With
            Else
                logger.ErrorFormat("Structure file pattern is invalid: {0}", sNamePattern1)
                Throw New ArgumentException("Structure file pattern is invalid: " & sNamePattern1)
            End If
        Catch ex As Exception
            logger.ErrorFormat("Format of Structure file pattern is invalid: {0}", sNamePattern1)
            Throw New ArgumentException("Format of Structure file pattern is invalid: " & sNamePattern1)
        End Try
    End Sub

    Private Sub AddIndividualStructureFiles(ofiles As FileOutput, TargetPath As String, FilePattern As String,
                                            TimeStamp As Date, InParser As ITransferInputParser)
        Dim sNamePattern1 As String
        Dim sNamePattern2 As String = ""
        Dim sFileExtension As String = ""

        If FilePattern = "" Then
            ' Four-argument pattern like AddIndividualNodeFiles, with node ID {2} and timestamp
            ' {3}.
            sNamePattern1 = "Bom_{0}_{1}_{2}_{3:yyyyMMddHHmmss}.list"
        Else
            sNamePattern1 = FilePattern
        End If
        Try
            If ValidateNamePattern(sNamePattern1, sFileExtension, sNamePattern2) Then
                logger.InfoFormat("Structure file pattern: {0}", String.Format(sNamePattern1, "{Top ID}", "{Top Rev}", "{Node ID}", "{Date}"))
                With InParser
                    For i = 0 To .ElementList.Count - 1
                        ' Only elements flagged HasBom get a structure file; others are not
                        ' registered.
                        If .ElementList.Item(i).HasBom Then
                            ofiles.Add("BOM_" & .ElementList.Item(i).ID,
                                        Path.Combine(TargetPath, String.Format(sNamePattern1, .TopElement.ID, .TopElement.Rev,
                                                                                .ElementList(i).ID, TimeStamp)),
                                        Path.Combine(TargetPath, String.Format(sNamePattern2, .TopElement.ID, .TopElement.Rev,
                                                                                .ElementList(i).ID, TimeStamp)))
                        End If
                    Next i
                End With
            Else
                logger.ErrorFormat("Structure file pattern is invalid: {0}", sNamePattern1)
                Throw New ArgumentException("Structure file pattern is invalid: " & sNamePattern1)
            End If
        Catch ex As Exception
            logger.ErrorFormat("Format of Structure file pattern is invalid: {0}", sNamePattern1)
            Throw New ArgumentException("Format of Structure file pattern is invalid: " & sNamePattern1)
        End Try
    End Sub

    Private Function GetDataHeader(DoOutputHeader As Boolean,
                                   Elements As List(Of ITransferOptions.TransferField), FieldSepChar As String) As String
        ' Resets the shared cursor even when no header is written.
        _LineCount = 0
        If DoOutputHeader Then
            ' The last field gets no trailing separator. For example, names "ID","Rev","Qty" with
            ' ";" give "ID;Rev;Qty".
            Dim lastfield = Elements.Count - 1
            For i = 0 To lastfield
                AddToOutputLine(Elements(i).Name, FieldSepChar, i >= lastfield)
            Next i

            Dim s = _sb.ToString
            ' Clearing the buffer makes the next AddToOutputLine start a new line.
            _sb = Nothing
            Return s
        Else
            ' No header text; the value passed to WriteLine is Nothing.
            Return Nothing
        End If
    End Function

    Private Function GetNextDataLine(FieldList As List(Of ITransferOptions.TransferField),
                                     DataList As List(Of ITransferOptions.TransferFieldData), DoFieldHeader As Boolean,
                                     FieldSeparator As String) As String

        ' Advances first, so the first call after a reset reads index 0.
        _LineCount += 1
        ' Past the last value the method returns Nothing, and the cursor keeps growing on further
        ' calls.
        If _LineCount > DataList.Count Then
            Return Nothing
        Else
            If DoFieldHeader Then
                ' Title and value are joined by the title separator, for example field "Qty",
                ' value "2" and "=" give "Qty=2". The title is taken from FieldList at the same
                ' position as the value.
                Return FieldList(_LineCount - 1).Name & FieldSeparator &
                       DataList(_LineCount - 1).OutValue
            Else
                Return DataList(_LineCount - 1).OutValue
            End If
        End If
    End Function

    Private Function GetDataInOneLine(FieldList As List(Of ITransferOptions.TransferField),
                                      DataList As List(Of ITransferOptions.TransferFieldData), FieldSepChar As String) _
        As String

        ' The line length follows the data count, not the field list.
        Dim lastfield = DataList.Count - 1
        For i = 0 To lastfield
            ' With DoTrailingSeparators every value is followed by the separator, so "A","B" with
            ' ";" gives "A;B;" rather than "A;B".
            If Not _OutOptions.DoTrailingSeparators Then
                AddToOutputLine(DataList(i).OutValue, FieldSepChar, i >= lastfield)
            Else
                AddToOutputLine(DataList(i).OutValue, FieldSepChar, False)
            End If
        Next i

        Dim s = _sb.ToString
        _sb = Nothing
        Return s

    End Function

    ''' <summary>
    ''' Sep is a Char, so a multi-character separator string is reduced to its first character by
    ''' VB's String-to-Char conversion.
    ''' </summary>
    Private Sub AddToOutputLine(sValue As String, Sep As Char, Last As Boolean)
        If _sb Is Nothing Then _sb = New StringBuilder(2000)
        ' A separator inside a value would split the field, so it becomes a space: with ";" the
        ' value "M8;A2" is written as "M8 A2".
        If sValue.Contains(Sep) Then
            sValue = sValue.Replace(Sep, " ")
        End If
        _sb.Append(sValue)
        If Not Last Then _sb.Append(Sep)
    End Sub

    ''' <summary>
    ''' check the name pattern, and provide the final and the temp name
    ''' </summary>
    ''' <param name="NamePattern">e.g. Nodes_{0}_{1}_{2:yyyymmdd}.erp</param>
    Private Function ValidateNamePattern(NamePattern As String, ByRef FileExtension As String,
                                         ByRef NamePatternTemp As String) As Boolean
        ' If GetExtension throws, FileExtension keeps the value passed in; every caller passes "",
        ' so the pattern is then rejected.
        Try
            FileExtension = System.IO.Path.GetExtension(NamePattern)
        Catch ex As Exception

        End Try
        ' Cleared first so a rejected pattern leaves no temp pattern behind.
        NamePatternTemp = ""

        ' A pattern without an extension is invalid, for example "Nodes_{0}" yields "".
        If (FileExtension = "") Or Not (FileExtension.StartsWith(".")) Then
            Return False
        End If

        If NamePattern.EndsWith(FileExtension) Then
            Dim extpos As Integer = NamePattern.Length - FileExtension.Length

            ' Swaps the extension for ".temp", for example "Bom_{0}_{1}_{2:yyyyMMddHHmmss}.erp"
            ' becomes "Bom_{0}_{1}_{2:yyyyMMddHHmmss}.temp". It is formatted with the same
            ' arguments as the final name.
            NamePatternTemp = (NamePattern.Substring(0, extpos) & ".temp")
            Return True
        Else
            Return False
        End If
    End Function

End Class
