''' <summary>
''' Excel export and import of the translation tables: one worksheet per category, the column
''' Keyword and then one column per language, one row per key.
''' </summary>
Public Module ImportExport

    ''' <summary>
    ''' Writes each table of the DataSet to a worksheet named after it, the column names in row 1.
    ''' </summary>
    Public Sub SaveDatasetToExcelFile(DS As DataSet, FileName As String)
        Using Book As New ClosedXML.Excel.XLWorkbook
            For Each Table As DataTable In DS.Tables
                Dim Sheet = Book.Worksheets.Add(Table.TableName)
                For Col As Integer = 0 To Table.Columns.Count - 1
                    Sheet.Cell(1, Col + 1).Value = Table.Columns(Col).ColumnName
                    For RowNo As Integer = 0 To Table.Rows.Count - 1
                        Sheet.Cell(RowNo + 2, Col + 1).Value = Table.Rows(RowNo)(Col).ToString
                    Next
                Next
            Next
            Book.SaveAs(FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Reads every worksheet back into a table named after it: the column names from HeaderRow,
    ''' the rows from FirstDataRow on. Column 1 is the key (a String, rows without one are left
    ''' out); every other cell comes as an ExcelCellValue.
    ''' </summary>
    Public Function ImportExcelFileToDataset(FileName As String, HeaderRow As Integer, FirstDataRow As Integer) As DataSet
        Dim DS As New DataSet
        Using Book As New ClosedXML.Excel.XLWorkbook(FileName)
            For Each Sheet In Book.Worksheets
                Dim Table As New DataTable(Sheet.Name)
                Dim ColNumbers As New List(Of Integer)
                For Each HeadCell In Sheet.Row(HeaderRow).CellsUsed
                    ColNumbers.Add(HeadCell.Address.ColumnNumber)
                    Table.Columns.Add(ReadCell(HeadCell).CellText, If(ColNumbers.Count = 1, GetType(String), GetType(VALRETIA.Office.Excel.ExcelCellValue)))
                Next
                If ColNumbers.Count = 0 Then Continue For
                Table.PrimaryKey = {Table.Columns(0)}

                For RowNo As Integer = FirstDataRow To Sheet.LastRowUsed.RowNumber
                    Dim KeyCell = ReadCell(Sheet.Cell(RowNo, ColNumbers(0)))
                    If KeyCell.ValueError OrElse KeyCell.CellText = "" Then Continue For
                    Dim Values(ColNumbers.Count - 1) As Object
                    Values(0) = KeyCell.CellText
                    For Col As Integer = 1 To ColNumbers.Count - 1
                        Values(Col) = ReadCell(Sheet.Cell(RowNo, ColNumbers(Col)))
                    Next
                    Table.Rows.Add(Values)
                Next
                DS.Tables.Add(Table)
            Next
        End Using
        Return DS
    End Function

    Private Function ReadCell(Cell As ClosedXML.Excel.IXLCell) As VALRETIA.Office.Excel.ExcelCellValue
        Dim Value = Cell.Value
        Dim Result As New VALRETIA.Office.Excel.ExcelCellValue(Cell.GetFormattedString)
        Result.IsText = (Value.Type = ClosedXML.Excel.XLDataType.Text)
        Result.ValueError = (Value.Type = ClosedXML.Excel.XLDataType.Error)
        Return Result
    End Function

    ''' <summary>
    ''' Writes the imported texts into the translations, for the categories and languages that
    ''' exist; a new key is added, an existing text replaced only with Overwrite. Empty and error
    ''' cells are left out.
    ''' </summary>
    ''' <returns>True when a translation was added or changed</returns>
    Public Function MergeImportToTranslations(Translations As LangTranslationsEdit, DS As DataSet, Overwrite As Boolean) As Boolean
        Dim Changed As Boolean = False
        For Each Table As DataTable In DS.Tables
            For Each Row As DataRow In Table.Rows
                Dim Key As String = Row(0)
                For Col As Integer = 1 To Table.Columns.Count - 1
                    Dim Cell As VALRETIA.Office.Excel.ExcelCellValue = Row(Col)
                    If Cell.ValueError OrElse Cell.CellText = "" Then Continue For
                    Dim Lang As String = Table.Columns(Col).ColumnName
                    If Translations.GetTranslation(Table.TableName, Lang, Key) = Cell.CellText Then Continue For
                    If Translations.AddTranslation(Table.TableName, Lang, Key, Cell.CellText, Overwrite) Then Changed = True
                Next
            Next
        Next
        Return Changed
    End Function

End Module
