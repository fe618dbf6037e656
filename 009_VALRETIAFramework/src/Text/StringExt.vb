' String extension methods that find text between markers and replace marked tokens.
' FirstMarkedToken does the scanning: it takes a by-reference index, returns one token, and moves
' the index past that token's end marker, setting it to -1 when nothing more is found.
' MarkedTokens calls it again and again until the index is -1. In both methods, an empty end
' marker means the start marker also closes a token. ReplaceAllTokens1 walks the marker pairs in
' the same way but rewrites only the tokens whose inner text matches.
Namespace Text
''' <summary>
''' Extension to String class
''' </summary>
''' <remarks>Extending the String Class with Tokenizer 
''' see: http://www.microsoft.com/technet/scriptcenter/topics/vbscript/samples/customstringparser.mspx 
''' </remarks>
Public Module StringExtensions

    ''' <summary>
    ''' Trace of "a[x]b[y]" with "[" and "]", starting at 0. The first call returns "x" and sets the
    ''' index to 4. The second returns "y" and sets it to 8. The third finds no "[" and returns ""
    ''' with the index at -1.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function FirstMarkedToken(ByVal thisString As String, _
                                     ByRef startIndex As Integer, _
                                     ByVal startMarker As String, _
    Optional ByVal endMarker As String = "") As String

        Dim Result As String = ""
        Dim iStart As Integer
        Dim iStartLength As Integer = startMarker.Length
        Dim iEnd As Integer
        Dim iEndLength As Integer = 0
        Dim bStartEndEqual As Boolean = False

        ' For end marker analysis
        If endMarker = "" Then
            ' When both markers are the same, a final token that is never closed is allowed to run
            ' to the end of the string.
            endMarker = startMarker
            iEndLength = iStartLength
            bStartEndEqual = True
        Else
            iEndLength = endMarker.Length
        End If

        Try
            ' An index equal to Length is accepted. IndexOf then returns -1, which ends the scan.
            If startIndex < 0 Or startIndex > thisString.Length Then
                startIndex = -1
            Else
                iStart = thisString.IndexOf(startMarker, startIndex)
                If Not iStart < 0 Then
                    ' The end search starts after the start marker, so when both markers are the
                    ' same they cannot match the same occurrence.
                    iEnd = thisString.IndexOf(endMarker, iStart + iStartLength)
                    If iEnd = -1 Then
                        If bStartEndEqual Then
                            ' For "x|abc" with "|", this returns "abc" and leaves the index at 5,
                            ' which is the string length.
                            iEnd = thisString.Length
                            startIndex = iEnd
                        Else
                            startIndex = -1
                        End If
                    Else
                        startIndex = iEnd + iEndLength
                    End If
                Else
                    startIndex = -1
                End If
                ' iStart is checked as well because iEnd is still 0 when no start marker was
                ' found.
                If iStart >= 0 And iEnd >= 0 Then
                    Result = thisString.Substring(iStart + iStartLength, iEnd - iStart - iStartLength)
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as one from a Nothing string, ends the scan with -1 and an empty
            ' result.
            startIndex = -1
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' A token returned by the same call that sets the index to -1 is dropped. For "[a][b" with "["
    ''' and "]", the list is {"a"}.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function MarkedTokens(ByVal thisString As String, _
                               ByVal startMarker As String, _
                               Optional ByVal endMarker As String = "") As List(Of String)

        Dim Resultlist As New List(Of String)

        Dim Result As String
        Dim iStart As Integer = 0

        Result = FirstMarkedToken(thisString, iStart, startMarker, endMarker)
        Do Until iStart < 0
            Resultlist.Add(Result)
            Result = FirstMarkedToken(thisString, iStart, startMarker, endMarker)
        Loop

        Return Resultlist

    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ReplaceAllTokens(ByVal thisString As String, _
                               ByVal tokenName As String, _
                               ByVal replacementText As String, _
                               ByVal startMarker As String, _
                               Optional ByVal endMarker As String = "") As String

        ' The empty end marker is not reused here. With "%" and token "x", only "%x" is replaced,
        ' and that also matches inside "%xy".
        Return thisString.Replace(startMarker & tokenName & endMarker, replacementText)

    End Function

    ''' <summary>
    ''' Only the tokens whose inner text equals tokenName exactly (a case-sensitive comparison) are
    ''' replaced. All other marked text is kept as it is.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ReplaceAllTokens1(ByVal thisString As String, _
                                    ByVal tokenName As String, _
                                    ByVal replacementText As String, _
                                    ByVal startMarker As String, _
                                    Optional ByVal endMarker As String = "") As String

        Dim Result As String = ""
        Dim gefunden As String
        Dim iStart As Integer
        Dim iStartLength As Integer = startMarker.Length
        Dim iEnd As Integer
        Dim iEndLength As Integer = 0
        Dim bStartEndEqual As Boolean = False

        Result = thisString

        ' For end marker analysis
        If endMarker = "" Then
            endMarker = startMarker
            iEndLength = iStartLength
            bStartEndEqual = True
        Else
            iEndLength = endMarker.Length
        End If

        Try
            iStart = Result.IndexOf(startMarker)
            If Not iStart < 0 Then
                iEnd = Result.IndexOf(endMarker, iStart + iStartLength)
            End If

            ' The scan stops at the first start marker that has no end marker after it.
            Do Until iStart < 0 Or iEnd < 0
                gefunden = Result.Substring(iStart + iStartLength, iEnd - iStart - iStartLength)
                If gefunden.Equals(tokenName) Then
                    Result = Result.Substring(0, iStart) & replacementText & Result.Substring(iEnd + iEndLength)
                    ' The search resumes after the inserted text, so markers inside the replacement
                    ' are not scanned again.
                    iStart = Result.IndexOf(startMarker, iStart + Len(replacementText))
                Else
                    ' The scan resumes after this token's end marker, so when both markers are the
                    ' same each pair of markers is used up together.
                    iStart = Result.IndexOf(startMarker, iEnd + iEndLength)
                End If
                ' iEnd is reset so the loop ends when no further start marker is found.
                iEnd = -1
                If Not iStart < 0 Then
                    iEnd = Result.IndexOf(endMarker, iStart + iStartLength)
                End If
            Loop
        Catch ex As Exception

        End Try

        ' The catch discards any exception, so Result holds whatever replacements were made before
        ' it.
        Return Result

    End Function

End Module
End Namespace
