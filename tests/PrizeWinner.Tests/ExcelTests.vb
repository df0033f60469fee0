Imports ClosedXML.Excel
Imports PrizeWinner

Public Class ExcelTests
    <Fact>
    Sub GetExcelCreatesAndSavesANewRaceBook()
        MainForm()
        Dim root As String = NewFolders()
        シートエクセル.GetExcel(オープン.xlsPath, "new.xlsx", 0)
        シートエクセル.xlApp.ActiveWorkbook.Save()
        Using book As New XLWorkbook(Path.Combine(root, "xls", "new.xlsx"))
            Assert.Equal(13, book.Worksheets.Count)
            Assert.Equal("1R", book.Worksheet(1).Name)
            Assert.Equal("成績", book.Worksheet(13).Name)
        End Using
    End Sub
End Class
