''' <summary>
''' Runs the same where-used drawing lookup, but fills the single search path with ModelFile's own
''' folder, so only drawings matched under that directory are reported. Results are copied as text
''' into a list, and any non-array result gives an empty list rather than Nothing.
''' </summary>
Module SE_NotManged
    Public Function FindWhereUsedDFT(ByVal SEApp As SolidEdgeFramework_VALRETIA.Application, ByVal ModelFile As String) As System.Collections.Generic.List(Of String)
        Dim SearchPaths(0) As Object
        Dim ProjectList(0) As Object

        Dim DrawingRes As Object
        Dim DftDrawings As New System.Collections.Generic.List(Of String)(10)

        ProjectList(0) = "*.DFT"
        SearchPaths(0) = System.IO.Path.GetDirectoryName(ModelFile)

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
