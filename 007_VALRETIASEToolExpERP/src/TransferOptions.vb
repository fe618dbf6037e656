Imports System.Globalization
Imports VALRETIA.Framework.Interfaces
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField

<System.ComponentModel.Category("VALRETIAToolGlobalPreferences")>
Public Class TransferOptions
    Implements ITransferOptions
    ''' <Summary>
    ''' Logging engine
    ''' </Summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Registry section, needed to write / read values.
    ''' </summary>
    Private Const TRANS_SECT As String = "Transfer"

    ''' <summary>
    ''' Source of a field that holds a unique Identifier
    ''' </summary>
    Private _IdentifierSource As SourceFieldSE
    <System.ComponentModel.Category("Transfer")>
    <System.ComponentModel.Description("Use this field for a unique Identifier")>
    Public Property IdentifierSource() As SourceFieldSE
        Get
            Return _IdentifierSource
        End Get
        Set(value As SourceFieldSE)
            _IdentifierSource = value
        End Set
    End Property
    ''' <summary>
    ''' Source of a field that holds revision information for the Identifier
    ''' </summary>
    Private _RevisionSource As SourceFieldSE
    <System.ComponentModel.Category("Transfer")>
    <System.ComponentModel.Description("Use this field for Revision information")>
    Public Property RevisionSource() As SourceFieldSE
        Get
            Return _RevisionSource
        End Get
        Set(value As SourceFieldSE)
            _RevisionSource = value
        End Set
    End Property
    ''' <summary>
    ''' List of fields, out off the part document
    ''' </summary>
    ''' <remarks>
    ''' Will only work, if a part document is open...
    ''' </remarks>
    <System.ComponentModel.Category("Transfer")>
    <System.ComponentModel.Description("Add your to transfer fields from parts here")>
    Public Property ElementFields As List(Of TransferField) Implements ITransferOptions.ElementFields
    ''' <summary>
    ''' List of fields, out from object BOM
    ''' </summary>
    ''' <remarks>
    ''' No connection is needed, as there are BOM based fields
    ''' </remarks>
    <System.ComponentModel.Category("Transfer")>
    <System.ComponentModel.Description("Add your transfer fields from model, drawing or bom here")>
    Public Property StructureFields As List(Of TransferField) Implements ITransferOptions.StructureFields
    ''' <summary>
    ''' A modified field table for the application
    ''' </summary>
    ''' <remarks>
    ''' This field table contains the Identifier and revision fields, as they are needed by application
    ''' </remarks>
    Private _IDFields As List(Of TransferField)
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property IDFields As List(Of TransferField)
        Get
            Return _IDFields
        End Get
    End Property

    ''' <summary>
    ''' Every property starts non-null, so InitLists can count and index the lists without null
    ''' checks.
    ''' </summary>
    Public Sub New()
        Me.IdentifierSource = New SourceFieldSE
        Me.RevisionSource = New SourceFieldSE
        Me.ElementFields = New List(Of TransferField)
        Me.StructureFields = New List(Of TransferField)
    End Sub

    ''' <summary>
    ''' getter/setter for version number of options (a file without it reads as 0)
    ''' </summary>
    <System.ComponentModel.Category("Class")>
    <System.ComponentModel.Description("Version of these preferences, do NOT change")>
    <System.ComponentModel.DisplayName("FilePrefsVersion")>
    Public Property FilePrefsVersion As Integer = 0

    ''' <summary>
    ''' getter for version number of options
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion As Integer = 0


    ''' <summary>
    ''' Validates values and fulfills initial values
    ''' </summary>
    ''' <returns>an error mesage, or empty string on success</returns>
    ''' <remarks>
    ''' This method is called after registry values are loaded, to init and check the lists.
    ''' </remarks>
    Public Function InitLists(ValidNodeElements As List(Of String), ValidBOMElements As List(Of String), ValidSourceTypes As List(Of String)) As String
        ' An empty string means success. Any other value is the error text that was also
        ' logged.
        Dim ErrorMessage As String = ""
        Dim ErrorMessageStructure As String = ""
        Dim AllErrorMessages As String = ""
        ''Creates a new ID field list out of id-Source and rev_Source
        _IDFields = New List(Of TransferField)
        ' Copies the identifier source into a new field list. The configured IdentifierSource
        ' object is not validated in place.
        _IDFields.Add(New TransferField(CType(Me.IdentifierSource, ITransferOptions.SourceField)))
        _IDFields(0).Name = "Global Element ID"
        ' A bad identifier field stops initialisation at once, and the element and structure
        ' lists stay unchecked.
        ErrorMessage = InitTransferField(_IDFields(0), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
        If ErrorMessage <> "" Then
            logger.Error(ErrorMessage)
            AllErrorMessages = ErrorMessage
            Return AllErrorMessages
        End If
        ' IDFields holds one entry, or two when a revision source name is set. The revision
        ' field is always at index 1.
        If Me.RevisionSource.SourceName <> "" Then
            ''Due general structure of this driver
            ''system name is ERP ID; has top no identifier
            ''so we need this work around
            _IDFields.Add(New TransferField(CType(Me.RevisionSource, ITransferOptions.SourceField)))
            _IDFields(1).Name = "Global Element Revision ID"
            ErrorMessage = InitTransferField(_IDFields(1), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
            If ErrorMessage <> "" Then
                logger.Error(ErrorMessage)
                AllErrorMessages = ErrorMessage
                Return AllErrorMessages
            End If
        End If
        logger.DebugFormat("Init {0} element fields", Me.ElementFields.Count)
        For i As Integer = 0 To Me.ElementFields.Count - 1
            ' FieldID is the position in its own list and is set before validation, so error
            ' messages name the right index. Element and structure fields both start at 0.
            Me.ElementFields(i).FieldID = i
            ErrorMessage = InitTransferField(Me.ElementFields(i), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
            If ErrorMessage <> "" Then
                logger.Error(ErrorMessage)
                ' Every field is still initialised after an error, but only the message of the
                ' last failing field is returned.
                ErrorMessageStructure = ErrorMessage
            End If
        Next
        logger.DebugFormat("Init {0} structure fields", Me.StructureFields.Count)
        For i As Integer = 0 To Me.StructureFields.Count - 1
            Me.StructureFields(i).FieldID = i
            ' Structure fields are checked against the BOM elements, and all other fields
            ' against the node elements.
            ErrorMessage = InitTransferField(Me.StructureFields(i), True, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
            If ErrorMessage <> "" Then
                logger.Error(ErrorMessage)
                ErrorMessageStructure = ErrorMessage
            End If
        Next
        AllErrorMessages = ErrorMessageStructure
        Return AllErrorMessages
    End Function
    ''' <summary>
    ''' Validates exemplar field (if value is not empty and given in options) and (if needed) completes element with current values 
    ''' </summary>
    ''' <param name="transferfield">The Field to fullfil</param>
    ''' <returns>Errormessage or empty string, if everything is checked OK</returns>
    Private Function InitTransferField(ByRef transferField As TransferField, FromBom As Boolean, ValidNodeElements As List(Of String), ValidBOMElements As List(Of String), ValidSourceTypes As List(Of String)) As String
        Dim ErrorMessage As String = ""
        ' Trimming writes back into the field itself, so callers see the trimmed values after
        ' validation.
        transferField.SourceElement = transferField.SourceElement.Trim
        transferField.SourceName = transferField.SourceName.Trim
        transferField.SourceType = transferField.SourceType.Trim
        If FromBom Then
            ' Only the element is upper-cased before the lookup, so the allowed lists must
            ' hold upper-case values to match.
            If Not ValidBOMElements.Contains(transferField.SourceElement.ToUpper) Then
                ErrorMessage = String.Format("BOM source element ""{0}"" not valid for field ""{1}""({2})", transferField.SourceElement, transferField.Name, transferField.FieldID.ToString)
                ErrorMessage = ReportValidValidStrings(ErrorMessage, ValidBOMElements)
            End If
        Else
            If Not ValidNodeElements.Contains(transferField.SourceElement.ToUpper) Then
                ErrorMessage = String.Format("Element source element ""{0}"" not valid for field ""{1}"" ({2})", transferField.SourceElement, transferField.Name, transferField.FieldID.ToString)
                ErrorMessage = ReportValidValidStrings(ErrorMessage, ValidNodeElements)
            End If
        End If
        ' An empty type takes the first allowed source type, so ValidSourceTypes must hold at
        ' least one entry.
        If transferField.SourceType = "" Then
            transferField.SourceType = ValidSourceTypes.Item(0)
        Else
            ' A later error overwrites an earlier one, so only the last problem found for this
            ' field is returned.
            If Not ValidSourceTypes.Contains(transferField.SourceType.ToUpper) Then
                ErrorMessage = String.Format("Element source type ""{0}"" not valid for field ""{1}"" ({2})", transferField.SourceType, transferField.Name, transferField.FieldID.ToString)
                ErrorMessage = ReportValidValidStrings(ErrorMessage, ValidSourceTypes)
            End If
        End If
        ' The check ignores case, and the Translator is rebuilt on every call. A TargetFormat
        ' of "A=1;B=2" gives {"A"->"1", "B"->"2"}. Keys and values are not trimmed.
        If transferField.SourceType.ToUpper = "TRANSLATE" Then
            transferField.Translator = New Dictionary(Of String, String)
            Dim splitString() As String = transferField.TargetFormat.Split(";"c)
            Dim translatestring() As String
            For Each str As String In splitString
                ' An entry without "=" or with more than one "=" is reported, but parsing goes
                ' on with the next entry. A trailing ";" leaves an empty entry that is
                ' reported too.
                If str.Contains("=") Then
                    translatestring = str.Split("="c)
                    ' A key that appears twice in TargetFormat is reported as well, and its first
                    ' value is kept.
                    If translatestring.Length = 2 AndAlso Not transferField.Translator.ContainsKey(translatestring(0)) Then
                        transferField.Translator.Add(translatestring(0), translatestring(1))
                    Else
                        ErrorMessage = String.Format("No valid translate string {0}", str)
                    End If
                Else
                    ErrorMessage = String.Format("No valid translate string {0}", str)
                End If
            Next
        End If
        Return ErrorMessage
    End Function
    Private Function ReportValidValidStrings(ErrorText As String, ValidList As List(Of String))
        Dim str As New System.Text.StringBuilder
        str.Append(ErrorText)
        str.AppendLine()
        str.AppendLine("Possible values:")
        For Each src As String In ValidList
            str.AppendFormat(" ""{0}"",", src)
        Next
        ' Drops the trailing comma, so for ["PART", "ASM"] the last line reads  "PART", "ASM".
        str.Remove(str.Length - 1, 1)
        Return str.ToString
    End Function
End Class

''' <summary>
''' The converter lets a property grid expand the source field and show it as one line.
''' </summary>
<ComponentModel.TypeConverter(GetType(SourceFieldConverter))>
Public Class SourceFieldSE
    Inherits ITransferOptions.SourceField
End Class
Class SourceFieldConverter
    Inherits System.ComponentModel.ExpandableObjectConverter
    Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
        If destinationType Is GetType(String) AndAlso TypeOf value Is SourceFieldSE Then
            Dim srcField As SourceFieldSE = CType(value, SourceFieldSE)
            ' Displays as Element.Name (Type), for example PART.Number (TEXT).
            Return String.Format("{0}.{1} ({2})", srcField.SourceElement, srcField.SourceName, srcField.SourceType)
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function CanConvertTo(context As System.ComponentModel.ITypeDescriptorContext, destinationType As System.Type) As Boolean
        If destinationType Is GetType(SourceFieldSE) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function
End Class
