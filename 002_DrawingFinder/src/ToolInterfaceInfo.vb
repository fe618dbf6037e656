''' <summary>
''' Holds a command's display texts, group, icon and style; ToString returns the command text, and
''' CommandDefinition overrides it to add the ID.
''' </summary>
Friend Class ToolInterfaceInfo
    Public Property CommandText As String
    Public Property CommandToolTip As String
    Public Property CommandStatusText As String
    Public Property CommandGroup As String
    Public Property CommandIcon As String
    Public Property CommandStyle As Integer

    Public Overrides Function ToString() As String
        Return CommandText
    End Function
End Class
