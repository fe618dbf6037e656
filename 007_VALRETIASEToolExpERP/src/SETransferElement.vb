' Wraps one Solid Edge occurrence document as a transfer element and reads configured field values
' from it for export. The constructor classifies the document as part, sheet metal or assembly and
' records its full path. For those three types it derives ID and Rev by evaluating the configured
' ID fields through GetElementValue. GetElementValue resolves fields of the element itself, while
' GetStructureValue resolves fields of a BOM line or its parent assembly by looking up other
' elements in a dictionary keyed by occurrence info. Most raw values pass through FormatValue
' according to the field's source type and target format, and BOM-line values from several
' matching occurrences are merged by the nested TransferFieldDataEx.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports System.IO
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System.Runtime.InteropServices

Imports log4net
Imports VALRETIA.Framework.Interfaces
Imports VALRETIA.Framework.Text
Imports VALRETIA.SolidEdge.Basic
Imports System.Globalization

''' <summary>
''' The public entry points catch exceptions from the private readers and report them through
''' ErrorText and the log instead of rethrowing, so one bad field does not stop the remaining
''' fields.
''' </summary>
Public Class SETransferElement
    Inherits ITransferOptions.TransferElement

    ''' <summary>
    ''' Undefined marks documents that get no full name and no ID; elements built from a Nothing
    ''' occurrence also stay Undefined, since that is the enum's zero value.
    ''' </summary>
    Public Enum eSEModelType
        Undefined
        Part
        Sheet
        Assembly
    End Enum

    Private _ModelType As eSEModelType
    Private _ModelDoc As SolidEdgeDocument = Nothing
    ''' <summary>
    ''' Occurrence info the element was built from; its NodeDocument supplies the model document,
    ''' and it is also the key type of the element dictionary used by GetStructureValue.
    ''' </summary>
    Private _OccIElement As OccElementInfo = Nothing
    ''' <summary>
    ''' Stays empty for Undefined documents, so Filename and FileNameOnly then return empty strings
    ''' too.
    ''' </summary>
    Private _Fullname As String

    Private logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Classification must finish before GetElementID runs, because ID fields of source MAT depend
    ''' on ModelType and FILE fields depend on the full name.
    ''' </summary>
    Public Sub New(ByVal OccElement As OccElementInfo, ByVal TOptions As ITransferOptions, ByVal FormatProvider As System.Globalization.CultureInfo)
        If OccElement IsNot Nothing Then
            _OccIElement = OccElement
            _ModelDoc = _OccIElement.NodeDocument
            _ModelType = eSEModelType.Undefined
            _Fullname = ""

            Select Case _ModelDoc.Type
                Case DocumentTypeConstants.igPartDocument
                    _ModelType = eSEModelType.Part
                    _Fullname = _ModelDoc.FullName
                Case DocumentTypeConstants.igSheetMetalDocument
                    _ModelType = eSEModelType.Sheet
                    _Fullname = _ModelDoc.FullName
                Case DocumentTypeConstants.igAssemblyDocument
                    Dim amDoc As AssemblyDocument = TryCast(_ModelDoc, AssemblyDocument)
                    ' An assembly that reports IsFileFamilyByDocument, or that cannot be cast to
                    ' AssemblyDocument, is left Undefined with no full name and no ID.
                    If amDoc IsNot Nothing AndAlso Not amDoc.IsFileFamilyByDocument Then
                        _ModelType = eSEModelType.Assembly
                        _Fullname = _ModelDoc.FullName
                        ' Only assemblies mark themselves as having a BOM; parts and sheet metal
                        ' leave HasBom at whatever the base class holds.
                        Me.HasBom = True
                    End If
                Case Else
                    _ModelType = eSEModelType.Undefined
                    _Fullname = ""
            End Select
            ' Failures while reading ID or Rev are shown in a message box and swallowed, so the
            ' element is still constructed, possibly with ID or Rev unset.
            If _ModelType <> eSEModelType.Undefined Then
                Try
                    GetElementID(TOptions, FormatProvider)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shared across all elements; when it is Nothing every message falls back to its built-in
    ''' default text.
    ''' </summary>
    Friend Shared Property Local() As NLS
    ''' <summary>
    ''' With no NLS table the default text is filled in with String.Format, e.g. "Error reading {0}:
    ''' {1}" with P1 "X" and p2 "boom" gives "Error reading X: boom". A default whose placeholders
    ''' do not parse is returned as is with "???" appended.
    ''' </summary>
    Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String, Optional ByVal P1 As String = "", Optional ByVal p2 As String = "") As Object
        If Local IsNot Nothing Then
            Return Local.GetNLString(MessageKey, 0, P1, p2)
        Else
            Try
                Return String.Format(MessageDefault, P1, p2)
            Catch ex As Exception
                Return MessageDefault & "???"
            End Try
        End If
    End Function

    Public ReadOnly Property ModelType() As eSEModelType
        Get
            Return _ModelType
        End Get
    End Property

    Public ReadOnly Property SEModelDoc() As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Get
            Return _ModelDoc
        End Get
    End Property

    Public ReadOnly Property Fullname() As String
        Get
            Return _Fullname
        End Get
    End Property

    ''' <summary>
    ''' Returns the name with extension, e.g. a full name ending in "bolt.par" yields "bolt.par",
    ''' while FileNameOnly below yields "bolt".
    ''' </summary>
    Public ReadOnly Property Filename() As String
        Get
            Return IO.Path.GetFileName(_Fullname)
        End Get
    End Property

    Public ReadOnly Property FileNameOnly() As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(_Fullname)
        End Get
    End Property

    Public ReadOnly Property ElementInfo() As OccElementInfo
        Get
            Return _OccIElement
        End Get
    End Property

    ''' <summary>
    ''' Holds only the most recent failure text; nothing in this class resets it between fields.
    ''' </summary>
    Public Overloads Property ErrorText() As String = ""
    Public Overloads Property WarningText() As String = ""


    ''' <summary>
    ''' Dispatches on the field's source element, compared case-insensitively, and leaves the
    ''' formatted result in FieldData.OutValue.
    ''' </summary>
    Public Overloads Sub GetElementValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByVal FieldData As ITransferOptions.TransferFieldData)
        Try
            Select Case Field.SourceElement.ToUpper()
                Case "NODE"
                    GetElementNodeValue(Field, FormatProvider, FieldData)
                Case "FILE"
                    GetElementFileValue(Field, FormatProvider, FieldData)
                Case "PROP"
                    GetElementPropValue(Field, FormatProvider, FieldData)
                Case "CPROP"
                    GetElementCustomPropValue(Field, FormatProvider, FieldData)
                Case "MAT"
                    ' Material data is only read from parts and sheet metal; assemblies get an
                    ' empty output instead of an error.
                    If Me.ModelType = eSEModelType.Part Or Me.ModelType = eSEModelType.Sheet Then
                        GetElementMaterialValue(Field, FormatProvider, FieldData)
                    Else
                        FieldData.OutValue = ""
                    End If
                ' A constant field copies its TargetFormat text verbatim, without any SourceType
                ' formatting.
                Case "CONSTANT", "CONST"
                    FieldData.OutValue = Field.TargetFormat

                Case Else
                    ' An unknown source element only logs a warning and leaves FieldData as the
                    ' caller passed it.
                    logger.Warn("Unknown source element: " & Field.SourceElement)
            End Select
        Catch ex As Exception
            ' Helpers throw NotImplementedException for unknown field names after setting their
            ' fallback output, so that output survives while ErrorText records the message.
            ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString(), ex.Message)
            logger.Error(ErrorText)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves a field for the BOM line of SubTrElement inside the assembly AsmOccInfo, or for
    ''' that assembly itself; TransElementDict must contain an element for every occurrence visited,
    ''' or the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Overloads Sub GetStructureValue(ByVal AsmOccInfo As OccInfo, ByVal SubTrElement As SETransferElement, ByVal Field As ITransferOptions.TransferField, _
                                           ByVal TransElementDict As Dictionary(Of OccElementInfo, SETransferElement), ByVal FormatProvider As System.Globalization.CultureInfo, ByVal FieldData As ITransferOptions.TransferFieldData)
        Try

            Select Case Field.SourceElement.ToUpper()
                Case "BL"
                    GetBomLineValueExpanded(AsmOccInfo, SubTrElement, "BL", Field, TransElementDict, FormatProvider, FieldData)
                Case "PARENT"
                    GetNodeInfoValue(AsmOccInfo, Field, TransElementDict, FormatProvider, FieldData)
                Case "CONSTANT", "CONST"
                    FieldData.OutValue = Field.TargetFormat
                Case Else
                    ' Dotted sources route a single-element reader to another element, e.g.
                    ' "BL.PROP" reads a property of the matching child part and "PARENT.CPROP" a
                    ' custom property of the assembly.
                    If Field.SourceElement.ToUpper.StartsWith("BL.") Or Field.SourceElement.ToUpper.StartsWith("PARENT.") Then
                        Dim PartElement As SETransferElement = Nothing
                        ' Everything after the first dot becomes the new source, e.g. "bl.cprop"
                        ' gives "CPROP"; MyField is a copy so the caller's field keeps its
                        ' original source element.
                        Dim NewSourceElement As String = Field.SourceElement.Substring(Field.SourceElement.IndexOf("."c) + 1).ToUpper
                        Dim MyField As New ITransferOptions.TransferField(Field)
                        MyField.SourceElement = NewSourceElement

                        Try

                            If Field.SourceElement.ToUpper.StartsWith("BL") Then
                                ' USER and OCC values come from the occurrences themselves, so no
                                ' child element lookup is needed for them.
                                If NewSourceElement <> "USER" And NewSourceElement <> "OCC" Then
                                    ' Only direct children are searched, and the first child whose
                                    ' ID and full name both match SubTrElement is used.
                                    For Each ChildOcc As OccInfo In AsmOccInfo.Children.Values
                                        Dim ChildTrPartElement As SETransferElement = TransElementDict(ChildOcc.OccElement)

                                        If ChildTrPartElement.ID = SubTrElement.ID AndAlso ChildTrPartElement.Fullname = SubTrElement.Fullname Then
                                            PartElement = ChildTrPartElement
                                            Exit For
                                        End If
                                    Next
                                End If
                            ElseIf Field.SourceElement.ToUpper.StartsWith("PARENT") Then
                                PartElement = TransElementDict(AsmOccInfo.OccElement)
                            End If
                        Catch ex As Exception
                        End Try

                        Select Case NewSourceElement
                            Case "PROP"
                                If PartElement IsNot Nothing Then PartElement.GetElementPropValue(MyField, FormatProvider, FieldData)
                            Case "CPROP"
                                If PartElement IsNot Nothing Then PartElement.GetElementCustomPropValue(MyField, FormatProvider, FieldData)
                            Case "FILE"
                                If PartElement IsNot Nothing Then PartElement.GetElementFileValue(MyField, FormatProvider, FieldData)
                            ' USER and OCC go through the expanded BOM-line path, so values from
                            ' every matching occurrence are merged into one result.
                            Case "USER"
                                GetBomLineValueExpanded(AsmOccInfo, SubTrElement, "USER", Field, TransElementDict, FormatProvider, FieldData)
                            Case "OCC"
                                GetBomLineValueExpanded(AsmOccInfo, SubTrElement, "OCC", MyField, TransElementDict, FormatProvider, FieldData)
                            Case Else
                                logger.Warn("Unknown source element: " & Field.SourceElement)
                        End Select
                    Else
                        logger.Warn("Unknown source element: " & Field.SourceElement)
                    End If
            End Select
        Catch ex As Exception
            ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString(), ex.Message)
            logger.Error(ErrorText)
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("TransferElement: ID={0}, REV={1}, Type={2}", ID, Rev, ModelType)
    End Function

#Region "Private methods"

    ''' <summary>
    ''' Reads identity values already computed by GetElementID; "ishardware" gives "True" or "False"
    ''' from the occurrence info before formatting.
    ''' </summary>
    Friend Sub GetElementNodeValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
        Select Case Field.SourceNameString.ToLower
            Case "id", "elementid"
                FieldData.InValue = ID
                FormatValue(FieldData, Field, FormatProvider)
            Case "revid", "rev"
                FieldData.InValue = Rev
                FormatValue(FieldData, Field, FormatProvider)
            Case "ishardware"
                FieldData.InValue = ElementInfo.IsHardwarePart.ToString
                FormatValue(FieldData, Field, FormatProvider)
            Case Else
                logger.Warn("Unknown field in Element: " & Field.SourceNameString)
                FieldData.InValue = ""
                ' The default is written to OutValue before the throw so that GetElementValue's
                ' catch leaves a usable value behind.
                FieldData.OutValue = Field.SourceDefault
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
        End Select
    End Sub

    ''' <summary>
    ''' Supplies the file name with extension, the full path, or the name without extension, each
    ''' formatted by SourceType.
    ''' </summary>
    Friend Sub GetElementFileValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
        Select Case Field.SourceNameString.ToLower
            Case "name"
                FieldData.InValue = Filename
                FormatValue(FieldData, Field, FormatProvider)
            Case "fullname"
                FieldData.InValue = Fullname
                FormatValue(FieldData, Field, FormatProvider)
            Case "namewithoutextension"
                FieldData.InValue = FileNameOnly
                FormatValue(FieldData, Field, FormatProvider)
            Case Else
                logger.Warn("Unknown field in FILE: " & Field.SourceNameString)
                FieldData.InValue = ""
                FieldData.OutValue = Field.SourceDefault
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "FILE", Field.SourceNameString))
        End Select
    End Sub

    ''' <summary>
    ''' SourceNameString must be a member name of ValidPropertyIDs; Enum.Parse is case-sensitive
    ''' here and also accepts a numeric string.
    ''' </summary>
    Friend Sub GetElementPropValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
        Dim PropID As SEModelParser.ValidPropertyIDs
        Dim PropValue As String = ""
        Try
            PropID = CInt(System.Enum.Parse(GetType(SEModelParser.ValidPropertyIDs), Field.SourceNameString))
            FieldData.InValue = VALRETIA.SolidEdge.Basic.SEProperties.GetDocPropertyByID(SEModelDoc, PropID, PropValue)
            ' An empty or missing document property falls back to SourceDefault, which is then
            ' formatted like a real value.
            If String.IsNullOrEmpty(FieldData.InValue) Then
                FieldData.InValue = Field.SourceDefault
            End If

        Catch ex As Exception
            logger.Warn("Unknown field in PROP: " & Field.SourceNameString)
            FieldData.InValue = ""
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "PROP", Field.SourceNameString))
        End Try
        FormatValue(FieldData, Field, FormatProvider)
    End Sub

#Region "External properties access"

    ''' <summary>
    ''' Called only from the constructor once the model type is known. GetElementValue catches its
    ''' own errors, so a failed ID field only sets ErrorText and ID takes whatever OutValue holds.
    ''' </summary>
    Private Sub GetElementID(ByVal TrOptions As TransferOptions, ByVal FormatProvider As System.Globalization.CultureInfo)
        Dim FieldData As ITransferOptions.TransferFieldData = Nothing
        FieldData = New ITransferOptions.TransferFieldData

        ' The first ID field supplies ID and the optional second one supplies Rev. Without a
        ' second field Rev is empty. Each read uses its own FieldData.
        If TrOptions.IDFields.Count > 0 Then
            GetElementValue(TrOptions.IDFields.Item(0), FormatProvider, FieldData)
            ID = FieldData.OutValue
        Else
            ' Having no ID fields at all is the one case that throws out of here; the constructor
            ' reports it in a message box.
            Throw New NotImplementedException(GetLocalString("Parse.IdUndefined", "No ID value found"))
        End If

        If TrOptions.IDFields.Count > 1 Then
            FieldData = New ITransferOptions.TransferFieldData
            GetElementValue(TrOptions.IDFields.Item(1), FormatProvider, FieldData)
            Rev = FieldData.OutValue
        Else
            Rev = ""
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Unlike the other readers, a failure here does not throw: OutValue receives the raw
    ''' SourceDefault without formatting and the method returns.
    ''' </summary>
    Private Sub GetElementCustomPropValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
        Try
            FieldData.InValue = VALRETIA.SolidEdge.Basic.SEProperties.GetDocCustomProperty(SEModelDoc, Field.SourceNameString)
            ' The default is used only when the property is absent; a property that exists but is
            ' empty keeps its empty value.
            If FieldData.InValue = "" AndAlso Not VALRETIA.SolidEdge.Basic.SEProperties.TestDocCustomPropertyExists(SEModelDoc, Field.SourceNameString) Then
                logger.DebugFormat("Property {0} in Custom properties not defined", Field.SourceNameString)
                FieldData.InValue = Field.SourceDefault
            End If
        Catch ex As Exception
            logger.Warn("Unknown field in CPROP: " & Field.SourceNameString)
            FieldData.InValue = ""
            FieldData.OutValue = Field.SourceDefault
            Exit Sub
        End Try
        FormatValue(FieldData, Field, FormatProvider)
    End Sub

    ''' <summary>
    ''' Input and output are cleared first, so any branch that reads nothing leaves an empty result
    ''' rather than stale data from the caller.
    ''' </summary>
    Private Sub GetElementMaterialValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
        Dim MatTable As MatTable = Nothing
        Dim GageName As String = ""
        FieldData.InValue = ""
        FieldData.OutValue = ""
        Dim MatProperty As String = Field.SourceNameString
        Select Case MatProperty.ToLower
            Case "name"
                Dim rValue As Object = Nothing
                _ModelDoc.GetGlobalParameter(PartGlobalConstants.igPartMaterial, rValue)
                ' The material parameter is converted with ToString, so a parameter that comes
                ' back as Nothing raises an error that GetElementValue's catch records.
                FieldData.InValue = rValue.ToString
                FormatValue(FieldData, Field, FormatProvider)
            Case "smplate"  'Gage!?
                ' For parts, and when the material table call fails, InValue stays empty and the
                ' empty value is still formatted.
                If _ModelType = SETransferElement.eSEModelType.Sheet Then
                    Try
                        MatTable = _ModelDoc.Parent.GetMaterialTable
                        MatTable.GetCurrentGageName(_ModelDoc, GageName)
                        FieldData.InValue = GageName
                    Catch ex As Exception
                    Finally
                        ' The material table COM object is released whether or not reading the
                        ' gage name succeeded.
                        ToolBase.ReleaseCOM(MatTable)
                    End Try
                End If
                FormatValue(FieldData, Field, FormatProvider)
            Case "thickness"
                If _ModelType = SETransferElement.eSEModelType.Sheet Then
                    Dim rValue As Object = Nothing
                    ' Only a Double thickness produces output; it is scaled by 1000 and formatted
                    ' directly, bypassing SourceType, e.g. 0.0025 gives "2.5" with the default
                    ' "#.#" pattern.
                    _ModelDoc.GetGlobalParameter(SheetMetalGlobalConstants.igMaterialThickness, rValue)
                    If TypeOf rValue Is Double Then
                        FormatValue(rValue * 1000.0, FieldData, Field, FormatProvider)
                    End If

                End If
            Case Else
                logger.Warn("Unknown field in MAT: " & Field.SourceNameString)
                FieldData.InValue = ""
                FieldData.OutValue = Field.SourceDefault
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "MAT", Field.SourceNameString))
        End Select
    End Sub

    ''' <summary>
    ''' Merges one field over every occurrence anywhere below AsmInfo whose element has the same ID
    ''' and full name as SubTrElement, so repeated uses of one item collapse into a single BOM line
    ''' value.
    ''' </summary>
    Private Sub GetBomLineValueExpanded(ByVal AsmInfo As OccInfo, ByVal SubTrElement As SETransferElement, ByVal SourceElement As String, ByVal Field As ITransferOptions.TransferField, _
                                            ByVal TransElementDict As Dictionary(Of OccElementInfo, SETransferElement), ByVal FormatProvider As System.Globalization.CultureInfo, ByVal FieldData As ITransferOptions.TransferFieldData, Optional ByVal Filter As List(Of ITransferOptions.TransferField) = Nothing)

        Dim tmpFieldData As New TransferFieldDataEx
        ' The default is set while the value type is still "string"; readers that later change
        ' ValueType reparse it under the new type.
        tmpFieldData.DefaultValue = Field.SourceDefault

        ' Unlike GetStructureValue's direct lookup, AllChildren also covers occurrences in
        ' subassemblies.
        For Each ChildOcc As OccInfo In AsmInfo.AllChildren.Values
            Dim ChildTrPartElement As SETransferElement = TransElementDict(ChildOcc.OccElement)
            If ChildTrPartElement.ID = SubTrElement.ID AndAlso ChildTrPartElement.Fullname = SubTrElement.Fullname Then
                Select Case SourceElement
                    Case "BL"
                        GetBomLineBomValue(ChildOcc, Field, TransElementDict, FormatProvider, tmpFieldData)
                    Case "OCC"
                        GetBomLineOccValue(ChildOcc, Field, FormatProvider, tmpFieldData)
                    Case "USER"
                        GetBomLineUserValue(ChildOcc, Field, FormatProvider, tmpFieldData)
                    Case Else
                        logger.Warn("Unknown source element: " & Field.SourceElement)
                End Select
            End If
        Next
        ' When no occurrence matched, the result is the accumulator's default or initial value for
        ' its type.
        FieldData.OutValue = tmpFieldData.ResultValue
    End Sub

    ''' <summary>
    ''' Adds one occurrence's contribution to the accumulator; quantities sum across matches and
    ''' string values collect without duplicates.
    ''' </summary>
    Private Sub GetBomLineBomValue(ByVal o As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal TransElementDict As Dictionary(Of OccElementInfo, SETransferElement), ByVal FormatProvider As System.Globalization.CultureInfo, ByVal MyFieldData As TransferFieldDataEx)
        Dim TrElement As SETransferElement
        Select Case Field.SourceNameString.ToLower
            Case "quantity"
                ' Setting ValueType to double reparses the default, so a non-numeric SourceDefault
                ' such as "abc" becomes "0".
                MyFieldData.ValueType = "double"
                MyFieldData.AddValue(o.QuantityValue)
            Case "unitofmeasure", "unit", "uom"
                ' The quantity description is trimmed and formatted before collection; with
                ' SourceType "uom" an empty description becomes TargetFormat.
                MyFieldData.AddValue(FormatValue(o.QuantityDescription.Trim, Field, FormatProvider))
            Case "id", "elementid"
                TrElement = TransElementDict(o.OccElement)
                MyFieldData.AddValue(FormatValue(TrElement.ID, Field, FormatProvider))
            Case "revid", "rev"
                TrElement = TransElementDict(o.OccElement)
                MyFieldData.AddValue(FormatValue(TrElement.Rev, Field, FormatProvider))
            ' Plain assemblies and unclassified parts add nothing, so the result falls back to
            ' SourceDefault unless another matching occurrence adds a type.
            Case "elementtype"
                MyFieldData.ValueType = "string"
                MyFieldData.DefaultValue = Field.SourceDefault
                If o.OccElement.IsAssembly Then
                    If o.OccElement.IsWeldAssembly Then
                        MyFieldData.AddValue("Weldment")
                    Else
                        ' no element type based on Assembly
                    End If
                Else
                    If o.OccElement.IsPipeFittingElement Then
                        MyFieldData.AddValue("PipeFitting")
                    ElseIf o.OccElement.IsPipeSegmentElement Then
                        MyFieldData.AddValue("PipeElement")
                    ElseIf o.OccElement.IsStructuralFrameElement Then
                        MyFieldData.AddValue("FrameElement")
                    ElseIf o.OccElement.IsTubeElement Then
                        MyFieldData.AddValue("Tube")
                    Else
                        ' no element type else
                    End If
                End If
            Case "ishardware"
                ' ValueType is set before DefaultValue so the default is normalised under bool,
                ' which decides whether values are combined with And or Or.
                MyFieldData.ValueType = "bool"
                MyFieldData.DefaultValue = Field.SourceDefault
                MyFieldData.AddValue(o.OccElement.IsHardwarePart.ToString())

            Case Else
                logger.Warn("Unknown field in BL: " & Field.SourceNameString)
                ' The accumulator is reset before throwing so no partial values remain once the
                ' error is recorded.
                MyFieldData.ResetValue()
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL", Field.SourceNameString))
        End Select
    End Sub

    Private Sub GetBomLineOccValue(ByVal o As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByVal MyFieldData As TransferFieldDataEx)
        ' Every occurrence flag is a Boolean, so the accumulator is set to bool before its
        ' default; a default of "true" then requires all matching occurrences to have the flag,
        ' any other default accepts a single one.
        MyFieldData.ValueType = "bool"
        MyFieldData.DefaultValue = Field.SourceDefault

        Select Case Field.SourceNameString.ToLower
            Case "includeinbom"
                MyFieldData.AddValue(o.IncludeInBom.ToString())
            Case "showhigherlevel"
                MyFieldData.AddValue(o.ShowHigherLevel.ToString())
            Case "draftshowasreference"
                MyFieldData.AddValue(o.DraftShowAsReference.ToString())
            Case "draftshowinviews"
                MyFieldData.AddValue(o.DraftShowInViews.ToString())
            Case "includeinphysical"
                MyFieldData.AddValue(o.IncludeInPhysical.ToString())
            Case "includeininterference"
                MyFieldData.AddValue(o.IncludeInInterference.ToString())
            Case "isselectable"
                MyFieldData.AddValue(o.IsSelectable.ToString())
            Case Else
                logger.Warn("Unknown field in BL.OCC: " & Field.SourceNameString)
                MyFieldData.ResetValue()
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL.OCC", Field.SourceNameString))
        End Select
    End Sub

    Private Sub GetBomLineUserValue(ByVal o As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo, ByVal MyFieldData As TransferFieldDataEx)
        ' The field's SourceType picks the merge rule; only "string", "double" and "bool" are
        ' distinct, and any other name such as "boolean" or "date" is collected as a string.
        MyFieldData.ValueType = Field.SourceType

        ' Occurrences without the named user value contribute nothing, and the stored value is
        ' added without FormatValue.
        If o.UserOccValues.ContainsKey(Field.SourceNameString) Then
            MyFieldData.AddValue(o.UserOccValues.Item(Field.SourceNameString))
        End If

    End Sub

    ''' <summary>
    ''' Serves PARENT fields: ID and Rev of the assembly node itself, formatted like any other
    ''' value.
    ''' </summary>
    Private Sub GetNodeInfoValue(ByVal NodeInfo As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal TransElementDict As Dictionary(Of OccElementInfo, SETransferElement), ByVal FormatProvider As System.Globalization.CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
        Dim NodeElement As SETransferElement = TransElementDict(NodeInfo.OccElement)
        Select Case Field.SourceNameString.ToLower
            Case "id", "elementid"
                FieldData.InValue = NodeElement.ID
                FormatValue(FieldData, Field, FormatProvider)
            Case "revid", "rev"
                FieldData.InValue = NodeElement.Rev
                FormatValue(FieldData, Field, FormatProvider)
            Case Else
                logger.Warn("Unknown field in Element: " & Field.SourceNameString)
                FieldData.InValue = ""
                FieldData.OutValue = ""
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
        End Select

    End Sub

#End Region
    ''' <summary>
    ''' Converts InValue according to Field.SourceType, case-insensitively; parse failures return
    ''' SourceDefault instead of throwing, and only an unknown SourceType throws.
    ''' </summary>
    Private Function FormatValue(ByVal InValue As String, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo) As String
        If InValue Is Nothing Then InValue = ""
        Select Case Field.SourceType.ToLower
            Case "", "string"
                If InValue IsNot Nothing Then
                    ' A non-empty TargetFormat is a composite format string, e.g. "PN-{0}" with
                    ' "123" gives "PN-123".
                    If Field.TargetFormat = "" Then
                        FormatValue = InValue
                    Else
                        FormatValue = String.Format(Field.TargetFormat, InValue)
                    End If
                Else
                    FormatValue = Field.SourceDefault
                End If
            Case "double"
                Try
                    ' Parsing uses FormatProvider; the default "#.#" pattern keeps at most one
                    ' decimal, e.g. "2.54" gives "2.5", and zero gives an empty string because
                    ' both digits are optional.
                    Dim dValue As Double = Double.Parse(InValue, FormatProvider)
                    If Field.TargetFormat = "" Then
                        FormatValue = dValue.ToString("#.#", FormatProvider)
                    Else
                        FormatValue = dValue.ToString(Field.TargetFormat, FormatProvider)
                    End If
                Catch ex As Exception
                    FormatValue = Field.SourceDefault
                End Try
            Case "date"
                Try
                    ' The date is parsed with the thread's current culture, while output uses
                    ' FormatProvider; without a target format the output is year, month and day as
                    ' eight digits.
                    Dim dValue As DateTime = DateTime.Parse(InValue)
                    If Field.TargetFormat = "" Then
                        FormatValue = dValue.ToString("yyyyMMdd", FormatProvider)
                    Else
                        FormatValue = dValue.ToString(Field.TargetFormat, FormatProvider)
                    End If
                Catch ex As Exception
                    FormatValue = Field.SourceDefault
                End Try
            Case "uom"
                ' For units, TargetFormat acts as the fallback unit text when the source value is
                ' empty.
                If InValue = "" Then
                    FormatValue = Field.TargetFormat
                Else
                    FormatValue = InValue
                End If
            Case "translate"
                ' A value missing from the translator passes through unchanged, but a field with
                ' no translator at all yields an empty string.
                If Field.Translator IsNot Nothing Then
                    If Field.Translator.ContainsKey(InValue) Then
                        FormatValue = Field.Translator.Item(InValue)
                    Else
                        FormatValue = InValue
                    End If
                Else
                    FormatValue = ""
                End If
            Case "bool", "boolean"
                ' Only the listed tokens map to "True" or "False"; anything else, including an
                ' empty value, becomes SourceDefault.
                Select Case InValue.ToLower
                    Case "0", "false", "nein", "no"
                        FormatValue = False.ToString
                    Case "1", "true", "ja", "yes"
                        FormatValue = True.ToString
                    Case Else
                        FormatValue = Field.SourceDefault
                End Select
            Case Else
                logger.Warn("Unknown value type: " & Field.SourceType)
                Throw New NotImplementedException(GetLocalString("Parse.UnkownFormat", "Unknown Format in {0}: {1}", Field.Name, Field.SourceType))
        End Select
    End Function

    ''' <summary>
    ''' Writes the formatted InValue to OutValue; this is the form the single-element readers use.
    ''' </summary>
    Private Sub FormatValue(ByVal FieldData As ITransferOptions.TransferFieldData, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo)
        With FieldData
            .OutValue = FormatValue(.InValue, Field, FormatProvider)
        End With
    End Sub

    ''' <summary>
    ''' Numeric overload that skips SourceType and formats the Double directly with TargetFormat or
    ''' the "#.#" default.
    ''' </summary>
    Private Sub FormatValue(ByVal Value As Double, ByVal FieldData As ITransferOptions.TransferFieldData, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As System.Globalization.CultureInfo)
        With FieldData
            If Field.TargetFormat = "" Then
                .OutValue = Value.ToString("#.#", FormatProvider)
            Else
                .OutValue = Value.ToString(Field.TargetFormat, FormatProvider)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Accumulates values from several occurrences into one result string. Its ValueType picks the
    ''' merge rule: unique sorted strings, a numeric sum, or a Boolean combined with And or Or.
    ''' </summary>
    Friend Class TransferFieldDataEx
        Private _ValueType As String = "string"
        Private _DefaultValue As String = ""
        ''' <summary>
        ''' A sorted list keyed by the value itself removes duplicates and fixes the output order,
        ''' e.g. adding "B", "A", "B" gives "A,B".
        ''' </summary>
        Private _UniqueValueList As New SortedList(Of String, String)
        ''' <summary>
        ''' Starts at zero rather than empty, so a double result with no added values reads "0".
        ''' </summary>
        Private _Sum As Nullable(Of Double) = 0.0
        Private _DoubleDefault As Double = 0.0
        ''' <summary>
        ''' Empty until the first bool value arrives, at which point it is seeded from DefaultValue.
        ''' </summary>
        Private _Logical As Nullable(Of Boolean)
        Private _LogicalDefault As Boolean = False

        ''' <summary>
        ''' Numeric overload; it adds to the sum whatever ValueType is set, so a quantity is summed
        ''' even if the type was left as string.
        ''' </summary>
        Friend Sub AddValue(ByVal value As Double)
            _Sum += value
        End Sub

        Friend Sub AddValue(ByVal value As String)
            Select Case ValueType.ToLower
                Case "string"
                    If Not _UniqueValueList.ContainsKey(value) Then
                        _UniqueValueList.Add(value, value)
                    End If
                Case "double"
                    Dim myValue As Double
                    ' TryParse uses the current culture; text that does not parse is skipped
                    ' without affecting the sum, e.g. "2", "x", "3" sum to 5.
                    If Double.TryParse(value, myValue) Then
                        _Sum += myValue
                    Else
                        ' ignore not valid values
                    End If
                Case "bool"
                    ' The default decides the combination: with default true the result is True
                    ' only if every value is true, otherwise it is True as soon as one value is
                    ' true, e.g. default false with False, True gives True.
                    If Not _Logical.HasValue Then _Logical = CBool(DefaultValue)
                    If DefaultValue.ToLower = "true" Then
                        _Logical = _Logical And CBool(value)
                    Else
                        _Logical = _Logical Or CBool(value)
                    End If
                    Exit Select
            End Select

        End Sub

        ''' <summary>
        ''' Returns every value kind to its type default; the bool result is set rather than left
        ''' empty, so it reads the default afterwards.
        ''' </summary>
        Friend Sub ResetValue()
            _UniqueValueList.Clear()
            _Logical = _LogicalDefault
            _Sum = _DoubleDefault
        End Sub

        Friend Property Delimiter() As String = ","

        ''' <summary>
        ''' Both setters route through DefaultValueAndType, so the stored default is always reparsed
        ''' for the type that is current after the call.
        ''' </summary>
        Friend Property ValueType() As String
            Get
                Return _ValueType
            End Get
            Set(ByVal value As String)
                DefaultValueAndType(value, _DefaultValue)
            End Set
        End Property

        Friend Property DefaultValue() As String
            Get
                Return _DefaultValue
            End Get
            Set(ByVal value As String)
                DefaultValueAndType(_ValueType, value)
            End Set
        End Property

        ''' <summary>
        ''' Builds the merged text; the string case joins the sorted unique values with Delimiter
        ''' and falls back to the default when none were added.
        ''' </summary>
        Friend ReadOnly Property ResultValue() As String
            Get
                Select Case ValueType.ToLower
                    Case "string"
                        Dim tmpValue As String = ""
                        Dim seperator As String = ""

                        If _UniqueValueList.Count > 0 Then
                            For Each v As String In _UniqueValueList.Values
                                tmpValue = tmpValue & seperator & v
                                seperator = Delimiter
                            Next
                        Else
                            tmpValue = _DefaultValue
                        End If
                        Return tmpValue
                    Case "double"
                        If _Sum.HasValue Then
                            Return _Sum.ToString
                        Else
                            ' The numeric and bool fallbacks return typed values that are
                            ' converted to strings on return.
                            Return _DoubleDefault
                        End If
                    Case "bool"
                        If _Logical.HasValue Then
                            Return _Logical.ToString
                        Else
                            Return _LogicalDefault
                        End If
                    Case Else
                        Return ""
                End Select
            End Get
        End Property


        ''' <summary>
        ''' Normalises the type and default together, e.g. type "double" with default "abc" stores 0
        ''' and "0", and type "bool" with an unparsable default stores False and "false".
        ''' </summary>
        Private Sub DefaultValueAndType(ByVal VType As String, ByVal DefaultV As String)
            Select Case VType.ToLower
                Case "string"
                    _ValueType = VType
                    If String.IsNullOrEmpty(DefaultV) Then
                        _DefaultValue = ""
                    Else
                        _DefaultValue = DefaultV
                    End If
                Case "double"
                    Dim dblDefault As Double = 0
                    _ValueType = VType
                    If Double.TryParse(DefaultV, dblDefault) Then
                        _DoubleDefault = dblDefault
                        _DefaultValue = _DoubleDefault.ToString
                    Else
                        _DoubleDefault = 0
                        _DefaultValue = "0"
                    End If
                Case "bool"
                    Dim boolDefault As Boolean = False
                    _ValueType = VType
                    If Boolean.TryParse(DefaultV, boolDefault) Then
                        _LogicalDefault = boolDefault
                        _DefaultValue = _LogicalDefault.ToString
                    Else
                        _LogicalDefault = False
                        _DefaultValue = Boolean.FalseString.ToLower
                    End If
                ' Unrecognised type names are stored as "String", so they are merged like strings
                ' because the type is always compared in lower case.
                Case Else
                    _ValueType = "String"
                    If String.IsNullOrEmpty(DefaultV) Then
                        _DefaultValue = ""
                    Else
                        _DefaultValue = DefaultV
                    End If
            End Select
        End Sub


    End Class

End Class
