' Records what one document in an assembly tree contributes to the tree's statistics. The
' top-level constructors (assembly, part, sheet metal) count the document itself once. The
' Occurrence and SubOccurrence constructors start the counts at zero and report any failure
' through IsValid and OccError. AddChild then tallies child documents, keyed by lowercased full
' file name, into unique and total counters, and ResetStatistics zeroes those counters. The shared
' helpers strip a family member suffix after the last "!". NodeDocument is filled in only when the
' shared CollectSEOccDocuments flag is already true at construction time.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA

Namespace SolidEdge.Model
    ''' <summary>
    ''' collects statistics for all of the occurrences of a PartDocument, SheetMetalDocument, or an AssemblyDocument
    ''' in an assembly tree structure
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class OccurrenceDocumentInfo
        ''' <summary>
        ''' Every constructor reads this flag only while it runs, so it must be set before instances
        ''' are built; changing it later leaves existing NodeDocument values as they are.
        ''' </summary>
        Public Shared Property CollectSEOccDocuments As Boolean = False

#Region "fields and constructors"
        ''' <summary>
        ''' Within this class, only AddChild and ResetStatistics change these four counters; each
        ''' AddChild call adds one to a total counter, and adds to a unique counter only for a new
        ''' file name.
        ''' </summary>
        Protected Friend _UniqueAsmOccCount As Integer = 0            'the unique number of assembly documents occurring below this document
        Protected Friend _UniqueLeafOccCount As Integer = 0           'the unique number of part/sheet metal documents occurring below this document
        Protected Friend _TotalAsmOccCount As Integer = 0             'the total number of assembly document occurrences below this one
        Protected Friend _TotalLeafOccCount As Integer = 0            'the total number of part document occurrences below this one
        ''' <summary>
        ''' Holds the lowercased full file names of the distinct children seen by AddChild;
        ''' ResetStatistics leaves it intact, so a child already listed is afterwards counted only
        ''' in the totals.
        ''' </summary>
        Private _SubDocNames As New List(Of String)         'the names of sub documents

        ''' <summary>
        ''' A root document counts as one occurrence with quantity 1.0. Its name is lowercased after
        ''' the member suffix is cut, e.g. "C:\A\Frame.asm!M1" gives FullFileName "c:\a\frame.asm"
        ''' and FileName "frame.asm"; AsmLevelFirstFound keeps its default 0.
        ''' </summary>
        Public Sub New(ByVal TopAsm As SolidEdgeAssembly_VALRETIA.AssemblyDocument)

            OccError = ""
            QuantityDescription = ""
            IsAssembly = True
            HasNonGraphicQuantity = False
            IsWeldment = TopAsm.WeldmentAssembly
            Me.TotalOccCount = 1
            Me.TotalQuantityCount = 1
            Me.TotalQuantityValue = 1.0
            Me.IsValid = True

            Me.FullFileName = FileNameWithoutMemberName(TopAsm.FullName).ToLower
            Me.FileName = IO.Path.GetFileName(FullFileName)
            If CollectSEOccDocuments Then NodeDocument = TopAsm
        End Sub
        ''' <summary>
        ''' Same set-up as the assembly root, but IsAssembly and IsWeldment are fixed to False
        ''' because a part cannot be a weldment assembly.
        ''' </summary>
        Public Sub New(ByVal TopPart As SolidEdgePart_VALRETIA.PartDocument)

            OccError = ""
            QuantityDescription = ""
            IsAssembly = False
            IsWeldment = False
            HasNonGraphicQuantity = False
            Me.TotalOccCount = 1
            Me.TotalQuantityCount = 1
            Me.TotalQuantityValue = 1.0
            Me.IsValid = True

            Me.FullFileName = FileNameWithoutMemberName(TopPart.FullName).ToLower
            Me.FileName = IO.Path.GetFileName(FullFileName)
            If CollectSEOccDocuments Then NodeDocument = TopPart
        End Sub
        ''' <summary>
        ''' Sheet metal roots are treated exactly like part roots.
        ''' </summary>
        Public Sub New(ByVal TopPart As SolidEdgePart_VALRETIA.SheetMetalDocument)

            OccError = ""
            QuantityDescription = ""
            IsAssembly = False
            IsWeldment = False
            HasNonGraphicQuantity = False
            Me.TotalOccCount = 1
            Me.TotalQuantityCount = 1
            Me.TotalQuantityValue = 1.0
            Me.IsValid = True

            Me.FullFileName = FileNameWithoutMemberName(TopPart.FullName).ToLower
            Me.FileName = IO.Path.GetFileName(FullFileName)
            If CollectSEOccDocuments Then NodeDocument = TopPart
        End Sub
        ''' <summary>
        ''' Counts start at zero so the caller can accumulate them. If any call on the occurrence
        ''' throws, the remaining assignments are skipped, IsValid becomes False and the exception
        ''' text is kept in OccError.
        ''' </summary>
        Public Sub New(ByVal ThisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Level As Integer)
            OccError = ""
            QuantityDescription = ""
            Try
                Me._AsmLevelFirstFound = Level
                _IsAssembly = ThisOcc.Subassembly()
                ' The weldment flag is read only for subassemblies, through a cast of the
                ' occurrence document; for parts it stays False.
                If _IsAssembly Then _IsWeldment = CType(ThisOcc.OccurrenceDocument, AssemblyDocument).WeldmentAssembly
                ' The Occurrence overload removes the member suffix only for family-of-assembly
                ' subassemblies.
                _FullFileName = OccurrenceDocumentInfo.GetFullFileName(ThisOcc).ToLower
                _FileName = IO.Path.GetFileName(_FullFileName)
                ' Both flags are cleared before the reads below, so if either read throws they
                ' remain False.
                _IsNonGraphic = False
                _HasNonGraphicQuantity = False
                _IsNonGraphic = ThisOcc.IsNongraphic
                _HasNonGraphicQuantity = ThisOcc.HasNongraphicQuantity

                Me.TotalQuantityValue = 0.0
                Me.TotalOccCount = 0
                Me.TotalQuantityCount = 0
                If CollectSEOccDocuments Then NodeDocument = ThisOcc.OccurrenceDocument
                Me.IsValid = True

            Catch ex As Exception
                Me.IsValid = False
                Me.OccError = ex.Message
            End Try
        End Sub
        ''' <summary>
        ''' Mirrors the Occurrence constructor, reading the non-graphic flags through
        ''' ThisAsOccurrence. TotalOccCount is not assigned here and keeps its default of 0.
        ''' </summary>
        Public Sub New(ByVal thisOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal Level As Integer)
            OccError = ""
            QuantityDescription = ""
            Try
                Me._AsmLevelFirstFound = Level
                _IsAssembly = thisOcc.Subassembly()
                If _IsAssembly Then _IsWeldment = CType(thisOcc.SubOccurrenceDocument, AssemblyDocument).WeldmentAssembly
                _FullFileName = OccurrenceDocumentInfo.GetFullFileName(thisOcc).ToLower
                _FileName = IO.Path.GetFileName(_FullFileName)
                _IsNonGraphic = False
                _HasNonGraphicQuantity = False
                _IsNonGraphic = thisOcc.ThisAsOccurrence.IsNongraphic
                _HasNonGraphicQuantity = thisOcc.ThisAsOccurrence.HasNongraphicQuantity

                Me.TotalQuantityValue = 0.0
                Me.TotalQuantityCount = 0
                If CollectSEOccDocuments Then NodeDocument = thisOcc.SubOccurrenceDocument
                Me.IsValid = True

            Catch ex As Exception
                Me.IsValid = False
                Me.OccError = ex.Message
            End Try
        End Sub
