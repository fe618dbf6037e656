Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace Global.VALRETIA.Office.Excel

    ''' <summary>
    ''' Writes a DataSet to an .xlsx file (Open XML SDK): one worksheet per table, named after the
    ''' table, with the column names in row 1 and every row below as text.
    ''' </summary>
    Public Class CreateExcelFile

        Public Shared Function CreateExcelDocument(ByVal ds As DataSet, ByVal excelFilename As String) As Boolean
            Try
                Using document As SpreadsheetDocument = SpreadsheetDocument.Create(excelFilename, SpreadsheetDocumentType.Workbook)
                    Dim wbPart As WorkbookPart = document.AddWorkbookPart()
                    wbPart.Workbook = New Workbook()
                    Dim sheets As Sheets = wbPart.Workbook.AppendChild(New Sheets())
                    Dim sheetId As UInteger = 1

                    For Each dt As DataTable In ds.Tables
                        Dim wsPart As WorksheetPart = wbPart.AddNewPart(Of WorksheetPart)()
                        Dim sheetData As New SheetData()
                        wsPart.Worksheet = New Worksheet(sheetData)

                        sheetData.AppendChild(TextRow(1, From c As DataColumn In dt.Columns Select c.ColumnName))
                        Dim rowIndex As UInteger = 2
                        For Each dr As DataRow In dt.Rows
                            sheetData.AppendChild(TextRow(rowIndex, From v In dr.ItemArray Select If(IsDBNull(v), "", v.ToString())))
                            rowIndex += 1UI
                        Next

                        sheets.AppendChild(New Sheet() With {.Id = wbPart.GetIdOfPart(wsPart), .SheetId = sheetId, .Name = dt.TableName})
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

        Private Shared Function TextRow(ByVal rowIndex As UInteger, ByVal values As IEnumerable(Of String)) As Row
            Dim row As New Row() With {.RowIndex = rowIndex}
            Dim col As Integer = 0
            For Each value As String In values
                Dim txt As New Text(value) With {.Space = SpaceProcessingModeValues.Preserve}
                row.AppendChild(New Cell() With {.CellReference = ColumnLetters(col) & rowIndex.ToString(),
                                                 .DataType = CellValues.InlineString,
                                                 .InlineString = New InlineString(txt)})
                col += 1
            Next
            Return row
        End Function

        ''' <summary>
        ''' Column letters of a zero-based column index: 0 gives "A", 26 gives "AA".
        ''' </summary>
        Friend Shared Function ColumnLetters(ByVal index As Integer) As String
            Dim letters As String = ""
            index += 1
            While index > 0
                letters = ChrW(AscW("A"c) + (index - 1) Mod 26) & letters
                index = (index - 1) \ 26
            End While
            Return letters
        End Function

    End Class

End Namespace
