' Reads a character/pinyin spreadsheet, merges all readings of each character into one row, and
' writes character:readings lines to a file, reporting progress through StatusChanged and sending
' "Over" when done.
Imports CyvoTo
Partial Public Class Temp

    '可跟踪事件
    Public Event StatusChanged(ByVal a As String, ByVal s As String)

    Public Sub BuildPinyinCsv()

        Dim 输出 = ""
        Dim ExcelLj As String = "D:\VS2017\WPF\易字帖\易字帖\bin\Release\汉字拼音数据库.xls"
        Dim DB = New DataTable
        DB.Columns.Add("ID")
        DB.Columns.Add("HZ")
        DB.Columns.Add("PY")
        DB.Columns.Add("YD")
        DB.Columns.Add("PYM")
        If ExcelLj <> "" Then
            DB = Offices.ReadExcelToDataTable(ExcelLj, Nothing, True)
        End If

        Dim TPyDB = New DataTable
        TPyDB.Columns.Add("ID")
        TPyDB.Columns.Add("HZ")
        TPyDB.Columns.Add("PY")

        Dim idp As Integer = 0
        For i As Integer = 0 To DB.Rows.Count - 1
            Dim hz = DB.Rows(i)("HZ").ToString
            Dim py = DB.Rows(i)("PY").ToString
            ' Single quotes are doubled so that a character containing one cannot break the quoted
            ' literal in the Select filters below.
            Dim hzKey = hz.Replace("'", "''")

            Dim 已有行 = TPyDB.Select("HZ='" & hzKey & "'")
            If 已有行.Count <= 0 Then
                Dim 新行 = TPyDB.NewRow()
                ' Only a character's first occurrence gets an ID, so IDs run from 1 to the number
                ' of distinct characters.
                idp += 1
                新行("ID") = idp
                新行("HZ") = hz
                新行("PY") = py

                TPyDB.Rows.Add(新行)
            Else
                ' Later readings are appended in sheet order, so a character listed first with
                ' xing and then with hang ends up as "xing,hang".
                Dim pye = 已有行(0)("PY").ToString() & "," & py
                TPyDB.Select("HZ='" & hzKey & "'")(0)("PY") = pye
            End If

            RaiseEvent StatusChanged("Run", "正在整理：" & i)

        Next

        For i As Integer = 0 To TPyDB.Rows.Count - 1
            输出 = 输出 & vbCrLf & TPyDB.Rows(i)("HZ").ToString & ":" & TPyDB.Rows(i)("PY").ToString
            RaiseEvent StatusChanged("Run", "正在排列：" & i)

        Next
        Dim t As New Text
        t.CreatNewFile("D:\VS2017\WPF\易字帖\易字帖\bin\Release\py.csv", 输出)
        RaiseEvent StatusChanged("Over", "")
    End Sub

End Class