#End Region

#Region "READONLY PROPERTIES"
        Public ReadOnly Property UniqueAsmOccCount As Integer
            Get
                Return _UniqueAsmOccCount
            End Get
        End Property
        Public ReadOnly Property UniqueLeafOccCount As Integer
            Get
                Return _UniqueLeafOccCount
            End Get
        End Property
        Public ReadOnly Property TotalAsmOccCount As Integer
            Get
                Return _TotalAsmOccCount
            End Get
        End Property
        Public ReadOnly Property TotalLeafOccCount As Integer
            Get
                Return _TotalLeafOccCount
            End Get
        End Property
        Public ReadOnly Property SubDocNames As Generic.List(Of String)
            Get
                Return _SubDocNames
            End Get
        End Property
#End Region
#Region "PROPERTIES"

        Public Property IsValid As Boolean
        Public Property OccError As String
        Public Property FullFileName As String
        Public Property FileName As String
        Public Property TotalOccCount As Integer
        Public Property TotalQuantityCount As Integer
        Public Property TotalQuantityValue As Double
        Public Property QuantityDescription As String
        Public Property IsAssembly As Boolean
        Public Property IsWeldment As Boolean
        Public Property IsNonGraphic As Boolean
        Public Property HasNonGraphicQuantity As Boolean
        Public Property AsmLevelFirstFound As Integer
        'the document associated with this Occurrence
        Public Property NodeDocument As SolidEdgeFramework_VALRETIA.SolidEdgeDocument

        ''' <summary>
        ''' Picks one of three texts. For a non-graphic occurrence with a quantity it shows value,
        ''' description and count. For one without a quantity it shows only the description.
        ''' Otherwise it shows the count, e.g. "OccDoc: bolt.par, Total Count=4".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim QText As String
            If Me.IsNonGraphic Then
                If Me.HasNonGraphicQuantity Then
                    QText = String.Format("Total Quantity={0}{1} ({2})", Me.TotalQuantityValue, Me.QuantityDescription, Me.TotalOccCount)
                Else
                    QText = String.Format("Non Graphic Quantity={0}", Me.QuantityDescription)
                End If
            Else
                QText = String.Format("Total Count={0}", Me.TotalOccCount)
            End If
            Return String.Format("OccDoc: {0}, {1}", Me.FileName, QText)
        End Function
