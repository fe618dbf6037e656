''' <summary>
''' Plain data holders: EnvCommands pairs a category string with a list of command IDs, and
''' ToolInterfaceInfo carries a command's UI text, tooltip, icon and style, and shows itself as its
''' CommandText.
''' </summary>
Class EnvCommands
    Public Property Catid As String
    Public Property CommandIDs As Collections.ObjectModel.Collection(Of Integer)

End Class

Class ToolInterfaceInfo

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
