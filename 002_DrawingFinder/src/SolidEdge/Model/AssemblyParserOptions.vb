Namespace SolidEdge.Model
    ''' <summary>
    ''' Options for walking an assembly tree. Occurrence overrides and BOM exclusions both need
    ''' every node visited, so switching on either one forces VisitEachNode on.
    ''' </summary>
    Friend Class AssemblyParserOptions

        Private _ParseMode As EParseMode = EParseMode.ParseUniqueAssembliesTopDown
        Private _VisitEachNode As Boolean = False
        Private _EnableBOMExclusions As Boolean = False
        Private _EnablePositionNumbers As Boolean = False
        Private _AllowOverrides As Boolean = False
        Private _GetSEOccDocuments As Boolean = False
        ''' <summary>
        ''' 0 means no depth limit.
        ''' </summary>
        Private _MaxLevel As Integer = 0

        ''' <summary>
        ''' specifies how tree like structures should be passed
        ''' </summary>
        ''' <value>The mode.</value>
        Public Property ParseMode() As EParseMode
            Get
                Return _ParseMode
            End Get
            Set(value As EParseMode)
                _ParseMode = value
            End Set
        End Property

        ''' <summary>
        ''' turns on AllowOccurrenceOverrides or EnableBomExclusions, otherwise we do not need to visit each node
        ''' </summary>
        '''<remarks>By default, this is false. If you plan to override Customer or Description values as 
        ''' the model is parsed, this property must be set to TRUE. If you do not plan to override the Customer's or 
        '''Description's values, then leaving this property off (default value = false) will result in faster parses.
        ''' 
        ''' In the pre-release samples this property function was being performed by the 
        ''' OverrideOccurrencePartDescription and OverrideOccurrencePartCustomer properties.
        ''' </remarks>
        ''' 
        Public Property VisitEachNode() As Boolean

            Get
                Return _VisitEachNode
            End Get
            Set(value As Boolean)
                ' While either option is on, assigning False is ignored and VisitEachNode stays
                ' True.
                If (AllowOccurrenceOverrides Or EnableBomExclusions) Then
                    _VisitEachNode = True
                Else
                    _VisitEachNode = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' can be used to allow un-checked occurrences to be excluded from the Bom structure
        ''' </summary>
        ''' <value>The bom exclusions.</value>
        Public Property EnableBomExclusions() As Boolean
            Get
                Return _EnableBOMExclusions
            End Get
            Set(value As Boolean)
                _EnableBOMExclusions = value
                ' Turning exclusions off again does not reset VisitEachNode; it stays True until
                ' it is assigned directly.
                If _EnableBOMExclusions Then _VisitEachNode = True
            End Set
        End Property

        ''' <summary>
        ''' will compute the temporary number of each node
        ''' </summary>
        ''' <value>The position numbers.</value>
        Public Property EnablePositionNumbers() As Boolean
            Get
                Return _EnablePositionNumbers
            End Get
            Set(value As Boolean)
                _EnablePositionNumbers = value
            End Set
        End Property

        ''' <summary>
        ''' if occurrence overrides are enabled, then the Customer and Description values can be overridden by the properties
        ''' of an occurrence. This is useful when processing "default"  assemblies
        ''' </summary>
        ''' <value><c>true</c> if allow overrides; otherwise, <c>false</c>.</value>
        Public Property AllowOccurrenceOverrides() As Boolean
            Get
                Return _AllowOverrides
            End Get
            Set(value As Boolean)
                _AllowOverrides = value
                ' Turning overrides off again does not reset VisitEachNode; it stays True until it
                ' is assigned directly.
                If _AllowOverrides Then _VisitEachNode = True
            End Set
        End Property

        ''' <summary>
        ''' true if the SolidEdge document reference is to be collected when 
        ''' collectStatistics is used to parse the assembly
        ''' </summary>
        ''' <value>If true,the SolidEdge document reference is to be collected.</value>
        Public Property GetSEOccDocuments() As Boolean
            Get
                Return _GetSEOccDocuments
            End Get
            Set(value As Boolean)
                _GetSEOccDocuments = value
            End Set
        End Property

        ''' <summary>
        ''' if MaxLevel > 0 then this max level will be used to limit the depth of the parse. 
        ''' A MaxLevel of 0 means parse everything (the default behavior)
        ''' </summary>
        ''' <value>The depth of the limit or 0 for no limit.</value>
        Public Property MaxLevel() As Integer
            Get
                Return _MaxLevel
            End Get
            Set(value As Integer)
                _MaxLevel = value
            End Set
        End Property

        ''' <summary>
        ''' The numbers are fixed at 0 and 1, and top-down is the default, so any stored numeric
        ''' value depends on them staying as they are.
        ''' </summary>
        Public Enum EParseMode
            ParseUniqueAssembliesTopDown = 0
            ParseUniqueAssembliesBottomUp = 1
        End Enum

    End Class
End Namespace