#End Region


        ''' <summary>
        ''' Clears only the four counters; SubDocNames and the quantity properties are untouched.
        ''' </summary>
        Public Sub ResetStatistics()
            _UniqueAsmOccCount = 0
            _UniqueLeafOccCount = 0
            _TotalAsmOccCount = 0
            _TotalLeafOccCount = 0
        End Sub

        ''' <summary>
        ''' Adding the same part twice and one assembly yields UniqueLeaf 1, TotalLeaf 2, UniqueAsm
        ''' 1, TotalAsm 1; the child's quantities are not used.
        ''' </summary>
        Public Sub AddChild(ByVal ChildInfo As OccurrenceDocumentInfo)
            Dim fn As String = ChildInfo.FullFileName.ToLower
            If _SubDocNames.Contains(fn) Then
                'This child document occurs more than once as found by file name
                If ChildInfo.IsAssembly Then
                    _TotalAsmOccCount += 1
                Else
                    _TotalLeafOccCount += 1
                End If
            Else
                'add this document to the subdocument list for this one
                _SubDocNames.Add(fn)
                If ChildInfo.IsAssembly Then
                    _UniqueAsmOccCount += 1
                    _TotalAsmOccCount += 1
                Else
                    _UniqueLeafOccCount += 1
                    _TotalLeafOccCount += 1
                End If
            End If
        End Sub

        ''' <summary>
        ''' The name is cut at the last "!" only when the occurrence is a subassembly flagged as a
        ''' family of assemblies; every other occurrence file name is returned unchanged.
        ''' </summary>
        Public Shared Function GetFullFileName(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence) As String
            Dim fn As String
            If Occ.Subassembly Then
                'ignore members
                If Occ.IsFamilyOfAssembly Then
                    Dim i As Integer = Occ.OccurrenceFileName.LastIndexOf("!"c)
                    fn = Occ.OccurrenceFileName.Substring(0, i)
                Else
                    fn = Occ.OccurrenceFileName
                End If
            Else
                fn = Occ.OccurrenceFileName
            End If
            Return fn
        End Function

        ''' <summary>
        ''' Unlike the Occurrence overload, any subassembly name is passed through
        ''' FileNameWithoutMemberName, whether or not it is a family member.
        ''' </summary>
        Public Shared Function GetFullFileName(ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence) As String
            Dim fn As String
            If SubOcc.Subassembly Then
                fn = FileNameWithoutMemberName(SubOcc.SubOccurrenceFileName)
            Else
                fn = SubOcc.SubOccurrenceFileName
            End If
            Return fn
        End Function

        ''' <summary>
        ''' Keeps everything before the last "!", e.g. "c:\x\a.asm!m1!m2" becomes "c:\x\a.asm!m1"; a
        ''' name without "!" is returned as is.
        ''' </summary>
        Public Shared Function FileNameWithoutMemberName(RawName As String) As String
            Dim fn As String
            If RawName.Contains("!") Then
                Dim i As Integer = RawName.LastIndexOf("!"c)
                fn = RawName.Substring(0, i)
            Else
                fn = RawName
            End If
            Return fn
        End Function

    End Class
End Namespace
