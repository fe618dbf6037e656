' Holds the per-user placement of the tool's form (floating flag, top, left) and converts it to
' and from an XML string with XmlSerializer. The category, description and display name attributes
' label the properties in a property grid. FORM_DEF_X and FORM_DEF_Y are the fallback position
' ToolCommands uses when a stored one is (0, 0) or off screen.
Imports System.io
Imports System.ComponentModel
Imports System.xml.serialization

Public Class ToolPrivateProperties

    ''' <summary>
    ''' default value for Form topology
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    ''' <summary>
    ''' Form1 float state
    ''' </summary>
    ''' <remarks></remarks>
    Private _ToolForm1Floating As Boolean
    <CategoryAttribute("Form1")> _
      <DescriptionAttribute("Form floating or bound")> _
       <DisplayNameAttribute("FormFloating")> _
    Property ToolForm1Floating() As Boolean
        Get
            Return _ToolForm1Floating
        End Get
        Set(ByVal value As Boolean)
            _ToolForm1Floating = value
        End Set
    End Property

    ''' <summary>
    ''' definition of Form topology
    ''' </summary>
    ''' <remarks></remarks>
    Private _ToolForm1Top As Integer
    <CategoryAttribute("Form1")> _
       <DescriptionAttribute("Form top position")> _
       <DisplayNameAttribute("FormTop")> _
    Property ToolForm1Top() As Integer
        Get
            Return _ToolForm1Top
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Top = value
        End Set
    End Property

    Private _ToolForm1Left As Integer
    <CategoryAttribute("Form1")> _
       <DescriptionAttribute("Form left position")> _
   <DisplayNameAttribute("FormLeft")> _
     Property ToolForm1Left() As Integer
        Get
            Return _ToolForm1Left
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Left = value
        End Set
    End Property


    ''' <summary>
    ''' All fields are Boolean or Integer, so the memberwise copy shares nothing with the original.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateProperties
        Return DirectCast(Me.MemberwiseClone(), ToolPrivateProperties)
    End Function


    ''' <summary>
    ''' Serializes the public read/write properties to the string that Load reads back.
    ''' </summary>
    Public Function Save() As String
        Dim oXmlizer As New XmlSerializer(GetType(ToolPrivateProperties))
        Dim oWriter As New StringWriter()
        oXmlizer.Serialize(oWriter, Me)
        oWriter.Close()
        Return oWriter.ToString()

    End Function
    ''' <summary>
    ''' Returns a new instance rather than filling Me; an empty string yields the defaults False, 0
    ''' and 0.
    ''' </summary>
    Public Function Load(ByVal serialString As String) As ToolPrivateProperties
        Dim oXmlizer As New XmlSerializer(GetType(ToolPrivateProperties))

        If serialString = "" Then
            Return New ToolPrivateProperties
        Else
            Dim oReader As New StringReader(serialString)
            Load = CType(oXmlizer.Deserialize(oReader), ToolPrivateProperties)
            oReader.Close()
        End If

    End Function

End Class
