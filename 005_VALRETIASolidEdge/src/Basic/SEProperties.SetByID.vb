Namespace Basic
Partial Class SEProperties

	''' <summary>
	''' The number of each standard file property within its property set, as GetDocPropertyByID
	''' reads it (the set itself comes from GetPropCollByID).
	''' </summary>
	Private Shared ReadOnly PropIDsInSet As New Dictionary(Of eFileProperties, Integer) From {
	  {eFileProperties.sePropsCategory, 2}, {eFileProperties.sePropsManager, 9}, {eFileProperties.sePropsCompany, 10},
	  {eFileProperties.sePropsSavingApplication, 2}, {eFileProperties.sePropsStatus, 7}, {eFileProperties.sePropsUsername, 8},
	  {eFileProperties.sePropsCreationLocale, 9}, {eFileProperties.sePropsDocumentID, 6}, {eFileProperties.sePropsHardware, 14},
	  {eFileProperties.sePropsMaterial, 3}, {eFileProperties.sePropsDocumentNumber, 2}, {eFileProperties.sePropsRevision, 3},
	  {eFileProperties.sePropsProjectName, 4}, {eFileProperties.sePropsTitle, 2}, {eFileProperties.sePropsSubject, 3},
	  {eFileProperties.sePropsAuthor, 4}, {eFileProperties.sePropsKeywords, 5}, {eFileProperties.sePropsComments, 6},
	  {eFileProperties.sePropsTemplate, 7}, {eFileProperties.sePropsLastAuthor, 8}, {eFileProperties.sePropsCreationDate, 12},
	  {eFileProperties.sePropsLastSaveDate, 13}, {eFileProperties.sePropsApplicationName, 18}
	}

	''' <summary>
	''' Writes a standard file property and saves the property set. A property set the document
	''' lacks or an unknown ID throws, so SetDocPropertyByName reports False.
	''' </summary>
	Public Shared Sub SetDocPropertyByID(ByVal SEDocument As Object, ByVal PropID As eFileProperties, ByVal PropValue As String)
		Dim oPropSets As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
		Dim oProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim oProp As SolidEdgeFramework_VALRETIA.Property = Nothing
		Try
			oPropSets = SEDocument.Properties
			oProps = GetPropCollByID(oPropSets, PropID)
			If oProps Is Nothing Then Throw New ArgumentException("Property not available: " & PropID.ToString())
			oProp = oProps.PropertyByID(PropIDsInSet(PropID))
			oProp.Value = PropValue
			oProps.Save()
			logger.Debug("Property set: " & PropID.ToString & "=" & oProp.Name & "(" & PropValue & ")")
		Finally
			ReleaseCOM(oProp)
			ReleaseCOM(oProps)
			ReleaseCOM(oPropSets)
		End Try
	End Sub

End Class
End Namespace
