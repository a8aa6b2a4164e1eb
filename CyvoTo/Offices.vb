' Converts between tabular files and DataTable objects. ReadExcelToDataTable reads a workbook
' through NPOI into string-valued columns. csvToDataTable reads an Excel or CSV file through the
' Jet OLE DB provider. The two dataTableToCsv overloads write a table back as comma-separated
' text. The methods are Shared and keep no fields, so they can be called in any order, and each
' one opens and closes its own file.
Imports System.Data.OleDb
Imports System.IO
Imports System.Data
Imports System.Text
Imports NPOI.HSSF.UserModel
Imports NPOI.HPSF
Imports NPOI.POIFS.FileSystem
Imports NPOI.XSSF.UserModel
Imports NPOI.SS.UserModel

Public Class Offices

    ''' <summary>
    ''' 读取excel(默认第一行为标头)
    ''' </summary>
    ''' <param name="fileName">excel文件路径</param>
    ''' <param name="sheetName">excel工作表名称</param>
    ''' <param name="isFirstRowColumn">第一行是否为列标头</param>
    ''' <returns>返回datatable</returns>
    Public Shared Function ReadExcelToDataTable(fileName As String, Optional sheetName As String = Nothing, Optional isFirstRowColumn As Boolean = True) As DataTable
        Dim data As New DataTable()
        Dim sheet As ISheet = Nothing
        Dim startRow As Integer = 0
        Try
            ' A missing file returns Nothing rather than an empty table, so callers have to handle
            ' both results.
            If Not File.Exists(fileName) Then
                Return Nothing
            End If

            Dim workbook As IWorkbook
            ' WorkbookFactory reads the whole workbook while the stream is open and detects .xls
            ' or .xlsx from the content, so the stream can be closed before any sheet is touched.
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                workbook = WorkbookFactory.Create(stream)
            End Using
            ' A sheet name that does not exist falls back to the first sheet instead of failing.
            If Not String.IsNullOrEmpty(sheetName) Then
                sheet = workbook.GetSheet(sheetName)
                If sheet Is Nothing Then
                    sheet = workbook.GetSheetAt(0)
                End If
            Else
                sheet = workbook.GetSheetAt(0)
            End If
            If sheet IsNot Nothing Then
                Dim firstRow As IRow = sheet.GetRow(0)
                ' LastCellNum is one past the last cell index, so the first row's width sets the
                ' column count for every later row, and cells further right in other rows are
                ' dropped.
                Dim cellCount As Integer = firstRow.LastCellNum

                '是否第一行是列标头
                If isFirstRowColumn Then
                    For i As Integer = 0 To cellCount - 1
                        Dim cell As ICell = firstRow.GetCell(i)
                        ' A blank header cell adds an unnamed column, so each column keeps its cell's index.
                        If cell Is Nothing Then
                            data.Columns.Add()
                            Continue For
                        End If
                        Dim cellValue As String = cell.StringCellValue
                        If cellValue IsNot Nothing Then
                            Dim column As New DataColumn(cellValue)
                            data.Columns.Add(column)
                        End If
                    Next
                    ' Data starts on the row after the sheet's first row. Rows absent from the
                    ' sheet come back as Nothing and are skipped below, so blank rows leave no gap
                    ' in the table.
                    startRow = sheet.FirstRowNum + 1
                Else
                    ' Without a header row the columns are unnamed, one for each cell of the first row.
                    For i As Integer = 0 To cellCount - 1
                        data.Columns.Add()
                    Next
                    startRow = sheet.FirstRowNum
                End If
                '最后一行的标号
                Dim rowCount As Integer = sheet.LastRowNum
                For i As Integer = startRow To rowCount
                    Dim row As IRow = sheet.GetRow(i)
                    If row Is Nothing Then Continue For
                    Dim dataRow As DataRow = data.NewRow()
                    ' Each cell's ToString text lands in the column with the same index. For
                    ' example, with 4 header cells and a row whose first cell is at index 1, cells
                    ' 1 to 3 are copied and column 0 stays DBNull.
                    For j As Integer = row.FirstCellNum To cellCount - 1
                        If row.GetCell(j) IsNot Nothing Then
                            dataRow(j) = row.GetCell(j).ToString()
                        End If
                    Next
                    data.Rows.Add(dataRow)
                Next
            End If

            Return data
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function csvToDataTable(ByVal file As String) As DataTable
        ' An Excel 97-2003 connection string is the default, and a path ending in lower-case .csv
        ' switches to the text driver.
        Dim connectionstring As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + file + ";Extended Properties='Excel 8.0;'"
        If file.EndsWith(".csv") Then
            ' The text driver opens the file's folder and takes the first line as column names.
            connectionstring = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Path.GetDirectoryName(file) + ";Extended Properties='TEXT;HDR=Yes;FMT=Delimited;'"
        End If
        Using connection As New OleDbConnection(connectionstring)
            connection.Open()
            ' The schema table lists the workbook's sheets, and the first listed one is queried.
            ' For a CSV the name is replaced by the file name, because the text driver treats each
            ' file in the folder as a table.
            Dim table As DataTable = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
            If (table Is Nothing) OrElse (table.Rows.Count < 1) Then
                Return Nothing
            End If
            Dim sheet As String = table.Rows(0).Item("TABLE_NAME").ToString()
            If file.EndsWith(".csv") Then
                sheet = Path.GetFileName(file)
            End If
            Dim sql As String = "select * from [" + sheet + "]"
            Dim command As New OleDbCommand(sql, connection)
            Dim adapter As New OleDbDataAdapter
            adapter.SelectCommand = command
            Dim dataset As New DataSet
            ' Fill puts the query result into the dataset's first table, which is the one
            ' returned.
            adapter.Fill(dataset)
            connection.Close()
            Return dataset.Tables(0)
        End Using
    End Function
    ''' <summary>
    ''' Writes the column names as the first line, then one line for each row not marked Deleted.
    ''' Values are joined with commas, and each line ends with a bare LF.
    ''' </summary>
    Public Shared Sub dataTableToCsv(ByVal table As DataTable, ByVal file As String)
        Dim fileinfo As New FileInfo(file)
        Dim path As String = fileinfo.DirectoryName
        Dim fileName As String = fileinfo.Name
        ' Only the file name part is changed: each character Windows forbids in names is swapped
        ' for its full-width form, while the folder is used as given.
        fileName = fileName.Replace("\", "＼")

        fileName = fileName.Replace("/", "／")
        fileName = fileName.Replace(":", "：")
        fileName = fileName.Replace("*", "＊")
        fileName = fileName.Replace("?", "？")
        fileName = fileName.Replace("<", "＜")
        fileName = fileName.Replace(">", "＞")
        fileName = fileName.Replace("|", "｜")
        Dim str As String = ""
        Dim fs As FileStream = New FileStream(path + "\" + fileName, FileMode.Create)
        ' Encoding.Default writes in the system's ANSI code page, not UTF-8.
        Dim sw As StreamWriter = New StreamWriter(New BufferedStream(fs), System.Text.Encoding.Default)
        Dim i As Integer
        For i = 0 To table.Columns.Count - 1
            str += table.Columns(i).ColumnName + ","
        Next
        ' Dropping the last character removes the trailing comma before the line break is added.
        str = str.Substring(0, str.Length - 1) + ControlChars.Lf
        sw.Write(str)
        For Each row As DataRow In table.Rows
            If row.RowState <> DataRowState.Deleted Then
                str = ""
                Dim j As Integer
                For j = 0 To table.Columns.Count - 1
                    ' Commas inside a value are deleted rather than quoted, so every line keeps
                    ' exactly one field per column.
                    str += row(j).ToString().Replace(",", "") + ","
                Next
                str = str.Substring(0, str.Length - 1) + ControlChars.Lf
                sw.Write(str)
            End If
        Next
        ' Closing the writer flushes the buffered stream into the file.
        sw.Close()
        fs.Close()
    End Sub
    ''' <summary>
    ''' Produces the same output as the two-argument overload, preceded by a title line.
    ''' </summary>
    Public Shared Sub dataTableToCsv(ByVal table As DataTable, ByVal file As String, Tit As String)
        Dim fileinfo As New FileInfo(file)
        Dim path As String = fileinfo.DirectoryName
        Dim fileName As String = fileinfo.Name
        fileName = fileName.Replace("\", "＼")

        fileName = fileName.Replace("/", "／")
        fileName = fileName.Replace(":", "：")
        fileName = fileName.Replace("*", "＊")
        fileName = fileName.Replace("?", "？")
        fileName = fileName.Replace("<", "＜")
        fileName = fileName.Replace(">", "＞")
        fileName = fileName.Replace("|", "｜")
        Dim str As String = ""
        Dim fs As FileStream = New FileStream(path + "\" + fileName, FileMode.Create)
        Dim sw As StreamWriter = New StreamWriter(New BufferedStream(fs), System.Text.Encoding.Default)
        ' The title line puts Tit in the first field and adds empty fields to match the column
        ' count. With 3 columns it builds "Tit,,," and then drops the last comma, giving "Tit,,".
        str += Tit + ","
        For i = 1 To table.Columns.Count - 1
            str += ","
        Next
        str = str.Substring(0, str.Length - 1) + ControlChars.Lf
        sw.Write(str)
        str = ""
        Dim j As Integer
        For j = 0 To table.Columns.Count - 1
            str += table.Columns(j).ColumnName + ","
        Next
        str = str.Substring(0, str.Length - 1) + ControlChars.Lf
        sw.Write(str)
        For Each row As DataRow In table.Rows
            If row.RowState <> DataRowState.Deleted Then
                str = ""
                For j = 0 To table.Columns.Count - 1
                    str += row(j).ToString().Replace(",", "") + ","
                Next
                str = str.Substring(0, str.Length - 1) + ControlChars.Lf
                sw.Write(str)
            End If
        Next
        sw.Close()
        fs.Close()
    End Sub

End Class
