Imports System.IO
Imports System.Xml.Serialization


''' <summary>
''' Holds the saved position and size of four windows, two table layout strings for each info window
''' and the LastUsedLicPath string. Save turns the current values into XML text, and Load builds a
''' new instance from such text, so passing one instance's Save output to Load restores its values.
''' The Category attributes group the properties by window when they are shown in a property grid.
''' </summary>
Public Class ToolPrivateProperties
    ''' <summary>
    ''' These defaults apply whenever no saved text exists or an element is absent from it.
    ''' </summary>
    Friend Const FORM_DEF_X As Integer = 10
    ''' <summary>
    ''' Each constant feeds a field initializer below. FORM_DEF_HEIGHT (500) is also the starting
    ''' width of the preferences window and both info windows, so changing it changes those widths
    ''' too.
    ''' </summary>
    Friend Const FORM_DEF_Y As Integer = 120
    Friend Const FORM_DEF_WIDTH As Integer = 550
    Friend Const FORM_DEF_HEIGHT As Integer = 500
    '-------------------------------------------------------
    Private _LastUsedLicPath As String = ""
    '-------------------------------------------------------
    Private _MainFormTop As Integer = FORM_DEF_Y
    ''' <summary>
    ''' The main window fields start from the constants: left 10, top 120, width 550 and height 500.
    ''' Load on empty text returns exactly these values.
    ''' </summary>
    Private _MainFormLeft As Integer = FORM_DEF_X
    Private _MainFormWidth As Integer = FORM_DEF_WIDTH
    Private _MainFormHeight As Integer = FORM_DEF_HEIGHT
    '-------------------------------------------------------
    Private _PrefsFormTop As Integer = 110
    ''' <summary>
    ''' The preferences and info windows use literal defaults rather than constants: top 110, left
    ''' 220 and height 600, with width 500 taken from FORM_DEF_HEIGHT.
    ''' </summary>
    Private _PrefsFormLeft As Integer = 220
    Private _PrefsFormWidth As Integer = FORM_DEF_HEIGHT
    Private _PrefsFormHeight As Integer = 600
    '-------------------------------------------------------
    Private _InfoForm1Top As Integer = 110
    Private _InfoForm1Left As Integer = 220
    ''' <summary>
    ''' This window starts with the same geometry as the preferences window, so both report the same
    ''' rectangle until values are saved.
    ''' </summary>
    Private _InfoForm1Width As Integer = FORM_DEF_HEIGHT
    Private _InfoForm1Height As Integer = 600
    ''' <summary>
    ''' Table layout text is stored and returned exactly as given. An empty value means no saved
    ''' layout.
    ''' </summary>
    Private _InfoForm1Table1 As String = ""
    ''' <summary>
    ''' The second table layout follows the same rules as the first: an empty value means nothing
    ''' was saved.
    ''' </summary>
    Private _InfoForm1Table2 As String = ""
    '-------------------------------------------------------
    Private _InfoForm2Top As Integer = 110
    ''' <summary>
    ''' The second info window repeats the first info window's defaults, field for field.
    ''' </summary>
    Private _InfoForm2Left As Integer = 220
    Private _InfoForm2Width As Integer = FORM_DEF_HEIGHT
    Private _InfoForm2Height As Integer = 600
    Private _InfoForm2Table1 As String = ""
    Private _InfoForm2Table2 As String = ""

    '-------------------------------------------------------
    <System.ComponentModel.Category("Global")>
    Public Property LastUsedLicPath() As String
        Get
            ' Returns the stored path unchanged. Nothing here checks that it exists.
            Return _LastUsedLicPath
        End Get
        Set(ByVal value As String)
            ' The setter also accepts Nothing. XmlSerializer writes no element for a Nothing
            ' string, so after Save and Load the value comes back as the empty initializer.
            _LastUsedLicPath = value
        End Set
    End Property

    '-------------------------------------------------------
    <System.ComponentModel.Category("MainForm"),
       System.ComponentModel.Description("Form top position"),
       System.ComponentModel.DisplayName("FormTop")>
    Public Property MainFormTop() As Integer
        Get
            Return _MainFormTop
        End Get
        Set(ByVal value As Integer)
            ' Setters store any Integer, including negatives and values beyond the screen. Nothing
            ' here clamps or validates, so any range check has to happen where the values are
            ' applied to a window.
            _MainFormTop = value
        End Set
    End Property

    ''' <summary>
    ''' DisplayName values repeat across windows, so Category is the only thing that tells them
    ''' apart in a property grid.
    ''' </summary>
    <System.ComponentModel.Category("MainForm"),
       System.ComponentModel.Description("Form left position"),
       System.ComponentModel.DisplayName("FormLeft")>
    Public Property MainFormLeft() As Integer
        Get
            Return _MainFormLeft
        End Get
        Set(ByVal value As Integer)
            _MainFormLeft = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer names each element after the property, not after DisplayName. Renaming a
    ''' property therefore makes its earlier saved values load as defaults.
    ''' </summary>
    <System.ComponentModel.Category("MainForm"),
       System.ComponentModel.Description("Form width"),
       System.ComponentModel.DisplayName("FormWidth")>
    Public Property MainFormWidth() As Integer
        Get
            ' Width and height are read back as plain integers, so a saved zero or negative size
            ' loads unchanged.
            Return _MainFormWidth
        End Get
        Set(ByVal value As Integer)
            _MainFormWidth = value
        End Set
    End Property

    <System.ComponentModel.Category("MainForm"),
       System.ComponentModel.Description("Form height"),
       System.ComponentModel.DisplayName("FormHeight")>
    Public Property MainFormHeight() As Integer
        Get
            Return _MainFormHeight
        End Get
        Set(ByVal value As Integer)
            _MainFormHeight = value
        End Set
    End Property
    '-------------------------------------------------------

    '-------------------------------------------------------
    <System.ComponentModel.Category("PrefsForm"),
       System.ComponentModel.Description("Form top position"),
       System.ComponentModel.DisplayName("FormTop")>
    Public Property PrefsFormTop() As Integer
        Get
            ' The PrefsForm group mirrors the MainForm group. Only the Category and the backing
            ' fields differ.
            Return _PrefsFormTop
        End Get
        Set(ByVal value As Integer)
            _PrefsFormTop = value
        End Set
    End Property

    <System.ComponentModel.Category("PrefsForm"),
       System.ComponentModel.Description("Form left position"),
       System.ComponentModel.DisplayName("FormLeft")>
    Public Property PrefsFormLeft() As Integer
        Get
            Return _PrefsFormLeft
        End Get
        Set(ByVal value As Integer)
            _PrefsFormLeft = value
        End Set
    End Property

    <System.ComponentModel.Category("PrefsForm"),
       System.ComponentModel.Description("Form width"),
       System.ComponentModel.DisplayName("FormWidth")>
    Public Property PrefsFormWidth() As Integer
        Get
            Return _PrefsFormWidth
        End Get
        Set(ByVal value As Integer)
            _PrefsFormWidth = value
        End Set
    End Property

    <System.ComponentModel.Category("PrefsForm"),
       System.ComponentModel.Description("Form height"),
       System.ComponentModel.DisplayName("FormHeight")>
    Public Property PrefsFormHeight() As Integer
        Get
            Return _PrefsFormHeight
        End Get
        Set(ByVal value As Integer)
            _PrefsFormHeight = value
        End Set
    End Property
    '-------------------------------------------------------

    '-------------------------------------------------------
    <System.ComponentModel.Category("InfoForm1"),
      System.ComponentModel.Description("Form top position"),
      System.ComponentModel.DisplayName("FormTop")>
    Public Property InfoForm1Top() As Integer
        Get
            Return _InfoForm1Top
        End Get
        Set(ByVal value As Integer)
            _InfoForm1Top = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm1"),
       System.ComponentModel.Description("Form left position"),
       System.ComponentModel.DisplayName("FormLeft")>
    Public Property InfoForm1Left() As Integer
        Get
            Return _InfoForm1Left
        End Get
        Set(ByVal value As Integer)
            _InfoForm1Left = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm1"),
       System.ComponentModel.Description("Form width"),
       System.ComponentModel.DisplayName("FormWidth")>
    Public Property InfoForm1Width() As Integer
        Get
            Return _InfoForm1Width
        End Get
        Set(ByVal value As Integer)
            ' The info window properties follow the same plain pattern, so values saved under
            ' InfoForm1 and InfoForm2 stay independent of each other.
            _InfoForm1Width = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm1"),
       System.ComponentModel.Description("Form height"),
       System.ComponentModel.DisplayName("FormHeight")>
    Public Property InfoForm1Height() As Integer
        Get
            Return _InfoForm1Height
        End Get
        Set(ByVal value As Integer)
            _InfoForm1Height = value
        End Set
    End Property

    ''' <summary>
    ''' Table text is written into the XML as an escaped element value, so text containing angle
    ''' brackets or ampersands survives Save and Load.
    ''' </summary>
    <System.ComponentModel.Category("InfoForm1"),
       System.ComponentModel.Description("Form Table 1"),
      System.ComponentModel.DisplayName("Table1")>
    Public Property InfoForm1Table1() As String
        Get
            Return _InfoForm1Table1
        End Get
        Set(ByVal value As String)
            _InfoForm1Table1 = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm1"),
      System.ComponentModel.Description("Form Table 2"),
      System.ComponentModel.DisplayName("Table2")>
    Public Property InfoForm1Table2() As String
        Get
            Return _InfoForm1Table2
        End Get
        Set(ByVal value As String)
            _InfoForm1Table2 = value
        End Set
    End Property

    '-------------------------------------------------------

    '-------------------------------------------------------
    <System.ComponentModel.Category("InfoForm2"),
      System.ComponentModel.Description("Form top position"),
      System.ComponentModel.DisplayName("FormTop")>
    Public Property InfoForm2Top() As Integer
        Get
            Return _InfoForm2Top
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Top = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm2"),
       System.ComponentModel.Description("Form left position"),
       System.ComponentModel.DisplayName("FormLeft")>
    Public Property InfoForm2Left() As Integer
        Get
            Return _InfoForm2Left
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Left = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm2"),
       System.ComponentModel.Description("Form width"),
       System.ComponentModel.DisplayName("FormWidth")>
    Public Property InfoForm2Width() As Integer
        Get
            Return _InfoForm2Width
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Width = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm2"),
       System.ComponentModel.Description("Form height"),
       System.ComponentModel.DisplayName("FormHeight")>
    Public Property InfoForm2Height() As Integer
        Get
            Return _InfoForm2Height
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Height = value
        End Set
    End Property

    ''' <summary>
    ''' This property uses the same storage and defaults as InfoForm1Table1, but keeps its own value
    ''' for the second info window.
    ''' </summary>
    <System.ComponentModel.Category("InfoForm2"),
       System.ComponentModel.Description("Form Table 1"),
      System.ComponentModel.DisplayName("Table1")>
    Public Property InfoForm2Table1() As String
        Get
            Return _InfoForm2Table1
        End Get
        Set(ByVal value As String)
            _InfoForm2Table1 = value
        End Set
    End Property

    <System.ComponentModel.Category("InfoForm2"),
       System.ComponentModel.Description("Form Table 2"),
      System.ComponentModel.DisplayName("Table2")>
    Public Property InfoForm2Table2() As String
        Get
            ' Returns exactly the stored text, including Nothing if that was set and the object
            ' has not been saved and reloaded since.
            Return _InfoForm2Table2
        End Get
        Set(ByVal value As String)
            _InfoForm2Table2 = value
        End Set
    End Property
    '-------------------------------------------------------
    Public Function ShallowCopy() As ToolPrivateProperties
        ' Every field is an Integer or a String, and strings cannot be changed in place, so
        ' changing the copy never changes the source.
        Return CType(Me.MemberwiseClone(), ToolPrivateProperties)
    End Function

    ''' <summary>
    ''' Serializes this instance to an XML string in the form Load expects. An instance whose fields
    ''' were never changed produces text that Load turns back into the same values.
    ''' </summary>
    Public Function [Save]() As String
        '-------------------------------------------------------
        Dim serialString As String
        ' XmlSerializer writes the public read/write properties, so each property added here
        ' becomes part of the saved text.
        Dim x As New XmlSerializer(GetType(ToolPrivateProperties))
        ' StringWriter collects the output in memory, so Save returns text instead of writing a
        ' file, and the caller decides where it is stored.
        Dim writer As New StringWriter()
        ' The XML declaration names utf-16, the encoding that StringWriter reports, even though
        ' the result is only an in-memory string.
        x.Serialize(writer, Me)
        writer.Close()
        ' StringWriter keeps its buffer after Close, so ToString still returns the full XML.
        serialString = writer.ToString
        Return serialString
    End Function

    ''' <summary>
    ''' Builds a new settings object from saved XML text and leaves this instance unchanged, so
    ''' callers must use the returned object.
    ''' </summary>
    Public Function Load(ByVal serialString As String) As ToolPrivateProperties
        '------------------------------------------------------------------------------
        Dim x As New XmlSerializer(GetType(ToolPrivateProperties))
        ' In Visual Basic, Nothing compares equal to "", so a missing setting and an empty one
        ' both fall through to the defaults.
        If serialString = "" Then
            ' With no saved text, every value comes from the field initializers, such as the 550
            ' by 500 main window size.
            Return New ToolPrivateProperties
        Else
            ' StringReader feeds the text to Deserialize from memory. The root element must be
            ' ToolPrivateProperties, as Save writes it, and other XML throws as described below.
            Dim reader As New StringReader(serialString)
            Dim result As ToolPrivateProperties

            ' Any element absent from the XML keeps its field initializer value, so text saved
            ' before a property existed still loads. Text that is not valid XML for this type
            ' makes Deserialize throw InvalidOperationException.
            result = CType(x.Deserialize(reader), ToolPrivateProperties)
            ' The result is fully built at this point, so closing the reader has no effect on it.
            reader.Close()
            ' Returns a fresh object in which any field missing from the text keeps its
            ' initializer value. For example, text with only MainFormWidth set to 800 yields width
            ' 800 with top 120, left 10 and height 500.
            Return result
        End If
        '------------------------------------------------------------------------------
    End Function
End Class
