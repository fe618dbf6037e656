
Namespace Global.VALRETIA.Office.Excel

    ''' <summary>
    ''' Reads an .xlsx file (Open XML SDK) into a DataSet: one table per worksheet, named after the
    ''' sheet. The cells of row HeaderRow name the columns; the rows from DataRow on are the data, as
    ''' text (cells left empty stay DBNull; rows without any cell are skipped). Row numbers start at 1.
    ''' </summary>
    Public Class ImportExcelFile

        ''' <summary>
        ''' The file is opened read-only. Unlike CreateExcelDocument, exceptions are not caught
        ''' here, so a missing or damaged file reaches the caller. The header test comes first, so
        ''' data rows numbered before the header find no columns and are skipped.
        ''' </summary>
        Public Shared Function ImportExcelDocument(ByVal excelFilename As String, ByVal HeaderRow As Integer, ByVal DataRow As Integer) As DataSet
            Dim ds As New DataSet

            Using document As Packaging.SpreadsheetDocument = Packaging.SpreadsheetDocument.Open(excelFilename, False)
                Dim wbPart As Packaging.WorkbookPart = document.WorkbookPart
                Dim sharedStrings As Spreadsheet.SharedStringTable = Nothing
                ' The shared string part is optional, and workbooks holding only inline strings or
                ' numbers have none.
                If wbPart.SharedStringTablePart IsNot Nothing Then sharedStrings = wbPart.SharedStringTablePart.SharedStringTable

                For Each sh As Spreadsheet.Sheet In wbPart.Workbook.Sheets.Elements(Of Spreadsheet.Sheet)()
                    ' The sheet's Id is a relationship id, which resolves to its worksheet part.
                    Dim wsPart As Packaging.WorksheetPart = CType(wbPart.GetPartById(sh.Id.Value), Packaging.WorksheetPart)
                    Dim dt As New DataTable(sh.Name.Value)
                    Dim rowNumber As Integer = 0

                    For Each r As Spreadsheet.Row In wsPart.Worksheet.Descendants(Of Spreadsheet.Row)()
                        ' When RowIndex is given it is used as it stands, so gaps left by omitted
                        ' empty rows keep their numbering. A row without RowIndex counts as the
                        ' one after the previous row.
                        rowNumber = If(r.RowIndex Is Nothing, rowNumber + 1, CInt(r.RowIndex.Value))
                        If rowNumber = HeaderRow Then
                            For Each c As KeyValuePair(Of Integer, String) In RowCells(r, sharedStrings)
                                ' Gaps between header cells are filled with unnamed columns, so
                                ' that column positions match cell columns. For example, header
                                ' cells in A and C give three columns, with the text of C at index
                                ' 2. Two header cells with the same text make Columns.Add throw.
                                While dt.Columns.Count < c.Key
                                    dt.Columns.Add()
                                End While
                                dt.Columns.Add(c.Value)
                            Next
                        ElseIf rowNumber >= DataRow Then
                            Dim dr As DataRow = dt.NewRow()
                            Dim hasValue As Boolean = False
                            For Each c As KeyValuePair(Of Integer, String) In RowCells(r, sharedStrings)
                                ' Cells to the right of the last header column are dropped, so a
                                ' row with values only there is not added.
                                If c.Key < dt.Columns.Count Then
                                    dr(c.Key) = c.Value
                                    hasValue = True
                                End If
                            Next
                            If hasValue Then dt.Rows.Add(dr)
                        End If
                    Next

                    ds.Tables.Add(dt)
                Next
            End Using

            Return ds
        End Function

        ''' <summary>
        ''' The cells of a row as (zero-based column, text); cells without a value are left out.
        ''' </summary>
        Private Shared Function RowCells(ByVal r As Spreadsheet.Row, ByVal sharedStrings As Spreadsheet.SharedStringTable) As List(Of KeyValuePair(Of Integer, String))
            Dim cells As New List(Of KeyValuePair(Of Integer, String))
            ' Starting at -1 lets a first cell without a reference land in column 0, with each
            ' such cell following the one before it.
            Dim col As Integer = -1
            For Each c As Spreadsheet.Cell In r.Elements(Of Spreadsheet.Cell)()
                col = If(c.CellReference Is Nothing, col + 1, ColumnIndex(c.CellReference.Value))
                Dim value As String = Nothing
                If c.DataType IsNot Nothing AndAlso c.DataType.Value = Spreadsheet.CellValues.InlineString Then
                    If c.InlineString IsNot Nothing Then value = c.InlineString.InnerText
                ElseIf c.CellValue IsNot Nothing Then
                    ' For numbers this is the stored value, not the displayed format. For a shared
                    ' string it is the index into the shared string table.
                    value = c.CellValue.Text
                    If c.DataType IsNot Nothing AndAlso c.DataType.Value = Spreadsheet.CellValues.SharedString Then
                        value = sharedStrings.ElementAt(Integer.Parse(value)).InnerText
                    End If
                End If
                If value IsNot Nothing Then cells.Add(New KeyValuePair(Of Integer, String)(col, value))
            Next
            Return cells
        End Function

        ''' <summary>
        ''' Zero-based column of a cell reference: "A2" gives 0, "AB7" gives 27.
        ''' </summary>
        Private Shared Function ColumnIndex(ByVal cellReference As String) As Integer
            Dim index As Integer = 0
            For Each ch As Char In cellReference.ToUpperInvariant()
                ' Reading stops at the first non-letter, so "AB7" uses only "AB". A reference
                ' without letters gives -1.
                If ch < "A"c OrElse ch > "Z"c Then Exit For
                ' Each letter counts from 1 to 26. "AB" gives 1, then 1 * 26 + 2 = 28, and
                ' subtracting one makes it zero-based: 27.
                index = index * 26 + (AscW(ch) - AscW("A"c) + 1)
            Next
            Return index - 1
        End Function

    End Class

End Namespace
