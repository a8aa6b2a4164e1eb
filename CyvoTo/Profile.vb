''' <summary>
''' Reads and writes single entries of an INI file through the Windows ANSI profile functions. A
''' caller sets isection, iKey and iValue, then calls WriteIni to store the value, or ReadIni or
''' Rini to fetch it; the file path comes from the constructor that takes one. ReadIni reports its
''' result through the ReIni event as section_key plus the value. WriteIni raises ReIni with Write
''' and ok whatever the API returned.
''' </summary>
Public Class Profile

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
    (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, _
    ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int64
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" _
    (ByVal lpBuffer As String, ByVal nSize As Int64) As Int64
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
    (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, _
    ByVal lplFilename As String) As Int64
    Dim FileName As String = ""
    Private _section As String
    Private _key As String
    Private _Value As String
    Property isection As String
        Get
            Return _section
        End Get
        Set(value As String)
            _section = value
        End Set
    End Property
    Property iKey As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property
    Property iValue As String
        Get
            Return _Value
        End Get
        Set(value As String)
            _Value = value
        End Set
    End Property
    Public Event ReIni(ByVal A As String, ByVal s As String)
    Public Sub New()

    End Sub
    Public Sub New(f As String)

        FileName = f
        Dim t As New Text(f)
        t.CreatFile()

    End Sub

    Public Sub WriteIni()
        WriteOneString(_section, _key, _Value, FileName)
        RaiseEvent ReIni("Write", "ok")

    End Sub
    Public Sub ReadIni()

        RaiseEvent ReIni(_section & "_" & _key, ReadOneString(_section, _key, FileName))

    End Sub
    Public Function Rini() As String

        Return ReadOneString(_section, _key, FileName)

    End Function
    Private Function WriteOneString(ByVal section As String, ByVal key As String, ByVal value As String, ByVal filename As String) As Long
        Dim lValue As Long
        Dim sNull As String = value & Chr(0)
        ' The comparison yields a Boolean, which becomes -1 for success and 0 for failure when
        ' stored in the Long.
        lValue = WritePrivateProfileString(section, key, sNull, filename) <> 0
        Return lValue
    End Function
    Private Function ReadOneString(ByVal section As String, ByVal key As String, ByVal Filename As String) As String
        ' A 1000-character buffer receives the value, and the API ends it with a null character.
        ' InStr's 1-based position of that null, minus one, is the text length, so longer values
        ' come back cut to fit the buffer.
        Dim sName As String = New String(" ", 1000)
        Dim sNull As String = ""
        Dim iLen As Integer
        ' A missing key or section yields the empty default passed here.
        Call GetPrivateProfileString(section, key, sNull, sName, 1000, Filename)
        iLen = InStr(sName, Chr(0))
        ReadOneString = Trim(Microsoft.VisualBasic.Left(sName, iLen - 1))

    End Function
End Class
