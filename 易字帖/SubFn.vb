' Registers the .ezt file type with Windows so that such files open with this program. RegEzt does
' this through the CyvoTo FileTypeRegister, and only when the extension is not yet registered.
' SaveReg writes an association of the same kind directly under HKEY_CLASSES_ROOT.
Imports Microsoft.Win32
Imports CyvoTo

Module SubFn
    Public Sub RegEzt()
        Try
            Dim tFTypeReg As FileTypeRegInfo
            '定义一个结构  
            '实例该结构  
            If (FileTypeRegister.FileTypeRegistered(".ezt") = False) Then
                '判断之前有没有注册  
                tFTypeReg = New FileTypeRegInfo(".ezt")
                '要注册的扩展名  
                tFTypeReg.Description = "字帖文件"
                ' The program path is the app base directory joined with the domain's friendly
                ' name, and the icon must sit beside it as Ezt.ico; any failure is shown in a
                ' message box, not thrown.
                tFTypeReg.ExePath = AppDomain.CurrentDomain.BaseDirectory + AppDomain.CurrentDomain.FriendlyName
                tFTypeReg.ExtendName = ".ezt"
                tFTypeReg.IconPath = AppDomain.CurrentDomain.BaseDirectory + "Ezt.ico"
                FileTypeRegister.RegisterFileType(tFTypeReg)
                '注册之  
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes and recreates the extension key with the default value "Exec", then rebuilds
    ''' Exec\shell\open\command; for the path C:\a.exe the command reads "C:\a.exe" "%1", so an
    ''' opened file arrives as the first argument.
    ''' </summary>
    Private Sub SaveReg(ByVal _FilePathString As String, ByVal p_FileTypeName As String)
        Dim myReg1 As RegistryKey = Registry.ClassesRoot.OpenSubKey("", True)
        If myReg1.OpenSubKey(p_FileTypeName, True) IsNot Nothing Then
            myReg1.DeleteSubKeyTree(p_FileTypeName)
        End If
        myReg1.CreateSubKey(p_FileTypeName)
        myReg1.OpenSubKey(p_FileTypeName, True).SetValue("", "Exec")
        If myReg1.OpenSubKey("Exec", True) IsNot Nothing Then
            myReg1.DeleteSubKeyTree("Exec")
        End If
        myReg1.CreateSubKey("Exec")
        Dim myReg2 As RegistryKey = myReg1.OpenSubKey("Exec", True)
        myReg2.CreateSubKey("shell")
        Dim myReg3 As RegistryKey = myReg2.OpenSubKey("shell", True)
        myReg3.CreateSubKey("open")
        Dim myReg4 As RegistryKey = myReg3.OpenSubKey("open", True)
        myReg4.CreateSubKey("command")
        Dim myReg5 As RegistryKey = myReg4.OpenSubKey("command", True)
        Dim s As String = Chr(34) & _FilePathString & Chr(34) & " " & Chr(34) & "%1" & Chr(34)
        myReg5.SetValue("", s)
    End Sub

End Module
