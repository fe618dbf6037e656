' Holds one user's tool settings as plain properties over private fields, and turns them to and
' from XML text. Each field initializer is that setting's default. The System.ComponentModel
' attributes only group and label the properties for a property grid. Save writes every public
' read/write property to an XML string. Load rebuilds a separate object from such a string.
' ShallowCopy duplicates the object without duplicating its two lists.
Imports System.Xml.Serialization
Imports System.IO


Public Class ToolPrivateProperties

    ''' <summary>
    ''' XmlSerializer writes enum values by name, so renaming a member makes previously saved text
    ''' fail to load, while changing its number does not.
    ''' </summary>
    Public Enum FormTypes
        ClassicForm = 0
        GroupsForm = 1

    End Enum
    ''' <summary>
    ''' Has no initializer, so it is Nothing until set. The DefaultValue attribute only informs
    ''' designers and the XML writer and does not initialize the field.
    ''' </summary>
    Private _GlobalOptionsFile As String
    <System.ComponentModel.Category("Global")> _
    <System.ComponentModel.Description("Options file for all users")> _
    <System.ComponentModel.DisplayName("GlobalOptionsFile")> _
    <System.ComponentModel.DefaultValue("")> _
    Public Property GlobalOptionsFile() As String
        Get
            Return _GlobalOptionsFile
        End Get
        Set(ByVal value As String)
            _GlobalOptionsFile = value
        End Set
    End Property
    ''' <summary>
    ''' A fresh settings object starts in floating mode.
    ''' </summary>
    Private _FormFloating As Boolean = True
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Form floating or bound")> _
    <System.ComponentModel.DisplayName("FormFloating")> _
    Public Property FormFloating() As Boolean
        Get
            Return _FormFloating
        End Get
        Set(ByVal value As Boolean)
            _FormFloating = value
        End Set
    End Property
    Private _FormType As ToolPrivateProperties.FormTypes = ToolPrivateProperties.FormTypes.GroupsForm
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Form Type")> _
    <System.ComponentModel.DisplayName("FormType")> _
    Public Property FormType() As FormTypes
        Get
            Return _FormType
        End Get
        Set(ByVal value As FormTypes)
            _FormType = value
        End Set
    End Property

    ''' <summary>
    ''' When FormTop and FormLeft are both 0, WindowsFormHelper.SetFormMode substitutes its default
    ''' offsets in docked mode without a mode change. A stored 0,0 therefore acts as "no position".
    ''' </summary>
    Private _FormTop As Integer = 0
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Form top position")> _
    <System.ComponentModel.DisplayName("FormTop")> _
    Public Property FormTop() As Integer
        Get
            Return _FormTop
        End Get
        Set(ByVal value As Integer)
            _FormTop = value
        End Set
    End Property

    Private _FormLeft As Integer = 0
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Form left position")> _
    <System.ComponentModel.DisplayName("FormLeft")> _
    Public Property FormLeft() As Integer
        Get
            Return _FormLeft
        End Get
        Set(ByVal value As Integer)
            _FormLeft = value
        End Set
    End Property


    ''' <summary>
    ''' Starts at -1, unlike the other Last values, which start at 0, so readers must accept a
    ''' negative value.
    ''' </summary>
    Private _LastFunction As Integer = -1
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Last used function")> _
    <System.ComponentModel.DisplayName("LastFunction")> _
    Public Property LastFunction() As Integer
        Get
            Return _LastFunction
        End Get
        Set(ByVal value As Integer)
            _LastFunction = value
        End Set
    End Property

    Private _LastTolFunction As Integer = 0
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Last used tolerance function")> _
    <System.ComponentModel.DisplayName("LastTolFunction")> _
    Public Property LastTolFunction() As Integer
        Get
            Return _LastTolFunction
        End Get
        Set(ByVal value As Integer)
            _LastTolFunction = value
        End Set
    End Property

    Private _LastClassFunction As Integer = 0
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Last used class function")> _
    <System.ComponentModel.DisplayName("LastClassFunction")> _
    Public Property LastClassFunction() As Integer
        Get
            Return _LastClassFunction
        End Get
        Set(ByVal value As Integer)
            _LastClassFunction = value
        End Set
    End Property

    Private _LastHoleShaftFunction As Integer = 0
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Last used hole/shaft function")> _
    <System.ComponentModel.DisplayName("LastHoleShaftFunction")> _
    Public Property LastHoleShaftFunction() As Integer
        Get
            Return _LastHoleShaftFunction
        End Get
        Set(ByVal value As Integer)
            _LastHoleShaftFunction = value
        End Set
    End Property
    Private _LastGroup As Integer = 0
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Last used Group")> _
    <System.ComponentModel.DisplayName("LastGroup")> _
    Public Property LastGroup() As Integer
        Get
            Return _LastGroup
        End Get
        Set(ByVal value As Integer)
            _LastGroup = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer names the element after the property (ButtonInRow), not after the DisplayName
    ''' text.
    ''' </summary>
    Private _ButtonInRow As Integer = 4
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Button count in row")> _
    <System.ComponentModel.DisplayName("ButtonsInRow")> _
    Public Property ButtonInRow() As Integer
        Get
            Return _ButtonInRow
        End Get
        Set(ByVal value As Integer)
            _ButtonInRow = value
        End Set
    End Property

    ''' <summary>
    ''' The initializer gives new and loaded objects an empty list rather than Nothing. The setter
    ''' still accepts any reference, Nothing included.
    ''' </summary>
    Private _GroupCollapsed As New List(Of Boolean)
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("list of collapsed state")> _
    <System.ComponentModel.DisplayName("GroupCollapsed")> _
    Public Property GroupCollapsed() As List(Of Boolean)
        Get
            Return _GroupCollapsed
        End Get
        Set(ByVal value As List(Of Boolean))
            _GroupCollapsed = value
        End Set
    End Property

    ''' <summary>
    ''' Same initialization rule as GroupCollapsed.
    ''' </summary>
    Private _Favorites As New List(Of Integer)
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Favorites content")> _
    <System.ComponentModel.DisplayName("Favorites")> _
    Public Property Favorites() As List(Of Integer)
        Get
            Return _Favorites
        End Get
        Set(ByVal value As List(Of Integer))
            _Favorites = value
        End Set
    End Property
    ''' <summary>
    ''' Kept as text, so callers must parse it before doing arithmetic; DimCount360Number below
    ''' follows the same rule.
    ''' </summary>
    Private _DimCountNumber As String = "6"
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Last used dim Count")> _
    <System.ComponentModel.DisplayName("DimCount")> _
    Public Property DimCountNumber() As String
        Get
            Return _DimCountNumber
        End Get
        Set(ByVal value As String)
            _DimCountNumber = value
        End Set
    End Property

    Private _ShowSum As Boolean = True
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Show the sum (DIN 406)")> _
    <System.ComponentModel.DisplayName("ShowSum")> _
    Public Property ShowSum() As Boolean
        Get
            Return _ShowSum
        End Get
        Set(ByVal value As Boolean)
            _ShowSum = value
        End Set
    End Property


    Private _DimCount360Number As String = "8"
    <System.ComponentModel.Category("Form1")> _
    <System.ComponentModel.Description("Last used dim 360 deg count")> _
    <System.ComponentModel.DisplayName("DimCount360")> _
    Public Property DimCount360Number() As String
        Get
            Return _DimCount360Number
        End Get
        Set(ByVal value As String)
            _DimCount360Number = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone copies each field once. Strings and value fields become independent, but the
    ''' GroupCollapsed and Favorites lists stay shared, so adding to one object's list also changes
    ''' the copy's list.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateProperties
        Return CType(Me.MemberwiseClone, ToolPrivateProperties)
    End Function


    ''' <summary>
    ''' Serializes into memory only; no file is touched. The caller decides where the returned XML
    ''' string is stored.
    ''' </summary>
    Function Save() As String
        Dim x As New XmlSerializer(GetType(ToolPrivateProperties))
        Dim xString As String
        Dim str As New StringWriter
        x.Serialize(str, Me)
        ' The StringWriter keeps its text after Close, so ToString below still returns the full
        ' XML.
        str.Close()
        xString = str.ToString()
        Return xString
    End Function


    ''' <summary>
    ''' Ignores the fields of the instance it is called on and returns a different object, so
    ''' callers must use the return value. Deserialize runs the parameterless constructor first, so
    ''' elements missing from the text keep their field defaults.
    ''' </summary>
    Function Load(ByVal serialString As String) As ToolPrivateProperties
        Dim x As New XmlSerializer(GetType(ToolPrivateProperties))

        ' In VB, comparing Nothing with "" using = gives True, so a missing string also yields
        ' fresh defaults.
        If serialString = "" Then
            Return New ToolPrivateProperties
        End If
        Dim str As New StringReader(serialString)

        ' Malformed XML or a different root element makes Deserialize throw
        ' InvalidOperationException, which this method does not catch.
        Dim f As ToolPrivateProperties = CType(x.Deserialize(str), ToolPrivateProperties)
        str.Close()
        Return f
    End Function


End Class
