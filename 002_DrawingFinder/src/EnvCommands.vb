' Pairs a category ID string with a collection of command IDs.
Imports System.Collections.ObjectModel

Friend Class EnvCommands
    Public Property Catid As String
    Public Property CommandIDs As Collection(Of Integer)
End Class
