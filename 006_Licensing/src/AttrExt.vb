' Changes at run time the read-only state that TypeDescriptor reports for one property of a type,
' by writing the private flag inside that property's ReadOnlyAttribute.
#Region "imported Namespaces"
Imports System.ComponentModel
Imports System.Reflection
#End Region

Module AttrExt

    ''' <summary>
    ''' Sets the isReadOnly field of the property attributes
    ''' via the FieldInfo object
    ''' </summary>
    Public Sub SetPropertyAttributReadOnly(ByVal typeOfObject As System.Type, ByVal propertyName As String, ByVal isReadOnly As Boolean)
        Dim propAtt = TryCast(System.ComponentModel.TypeDescriptor.GetProperties(typeOfObject).Item(propertyName).Attributes(GetType(System.ComponentModel.ReadOnlyAttribute)), System.ComponentModel.ReadOnlyAttribute)
        ' Skips the shared Default instance, because altering it would change every property that
        ' has no attribute of its own.
        If propAtt IsNot Nothing AndAlso Not Object.ReferenceEquals(propAtt, System.ComponentModel.ReadOnlyAttribute.Default) Then
            ' If no such private field exists, nothing is changed.
            Dim isReadOnlyField = propAtt.GetType().GetField("isReadOnly", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If isReadOnlyField IsNot Nothing Then
                isReadOnlyField.SetValue(propAtt, isReadOnly)
            End If
        End If
    End Sub

End Module
