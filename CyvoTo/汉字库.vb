Imports System.Data.SQLite

''' <summary>
''' One character and its readings, as the pinyin list holds them.
''' </summary>
Public Class HanYinEntry
    Public Property Hz As String = ""
    Public Property Py As New List(Of String)
End Class

Public Class HanYinLibrary
    Public Property Li As New List(Of HanYinEntry)
End Class

''' <summary>
''' The character database lib\zitie.db under the program's folder (SQLite): a table 汉字 of each
''' character (字) and its structure (结构).
''' </summary>
Public Class Dbconn
    Public Shared ReadOnly Property 库 As String = AppDomain.CurrentDomain.BaseDirectory & "lib\zitie.db"

    ''' <summary>
    ''' Stores the card's structure as the structure of its character.
    ''' </summary>
    Public Sub 更新结构(c As Card)
        Directory.CreateDirectory(Path.GetDirectoryName(库))
        Using cn As New SQLiteConnection("Data Source=" & 库)
            cn.Open()
            Using cmd = cn.CreateCommand
                cmd.CommandText = "CREATE TABLE IF NOT EXISTS 汉字 (字 TEXT PRIMARY KEY, 结构 TEXT);" &
                    "INSERT OR IGNORE INTO 汉字 (字) VALUES (@字); UPDATE 汉字 SET 结构 = @结构 WHERE 字 = @字"
                cmd.Parameters.AddWithValue("@字", c.汉字)
                cmd.Parameters.AddWithValue("@结构", CType(c, HanYin).结构)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
