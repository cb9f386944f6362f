Imports ClosedXML.Excel
Imports TranslationsAdmin
Imports VALRETIA.Office.Excel

Public Class ImportExportTests

    Private Shared Function NewTranslations() As LangTranslationsEdit
        ' The German language plus three entries. "Close" has no German text, so the DE count
        ' starts at 1.
        Dim T As New LangTranslationsEdit()
        T.AddLanguage("DE", "Deutsch")
        T.AddCategory("MENU")
        T.AddTranslation("MENU", "EN", "Open", "Open")
        T.AddTranslation("MENU", "DE", "Open", "Öffnen")
        T.AddTranslation("MENU", "EN", "Close", "Close")
        Return T
    End Function

    ' Writes rows of values into sheet MENU of a new workbook, row 1 being the header.
    Private Shared Function WriteBook(ParamArray Rows As XLCellValue()()) As String
        ' A new file name on each call keeps the tests from sharing workbooks.
        Dim File = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".xlsx")
        Using Book As New XLWorkbook
            Dim Sheet = Book.Worksheets.Add("MENU")
            For R = 0 To Rows.Length - 1
                For C = 0 To Rows(R).Length - 1
                    ' ClosedXML rows and columns start at 1, hence the +1 on both indexes.
                    Sheet.Cell(R + 1, C + 1).Value = Rows(R)(C)
                Next
            Next
            Book.SaveAs(File)
        End Using
        Return File
    End Function

    <Fact>
    Public Sub ExportChangeImportMerge()
        Dim T = NewTranslations()
        Dim File = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".xlsx")
        ImportExport.SaveDatasetToExcelFile(T.GetTranslationDataSet("MENU", T.GetLanguages), File)
        Using Book As New XLWorkbook(File)
            Dim Sheet = Book.Worksheet("MENU")
            ' The export writes a Keyword column followed by the language codes. Rows follow the
            ' order in which the keywords were added.
            Assert.Equal({"Keyword", "EN", "DE"}, Sheet.Row(1).CellsUsed.Select(Function(C) C.GetString))
            Assert.Equal("Close", Sheet.Cell(3, 1).GetString)
            Sheet.Cell(3, 3).Value = "Schließen"
            Sheet.Cell(2, 3).Value = "Öffnen!"
            ' Adds a new keyword that has only an English text.
            Sheet.Cell(4, 1).Value = "New"
            Sheet.Cell(4, 2).Value = "New"
            Book.Save()
        End Using

        Dim DS = ImportExport.ImportExcelFileToDataset(File, 1, 2)
        ' Three data rows are imported: Open, Close and New.
        Assert.Equal(3, DS.Tables("MENU").Rows.Count)
        ' Returns True because texts changed. The same import merged again returns False.
        Assert.True(ImportExport.MergeImportToTranslations(T, DS, True))
        Assert.Equal("Schließen", T.GetTranslation("MENU", "DE", "Close"))
        Assert.Equal("Öffnen!", T.GetTranslation("MENU", "DE", "Open"))
        Assert.Equal("New", T.GetTranslation("MENU", "EN", "New"))
        ' Merging the same workbook again changes nothing.
        Assert.False(ImportExport.MergeImportToTranslations(T, DS, True))
    End Sub

    <Fact>
    Public Sub ErrorCellIsNoText()
        Dim T = NewTranslations()
        ' The German Open cell holds #N/A. The 1/0 formula below puts another error in the German
        ' Close cell.
        Dim File = WriteBook({"Keyword", "EN", "DE"}, {"Open", XLError.NoValueAvailable, ""}, {"Close", "", ""})
        Using Book As New XLWorkbook(File)
            Book.Worksheet("MENU").Cell(3, 3).FormulaA1 = "1/0"
            Book.Save()
        End Using

        Dim DS = ImportExport.ImportExcelFileToDataset(File, 1, 2)
        ' Row 1, column 2 is the German Close cell with the 1/0 formula, read back with its error
        ' flag set.
        Dim Cell As ExcelCellValue = DS.Tables("MENU").Rows(1)(2)
        Assert.True(Cell.ValueError)
        ' No error cell and no empty text is merged. The English Open stays, and German still has
        ' only one text.
        Assert.False(ImportExport.MergeImportToTranslations(T, DS, True))
        Assert.Equal("Open", T.GetTranslation("MENU", "EN", "Open"))
        Assert.Equal(1, T.TranslationCountByLanguage("DE"))
    End Sub

    <Fact>
    Public Sub CellValueToString()
        Dim File = WriteBook({"Keyword", "EN", "DE", "FR"}, {"Open", "text", 12, XLError.DivisionByZero})
        Dim Row = ImportExport.ImportExcelFileToDataset(File, 1, 2).Tables("MENU").Rows(0)
        ' Text shows as 'text' (T), a number as '12' (Z), and an error as Cell Error.
        Assert.Equal({"'text' (T)", "'12' (Z)", "Cell Error"}, {Row(1).ToString, Row(2).ToString, Row(3).ToString})
    End Sub

End Class
