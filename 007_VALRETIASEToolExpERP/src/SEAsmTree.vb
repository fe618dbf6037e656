
''' <summary>
''' Walks the occurrence tree of an assembly. FileInfos holds one OccElementInfo per document file
''' (the top assembly included), counted over all its occurrences. UniqueAsmNodes holds one OccInfo
''' per assembly, top first; its Children are its BOM lines (one per document file) and its
''' AllChildren every occurrence placed directly in it, whose quantities a BOM line sums. The
''' occurrences of each unique sub-assembly are read once, from the sub-assembly's own occurrences.
''' </summary>
Friend Class SEAsmTree
    Friend Property SEVersion As Version
    Friend Property UniqueAssembliesTopDown As Boolean = True
    Friend Property VisitEachNode As Boolean = True
    ''' <summary>Leave out occurrences whose "Reports/Parts List" flag is off (and what they hold).</summary>
    Friend Property SkipBomExclusions As Boolean = False

    ''' <summary>Count occurrence quantities (and non-graphic quantities) as Solid Edge reports them.</summary>
    Friend Property FollowOccurrences As Boolean
        Get
            Return OccElementInfo.FollowOccurrences
        End Get
        Set(value As Boolean)
            OccElementInfo.FollowOccurrences = value
        End Set
    End Property

    Friend ReadOnly Property FileInfos As New Dictionary(Of String, OccElementInfo)(StringComparer.OrdinalIgnoreCase)
    Friend ReadOnly Property UniqueAsmNodes As New List(Of OccInfo)

    Friend Sub TraverseOccurrenceTree(ByVal TopAsm As SolidEdgeAssembly_VALRETIA.AssemblyDocument)
        FileInfos.Clear()
        UniqueAsmNodes.Clear()
        Dim TopElement As New OccElementInfo(TopAsm)
        FileInfos.Add(TopElement.OccFullFileName, TopElement)
        Dim TopNode As New OccInfo(TopElement, 0, "")
        UniqueAsmNodes.Add(TopNode)
        AddChildren(TopNode, TopAsm.Occurrences, 1)
    End Sub

    Private Sub AddChildren(ByVal Parent As OccInfo, ByVal Occs As SolidEdgeAssembly_VALRETIA.Occurrences, ByVal Level As Integer)
        For Each Occ As SolidEdgeAssembly_VALRETIA.Occurrence In Occs
            If SkipBomExclusions AndAlso Not Occ.IncludeInBom Then Continue For
            Dim Element As OccElementInfo = Nothing
            Dim IsNew As Boolean = Not FileInfos.TryGetValue(Occ.OccurrenceFileName, Element)
            If IsNew Then
                Element = New OccElementInfo(Occ, Level)
                FileInfos.Add(Occ.OccurrenceFileName, Element)
            Else
                Element.TotalOccCount += 1
            End If
            Dim Node As New OccInfo(Occ, Element, Level, Parent)
            If Not Parent.AllChildren.ContainsKey(Occ.Name) Then Parent.AllChildren.Add(Occ.Name, Node)
            If Not Parent.Children.ContainsKey(Element.OccFullFileName) Then Parent.Children.Add(Element.OccFullFileName, Node)
            ' A sub-assembly's own BOM is built once, at its first occurrence.
            If IsNew AndAlso Element.IsValid AndAlso Element.IsAssembly Then
                Dim SubAsm As SolidEdgeAssembly_VALRETIA.AssemblyDocument = TryCast(Occ.OccurrenceDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
                If SubAsm IsNot Nothing Then
                    UniqueAsmNodes.Add(Node)
                    AddChildren(Node, SubAsm.Occurrences, Level + 1)
                End If
            End If
        Next
    End Sub
End Class
