Module ModelFilter

    ''' <summary>
    ''' Toggle FilterOn/Off
    ''' </summary>
    ''' <remarks></remarks>
    Friend FilterOn As Boolean

    ''' <summary>
    ''' List of displayed Model types
    ''' </summary>
    ''' <remarks></remarks>
    Friend DisplayTypes As New List(Of String)

    ''' <summary>
    ''' List of Filtered Model types
    ''' </summary>
    ''' <remarks></remarks>
    Friend FilterTypes As New List(Of String)

    ''' <summary>
    ''' Teamcenter type list, Name / Id
    ''' </summary>
    ''' <remarks></remarks>
    Friend TCTypeDictionary As New Dictionary(Of String, String)

    ''' <summary>
    ''' Init filter information/list
    ''' </summary>
    ''' <param name="ManagedMode"></param>
    ''' <param name="SEApplication"></param>
    ''' <remarks></remarks>
    Friend Sub InitModelFilter(ByVal ManagedMode As ModelInfoFactory.EManagedMode, ByVal SEApplication As SolidEdgeFramework_VALRETIA.Application)
        ' Cleared first so that Unmanaged and BuildIn modes never keep Teamcenter types from an
        ' earlier session. Only the two Teamcenter modes fill the dictionary again.
        TCTypeDictionary.Clear()
        If ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterLoggedIn _
            Or ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterOffline Then
            GetTeamcenterTypes(SEApplication)
        ElseIf ManagedMode = ModelInfoFactory.EManagedMode.BuildIn Then
            GetBiDMTypes(SEApplication)
        End If
    End Sub

    ''' <summary>
    ''' Refresh displayed type names, clear filter list
    ''' </summary>
    ''' <param name="Elements"></param>
    ''' <remarks></remarks>
    Friend Sub AddFoundTypesInAssembly(ByVal Elements As ElementData)
        ' This assigns a new list rather than filling the old one, so a reference to the earlier
        ' list keeps the old names. Each display name appears once, however many elements share
        ' it.
        DisplayTypes = (From o In Elements.ElementDict.Values Select o.ElementTypeDisplayName).Distinct.ToList
        ' The filter is cleared because it could name types that do not occur in the newly found
        ' assembly.
        FilterTypes.Clear()
    End Sub

    ''' <summary>
    ''' Filter by type name
    ''' </summary>
    ''' <param name="TypeName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ToggleFilterType(ByVal TypeName As String) As Boolean
        ' Returns True when the type is filtered after the call and False when it is shown again.
        ' A type is accepted even if it is not in DisplayTypes.
        Dim Filtered As Boolean = False
        If FilterTypes.Contains(TypeName) Then
            Filtered = False
            FilterTypes.Remove(TypeName)
        Else
            FilterTypes.Add(TypeName)
            Filtered = True
        End If
        Return Filtered
    End Function

    ''' <summary>
    ''' Checks whether "this element" need to be filtered
    ''' </summary>
    ''' <param name="ThisElement"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function FilterThisElement(ByRef ThisElement As BaseModelInfo) As Boolean
        ' FilterTypes is kept while the filter is off, so switching it on again restores the
        ' earlier selection. Names must match exactly, including case.
        If FilterOn Then
            Dim ElementTypeName As String = ThisElement.ElementTypeDisplayName
            If FilterTypes.Contains(ElementTypeName) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unsed, could be possible in future
    ''' </summary>
    ''' <param name="SeAppl"></param>
    ''' <remarks></remarks>
    Private Sub GetBiDMTypes(ByVal SeAppl As SolidEdgeFramework_VALRETIA.Application)
    End Sub

    ''' <summary>
    ''' Get TC type names and ids
    ''' </summary>
    ''' <param name="SeAppl"></param>
    ''' <remarks></remarks>
    Private Sub GetTeamcenterTypes(ByVal SeAppl As SolidEdgeFramework_VALRETIA.Application)
        ' This replaces the dictionary object instead of filling the one cleared in
        ' InitModelFilter.
        TCTypeDictionary = SE_Teamcenter.GetTCTypeDictionary(SeAppl.SolidEdgeTCE)
    End Sub

End Module
