''' <summary>
''' Asks the application for the drawings that use ModelFile, passing the "*.DFT" filter and a
''' one-slot search-path array left unset. It then copies each returned entry as text into a list.
''' Any non-array result gives an empty list, never Nothing.
''' </summary>
Module SE_BiDM
    Public Function FindWhereUsedDFT(ByVal SEApp As SolidEdgeFramework_VALRETIA.Application, ByVal ModelFile As String) As System.Collections.Generic.List(Of String)
        Dim SearchPaths(0) As Object
        Dim ProjectList(0) As Object

        Dim DrawingRes As Object
        Dim DftDrawings As New System.Collections.Generic.List(Of String)(10)

        ProjectList(0) = "*.DFT"

        DrawingRes = SEApp.FindWhereUsedDocuments(ModelFile, _
                                                  SearchPaths, _
                                                  True, _
                                                  ProjectList)

        If TypeOf DrawingRes Is System.Array Then
            For Each FileName As Object In DrawingRes
                DftDrawings.Add(FileName.ToString())
            Next
        End If
        Return DftDrawings
    End Function
End Module
