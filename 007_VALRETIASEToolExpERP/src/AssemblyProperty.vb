''' <summary>
''' The items of one user-defined occurrence property of an assembly (NAME, DESCRIPTION,
''' PROPERTYBEHAVIOR, ...), by name and 1-based index, as OccUserProperty reads them.
''' </summary>
Friend Class AssemblyProperty
    ''' <summary>
    ''' _Names keeps the order of first addition for the 1-based index. _Values matches names
    ''' regardless of case.
    ''' </summary>
    Private ReadOnly _Names As New List(Of String)
    Private ReadOnly _Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Friend Sub Add(ByVal Name As String, ByVal Value As Object)
        ' A repeated name in any case replaces the value but keeps its place. For example, "Name"
        ' then "NAME" leaves Count at 1.
        If Not _Values.ContainsKey(Name) Then _Names.Add(Name)
        _Values(Name) = Value
    End Sub

    Friend ReadOnly Property Count As Integer
        Get
            Return _Names.Count
        End Get
    End Property

    Friend Function GetNameByIndex(ByVal Index As Integer) As String
        ' Index 1 is the first name. 0 or a value above Count throws ArgumentOutOfRangeException.
        Return _Names(Index - 1)
    End Function

    Friend Function GetItemValue(ByVal Name As String) As Object
        Return _Values(Name)
    End Function

    Friend Function GetItemType(ByVal Name As String) As SolidEdgeFramework_VALRETIA.ValueDataTypeConstants
        ' This maps the runtime type name of the stored value. Nothing, Decimal, Byte and any
        ' other type fall to the string type.
        Select Case TypeName(_Values(Name))
            Case "Integer", "Short", "Long" : Return SolidEdgeFramework_VALRETIA.ValueDataTypeConstants.igValueDataTypeLong
            Case "Double", "Single" : Return SolidEdgeFramework_VALRETIA.ValueDataTypeConstants.igValueDataTypeDouble
            Case "Boolean" : Return SolidEdgeFramework_VALRETIA.ValueDataTypeConstants.igValueDataTypeBoolean
            Case "Date" : Return SolidEdgeFramework_VALRETIA.ValueDataTypeConstants.igValueDataTypeDate
            Case Else : Return SolidEdgeFramework_VALRETIA.ValueDataTypeConstants.igValueDataTypeString
        End Select
    End Function
End Class
