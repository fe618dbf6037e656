
Namespace Global.VALRETIA.Office.Excel

    ''' <summary>
    ''' Writes a DataSet to an .xlsx file (Open XML SDK): one worksheet per table, named after the
    ''' table, with the column names in row 1 and every row below as text.
    ''' </summary>
    Public Class CreateExcelFile

        ''' <summary>
        ''' Returns True once the workbook is saved and the package is closed. Any exception thrown
        ''' while creating or writing the file is written to Trace and gives False, so callers only
        ''' see the Boolean.
        ''' </summary>
        Public Shared Function CreateExcelDocument(ByVal ds As DataSet, ByVal excelFilename As String) As Boolean
            Try
                Using document As Packaging.SpreadsheetDocument = Packaging.SpreadsheetDocument.Create(excelFilename, OpenXml.SpreadsheetDocumentType.Workbook)
                    Dim wbPart As Packaging.WorkbookPart = document.AddWorkbookPart()
                    wbPart.Workbook = New Spreadsheet.Workbook()
                    Dim sheets As Spreadsheet.Sheets = wbPart.Workbook.AppendChild(New Spreadsheet.Sheets())
                    ' Each table gets the next SheetId, 1, 2, 3 and so on, and GetIdOfPart
                    ' supplies the relationship id that links its Sheet entry to its worksheet
                    ' part.
                    Dim sheetId As UInteger = 1

                    For Each dt As DataTable In ds.Tables
                        Dim wsPart As Packaging.WorksheetPart = wbPart.AddNewPart(Of Packaging.WorksheetPart)()
                        Dim sheetData As New Spreadsheet.SheetData()
                        wsPart.Worksheet = New Spreadsheet.Worksheet(sheetData)

                        ' The header always goes in row 1 and the data starts in row 2, so a table
                        ' with three rows fills rows 2 to 4.
                        sheetData.AppendChild(TextRow(1, From c As DataColumn In dt.Columns Select c.ColumnName))
                        Dim rowIndex As UInteger = 2
                        For Each dr As DataRow In dt.Rows
                            ' DBNull becomes an empty cell text, and every other value goes
                            ' through ToString, so numbers and dates are written as text in the
                            ' current culture's format.
                            sheetData.AppendChild(TextRow(rowIndex, From v In dr.ItemArray Select If(IsDBNull(v), "", v.ToString())))
                            rowIndex += 1UI
                        Next

                        ' The sheet is listed in the workbook only after its data is complete. Its
                        ' name is the table name as it stands.
                        sheets.AppendChild(New Spreadsheet.Sheet() With {.Id = wbPart.GetIdOfPart(wsPart), .SheetId = sheetId, .Name = dt.TableName})
                        sheetId += 1UI
                    Next

                    wbPart.Workbook.Save()
                End Using
                Return True
            Catch ex As Exception
                Trace.WriteLine("CreateExcelDocument: " & ex.Message)
                Return False
            End Try
        End Function

        Private Shared Function TextRow(ByVal rowIndex As UInteger, ByVal values As IEnumerable(Of String)) As Spreadsheet.Row
            ' RowIndex has to match the row number in each cell reference built below.
            Dim row As New Spreadsheet.Row() With {.RowIndex = rowIndex}
            Dim col As Integer = 0
            For Each value As String In values
                ' Preserve keeps leading and trailing spaces of the value in the XML.
                Dim txt As New Spreadsheet.Text(value) With {.Space = OpenXml.SpaceProcessingModeValues.Preserve}
                ' Inline strings need no shared string table. The reference is the column letters
                ' plus the row, so column index 2 in row 5 gives "C5".
                row.AppendChild(New Spreadsheet.Cell() With {.CellReference = ColumnLetters(col) & rowIndex.ToString(),
                                                 .DataType = Spreadsheet.CellValues.InlineString,
                                                 .InlineString = New Spreadsheet.InlineString(txt)})
                col += 1
            Next
            Return row
        End Function

        ''' <summary>
        ''' Column letters of a zero-based column index: 0 gives "A", 26 gives "AA".
        ''' </summary>
        Friend Shared Function ColumnLetters(ByVal index As Integer) As String
            Dim letters As String = ""
            ' Shifting to one-based makes the loop a base-26 system without a zero digit. For
            ' example, 27 becomes 28, which gives "B" and then 1, and 1 gives "A" and then 0, so
            ' the result is "AB".
            index += 1
            While index > 0
                letters = ChrW(AscW("A"c) + (index - 1) Mod 26) & letters
                index = (index - 1) \ 26
            End While
            Return letters
        End Function

    End Class

End Namespace
