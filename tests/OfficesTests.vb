Imports NPOI.HSSF.UserModel

Public Class OfficesTests
    Private Shared Function TempDir() As String
        ' Each call gets its own folder from a fresh GUID, so files written by different tests
        ' never collide.
        Dim d = Path.Combine(Path.GetTempPath(), "yzt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub ReadExcelToDataTableReadsHeaderAndRows()
        Dim f = Path.Combine(TempDir(), "t.xls")
        Dim wb As New HSSFWorkbook
        Dim sh = wb.CreateSheet("S")
        Dim h = sh.CreateRow(0)
        h.CreateCell(0).SetCellValue("HZ")
        h.CreateCell(1).SetCellValue("PY")
        Dim r1 = sh.CreateRow(1)
        ' Row 1 sets only column 0, so its PY value must read back as DBNull.
        r1.CreateCell(0).SetCellValue("数")
        ' Row 2 is absent; row 3 has a blank first cell.
        Dim r3 = sh.CreateRow(3)
        r3.CreateCell(1).SetCellValue("shu")
        ' Sheet N has a blank header cell between two named ones.
        Dim n = wb.CreateSheet("N")
        n.CreateRow(0).CreateCell(0).SetCellValue("HZ")
        n.GetRow(0).CreateCell(2).SetCellValue("PY")
        Dim nr = n.CreateRow(1)
        nr.CreateCell(0).SetCellValue("数")
        nr.CreateCell(1).SetCellValue("4")
        nr.CreateCell(2).SetCellValue("shu")
        Using fs As New FileStream(f, FileMode.Create)
            wb.Write(fs)
        End Using

        ' By default the first sheet, S, is read with row 0 as column names. Missing row 2 adds no
        ' row, so rows 1 and 3 give two rows, and row 3's unset first cell is DBNull.
        Dim t = Offices.ReadExcelToDataTable(f)
        Assert.Equal({"HZ", "PY"}, t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal("数", t.Rows(0)("HZ"))
        Assert.True(IsDBNull(t.Rows(0)("PY")))
        Assert.True(IsDBNull(t.Rows(1)("HZ")))
        Assert.Equal("shu", t.Rows(1)("PY"))
        ' A file that does not exist yields Nothing rather than an exception.
        Assert.Null(Offices.ReadExcelToDataTable(Path.Combine(TempDir(), "none.xls")))

        ' With isFirstRowColumn False, the header row becomes data: rows 0, 1 and 3 give three
        ' rows, and row 0 column 1 holds the text "PY".
        Dim whole = Offices.ReadExcelToDataTable(f, isFirstRowColumn:=False)
        Assert.Equal(3, whole.Rows.Count)
        Assert.Equal("PY", whole.Rows(0)(1))
        ' In sheet N the unnamed middle header still produces a column, so there are three, and
        ' the middle value is reached by index while PY is still found by name.
        Dim blank = Offices.ReadExcelToDataTable(f, "N")
        Assert.Equal(3, blank.Columns.Count)
        Assert.Equal("4", blank.Rows(0)(1))
        Assert.Equal("shu", blank.Rows(0)("PY"))
    End Sub

    Private Shared Function Table() As DataTable
        Dim t As New DataTable
        t.Columns.Add("A")
        t.Columns.Add("B")
        t.Columns.Add("C")
        ' The first value contains a comma and the last is empty, to test how the CSV writer
        ' handles both.
        t.Rows.Add("1,2", "x", "")
        Return t
    End Function

    <Fact>
    Public Sub DataTableToCsvWritesHeaderAndDropsCommas()
        Dim f = Path.Combine(TempDir(), "a.csv")
        Offices.dataTableToCsv(Table(), f)
        ' The comma inside "1,2" is removed, giving "12", the empty value leaves a trailing comma,
        ' and each line ends with a bare LF.
        Assert.Equal("A,B,C" & vbLf & "12,x," & vbLf, File.ReadAllText(f, System.Text.Encoding.Default))
    End Sub

    <Fact>
    Public Sub DataTableToCsvWithTitleWritesTitleLineFirst()
        Dim f = Path.Combine(TempDir(), "b.csv")
        Offices.dataTableToCsv(Table(), f, "T")
        ' The title goes in the first cell of an extra first line, padded with commas to the three
        ' columns, as "T,,".
        Assert.Equal("T,," & vbLf & "A,B,C" & vbLf & "12,x," & vbLf, File.ReadAllText(f, System.Text.Encoding.Default))
    End Sub
End Class
