''' <summary>
''' Hands the host add-in object straight to the SolidEdgeAddin base constructor.
''' </summary>
Friend Class MyAddin
    Inherits SolidEdgeAddin
    Friend Sub New(ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn)
        MyBase.New(SEAddin)
    End Sub
End Class
