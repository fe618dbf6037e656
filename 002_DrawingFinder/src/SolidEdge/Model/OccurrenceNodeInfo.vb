' Models one node of an assembly tree. The root is built from document info at level 0, and each
' child is built from an occurrence or sub-occurrence under a parent node, its path being the
' parent's path plus "/" and its name. A node records the count or non-graphic quantity, the item
' number and the BOM flag read from the live object. Key groups nodes for the same file, and
' AddOccCount and AddQuantity merge repeats into one node. GetOccObject walks the stored path back
' to the live object. The shared mode flags apply to every instance.
Namespace SolidEdge.Model
Friend Class OccurrenceNodeInfo

    ''' <summary>
    ''' ModeAllowOverrides is read each time Key is evaluated, but ModeEnablePositionNumbers only at
    ''' construction, so it must be set before nodes are built.
    ''' </summary>
    Public Shared ModeAllowOverrides As Boolean
    Public Shared ModeEnablePositionNumbers As Boolean

    ''' <summary>
    ''' Starts at 1 in the base constructor and only grows through AddOccCount.
    ''' </summary>
    Private _OccCount As Integer

    ''' <summary>
    ''' Base constructor shared by the other two. Only a level-0 root takes its name here (the
    ''' document's file name) and gets an empty path, so its children get paths like "/Name".
    ''' </summary>
    Public Sub New(ByVal OccDoc As OccurrenceDocumentInfo, ByVal Level As Integer, ByVal OccPath As String)
        Me._OccDocInfo = OccDoc
        Me._AsmLevel = Level
        Me._OccPath = OccPath
        Me._OccCount = 1

        Me._IsAssembly = OccDoc.IsAssembly
        If Level = 0 Then
            Me._OccName = OccDoc.FileName
            Me._OccPath = ""
        End If
    End Sub
    Public Sub New(ByVal ThisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal OccElement As OccurrenceDocumentInfo, ByVal Level As Integer, ByVal parent As OccurrenceNodeInfo)
        ' Path example: a root path "" and name "Bolt:1" give "/Bolt:1", and a child of that named
        ' "Nut:2" gets "/Bolt:1/Nut:2".
        Me.New(OccElement, Level, parent.OccerrencePath & "/" & ThisOcc.Name)
        Me._OccName = ThisOcc.Name
        Me.Visible = ThisOcc.Visible
        Me._OccPath = OccerrencePath
        Me._Parent = parent

        ' Non-graphic documents get a count of 0 so QuantityValue falls back to the stored value.
        ' Invalid documents also get 0. Graphic documents take the occurrence's Quantity.
        If OccElement IsNot Nothing Then
            If OccElement.IsValid Then
                If OccElement.IsNonGraphic Then
                    Me._QuantityCount = 0

                    ' The non-graphic flag is set before the reads, so it stays True even if
                    ' reading the quantity or description fails and the error is swallowed.
                    Try
                        Me._QuantityNonGraphic = True
                        If OccElement.HasNonGraphicQuantity Then
                            Me._QuantityValue = ThisOcc.NongraphicQuantity
                            Me._QuantityDescription = ThisOcc.NongraphicDescription
                        Else
                            Me._QuantityDescription = ThisOcc.NongraphicDescription
                        End If

                    Catch e As Exception

                    End Try
                Else
                    Me._QuantityCount = ThisOcc.Quantity
                End If
            Else
                Me._QuantityCount = 0
            End If
        End If

        ' Stays 0 when position numbers are off or the item number cannot be read.
        Me._PositionNumber = 0
        If OccurrenceNodeInfo.ModeEnablePositionNumbers Then
            Try
                Me._PositionNumber = ThisOcc.ItemNumber
            Catch ex As Exception

            End Try
        End If


        Me._IncludeInBom = ThisOcc.IncludeInBom

    End Sub
    ''' <summary>
    ''' Mirrors the occurrence constructor, but reads quantities through ThisAsOccurrence, and BOM
    ''' inclusion is the inverse of ExcludeFromReports.
    ''' </summary>
    Public Sub New(ByVal ThisSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal OccElement As OccurrenceDocumentInfo, ByVal Level As Integer, ByVal parent As OccurrenceNodeInfo)
        Me.New(OccElement, Level, parent.OccerrencePath & "/" & ThisSubOcc.Name)
        Me._OccName = ThisSubOcc.Name
        Me.Visible = ThisSubOcc.Visible
        Me._OccPath = OccerrencePath
        Me._Parent = parent

        If OccElement IsNot Nothing Then
            If OccElement.IsValid Then
                If OccElement.IsNonGraphic Then
                    Me._QuantityCount = 0

                    Try
                        Me._QuantityNonGraphic = True
                        If OccElement.HasNonGraphicQuantity Then
                            Me._QuantityValue = ThisSubOcc.ThisAsOccurrence.NongraphicQuantity
                            Me._QuantityDescription = ThisSubOcc.ThisAsOccurrence.NongraphicDescription
                        Else
                            Me._QuantityDescription = ThisSubOcc.ThisAsOccurrence.NongraphicDescription
                        End If

                    Catch e As Exception

                    End Try
                Else
                    Me._QuantityCount = ThisSubOcc.ThisAsOccurrence.Quantity
                End If
            Else
                Me._QuantityCount = 0
            End If
        End If


        If OccurrenceNodeInfo.ModeEnablePositionNumbers Then
            Me._PositionNumber = 0
            Try
                Me._PositionNumber = ThisSubOcc.ItemNumber
            Catch ex As Exception
            End Try
        End If


        Me._IncludeInBom = (Not ThisSubOcc.ExcludeFromReports)
    End Sub


    ''' <summary>
    ''' MemberwiseClone is shallow, so the clone shares Children, AssemblyChildren, ExcludedChildren
    ''' and Parent with the original.
    ''' </summary>
    Public Function Clone() As OccurrenceNodeInfo
        Return Me.MemberwiseClone
    End Function

    Public Sub AddOccCount()
        Me._OccCount += 1
    End Sub
    ''' <summary>
    ''' Merges a repeated node into this one. Non-graphic nodes with a quantity add NextOcc's
    ''' QuantityValue, for example 2.5 + 1.5 = 4.0. Non-graphic nodes without a quantity are left
    ''' unchanged. Graphic nodes add counts, for example 2 + 3 = 5.
    ''' </summary>
    Public Sub AddQuantity(ByVal NextOcc As OccurrenceNodeInfo)

        If Me.OccurrenceDocumentInfo.IsNonGraphic Then

            If Me.OccurrenceDocumentInfo.HasNonGraphicQuantity Then
                Me._QuantityValue += NextOcc.QuantityValue
            End If
        Else
            Me._QuantityCount += NextOcc.QuantityCount
        End If

    End Sub
    ''' <summary>
    ''' The first path segment picks a top-level occurrence by name, and any remainder is resolved
    ''' through sub-occurrences. The result is an Occurrence or a SubOccurrence, or Nothing when a
    ''' name is not found or any call fails. A root's empty path matches no named occurrence, so it
    ''' gives Nothing.
    ''' </summary>
    Public Function GetOccObject(ByVal AsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Object

        Dim Path As String = ""
        Dim OccName = SplitRefPath(Me._OccPath, Path)
        Dim Occs As SolidEdgeAssembly_VALRETIA.Occurrences = Nothing
        Dim Occ As SolidEdgeAssembly_VALRETIA.Occurrence = Nothing

        Try
            Occs = AsmDoc.Occurrences
            Occ = GetOcc(Occs, OccName)
            If Path <> "" Then
                Return GetSubOccByPath(Occ, Path)
            End If
        Catch ex As Exception
        End Try
        Return Occ

    End Function
    ''' <summary>
    ''' Example: "L1-&gt;Bolt:1(#=3, Q=4)". Non-graphic quantities print as "QNG=" with the value
    ''' and the description run together, or as "NG='description'" when the document has no
    ''' quantity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim quantity As String
        If Me.QuantityNonGraphic Then
            If Me._OccDocInfo.HasNonGraphicQuantity Then
                quantity = String.Format("QNG={0}{1}", Me.QuantityValue, Me.QuantityDescription)
            Else
                quantity = String.Format("NG='{0}'", Me.QuantityDescription)
            End If
        Else
            quantity = String.Format("Q={0}", Me.QuantityCount)
        End If
        Return "L" & Me.AsmLevel.ToString & "->" & Me._OccName & "(#=" & Me.OccurrenceCount.ToString & ", " & quantity & ")"

    End Function

    ''' <summary>
    ''' Nodes for the same file share a key through the hash of its full file name. With overrides
    ''' on, assemblies also append their name, so differently named occurrences of one assembly file
    ''' stay separate.
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            If OccurrenceNodeInfo.ModeAllowOverrides And Me.IsAssembly Then
                Return Me._OccDocInfo.FullFileName.GetHashCode.ToString() & Me.Name
            End If
            Return Me._OccDocInfo.FullFileName.GetHashCode.ToString()
        End Get
    End Property
    Public ReadOnly Property OccurrenceCount() As Integer
        Get
            Return Me._OccCount
        End Get
    End Property

    ''' <summary>
    ''' Each instance starts with its own empty collections, which Clone then shares.
    ''' </summary>
    Public Property Children() As Dictionary(Of String, OccurrenceNodeInfo) = New Dictionary(Of String, OccurrenceNodeInfo)
    Public Property AssemblyChildren() As List(Of OccurrenceNodeInfo) = New List(Of OccurrenceNodeInfo)
    Public Property ExcludedChildren() As List(Of OccurrenceNodeInfo) = New List(Of OccurrenceNodeInfo)

    Public Property Parent() As OccurrenceNodeInfo = Nothing
    Public Property Visible() As Boolean

    Public ReadOnly Property OccurrenceDocumentInfo() As OccurrenceDocumentInfo
        Get
            Return Me._OccDocInfo
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return Me._OccName
        End Get
    End Property
    Public ReadOnly Property IsAssembly() As Boolean
        Get
            Return Me._IsAssembly
        End Get
    End Property
    Public ReadOnly Property AsmLevel() As Integer
        Get
            Return Me._AsmLevel
        End Get
    End Property
    Public ReadOnly Property OccerrencePath() As String
        Get
            Return Me._OccPath
        End Get
    End Property


    Public ReadOnly Property IncludeInBom() As Boolean
        Get
            Return Me._IncludeInBom
        End Get
    End Property

    Public ReadOnly Property QuantityCount() As Integer
        Get
            Return Me._QuantityCount
        End Get
    End Property
    Public ReadOnly Property QuantityNonGraphic() As Boolean
        Get
            Return Me._QuantityNonGraphic
        End Get
    End Property

    Public ReadOnly Property QuantityDescription() As String
        Get
            Return Me._QuantityDescription
        End Get
    End Property
    ''' <summary>
    ''' Returns the count when it is nonzero (4 gives 4.0), otherwise the stored non-graphic value.
    ''' The setter adds to the stored value instead of replacing it, so setting 2 twice raises it by
    ''' 4.
    ''' </summary>
    Public Property QuantityValue() As Double
        Get
            Dim retValue As Double
            If Me.QuantityCount = 0 Then
                retValue = Me._QuantityValue
            Else
                retValue = Me._QuantityCount
            End If
            Return retValue
        End Get
        Set(ByVal value As Double)
            Me._QuantityValue += value
        End Set
    End Property

    Public ReadOnly Property PositionNumber() As Integer
        Get
            Return Me._PositionNumber
        End Get
    End Property

#Region "Private"
    ''' <summary>
    ''' Resolves one segment under an occurrence, then recurses through the sub-occurrence overload
    ''' for the rest. If a segment is not found, the next step fails on Nothing, the exception is
    ''' caught, and the result is Nothing.
    ''' </summary>
    Private Function GetSubOccByPath(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal RefPath As String) As SolidEdgeAssembly_VALRETIA.SubOccurrence
        Dim Path As String = ""
        Dim OccName = SplitRefPath(RefPath, Path)
        Dim Occs As SolidEdgeAssembly_VALRETIA.SubOccurrences = Nothing
        Dim Occ2 As SolidEdgeAssembly_VALRETIA.SubOccurrence = Nothing

        Try
            Occs = Occ.SubOccurrences
            Occ2 = GetSubOcc(Occs, OccName)
            If Path <> "" Then
                Return GetSubOccByPath(Occ2, Path)
            End If
        Catch ex As Exception
        End Try
        Return Occ2

    End Function
    Private Function GetSubOccByPath(ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal RefPath As String) As SolidEdgeAssembly_VALRETIA.SubOccurrence

        Dim Path As String = ""
        Dim Occs As SolidEdgeAssembly_VALRETIA.SubOccurrences = Nothing
        Dim Occ2 As SolidEdgeAssembly_VALRETIA.SubOccurrence = Nothing

        Try
            Occs = SubOcc.SubOccurrences
            Occ2 = GetSubOcc(Occs, SplitRefPath(RefPath, Path))
            If Path <> "" Then
                Return GetSubOccByPath(Occ2, Path)
            End If
        Catch ex As Exception
        End Try
        Return Occ2
    End Function
    ''' <summary>
    ''' Splits a path into its first segment and the remainder, keeping the remainder's leading "/".
    ''' For example, "/A:1/B:2" returns "A:1" and sets refPathNew to "/B:2". For "/A:1" it returns
    ''' "A:1" with an empty remainder.
    ''' </summary>
    Private Function SplitRefPath(ByVal refPath As String, ByRef refPathNew As String) As String
        Dim retValue As String
        Dim startPos As Integer = 0
        Dim Pos As Integer

        refPathNew = ""

        If refPath.StartsWith("/") Then
            startPos = 1
        End If

        Pos = refPath.IndexOf("/"c, startPos)
        If Pos > 0 Then
            refPathNew = refPath.Substring(Pos)
            retValue = refPath.Substring(startPos, Pos - 1)
        Else
            retValue = refPath.Substring(startPos)
        End If
        Return retValue
    End Function
    ''' <summary>
    ''' Linear search that returns the first occurrence whose name matches exactly, or Nothing.
    ''' </summary>
    Private Function GetOcc(ByVal Occs As SolidEdgeAssembly_VALRETIA.Occurrences, ByVal OccName As String) As SolidEdgeAssembly_VALRETIA.Occurrence
        For Each Occ As SolidEdgeAssembly_VALRETIA.Occurrence In Occs
            If Occ.Name = OccName Then
                Return Occ
            End If
        Next
        Return Nothing
    End Function
    Private Function GetSubOcc(ByVal Occs As SolidEdgeAssembly_VALRETIA.SubOccurrences, ByVal OccName As String) As SolidEdgeAssembly_VALRETIA.SubOccurrence

        For Each Occ As SolidEdgeAssembly_VALRETIA.SubOccurrence In Occs
            If Occ.Name = OccName Then
                Return Occ
            End If
        Next
        Return Nothing
    End Function

    Private _OccDocInfo As OccurrenceDocumentInfo = Nothing
    Private _OccName As String
    Private _IsAssembly As Boolean = False
    Private _AsmLevel As Integer = 0
    Private _OccPath As String = ""
    Private _IncludeInBom As Boolean = True

    ''' <summary>
    ''' Stays 1 only when a constructor does not assign the count.
    ''' </summary>
    Private _QuantityCount As Integer = 1
    Private _QuantityNonGraphic As Boolean = False
    Private _QuantityDescription As String = ""
    Private _QuantityValue As Double = 0.0

    Private _PositionNumber As Integer
#End Region


End Class
End Namespace
