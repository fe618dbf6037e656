' Reads, writes, tests and deletes Solid Edge document properties through the COM PropertySets
' that a late-bound document object exposes. Standard properties are reached either by display
' name, which PropNameDict turns into an eFileProperties value, or by that value directly.
' GetPropCollByID picks the property set for the value, and GetDocPropertyByID reads a fixed
' property ID within it. Custom properties are looked up by name in the Custom set, where a
' leading "!" stands for the name without it, and SetDocCustomProperty adds, replaces or deletes
' them. Methods that touch the document hand every PropertySets, Properties and Property wrapper
' to ReleaseCOM once done, and most public methods swallow exceptions and return "", Nothing or
' False.
Imports log4net

'-------------------------------------------------------------------------------
' Module Purpose:
'
' Contains the public subs for retrieval and updating of Solid Edge custom and standard
' properties.
'-------------------------------------------------------------------------------
Namespace Basic
Public NotInheritable Partial Class SEProperties

	' Summary properties
	Private Const SUMMARY_COLLECTION As String = "SummaryInformation"
	''' <summary>
	''' Each _D/_E pair holds the German and the English label of one property;
	''' GetForeinPropertyname and GetGermanPropertyname translate between them in both directions.
	''' </summary>
	Private Const SUMMARY_TITEL_D As String = "Titel"
	Private Const SUMMARY_TITEL_E As String = "Title"
	Private Const SUMMARY_THEMA_D As String = "Thema"
	Private Const SUMMARY_THEMA_E As String = "Subject"
	Private Const SUMMARY_AUTOR_D As String = "Autor"
	Private Const SUMMARY_AUTOR_E As String = "Author"
	Private Const SUMMARY_KEYWORDS_D As String = "Stichwörter"
	Private Const SUMMARY_KEYWORDS_E As String = "Keywords"
	Private Const SUMMARY_COMMENTS_D As String = "Kommentare"
	Private Const SUMMARY_COMMENTS_E As String = "Comments"

	' Document Summary properties
	Private Const DOC_SUMMARY_COLLECTION As String = "DocumentSummaryInformation"
	Private Const DOC_SUMMARY_KATEGORIE_D As String = "Kategorie"
	Private Const DOC_SUMMARY_KATEGORIE_E As String = "Category"
	Private Const DOC_SUMMARY_MANAGER_D As String = "Manager"
	''' <summary>
	''' Both labels are the same string, so PropNameDict may hold only one of them; a second
	''' identical key would make the shared initializer throw.
	''' </summary>
	Private Const DOC_SUMMARY_MANAGER_E As String = "Manager"
	Private Const DOC_SUMMARY_FIRMA_D As String = "Firma"
	Private Const DOC_SUMMARY_FIRMA_E As String = "Company"

	'project properties
	Private Const PROJECT_COLLECTION As String = "ProjectInformation"
	Private Const PROJECT_DOKUMENTNUMMER_D As String = "Dokumentnummer"
	Private Const PROJECT_DOKUMENTNUMMER_E As String = "Document Number"
	Private Const PROJECT_REVISION_D As String = "Revision"
	''' <summary>
	''' Identical labels again, which is why PropNameDict holds only the _D key for Revision.
	''' </summary>
	Private Const PROJECT_REVISION_E As String = "Revision"
	Private Const PROJECT_PROJECT_D As String = "Projektname"
	Private Const PROJECT_PROJECT_E As String = "Project Name"

	' Mechanical properties
	Private Const MECHANICAL_COLLECTION As String = "MechanicalModeling"
	Private Const MECHANICAL_MATERIAL_D As String = "Material"
	''' <summary>
	''' Identical labels, so PropNameDict holds only the _D key for Material.
	''' </summary>
	Private Const MECHANICAL_MATERIAL_E As String = "Material"

	' Custom properties
	Private Const CUSTOM_COLLECTION As String = "Custom"

	' Property types
	Private Const SE_Proptype_Long As Integer = 3
	''' <summary>
	''' These and SE_Proptype_Long are compared with CInt(oProp.Type) in SetDocCustomProperty to
	''' decide whether an existing custom property's stored type fits the new value.
	''' </summary>
	Private Const SE_Proptype_Double As Integer = 5
	Private Const SE_Proptype_Boolean As Integer = 11
	Private Const SE_Proptype_String As Integer = 31
	Private Const SE_Proptype_Date As Integer = 64

	' Type names
	Private Const TYPE_NAME_Long As String = "Long"
	''' <summary>
	''' These and TYPE_NAME_Long are matched against the result of TypeName(PropValue) in
	''' SetDocCustomProperty.
	''' </summary>
	Private Const TYPE_NAME_Short As String = "Short"
	Private Const TYPE_NAME_Integer As String = "Integer"
	Private Const TYPE_NAME_Double As String = "Double"
	Private Const TYPE_NAME_Single As String = "Single"
	Private Const TYPE_NAME_Boolean As String = "Boolean"
	Private Const TYPE_NAME_String As String = "String"
	Private Const TYPE_NAME_Date As String = "Date"


	'public enum for solid edge standard file properties
	Public Enum eFileProperties
		''' <summary>
		''' GetPropCollByID maps each value to its property set and GetDocPropertyByID maps it to a
		''' PropertyByID number; a value added here needs a case in both methods.
		''' </summary>
		sePropsCategory
		sePropsManager
		sePropsCompany
		sePropsSavingApplication
		sePropsStatus
		sePropsUsername
		sePropsCreationLocale
		sePropsDocumentID
		sePropsHardware
		sePropsMaterial
		sePropsDocumentNumber
		sePropsRevision
		sePropsProjectName
		sePropsTitle
		sePropsSubject
		sePropsAuthor
		sePropsKeywords
		sePropsComments
		sePropsTemplate
		sePropsLastAuthor
		sePropsCreationDate
		sePropsLastSaveDate
		sePropsApplicationName
	End Enum

	''' <summary>
	''' Keys are case-sensitive display names in either language, so "Titel" and "Title" both
	''' resolve to sePropsTitle; a name absent here makes the by-name getter return "" and the
	''' by-name setter return False.
	''' </summary>
	Private Shared PropNameDict As New Dictionary(Of String, eFileProperties) From {
	  {SUMMARY_TITEL_D, eFileProperties.sePropsTitle},
	  {SUMMARY_TITEL_E, eFileProperties.sePropsTitle},
	  {SUMMARY_THEMA_D, eFileProperties.sePropsSubject},
	  {SUMMARY_THEMA_E, eFileProperties.sePropsSubject},
	  {SUMMARY_AUTOR_D, eFileProperties.sePropsAuthor},
	  {SUMMARY_AUTOR_E, eFileProperties.sePropsAuthor},
	  {SUMMARY_KEYWORDS_D, eFileProperties.sePropsKeywords},
	  {SUMMARY_KEYWORDS_E, eFileProperties.sePropsKeywords},
	  {SUMMARY_COMMENTS_D, eFileProperties.sePropsComments},
	  {SUMMARY_COMMENTS_E, eFileProperties.sePropsComments},
	  {DOC_SUMMARY_KATEGORIE_D, eFileProperties.sePropsCategory},
	  {DOC_SUMMARY_KATEGORIE_E, eFileProperties.sePropsCategory},
	  {DOC_SUMMARY_MANAGER_D, eFileProperties.sePropsManager},
	  {DOC_SUMMARY_FIRMA_D, eFileProperties.sePropsCompany},
	  {DOC_SUMMARY_FIRMA_E, eFileProperties.sePropsCompany},
	  {PROJECT_DOKUMENTNUMMER_D, eFileProperties.sePropsDocumentNumber},
	  {PROJECT_DOKUMENTNUMMER_E, eFileProperties.sePropsDocumentNumber},
	  {PROJECT_REVISION_D, eFileProperties.sePropsRevision},
	  {PROJECT_PROJECT_D, eFileProperties.sePropsProjectName},
	  {PROJECT_PROJECT_E, eFileProperties.sePropsProjectName},
	  {MECHANICAL_MATERIAL_D, eFileProperties.sePropsMaterial}
	}
	''' <summary>
	''' One logger per class, named after the type that declares this field.
	''' </summary>
	Private Shared ReadOnly logger As _
		   log4net.ILog = _
		   log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	' the only constructor is private so
	' you won't be able to create a class
	' of this type; it is a real static
	' class
	Private Sub New()
	End Sub

	''' <summary>
	''' Looks PropName up in the named property set; outside the Custom set, a failed lookup is
	''' retried with the translated label. It returns the value, Nothing when neither label exists,
	''' or "" when any step throws.
	''' </summary>
	Public Shared Function GetDocPropertyByName(ByVal SEDocument As Object, ByVal PropCollection As String, ByVal PropName As String) As String
		Dim oPropSets As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
		Dim oProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim oProp As SolidEdgeFramework_VALRETIA.Property = Nothing

		GetDocPropertyByName = ""

		Try
			oPropSets = SEDocument.Properties
			oProps = oPropSets.Item(PropCollection)

			' Item may throw for an unknown name; swallowing it here leaves oProp Nothing so the
			' translation retry below can run.
			Try
				oProp = oProps.Item(PropName)
			Catch ex As Exception
			End Try


			' Custom names are user-defined, so they get no language fallback.
			If oProp Is Nothing And PropCollection.ToLower <> CUSTOM_COLLECTION.ToLower Then
				Dim sForeignName As String
				sForeignName = GetForeinPropertyname(PropName)
				If Not sForeignName = "" Then
					' This retry is not wrapped separately, so if it throws, the outer Catch
					' leaves the result at "".
					oProp = oProps.Item(sForeignName)
				End If
			End If

			If oProp Is Nothing Then
				logger.Info("Property get failed: " & PropName)
				GetDocPropertyByName = Nothing
			Else
				' The value is converted implicitly to String; a Boolean property, for example,
				' comes back as "True".
				GetDocPropertyByName = oProp.Value
				logger.Debug("Property get: " & PropName & "(" & GetDocPropertyByName.ToString & ")")
			End If

		Catch ex As Exception
		End Try
		' The wrappers are released in reverse order of acquisition, including on the paths that
		' stopped early.
		ReleaseCOM(oProp)
		ReleaseCOM(oProps)
		ReleaseCOM(oPropSets)

	End Function


	''' <summary>
	''' Resolves a display name through PropNameDict and reads it by ID. The property name that
	''' GetDocPropertyByID returns is dropped, and exceptions from that call, which it may rethrow,
	''' are swallowed here so the result stays "".
	''' </summary>
	Public Shared Function GetDocPropertyByName(ByVal SEDocument As Object, ByVal PropName As String) As String
		Dim strPropName As String = ""
		GetDocPropertyByName = ""

		Try

			If PropNameDict.ContainsKey(PropName) Then
				GetDocPropertyByName = GetDocPropertyByID(SEDocument, PropNameDict(PropName), strPropName)
			End If
		Catch ex As Exception
		End Try
	End Function

	''' <summary>
	''' Returns True once SetDocPropertyByID returns without throwing; an unknown name or any
	''' exception leaves False.
	''' </summary>
	Public Shared Function SetDocPropertyByName(ByVal SEDocument As Object, ByVal PropName As String, ByVal PropValue As String) As Boolean
		SetDocPropertyByName = False
		Try
			If PropNameDict.ContainsKey(PropName) Then
				SetDocPropertyByID(SEDocument, PropNameDict(PropName), PropValue)
				SetDocPropertyByName = True
			End If
		Catch ex As Exception
		End Try
	End Function

	''' <summary>
	''' Returns the value of a standard property and, through Propname, the name the document stores
	''' for it, which may be in either language. A missing property set only logs and returns "".
	''' Other exceptions are logged and rethrown, except for sePropsHardware.
	''' </summary>
	Public Shared Function GetDocPropertyByID(ByVal SEDocument As Object, ByVal PropID As eFileProperties, ByRef Propname As String) As String
		Dim oPropSets As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
		Dim oProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim oProp As SolidEdgeFramework_VALRETIA.Property = Nothing
		Dim Prop As String = ""

		GetDocPropertyByID = ""
		Propname = ""
		Try

			oPropSets = SEDocument.Properties
			' The returned Properties object is owned here and released in Finally.
			oProps = GetPropCollByID(oPropSets, PropID)

			If oProps IsNot Nothing Then
				' The same number means different properties in different sets; for example, 2 is
				' Category in DocumentSummaryInformation but Title in SummaryInformation. This
				' works because GetPropCollByID already chose the set.
				Select Case PropID
					Case eFileProperties.sePropsCategory
						oProp = oProps.PropertyByID(2)
						Prop = oProp.Value
					Case eFileProperties.sePropsManager
						oProp = oProps.PropertyByID(9)
						Prop = oProp.Value
					Case eFileProperties.sePropsCompany
						oProp = oProps.PropertyByID(10)
						Prop = oProp.Value
					Case eFileProperties.sePropsSavingApplication
						oProp = oProps.PropertyByID(2)
						Prop = oProp.Value
					Case eFileProperties.sePropsStatus
						oProp = oProps.PropertyByID(7)
						Prop = oProp.Value
					Case eFileProperties.sePropsUsername
						oProp = oProps.PropertyByID(8)
						Prop = oProp.Value
					Case eFileProperties.sePropsCreationLocale
						oProp = oProps.PropertyByID(9)
						Prop = oProp.Value
					Case eFileProperties.sePropsDocumentID
						oProp = oProps.PropertyByID(6)
						Prop = oProp.Value
					Case eFileProperties.sePropsHardware
						oProp = oProps.PropertyByID(14)
						' This value is converted with CBool and returned as "True" or "False"
						' rather than as raw text.
						Prop = CBool(oProp.Value).ToString
					Case eFileProperties.sePropsMaterial
						oProp = oProps.PropertyByID(3)
						Prop = oProp.Value
					Case eFileProperties.sePropsDocumentNumber
						oProp = oProps.PropertyByID(2)
						Prop = oProp.Value
					Case eFileProperties.sePropsRevision
						oProp = oProps.PropertyByID(3)
						Prop = oProp.Value
					Case eFileProperties.sePropsProjectName
						oProp = oProps.PropertyByID(4)
						Prop = oProp.Value
					Case eFileProperties.sePropsTitle
						oProp = oProps.PropertyByID(2)
						Prop = oProp.Value
					Case eFileProperties.sePropsSubject
						oProp = oProps.PropertyByID(3)
						Prop = oProp.Value
					Case eFileProperties.sePropsAuthor
						oProp = oProps.PropertyByID(4)
						Prop = oProp.Value
					Case eFileProperties.sePropsKeywords
						oProp = oProps.PropertyByID(5)
						Prop = oProp.Value
					Case eFileProperties.sePropsComments
						oProp = oProps.PropertyByID(6)
						Prop = oProp.Value
					Case eFileProperties.sePropsTemplate
						oProp = oProps.PropertyByID(7)
						Prop = oProp.Value
					Case eFileProperties.sePropsLastAuthor
						oProp = oProps.PropertyByID(8)
						Prop = oProp.Value
					Case eFileProperties.sePropsCreationDate
						oProp = oProps.PropertyByID(12)
						Prop = oProp.Value
					Case eFileProperties.sePropsLastSaveDate
						oProp = oProps.PropertyByID(13)
						Prop = oProp.Value
					Case eFileProperties.sePropsApplicationName
						oProp = oProps.PropertyByID(18)
						Prop = oProp.Value
					' Only reachable for an enum value without a case; the ArgumentException is
					' caught below, logged, and rethrown to the caller.
					Case Else
						ReleaseCOM(oPropSets)
						Throw New ArgumentException("Wrong ID: " & PropID.ToString())
				End Select

				GetDocPropertyByID = Prop
				' oProp is set by every case that reaches this line, so Name is the label held in
				' the document.
				Propname = oProp.Name
				logger.Debug("Property get: " & PropID.ToString & "=" & Propname & "(" & Prop & ")")
			Else
				logger.Info("Property NOT available: " & PropID.ToString)
			End If
		Catch ex As Exception
			logger.Info("Property get failed (" & PropID.ToString & "): " & ex.Message)
			' Failures for sePropsHardware are only logged, so the caller gets "" and an empty
			' Propname; for every other property the exception is rethrown.
			If PropID = eFileProperties.sePropsHardware Then

			Else
				Throw ex
			End If
		Finally
			' Finally releases the wrappers on both the normal and the rethrow paths.
			ReleaseCOM(oProp)
			ReleaseCOM(oProps)
			ReleaseCOM(oPropSets)
		End Try
	End Function

	''' <summary>
	''' Returns the custom property's value as text, or "" when the name is blank, the property is
	''' missing or any call throws.
	''' </summary>
	Public Shared Function GetDocCustomProperty(ByVal SEDocument As Object, ByVal PropName As String) As String
		Dim oPropSets As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
		Dim oProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim oProp As SolidEdgeFramework_VALRETIA.Property = Nothing

		GetDocCustomProperty = ""

		' A blank or whitespace-only name returns "" without touching the document.
		If Trim(PropName) <> "" Then
			Try
				oPropSets = SEDocument.Properties
				oProps = oPropSets.Item(CUSTOM_COLLECTION)

				' The "!" prefix, which SetDocCustomProperty uses to request deletion, is
				' stripped, so "!Weight" reads "Weight".
				If PropName.StartsWith("!") Then
					oProp = oProps.Item(PropName.Substring(1))
				Else
					oProp = oProps.Item(PropName)
				End If
				' The log text always shows "" here, because the result has not been set yet.
				If oProp Is Nothing Then
					logger.Info("Custom Property does not exist: " & PropName & " = " & GetDocCustomProperty)
				Else
					GetDocCustomProperty = oProp.Value.ToString
					logger.Debug("Custom Property get: " & PropName & " = " & GetDocCustomProperty)

				End If
			Catch ex As Exception
			End Try
			' Releases run whether or not the lookup threw, since the Try above swallows
			' everything.
			ReleaseCOM(oProp)
			ReleaseCOM(oProps)
			ReleaseCOM(oPropSets)
		End If
	End Function

	''' <summary>
	''' True only when Item returns a non-Nothing property without throwing; unlike the getter, a
	''' leading "!" is kept as part of the name.
	''' </summary>
	Public Shared Function TestDocCustomPropertyExists(ByVal SEDocument As Object, ByVal PropName As String) As Boolean
		Dim oPropSets As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
		Dim oProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim oProp As SolidEdgeFramework_VALRETIA.Property = Nothing

		TestDocCustomPropertyExists = False

		If Trim(PropName) <> "" Then

			Try
				oPropSets = SEDocument.Properties
				oProps = oPropSets.Item(CUSTOM_COLLECTION)

				' A name the set lacks may throw instead of returning Nothing; the empty Catch
				' turns both outcomes into False.
				oProp = oProps.Item(PropName)
				If Not oProp Is Nothing Then
					logger.Debug("Custom Property exists: " & PropName)
					TestDocCustomPropertyExists = True
				End If
			Catch ex As Exception
			End Try

			ReleaseCOM(oProp)
			ReleaseCOM(oProps)
			ReleaseCOM(oPropSets)

		End If
	End Function

	''' <summary>
	''' Deletes the named custom property if it exists, accepting the same optional "!" prefix; a
	''' blank name or a missing property does nothing.
	''' </summary>
	Public Shared Sub DeleteDocCustomProperty(ByVal SEDocument As Object, ByVal PropName As String)
		Dim oPropSets As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
		Dim oProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim oProp As SolidEdgeFramework_VALRETIA.Property = Nothing

		If Trim(PropName) <> "" Then

			Try
				oPropSets = SEDocument.Properties
				oProps = oPropSets.Item(CUSTOM_COLLECTION)
				If PropName.StartsWith("!") Then
					oProp = oProps.Item(PropName.Substring(1))
				Else
					oProp = oProps.Item(PropName)
				End If

				' A missing property is not an error here; any VB Err state is cleared and nothing
				' is deleted.
				If oProp Is Nothing Then
					Err.Clear()
				Else
					logger.Debug("Custom Property delete: " & PropName)
					oProp.Delete()
				End If
			Catch ex As Exception
			End Try


			ReleaseCOM(oProp)
			ReleaseCOM(oProps)
			ReleaseCOM(oPropSets)
		End If
	End Sub

	''' <summary>
	''' Creates, updates, retypes or deletes one custom property. It returns True when the whole
	''' sequence finishes without an exception, including when nothing needed to change, and False
	''' for a blank name or any failure.
	''' </summary>
	Public Shared Function SetDocCustomProperty(ByVal SEDocument As Object, ByVal PropName As String, ByVal PropValue As Object) As Boolean
		Dim oPropSets As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
		Dim oProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim oProp As SolidEdgeFramework_VALRETIA.Property = Nothing

		SetDocCustomProperty = False

		If Trim(PropName) <> "" Then


			Try

				oPropSets = SEDocument.Properties

				' "!Name" deletes "Name" if it exists; PropValue is not used on this path.
				If PropName.StartsWith("!") Then
					' delete  custom property
					oProps = oPropSets.Item(CUSTOM_COLLECTION)
					' The inner Try keeps a throwing lookup from aborting the method, so a missing
					' property is simply left undeleted and the result is still True.
					Try
						oProp = oProps.Item(PropName.Substring(1))
					Catch ex As Exception
					End Try
					If Not oProp Is Nothing Then
						logger.Debug("Property delete: " & PropName)
						oProp.Delete()
					End If
				Else
					oProps = oPropSets.Item(CUSTOM_COLLECTION)
					Try
						oProp = oProps.Item(PropName)
					Catch ex As Exception
					End Try
					' Only a non-empty value creates a property. An empty value for a missing
					' property falls into the update branch with oProp Nothing, and the outer
					' Catch turns the resulting exception into False.
					If oProp Is Nothing And PropValue.ToString <> "" Then
						' add custom property
						logger.Debug("Property create: " & PropName & "(" & PropValue.ToString & ")")

						oProp = oProps.Add(PropName, PropValue)
						' Propertien wurden in Datei abgespeichert
						oProps.Save()
					Else
						' Property update
						Dim Delete As Boolean = False

						' TypeName gives the runtime type of the boxed value, for example
						' "Integer" for 42 or "String" for "42"; types without a case below never
						' force a retype.
						Dim typ_p As String = TypeName(PropValue)

						Select Case typ_p
							Case TYPE_NAME_String
								If CInt(oProp.Type) <> SE_Proptype_String Then
									Delete = True
								End If
							Case TYPE_NAME_Double, TYPE_NAME_Single
								If CInt(oProp.Type) <> SE_Proptype_Double Then
									Delete = True
								End If
							' Short and Integer both expect the stored type SE_Proptype_Long, so
							' 42 written over a String property is deleted and re-added as a
							' number.
							Case TYPE_NAME_Short, TYPE_NAME_Integer
								If CInt(oProp.Type) <> SE_Proptype_Long Then
									Delete = True
								End If
							Case TYPE_NAME_Date
								If CInt(oProp.Type) <> SE_Proptype_Date Then
									Delete = True
								End If
							Case TYPE_NAME_Boolean
								If CInt(oProp.Type) <> SE_Proptype_Boolean Then
									Delete = True
								End If
						End Select

						' A type mismatch deletes and re-adds the property. Otherwise a write
						' happens only when the text forms differ, so writing "5" over a stored 5
						' leaves the document untouched; Add with an existing name is used to
						' update the value.
						If Delete Then
							oProp.Delete()
							oProp = oProps.Add(PropName, PropValue)
						ElseIf oProp.Value.ToString <> PropValue.ToString Then
							'update Property
							oProp = oProps.Add(PropName, PropValue)
							' Propertien wurden in Datei abgespeichert
							oProps.Save()
							logger.Debug("Property set: " & PropName & "(" & PropValue.ToString & ")")
						End If
					End If
				End If

				' Reached on every path that did not throw, whether or not the document changed.
				SetDocCustomProperty = True

			Catch ex As Exception
			End Try

			' Each wrapper is released and the local cleared, even when the Try above failed
			' midway.
			ReleaseCOM(oProp)
			oProp = Nothing
			ReleaseCOM(oProps)
			oProps = Nothing
			ReleaseCOM(oPropSets)
			oPropSets = Nothing
		End If
	End Function

	''' <summary>
	''' Translates a German label to English, and otherwise an English label to German. For example,
	''' "Titel" gives "Title", "Title" gives "Titel", and a custom name gives "".
	''' </summary>
	Private Shared Function GetForeinPropertyname(ByVal sPropertyName As String) As String
		Dim sName As String = ""
		Select Case sPropertyName
			Case SUMMARY_TITEL_D
				sName = SUMMARY_TITEL_E
			Case SUMMARY_THEMA_D
				sName = SUMMARY_THEMA_E
			Case SUMMARY_AUTOR_D
				sName = SUMMARY_AUTOR_E
			Case SUMMARY_KEYWORDS_D
				sName = SUMMARY_KEYWORDS_E
			Case SUMMARY_COMMENTS_D
				sName = SUMMARY_COMMENTS_E
			Case DOC_SUMMARY_KATEGORIE_D
				sName = DOC_SUMMARY_KATEGORIE_E
			Case DOC_SUMMARY_MANAGER_D
				sName = DOC_SUMMARY_MANAGER_E
			Case DOC_SUMMARY_FIRMA_D
				sName = DOC_SUMMARY_FIRMA_E
			Case PROJECT_DOKUMENTNUMMER_D
				sName = PROJECT_DOKUMENTNUMMER_E
			Case PROJECT_REVISION_D
				sName = PROJECT_REVISION_E
			Case PROJECT_PROJECT_D
				sName = PROJECT_PROJECT_E
			Case MECHANICAL_MATERIAL_D
				sName = MECHANICAL_MATERIAL_E

		End Select
		' Checking the German cases first means labels that are identical in both languages, such
		' as "Manager", return themselves.
		If sName = "" Then
			sName = GetGermanPropertyname(sPropertyName)
		End If
		Return sName
	End Function

	'**************************************************************
	' PROCEDURE:    GetGermanPropertyname
	'
	' PURPOSE:      Get the german propertyname
	'
	' PARAMETERS:   sPropertyName As String  ... name of property
	'
	' RETURNS:      String ... ""  propertyname is not exists internationl
	'                          ... german propertyname
	'-------------------------------------------------------------------
	Private Shared Function GetGermanPropertyname(ByVal sPropertyName As String) As String
		' The reverse of the German-to-English mapping; any name that is not one of the English
		' labels gives "".
		Dim sName As String = ""
		Select Case sPropertyName
			Case SUMMARY_TITEL_E
				sName = SUMMARY_TITEL_D
			Case SUMMARY_THEMA_E
				sName = SUMMARY_THEMA_D
			Case SUMMARY_AUTOR_E
				sName = SUMMARY_AUTOR_D
			Case SUMMARY_KEYWORDS_E
				sName = SUMMARY_KEYWORDS_D
			Case SUMMARY_COMMENTS_E
				sName = SUMMARY_COMMENTS_D
			Case DOC_SUMMARY_KATEGORIE_E
				sName = DOC_SUMMARY_KATEGORIE_D
			Case DOC_SUMMARY_MANAGER_E
				sName = DOC_SUMMARY_MANAGER_D
			Case DOC_SUMMARY_FIRMA_E
				sName = DOC_SUMMARY_FIRMA_D
			Case PROJECT_DOKUMENTNUMMER_E
				sName = PROJECT_DOKUMENTNUMMER_D
			Case PROJECT_REVISION_E
				sName = PROJECT_REVISION_D
			Case PROJECT_PROJECT_E
				sName = PROJECT_PROJECT_D
			Case MECHANICAL_MATERIAL_E
				sName = MECHANICAL_MATERIAL_D
		End Select
		Return sName
	End Function

	' GetPropCollByID
	' Retrieves the appropriate PropertySet from the PropertySets  
	' collection for the given file property type .

	' SEPropSets: PropertySets for the document, either top-level or MDI, derived from the Properties accessor for that object
	' PropID:     Standard SolidEdge file property ID from enumerated file properties
	' Return:     PropertySet representing that group of property
	'-------------------------------------------------------------------
	Private Shared Function GetPropCollByID(ByVal SEPropSets As SolidEdgeFramework_VALRETIA.PropertySets, ByVal PropID As eFileProperties) As SolidEdgeFramework_VALRETIA.Properties
		Dim PropIDCollection As String
		Dim SEProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
		Dim i As Int16

		' Each enum value belongs to exactly one property set; a value with no case returns
		' Nothing and GetDocPropertyByID then logs it as not available.
		Select Case PropID
			' All these come from DocumentSummaryInformation PropertySet
			Case eFileProperties.sePropsCategory, _
				eFileProperties.sePropsManager, _
				eFileProperties.sePropsCompany


				PropIDCollection = DOC_SUMMARY_COLLECTION

				' All these come from ExtendedSummaryInformation PropertySet
			Case eFileProperties.sePropsSavingApplication, _
				eFileProperties.sePropsStatus, _
				eFileProperties.sePropsUsername, _
				eFileProperties.sePropsCreationLocale, _
				eFileProperties.sePropsDocumentID, _
				eFileProperties.sePropsHardware

				' This set has no named constant and is matched by this literal only.
				PropIDCollection = "ExtendedSummaryInformation"

			Case eFileProperties.sePropsMaterial

				PropIDCollection = MECHANICAL_COLLECTION

				' All these come from ProjectInformation PropertySet
			Case eFileProperties.sePropsDocumentNumber, _
				eFileProperties.sePropsRevision, _
				eFileProperties.sePropsProjectName

				PropIDCollection = PROJECT_COLLECTION

				' All these come from SummaryInformation PropertySet
			Case eFileProperties.sePropsTitle, _
				eFileProperties.sePropsSubject, _
				eFileProperties.sePropsAuthor, _
				eFileProperties.sePropsKeywords, _
				eFileProperties.sePropsComments, _
				eFileProperties.sePropsTemplate, _
				eFileProperties.sePropsLastAuthor, _
				eFileProperties.sePropsCreationDate, _
				eFileProperties.sePropsLastSaveDate, _
				eFileProperties.sePropsApplicationName

				PropIDCollection = SUMMARY_COLLECTION
			Case Else
				GetPropCollByID = Nothing
				Exit Function
		End Select

		' Occassionally, a file may not have a PropertySet of a particular
		' type where it might be expected, so watch for nulls and missing
		' PropertySets after code runs
		For i = 1 To SEPropSets.Count Step 1
			' Sets are scanned by 1-based index and compared by exact Name, because a document may
			' lack a set; when none matches, Nothing is returned.
			SEProps = SEPropSets.Item(i)
			' On a match the object is returned unreleased, and the caller becomes responsible for
			' releasing it.
			If SEProps.Name = PropIDCollection Then
				GetPropCollByID = SEProps
				Exit Function
			End If
			ReleaseCOM(SEProps)
			SEProps = Nothing
		Next
		ReleaseCOM(SEProps)
		GetPropCollByID = Nothing

	End Function

	''' <summary>
	''' Only genuine COM wrappers are released, so Nothing or ordinary .NET objects can be passed
	''' without effect; a released wrapper must not be used again.
	''' </summary>
	Private Shared Sub ReleaseCOM(ByVal this As Object)
		If Not (this Is Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
			System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
		End If
	End Sub

End Class
End Namespace
