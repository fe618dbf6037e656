Option Strict Off
Option Explicit On

Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports System.IO
Imports SolidEdgePart_VALRETIA

Public Class OccInfo


    ''' <summary>
    '''  Changed to Shared in BuildOCCTree to improve performance
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Property DoOccUserProperties As Boolean

    ''' <summary>
    ''' Set in BuildOCCTree.
    ''' For future use to improve performance
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Property DoOccUserQuantity As Boolean

    ''' <summary>
    ''' Set in BuildOCCTree.
    ''' If there are other user properties defined on the Assembly file
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _UserOccNames As New List(Of String)
    Friend Shared Property UserOccNames As List(Of String)
        Get
            Return _UserOccNames
        End Get
        Set(ByVal value As List(Of String))
            _UserOccNames = value
        End Set
    End Property

    Public Property Children() As New Dictionary(Of String, OccInfo)
    Public Property AllChildren() As New SortedList(Of String, OccInfo)
    Public Property Parent() As OccInfo = Nothing

    Private _OccElement As OccElementInfo = Nothing
    Public ReadOnly Property OccElement As OccElementInfo
        Get
            Return _OccElement
        End Get
    End Property
    Private _OccName As String
    Public ReadOnly Property OccName As String
        Get
            Return _OccName
        End Get
    End Property

    Private _AsmLevel As Integer = 0
    Public ReadOnly Property AsmLevel As Integer
        Get
            Return _AsmLevel
        End Get
    End Property

    Private _OccPath As String = ""
    Public ReadOnly Property OccPath As String
        Get
            Return _OccPath
        End Get
    End Property

    Private _Quantity As Integer = 1
    Public ReadOnly Property Quantity As Integer
        Get
            Return _Quantity
        End Get
    End Property
    Private _QuantityDescription As String = ""
    Public ReadOnly Property QuantityDescription As String
        Get
            Return _QuantityDescription
        End Get
    End Property
    Private _QuantityValue As Double = 0.0
    Public Property QuantityValue As Double
        Get
            ' Only a non-graphic element has Quantity 0, so only then is the user quantity
            ' returned. Any other node reports its whole-number count, e.g. Quantity 3 reads back
            ' as 3.0.
            If Me.Quantity = 0 Then
                Return _QuantityValue
            Else
                Return CType(_Quantity, Double)
            End If
        End Get
        Set(value As Double)
            ' Each assignment adds to the stored value instead of replacing it, so setting 2.5 and
            ' then 1.5 leaves 4.0.
            _QuantityValue += value
        End Set
    End Property


    Private _IncludeInBom As Boolean = True
    Public ReadOnly Property IncludeInBom As Boolean
        Get
            Return _IncludeInBom
        End Get
    End Property

    Private _ShowHigherLevel As Boolean = True
    Public ReadOnly Property ShowHigherLevel As Boolean
        Get
            Return _ShowHigherLevel
        End Get
    End Property

    Private _DraftShowAsReference As Boolean = False
    Public ReadOnly Property DraftShowAsReference As Boolean
        Get
            Return _DraftShowAsReference
        End Get
    End Property

    Private _DraftShowInViews As Boolean = True
    Public ReadOnly Property DraftShowInViews As Boolean
        Get
            Return _DraftShowInViews
        End Get
    End Property


    Private _IncludeInPhysical As Boolean = True
    Public ReadOnly Property IncludeInPhysical As Boolean
        Get
            Return _IncludeInPhysical
        End Get
    End Property

    Private _IncludeInInterference As Boolean = True
    Public ReadOnly Property IncludeInInterference As Boolean
        Get
            Return _IncludeInInterference
        End Get
    End Property

    Private _IsSelectable As Boolean = True
    Public ReadOnly Property IsSelectable As Boolean
        Get
            Return _IsSelectable
        End Get
    End Property


    Private _UserProps As New Dictionary(Of String, String)
    Public ReadOnly Property UserOccValues As Dictionary(Of String, String)
        Get
            Return _UserProps
        End Get
    End Property


    ''' <summary>NEW: for Top Level Occurrence (Length,Width of Sheet Metal)
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByVal OccElement As OccElementInfo, ByVal Level As Integer, ByVal OccPath As String)

        _OccElement = OccElement
        _AsmLevel = Level
        _OccPath = OccPath
        If Level = 0 Then
            ' Below level 0 the calling constructor sets the name, so a node built directly at a
            ' deeper level has no name.
            _OccName = OccElement.OccFileName
        End If
        _UserProps = New Dictionary(Of String, String)

    End Sub

    Public Sub New(ByVal ThisOcc As Occurrence, ByVal OccElement As OccElementInfo, ByVal Level As Integer, ByVal parent As OccInfo)

        ' The path is the parent's path plus "/" plus the parent's name. A parent with path "" and
        ' name "A" gives "/A", and its child under it gets "/A/" plus that child's name. The
        ' parent must not be Nothing.
        Me.New(OccElement, Level, parent.OccPath & "/" & parent.OccName)
        _OccName = ThisOcc.Name
        _OccPath = OccPath
        _Parent = parent

        '  If this is an Occurrence (not part in asm)
        '   configure special handling of quantity for NonGraphic elements and those without User Quantity
        If OccElement IsNot Nothing Then
            If OccElement.IsValid Then
                '  if GUI flag is enabled, get values
                If OccElementInfo.FollowOccurrences Then
                    If OccElement.IsNonGraphic Then
                        ' Zero routes QuantityValue to the user quantity, and Add to the
                        ' non-graphic branch.
                        _Quantity = 0
                        ' A failure reading the non-graphic values is absorbed. Quantity stays 0
                        ' and QuantityValue keeps whatever was read before the failure, 0 if
                        ' nothing was.
                        Try
                            If OccElement.HasNonGraphicQuantity Then
                                ' just one count for non-graphic elements
                                '   user quantity is assigned
                                _QuantityValue = ThisOcc.NongraphicQuantity
                                _QuantityDescription = ThisOcc.NongraphicDescription
                            Else
                                '  user quantity is not assigned.  use SE Quantity property
                                _QuantityDescription = ThisOcc.NongraphicDescription
                            End If

                        Catch ex As Exception
                            ' not very useful for future usage, handle carefully
                        End Try
                    Else
                        '  not a non-graphic element, SE Quantity property
                        _Quantity = ThisOcc.Quantity
                    End If
                Else
                    '  assembly with no Follow Occurrences checked/True.  Quantity =1
                    _Quantity = 1
                End If
            Else
                ' An element that failed to read contributes no count to its node or to merged
                ' totals.
                _Quantity = 0
            End If
        End If

        'set these property for occurrences only (not top level), noop for AsmLevel 0
        _IncludeInBom = ThisOcc.IncludeInBom
        _ShowHigherLevel = ThisOcc.DisplayInSubAssembly
        _DraftShowAsReference = ThisOcc.DisplayAsReference
        _DraftShowInViews = ThisOcc.DisplayInDrawings
        _IncludeInPhysical = ThisOcc.IncludeInPhysicalProperties
        _IncludeInInterference = ThisOcc.IncludeInInterference
        _IsSelectable = ThisOcc.Locatable

        ' Both this flag and UserOccNames are shared, so they must be set before any node is
        ' built. Nodes built earlier keep an empty UserOccValues.
        If DoOccUserProperties Then
            Dim Value As String
            For Each item As String In _UserOccNames
                Try
                    Value = ""
                    ' A property that cannot be read is skipped, and the remaining names are still
                    ' tried.
                    Value = ThisOcc.CustomPropertyValue(item)
                    If Value IsNot Nothing Then
                        ' A returned value equal to the property name itself is not stored, so
                        ' that name is left out of UserOccValues.
                        If Value <> item Then
                            ' A name listed twice in UserOccNames makes Add throw on the second
                            ' pass. The Catch skips it, so the first value read is kept.
                            _UserProps.Add(item, Value)
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
        End If

    End Sub


    ''' <summary>
    ''' Only name, path and parent are set here. Quantity stays 1, every flag keeps its default and
    ''' no user properties are read.
    ''' </summary>
    Public Sub New(ByVal ThisOcc As SubOccurrence, ByVal OccElement As OccElementInfo, ByVal Level As Integer, ByVal parent As OccInfo)

        Me.New(OccElement, Level, parent.OccPath & "/" & parent.OccName)
        _OccName = ThisOcc.Name
        _OccPath = OccPath
        _Parent = parent

    End Sub

    ''' <summary>Use to increment the quantity of this (base Occurrence in other nodes.
    ''' Ovewrite the method in OccELementInfo
    ''' </summary>
    ''' <param name="NextOcc"></param>
    ''' <remarks>
    ''' if Multiple Follow Occurrence instances of same part with different qty exist
    '''     assuming that FollowOcc resets Qty to 1 in each instance
    '''  Create a new key is Sketch Connected ??
    ''' Currently when Options-> Assemblies-> Follow Occurrence is checked
    ''' OCCInfo._Quantity -> false
    '''       and quantity is obtained from ThisOcc.Quantity
    ''' </remarks>
    Public Overloads Sub Add(ByVal NextOcc As OccInfo)
        ' Merges another instance of the same element into this node. A non-graphic element
        ' without a user quantity gains nothing, and one with a user quantity sums the real
        ' values. Example: 2.5 + 1.5 gives 4.0 while Quantity stays 0.
        If OccElementInfo.FollowOccurrences Then
            ' unchecked if it is Occurrence, not true if part in top level assembly
            If OccElement.IsNonGraphic Then
                '  Increment the user provided quantity
                If OccElement.HasNonGraphicQuantity Then _QuantityValue += NextOcc.QuantityValue
            Else
                '   model geometry.  Increment this quantity.
                _Quantity += NextOcc.Quantity
            End If
        Else
            '   increment quantity (should all be 1)
            _Quantity += NextOcc.Quantity

        End If
    End Sub
    Public Overrides Function ToString() As String
        ' Level 2 with name "X" gives "2->X".
        Return AsmLevel.ToString & "->" & _OccName

    End Function
End Class


''' <summary>
''' Class to support the occurrence info while building the complete path of nodes in Assembly document
''' changes to Shared property  GetOccDocuments will affext the Document aaccess
''' </summary>
''' <remarks></remarks>
Public Class OccElementInfo
#Region " Public Shared "

    ''' <summary>
    ''' Read by every constructor, so it must be set before elements are built. When False,
    ''' NodeDocument is never kept and the occurrence constructor does not read the weld or hardware
    ''' flags.
    ''' </summary>
    Private Shared _GetOccDocuments As Boolean = False
    Public Shared Property GetOccDocuments() As Boolean
        Get
            Return _GetOccDocuments
        End Get
        Set(ByVal value As Boolean)
            _GetOccDocuments = value
        End Set
    End Property

    ''' <summary>
    ''' SHARED designed to be set once from GUI and effect population of the BOM structure
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _FollowOccurrences As Boolean = False
    ''' <summary>
    ''' Read both here and in OccInfo when quantities are built and merged. Changing it between
    ''' those steps mixes the two counting rules.
    ''' </summary>
    Public Shared Property FollowOccurrences As Boolean
        Get
            Return _FollowOccurrences
        End Get
        Set(value As Boolean)
            _FollowOccurrences = value
        End Set
    End Property


#End Region
#Region " Constructors "
    ''' <summary>
    ''' New Dictionary to indicate invalid Occurrences
    ''' </summary>
    ''' <remarks> 
    ''' If Not OccInfoDict.IsValid Then
    ''' </remarks>
    Public Sub New()
        ' Marks an element that could not be read. Every other field keeps its default, including
        ' TotalOccCount 0.
        IsValid = False
    End Sub

    Public Sub New(ByVal TopAsm As AssemblyDocument)
        _IsAssembly = True
        _HasNonGraphicQuantity = False
        ' A top-level document counts once, and every reading constructor starts the count at 1.
        _TotalOccCount = 1
        IsValid = True
        _OccFullFileName = TopAsm.FullName
        _OccFileName = Path.GetFileName(_OccFullFileName)
        ' The weld flag is read whether or not the document handle is kept.
        _IsWeldAssembly = TopAsm.WeldmentAssembly
        If GetOccDocuments Then _NodeDocument = TopAsm

    End Sub

    Public Sub New(ByVal TopPart As PartDocument)

        _IsAssembly = False
        _HasNonGraphicQuantity = False
        _TotalOccCount = 1
        IsValid = True
        _OccFullFileName = TopPart.FullName
        _OccFileName = Path.GetFileName(_OccFullFileName)

        If GetOccDocuments Then _NodeDocument = TopPart
    End Sub

    Public Sub New(ByVal TopPart As SheetMetalDocument)

        _IsAssembly = False
        _HasNonGraphicQuantity = False
        _TotalOccCount = 1
        IsValid = True
        _OccFullFileName = TopPart.FullName
        _OccFileName = Path.GetFileName(_OccFullFileName)

        If GetOccDocuments Then _NodeDocument = TopPart
    End Sub


    Public Sub New(ByVal ThisOcc As Occurrence, ByVal Level As Integer)
        ' per SE 2015 Developer Help: Occurrence.IsNonGraphic():  
        '   To determine if an Occurrence has no graphical data
        ' per SE 2015 Developer Help: Occurrence.HasNonGraphicQuantity(): 
        '   To determine if a non-graphical Occurrence has a quantity

        Try
            ' Any failure in this block marks the element invalid and keeps the message in
            ' OccError. Fields assigned before the failure keep their values.
            _AsmLevelFirstFound = Level
            _OccFullFileName = ThisOcc.OccurrenceFileName
            _OccFileName = Path.GetFileName(_OccFullFileName)
            _IsAssembly = ThisOcc.Subassembly
            _IsNonGraphic = False
            _HasNonGraphicQuantity = False
            _IsStructuralFrameElement = ThisOcc.IsStructuralFrameItem
            _IsTubeElement = ThisOcc.IsTube()
            _IsPipeFittingElement = ThisOcc.IsPipeFitting
            _IsPipeSegmentElement = ThisOcc.IsPipeSegment


            ' Without FollowOccurrences the non-graphic flags stay False, and OccInfo then counts
            ' the element as ordinary geometry.
            If FollowOccurrences Then
                _IsNonGraphic = ThisOcc.IsNongraphic
                _HasNonGraphicQuantity = ThisOcc.HasNongraphicQuantity
            End If

            _TotalOccCount = 1

            If _GetOccDocuments Then

                ' A failure fetching the document leaves the element valid. Only the weld and
                ' hardware flags stay False, and NodeDocument may stay Nothing.
                Try
                    Me.NodeDocument = ThisOcc.OccurrenceDocument
                    If Me.IsAssembly Then
                        _IsWeldAssembly = DirectCast(Me.NodeDocument, AssemblyDocument).WeldmentAssembly
                    Else
                        _IsHardwarePart = False
                        Dim doc As PartDocument = TryCast(Me.NodeDocument, PartDocument)
                        If doc IsNot Nothing Then
                            _IsHardwarePart = doc.HardwareFile
                        Else
                            ' A document that is neither a part nor a sheet-metal file gives
                            ' Nothing here. The next line then throws inside the inner Try, and
                            ' the hardware flag stays False.
                            Dim smd As SheetMetalDocument = TryCast(Me.NodeDocument, SheetMetalDocument)
                            _IsHardwarePart = smd.HardwareFile
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If

            IsValid = True

        Catch ex As Exception
            ' if this fails, is it because the source is null??
            IsValid = False
            OccError = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' IsNonGraphic is never set here, so sub-occurrences always count as graphic. Weld and
    ''' hardware flags are not read.
    ''' </summary>
    Public Sub New(thisOcc As SubOccurrence, ByVal Level As Integer)
        Try
            _AsmLevelFirstFound = Level
            _OccFullFileName = thisOcc.SubOccurrenceFileName
            _OccFileName = Path.GetFileName(_OccFullFileName)
            _IsAssembly = thisOcc.Subassembly
            _HasNonGraphicQuantity = False

            'Add check for the structural member assembly
            _IsStructuralFrameElement = thisOcc.ThisAsOccurrence.IsStructuralFrameItem
            _IsTubeElement = thisOcc.ThisAsOccurrence.IsTube()
            _IsPipeFittingElement = thisOcc.ThisAsOccurrence.IsPipeFitting
            _IsPipeSegmentElement = thisOcc.ThisAsOccurrence.IsPipeSegment
            _TotalOccCount = 1
            If _GetOccDocuments Then
                Me.NodeDocument = thisOcc.SubOccurrenceDocument
            End If

            IsValid = True

        Catch ex As Exception
            ' if this fails, is it because the source is null??
            IsValid = False
            OccError = ex.Message
        End Try
    End Sub

#End Region

#Region " Public Properties "
    Public Property IsValid() As Boolean
        Get
            Return _IsValid
        End Get
        Set(ByVal Value As Boolean)
            _IsValid = Value
        End Set
    End Property
    Private _IsValid As Boolean

    Public Property OccError() As String
        Get
            Return _OccError
        End Get
        Set(ByVal Value As String)
            _OccError = Value
        End Set
    End Property
    Private _OccError As String = ""

    ''' <summary>The Unique key for a node in the Occurrence structure
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OccFullFileName() As String
        Get
            Return _OccFullFileName
        End Get
        Set(ByVal Value As String)
            _OccFullFileName = Value
        End Set
    End Property
    Private _OccFullFileName As String

    ''' <summary>
    ''' Just the file name without the path
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OccFileName() As String
        Get
            Return _OccFileName
        End Get
        Set(ByVal Value As String)
            _OccFileName = Value
        End Set
    End Property
    Private _OccFileName As String

    ''' <summary>
    ''' if the same part is occurrence repeatedly in alternate  asm level and/or path
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TotalOccCount() As Integer
        Get
            Return _TotalOccCount
        End Get
        Set(ByVal Value As Integer)
            _TotalOccCount = Value
        End Set
    End Property
    Private _TotalOccCount As Integer
    Public Property IsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
        Set(ByVal Value As Boolean)
            _IsAssembly = Value
        End Set
    End Property
    Private _IsAssembly As Boolean

    Public Property IsNonGraphic() As Boolean
        Get
            Return _IsNonGraphic
        End Get
        Set(Value As Boolean)
            _IsNonGraphic = Value
        End Set
    End Property
    Private _IsNonGraphic As Boolean

    Public Property HasNonGraphicQuantity() As Boolean
        Get
            Return _HasNonGraphicQuantity
        End Get
        Set(Value As Boolean)
            _HasNonGraphicQuantity = Value
        End Set
    End Property
    Private _HasNonGraphicQuantity As Boolean

    ''' <summary>
    ''' For Info Only: the level at which it is firstfound
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AsmLevelFirstFound() As Integer = 0

    Public Property IsWeldAssembly() As Boolean = False
    Public Property IsHardwarePart() As Boolean = False
    Public Property IsStructuralFrameElement() As Boolean = False
    Public Property IsTubeElement() As Boolean = False
    Public Property IsPipeFittingElement() As Boolean = False
    Public Property IsPipeSegmentElement() As Boolean = False
    ''' <summary>
    ''' Save a handle to the Document, For fast access to occurrence specific info   
    ''' 11/14 changed to SolidEdgeDocument
    ''' </summary>
    ''' <remarks>  To add automation level later</remarks>
    Public Property NodeDocument As SolidEdgeDocument
#End Region


#Region " Public Methods "


    Public Overrides Function ToString() As String
        Return String.Format("OccElement: {0}, count={1}", Me.OccFileName, Me.TotalOccCount)
    End Function

#End Region

End Class

Friend Class OccUserProperty
    Public Property Name() As String

    Public Property Behavior() As String

    Public Property Description() As String

    Public Sub New(ByVal SEAProp As AssemblyProperty)

        Dim NextName As String
        Dim Value As String
        Dim DataType As SolidEdgeFramework_VALRETIA.ValueDataTypeConstants
        ' The collection is read from index 1 to Count. Names are matched without regard to case,
        ' other entries are ignored and a later match overwrites an earlier one.
        For Idx As Integer = 1 To SEAProp.Count
            NextName = SEAProp.GetNameByIndex(Idx).ToUpper()
            Value = SEAProp.GetItemValue(SEAProp.GetNameByIndex(Idx)).ToString()
            DataType = SEAProp.GetItemType(SEAProp.GetNameByIndex(Idx))
            Select Case NextName
                Case Is = "NAME"
                    Me.Name = Value
                Case Is = "DESCRIPTION"
                    Me.Description = Value
                Case Is = "PROPERTYBEHAVIOR"
                    Me.Behavior = Value
            End Select
        Next
    End Sub

End Class
