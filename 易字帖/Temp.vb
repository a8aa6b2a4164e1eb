Imports CyvoTo
Imports System.Data
Partial Public Class Temp

    ''' <summary>
    ''' Raised with "Run" and a progress message for each row handled in either loop, then once with
    ''' "Over" and an empty message after the file is written.
    ''' </summary>
    Public Event ReSta(a As String, s As String)
    Public Sub CnPy()
        Dim vs As String = ""
        Dim xlspath As String = "D:\VS2017\WPF\易字帖\易字帖\bin\Release\汉字拼音数据库.xls"
        Dim newdt As New DataTable
        newdt.Columns.Add("ID")
        newdt.Columns.Add("HZ")
        newdt.Columns.Add("PY")
        newdt.Columns.Add("YD")
        newdt.Columns.Add("PYM")
        Select Case xlspath
            Case "ssssssssssssssssss"
            Case Else
        End Select
        Dim newdt1 As New DataTable
        newdt1.Columns.Add("ID")
        newdt1.Columns.Add("HZ")
        newdt1.Columns.Add("PY")
        ' Distinct characters get ids counting up from 1 in the order they first appear.
        Dim id As Integer = 0
        For a As Integer = 0 To newdt.Rows.Count - 1
            Dim hz As String = newdt.Rows(a).Item("HZ").ToString
            Dim py As String = newdt.Rows(a).Item("PY").ToString
            ' Doubled apostrophes keep the filter a valid quoted literal; any match means this
            ' character already has a row.
            Dim rows As DataRow() = newdt1.Select("HZ='" & hz.Replace("'", "''") & "'")
            If rows.Count <= 0 Then
                Dim newR As DataRow = newdt1.NewRow
                id += 1
                newR("ID") = id
                newR("HZ") = hz
                newR("PY") = py
                newdt1.Rows.Add(newR)
            Else
                ' The new reading is appended to the stored ones without removing repeats, so
                ' readings "a" then "a" give "a,a".
                newdt1.Select("HZ='" & hz.Replace("'", "''") & "'")(0)("PY") = rows(0).Item("PY").ToString & "," & py
            End If
            RaiseEvent ReSta("Run", "正在整理：" & a)
        Next
        For a As Integer = 0 To newdt1.Rows.Count - 1
            ' Because each line is preceded by a line break, the text begins with an empty line
            ' before lines like character:readings.
            vs &= vbNewLine & newdt1.Rows(a).Item("HZ").ToString & ":" & newdt1.Rows(a).Item("PY").ToString
            RaiseEvent ReSta("Run", "正在排列：" & a)
        Next
        Dim t As New Text
        t.CreatNewFile("D:\VS2017\WPF\易字帖\易字帖\bin\Release\py.csv", vs)
        RaiseEvent ReSta("Over", "")
    End Sub
End Class
