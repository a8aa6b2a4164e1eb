''' <summary>
''' The program's settings: one INI file, Setting.ini beside the program, read and written through
''' Profile.
''' </summary>
Public Class Setting
    Private Shared ReadOnly 设置文件 As String = AppDomain.CurrentDomain.BaseDirectory & "Setting.ini"

    ''' <summary>
    ''' The value of key in section, or 默认 where the key is missing or empty.
    ''' </summary>
    Public Shared Function Read(section As String, key As String, 默认 As String) As String
        Dim s = New Profile(设置文件) With {.isection = section, .iKey = key}.Rini
        Return If(s = "", 默认, s)
    End Function

    Public Shared Sub Write(section As String, key As String, value As String)
        Dim p As New Profile(设置文件) With {.isection = section, .iKey = key, .iValue = value}
        p.WriteIni()
    End Sub
End Class

''' <summary>
''' This machine's id: the MD5, in hex, of Windows' MachineGuid (the machine name where there is
''' none), so it is the same on every call and every start.
''' </summary>
Public Class MachineId
    Public Function GetId() As String
        Dim s As String = Environment.MachineName
        Using k = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("SOFTWARE\Microsoft\Cryptography")
            If k IsNot Nothing Then s = k.GetValue("MachineGuid", s).ToString
        End Using
        Using m = Security.Cryptography.MD5.Create
            Return BitConverter.ToString(m.ComputeHash(System.Text.Encoding.UTF8.GetBytes(s))).Replace("-", "")
        End Using
    End Function
End Class

''' <summary>
''' Registers a file type under HKEY_CLASSES_ROOT: the extension points at a type whose icon and
''' open command are the given ones. Writing there needs the rights to do so.
''' </summary>
Public Class FileTypeRegister
    Public Shared Function FileTypeRegistered(ext As String) As Boolean
        Using k = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext)
            Return k IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' ".ezt" becomes the type "EZT_FileType", opened by "ExePath" "%1".
    ''' </summary>
    Public Shared Sub RegisterFileType(i As FileTypeRegInfo)
        Dim 类型 As String = i.ExtendName.TrimStart("."c).ToUpper & "_FileType"
        Dim r = Microsoft.Win32.Registry.ClassesRoot
        Using k = r.CreateSubKey(i.ExtendName)
            k.SetValue("", 类型)
        End Using
        Using k = r.CreateSubKey(类型)
            k.SetValue("", i.Description)
            k.CreateSubKey("DefaultIcon").SetValue("", i.IconPath)
            k.CreateSubKey("shell\open\command").SetValue("", """" & i.ExePath & """ ""%1""")
        End Using
    End Sub
End Class

Public Class FileTypeRegInfo
    Public Property ExtendName As String
    Public Property Description As String = ""
    Public Property ExePath As String = ""
    Public Property IconPath As String = ""

    Public Sub New(ext As String)
        ExtendName = ext
    End Sub
End Class
