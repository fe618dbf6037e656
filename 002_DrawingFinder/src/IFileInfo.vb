' Declares the file facts that BaseModelInfo needs: names and paths, whether the file exists, a
' key, and Teamcenter dataset, status and check-out details.
Imports System.IO

''' <summary>
''' Mantatory file information for BaseModelInfo
''' </summary>
''' <remarks></remarks>
Public Interface IFileInfo
  ReadOnly Property Name As String
  ReadOnly Property FullFileName As String
  ReadOnly Property FileName As String
  ReadOnly Property Extension As String
  ReadOnly Property FileExists As Boolean
  ReadOnly Property Key As String
  Property DatasetName As String
  Property Status As String
  ''' <summary>
  ''' Check-out state is two separate flags, one for this checkout and one for another user's
  ''' checkout, plus the name of the user who holds it.
  ''' </summary>
  Property IsCheckedOut As Boolean
  Property IsCheckedOutOther As Boolean
  Property CheckedOutByUser As String
End Interface
