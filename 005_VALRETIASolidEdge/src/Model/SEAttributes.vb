' Reads, writes and removes named attributes kept in one attribute set, named by
' AttributeListName, on Solid Edge objects that are passed in late bound. Each method checks for
' the set with IsAttributeSetPresent, walks the object's AttributeSets to find the set by SetName,
' then walks that set's attributes by Name. COM references that are passed over are released at
' once through ReleaseCOM, and the ones still held are released in Finally. Every exception is
' swallowed, so callers only see the method's starting result (0, empty string, False or Nothing).
' The setters call CreateAttrSet first, and only DeleteAttributeSetByName takes the set name as an
' argument instead of using AttributeListName.
Imports log4net
Imports VALRETIA.SolidEdge.Model
Imports SolidEdgeFramework_VALRETIA
Imports System.Reflection

Namespace Model

    Public Class SEAttributes

        ''' <summary>
        ''' Logger for the declaring type, resolved once per type through reflection.
        ''' </summary>
        Private Shared ReadOnly logger As ILog = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

        Private _AttributeListName As String

        Public Sub New()
            ' Gives every instance a usable set name, so the methods work without any setup call.
            AttributeListName = "Default"
        End Sub

        'Der zu bearbeitende Attribut-Liste
        Public Property AttributeListName As String
            Get
                Return _AttributeListName
            End Get
            Set
                ' No check is made here, so whatever is assigned goes straight into every later
                ' IsAttributeSetPresent, SetName comparison and Add call.
                _AttributeListName = Value
            End Set
        End Property


        ''' <summary>
        ''' As the Default property, it lets callers write instance(obj) to get the number of
        ''' attributes in the set, with 0 when the set is missing or any call fails.
        ''' </summary>
        Default Public Overloads ReadOnly Property AttributesCount(SEObjekt As Object) As Integer
            Get
                Dim colAttrSets As AttributeSets = Nothing
                Dim objAttrSet As AttributeSet = Nothing
                Dim Result As Integer = 0
                Try
                    ' SEObjekt is typed Object, so this and the later member calls are late bound;
                    ' an object without the method raises, and the Catch returns 0.
                    If SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                        colAttrSets = SEObjekt.AttributeSets
                        For Each objAttrSet In colAttrSets
                            If objAttrSet.SetName = _AttributeListName Then
                                Result = objAttrSet.Count
                                Exit For
                            Else
                                ' Non-matching sets are released in the loop; the matching set is
                                ' kept in objAttrSet and released in Finally after Exit For.
                                ReleaseCOM(objAttrSet)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    'Nix
                Finally
                    ReleaseCOM(objAttrSet)
                    ReleaseCOM(colAttrSets)
                End Try
                Return Result
            End Get
        End Property

        ' Abfrage nach Attributen eines SE-Objektes, Rückgabe Arraliste
        Public Function AttributeNames(SEObjekt As Object) As ArrayList
            ' Returns an ArrayList of attribute names, or Nothing when the set is absent or a call
            ' throws before the loop starts.
            Dim colAttrSets As AttributeSets = Nothing
            Dim objAttrSet As AttributeSet = Nothing
            Dim colAttrNames As ArrayList = Nothing
            Dim objAttr As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Try
                If SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                    colAttrSets = SEObjekt.AttributeSets
                    For Each objAttrSet In colAttrSets
                        ' A new list is made on each pass, so the list returned is the one built
                        ' during the last pass, which is the matching set's list after Exit For.
                        colAttrNames = New ArrayList
                        If objAttrSet.SetName = _AttributeListName Then
                            For Each objAttr In objAttrSet
                                colAttrNames.Add(objAttr.Name)
                                ' Each attribute is released right after its name is copied, so
                                ' only plain strings remain in the list.
                                ReleaseCOM(objAttr)
                                objAttr = Nothing
                            Next
                            Exit For
                        Else
                            ReleaseCOM(objAttrSet)
                        End If
                    Next
                End If
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(objAttr)
                ReleaseCOM(objAttrSet)
                ReleaseCOM(colAttrSets)
            End Try
            ' Callers must handle Nothing, since no list is created when IsAttributeSetPresent is
            ' false.
            Return colAttrNames
        End Function

        ''' <summary>
        ''' Reports whether AttrName exists in the set and writes its Type code to AttrType;
        ''' AttrType is left untouched when the result is False.
        ''' </summary>
        Public Function IsAttributePresent(SEObjekt As Object, AttrName As String, ByRef AttrType As Integer) As Boolean
            Dim colAttrSets As AttributeSets = Nothing
            Dim objAttrSet As AttributeSet = Nothing
            Dim objAttr As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Dim Result As Boolean = False
            Try
                If SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                    colAttrSets = SEObjekt.AttributeSets
                    For Each objAttrSet In colAttrSets
                        If objAttrSet.SetName = _AttributeListName Then
                            For Each objAttr In objAttrSet
                                If objAttr.Name = AttrName Then
                                    Result = True
                                    ' Type is copied before the release below, so the caller gets
                                    ' the value without holding the COM attribute.
                                    AttrType = objAttr.Type
                                    ReleaseCOM(objAttr)
                                    objAttr = Nothing
                                    Exit For
                                Else
                                    ReleaseCOM(objAttr)
                                    objAttr = Nothing
                                End If
                            Next
                            ' Leaves after the first set whose name matches, whether or not the
                            ' attribute was found, so only that set is searched.
                            Exit For
                        Else
                            ReleaseCOM(objAttrSet)
                        End If
                    Next
                End If
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(objAttr)
                ReleaseCOM(objAttrSet)
                ReleaseCOM(colAttrSets)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Returns the attribute's value as text, or the empty string when the set or attribute is
        ''' absent or a call fails.
        ''' </summary>
        Public Function GetAttributeByName(SEObjekt As Object, AttrName As String) As String
            Dim colAttrSets As AttributeSets = Nothing
            Dim objAttrSet As AttributeSet = Nothing
            Dim objAttr As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Dim Result As String = ""       ' muss mit leestring initialisiert werden
            Try
                If SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                    colAttrSets = SEObjekt.AttributeSets
                    For Each objAttrSet In colAttrSets
                        If objAttrSet.SetName = _AttributeListName Then
                            For Each objAttr In objAttrSet
                                If objAttr.Name = AttrName Then
                                    ' A null Value makes ToString throw, and the Catch then leaves
                                    ' Result empty.
                                    Result = objAttr.Value.ToString()
                                    ReleaseCOM(objAttr)
                                    objAttr = Nothing
                                    Exit For
                                Else
                                    ReleaseCOM(objAttr)
                                    objAttr = Nothing
                                End If
                            Next
                            Exit For
                        Else
                            ReleaseCOM(objAttrSet)
                        End If
                    Next
                End If
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(objAttr)
                ReleaseCOM(objAttrSet)
                ReleaseCOM(colAttrSets)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Returns 0.0 for a missing set, a missing attribute, a Type mismatch or any failure, so
        ''' 0.0 alone does not show that the attribute exists.
        ''' </summary>
        Public Function GetDoubleValue(SEObjekt As Object, AttrName As String) As Double
            Dim colAttrSets As AttributeSets = Nothing
            Dim objAttrSet As AttributeSet = Nothing
            Dim objAttr As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Dim Result As Double = 0.0
            Try
                If SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                    colAttrSets = SEObjekt.AttributeSets
                    For Each objAttrSet In colAttrSets
                        If objAttrSet.SetName = _AttributeListName Then
                            For Each objAttr In objAttrSet
                                ' Uses And, not AndAlso, so Type is read even when the name
                                ' differs; an attribute with the right name but a Type other than
                                ' 5 is skipped and the result stays 0.0.
                                If objAttr.Name = AttrName And objAttr.Type = 5 Then
                                    ' The late-bound Value is converted to Double implicitly; a
                                    ' conversion error is swallowed, and Result keeps 0.0.
                                    Result = objAttr.Value
                                    ReleaseCOM(objAttr)
                                    objAttr = Nothing
                                    Exit For
                                Else
                                    ReleaseCOM(objAttr)
                                    objAttr = Nothing
                                End If
                            Next
                            Exit For
                        Else
                            ReleaseCOM(objAttrSet)
                        End If
                    Next
                End If
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(objAttr)
                ReleaseCOM(objAttrSet)
                ReleaseCOM(colAttrSets)
            End Try
            Return Result
        End Function

        ' Set-Methode mit String-Wert
        Public Sub SetAttributeByName(SEObjekt As Object, AttrName As String, Value As String)
            Dim colAttrSets As AttributeSets = Nothing
            Dim objAttrSet As AttributeSet = Nothing
            Dim objAttr As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Try
                ' Creates the set first, so the loop below always has a set to find unless a COM
                ' call fails.
                If Not SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                    CreateAttrSet(SEObjekt)
                End If
                colAttrSets = SEObjekt.AttributeSets
                ' Tells the two outcomes apart: true means an existing attribute was overwritten,
                ' false means a new one must be added.
                Dim schonVorhanden As Boolean = False
                For Each objAttrSet In colAttrSets
                    If objAttrSet.SetName = _AttributeListName Then
                        For Each objAttr In objAttrSet
                            If objAttr.Name = AttrName Then
                                schonVorhanden = True
                                ' Overwriting in place instead of adding again keeps attribute
                                ' names unique within the set.
                                objAttr.Value = Value
                                ReleaseCOM(objAttr)
                                objAttr = Nothing
                                Exit For
                            Else
                                ReleaseCOM(objAttr)
                                objAttr = Nothing
                            End If
                        Next
                        If schonVorhanden Then
                            Exit For
                        End If
                        ' Only reached when no attribute of that name exists. For example,
                        ' SetAttributeByName(obj, "Material", "Steel") on an object without the
                        ' set makes the set, finds no "Material", adds it as seStringUnicode and
                        ' stores "Steel".
                        objAttr = objAttrSet.Add(AttrName, AttributeTypeConstants.seStringUnicode)
                        objAttr.Value = Value
                        ReleaseCOM(objAttr)
                        objAttr = Nothing
                        ' Stops after the first matching set, so objAttrSet still holds it for the
                        ' release in Finally.
                        Exit For
                    Else
                        ReleaseCOM(objAttrSet)
                    End If
                Next
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(objAttr)
                ReleaseCOM(objAttrSet)
                ReleaseCOM(colAttrSets)
            End Try

        End Sub

        ' Set-Methode mit Double-Wert
        Public Sub SetAttributeByName(SEObjekt As Object, AttrName As String, Value As Double)
            Dim colAttrSets As AttributeSets = Nothing
            Dim objAttrSet As AttributeSet = Nothing
            Dim objAttr As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Try
                If Not SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                    CreateAttrSet(SEObjekt)
                End If
                ' Follows the same path as the String overload; only the stored type for a new
                ' attribute differs.
                colAttrSets = SEObjekt.AttributeSets
                Dim schonVorhanden As Boolean = False
                For Each objAttrSet In colAttrSets
                    If objAttrSet.SetName = _AttributeListName Then
                        For Each objAttr In objAttrSet
                            If objAttr.Name = AttrName Then
                                schonVorhanden = True
                                objAttr.Value = Value
                                ReleaseCOM(objAttr)
                                objAttr = Nothing
                                Exit For
                            Else
                                ReleaseCOM(objAttr)
                                objAttr = Nothing
                            End If
                        Next
                        If schonVorhanden Then
                            Exit For
                        End If
                        ' A new attribute is created as seDouble; an existing attribute with this
                        ' name is updated above without checking its type.
                        objAttr = objAttrSet.Add(AttrName, AttributeTypeConstants.seDouble)
                        objAttr.Value = Value
                        ReleaseCOM(objAttr)
                        objAttr = Nothing
                        Exit For
                    Else
                        ReleaseCOM(objAttrSet)
                    End If
                Next
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(objAttr)
                ReleaseCOM(objAttrSet)
                ReleaseCOM(colAttrSets)
            End Try
        End Sub

        ' neue AttributeSet anlegen falls noch nicht vorhanden
        Public Sub CreateAttrSet(SEObjekt As Object)
            Dim colAttrSets As AttributeSets = Nothing
            Try
                ' Repeats the check the setters make, so direct callers cannot add a second set
                ' with the same name.
                If Not SEObjekt.IsAttributeSetPresent(_AttributeListName) Then
                    colAttrSets = SEObjekt.AttributeSets
                    ' Only the collection reference is kept; the set returned by Add is not kept,
                    ' and later methods find the set again by SetName.
                    colAttrSets.Add(_AttributeListName)
                End If
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(colAttrSets)
            End Try
        End Sub

        ' Löschung des Attributs AttrName
        Public Sub DeleteAttributeByName(SEObjekt As Object, AttrName As String)
            Dim colAttrSets As AttributeSets = Nothing
            Dim objAttrSet As AttributeSet = Nothing
            Dim objAttr As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Try
                ' Unlike the other methods there is no IsAttributeSetPresent check; if the set is
                ' absent the loop just finds no match and nothing is removed.
                colAttrSets = SEObjekt.AttributeSets
                For Each objAttrSet In colAttrSets
                    If objAttrSet.SetName = _AttributeListName Then
                        For Each objAttr In objAttrSet
                            If objAttr.Name = AttrName Then
                                ' The enumerated attribute is released before Remove, so no
                                ' wrapper for the attribute being deleted is still held.
                                ReleaseCOM(objAttr)
                                objAttr = Nothing
                                ' Removal is by name on the set, and Exit For stops the loop right
                                ' after, so a removed attribute is never revisited.
                                objAttrSet.Remove(AttrName)
                                Exit For
                            Else
                                ReleaseCOM(objAttr)
                                objAttr = Nothing
                            End If
                        Next
                        ' As in the readers, only the first set with a matching name is searched.
                        Exit For
                    Else
                        ReleaseCOM(objAttrSet)
                    End If
                Next
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(objAttr)
                ReleaseCOM(objAttrSet)
                ReleaseCOM(colAttrSets)
            End Try
        End Sub

        ' Löschung des AttributeSets AttrSetName am Objekt SEObjekt
        Public Sub DeleteAttributeSetByName(SEObjekt As Object, AttrSetName As String)
            Dim colAttrSets As AttributeSets = Nothing
            Try
                ' The presence check keeps Remove from being called for a set that does not exist.
                If SEObjekt.IsAttributeSetPresent(AttrSetName) Then
                    colAttrSets = SEObjekt.AttributeSets
                    colAttrSets.Remove(AttrSetName)
                End If
            Catch ex As Exception
                'Nix
            Finally
                ReleaseCOM(colAttrSets)
            End Try
        End Sub

        ''' <summary>
        ''' Skips Nothing and non-COM values, so Finally blocks can pass variables that were never
        ''' assigned; for COM objects it decrements the runtime wrapper's reference count.
        ''' </summary>
        Private Shared Sub ReleaseCOM(ByVal this As Object)
            If this IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(this) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(this)
            End If
        End Sub

    End Class
End Namespace
