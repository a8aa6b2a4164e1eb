' Event handlers and helpers for the main window: keyboard shortcuts, saving the current page
' settings, applying a row of global settings to the page, and launching external programs or
' pages. Saving has two entry points, Ctrl+S and 保存字帖, and both write a JSON-made copy of 主参数
' through 写入模板. Global settings go through 全局设置_返回数据, then a 请求 whose 数据执行 event reaches QJ_数据执行.
' That handler passes the deserialized 行 to 全局操作, which fills 主参数 first and then copies the values
' into 主面板 before redrawing.
Imports ZitieControl
Imports CyvoTo
Imports FenmetraPanel
Imports FenmetraControls
Imports FenmetraPanel.模板
Imports Newtonsoft
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports Newtonsoft.Json
Imports FenmetraPanel.全局
Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase


    ''' <summary>
    ''' CInt converts s to an integer and compares it with MyVer. For example, "12" against a MyVer
    ''' of 11 logs, starts the program in the base directory and ends this process. A non-numeric s
    ''' makes CInt throw, and the empty Catch ignores it.
    ''' </summary>
    Private Sub post_ReGet(s As String)
        Try
            If CInt(s) > MyVer Then
                Tlog.WriteLine("ServerHigh")
                Process.Start(AppDomain.CurrentDomain.BaseDirectory & "upDate.exe")
                End
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub 获取笔画()
        ' Holds the stroke-image file names that get removed from the stroke folder below.
        Dim SourceString = "1643858731.png,1660998754.png,1660998804.png,1660998816.png,1660998829.png,1660998838.png,1660998849.png,1660998859.png,1660998871.png,1660998883.png,1660998897.png,1660998906.png,1660998918.png,1660998949.png,1660998975.png,1660998988.png,1660999009.png,1677591236.png,1677593707.png,1677595665.png,1677595676.png,1677595685.png,1677595701.png,1677595712.png,1677595725.png,1677595736.png,1677595746.png,1677595760.png,1677595772.png,1677595785.png,1677595796.png,1677595808.png,1677595817.png,1677595826.png,1677595834.png,1677595845.png,1677595854.png,1677595867.png,1677595877.png,1677595887.png,1677595900.png,1677595913.png,1677595923.png,1677595936.png,1677595948.png,1677595959.png,1677595970.png,1677595983.png,1677595993.png,1677596006.png,1677596016.png,1677596028.png,1677596039.png,1677596052.png,1677596062.png,1677596073.png,1677596084.png,1677596096.png,1677596107.png,1677596117.png,1677596127.png,1677596137.png,1677596147.png,1677596156.png,1677596169.png,1677596182.png,1677596192.png,1677596200.png,1677596211.png,1677596222.png,1677596232.png,1677596246.png,1677596256.png,1677596269.png,1677596279.png"

        Dim FT = New Ford
        Dim Ftm As String = AppDomain.CurrentDomain.BaseDirectory & "Fonts\笔画区\"
        FT.BulidMoreFord(Ftm)

        ' Ftm is the stroke folder under the application base directory. The entries returned here
        ' expose Name and FullName, which the loop uses for matching and deletion.
        Dim pathlist = FT.GetAllFF(Ftm, True)

        For Each F In pathlist
            ' A file is deleted when its name occurs anywhere in SourceString, a substring test
            ' against the whole text.
            If InStr(SourceString, F.Name) Then
                File.Delete(F.FullName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The stored Base/PubMsg flag decides whether the notice still needs showing. A True result
    ''' from the dialog is stored and stops the notice appearing on later runs. A False result keeps
    ''' it due next time.
    ''' </summary>
    Private Sub 活动公告(Optional M As String = PubMsg)
        Try
            已显示公告 = CyvoTo.Setting.Read("Base", "PubMsg", "False")
            If 已显示公告 = False And M <> "" Then
                已显示公告 = True
                If FenmetraControls.Msg.公告(M, 200, Nothing, 14) Then
                    CyvoTo.Setting.Write("Base", "PubMsg", True)
                Else
                    CyvoTo.Setting.Write("Base", "PubMsg", False)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The Modifiers check uses equality, so shortcuts fire only with Control alone; Ctrl+Shift+S,
    ''' for example, does nothing.
    ''' </summary>
    Private Sub MainWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control Then
            Select Case e.Key
                Case Key.S
                    ' With no file name yet, the save goes through the dialog in 保存字帖 instead.
                    If 文件名 = "" Then
                        保存字帖()
                        Return
                    End If
                    Dispatcher.Invoke(New WaitHandler(AddressOf WaitShow), False, "字帖保存中……")
                    ' The serialize-then-deserialize round trip yields a separate Page. Clearing
                    ' its path and user id therefore leaves 主参数 and the open page untouched.
                    Dim P = JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(JsonConvert.SerializeObject(主参数))
                    P.Cli.ClearPath()
                    P.UserId = ""
                    P.有效期 = CyvoTo.Unix.Unix(100)
                    写入模板(P, 文件名, False, True, False)
                    Return
                Case Key.P
                    ' The print window opens only while Index is hidden; otherwise the warning
                    ' asks the user to pick a template first.
                    If Index.Visibility = Visibility.Hidden Then
                        打印.打印.页码 = 翻页器.总页数
                        打印.版本 = 版本
                        打印.Show()
                        GetUid(False)
                        Return
                    End If
                    MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing, 14, "FFFFFF", "7F000000")
                    Return
                Case Key.Q
                    ' 主面板 is locked before the modal generate dialog opens. If Index is visible,
                    ' Ctrl+Q falls through without any message.
                    If Index.Visibility = Visibility.Hidden Then
                        主面板.自锁 = True
                        生成.版本 = 版本
                        生成.ShowDialog()
                        Return
                    End If
                ' Ctrl+R is matched but does nothing.
                Case Key.R
                Case Else
                    Return
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The save proceeds only when the confirmation returns 指令集.保存. The suggested name is
    ''' Unix.NowToStr plus .png, in the 保存字帖 folder. Any exception is swallowed.
    ''' </summary>
    Private Sub 保存字帖()
        Try
            If FenmetraControls.Msg.保存("保存后的字帖可以下次继续编辑修改，如果要进行发布和打印请选择生成", 200, Nothing, 14) = 指令集.保存 Then
                Dim saveFileDialog As New Microsoft.Win32.SaveFileDialog
                saveFileDialog.Filter = "易字帖文件(*.png)|*.png"
                saveFileDialog.FileName = Unix.NowToStr & ".png"
                saveFileDialog.InitialDirectory = FenmetraPanel.模板.地址库.保存字帖
                saveFileDialog.AddExtension = True
                saveFileDialog.RestoreDirectory = True
                If saveFileDialog.ShowDialog() Then
                    Dim FilePath As String = saveFileDialog.FileName
                    文件名 = FilePath
                    Dim P = JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(JsonConvert.SerializeObject(主参数))
                    P.Cli.ClearPath()
                    P.UserId = ""
                    P.有效期 = CyvoTo.Unix.Unix(100)
                    写入模板(P, FilePath, False, True, False)
                    ' The lower-cased path is compared with the 保存字帖 folder string, and 刷新首页 runs
                    ' when the path does not begin with it.
                    If FilePath.ToLower.IndexOf(FenmetraPanel.模板.地址库.保存字帖) <> 0 Then
                        InPage.刷新首页()
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Acts only while the global settings panel is visible. Each call builds a new 请求 and attaches
    ''' QJ_数据执行 to it before 执行 runs.
    ''' </summary>
    Private Sub 全局设置_返回数据(行 As 行, 对 As 操作对象, 提示 As String)
        If 全局设置.Visibility = Visibility.Visible Then
            Dim 操作 As New 操作记录
            操作.操作 = "全局设置_返回数据全局加载"
            操作.编号 = 行.编号
            操作.目标 = 对
            操作.数据 = JsonConvert.SerializeObject(行)
            Dim 请求 As New FenmetraPanel.全局.请求
            AddHandler 请求.数据执行, AddressOf QJ_数据执行
            请求.执行(操作)
        End If
    End Sub

    Private Sub QJ_数据执行(可以 As Boolean, 数据 As String, 目标 As 操作对象)
        ' A failed request is ignored, so no settings change.
        If 可以 Then
            Dim C = JsonConvert.DeserializeObject(Of 行)(数据)
            全局操作(C, 目标)
        End If
    End Sub
    Private Sub 全局操作(行 As 行, 对 As 操作对象)
        ' Snum is recomputed only for Auto, HanYin and Wrap pages. For 鉴赏, 普通 or 空白 repeats it is
        ' Int(rows × columns / (跨行 + 1)), doubled for style Cp_002. With 10 rows, 8 columns and 跨行
        ' 1 that gives 40, or 80 for Cp_002. For 带拼音 it is Int(10 / 2) = 5, and any other repeat
        ' type gives 1. XYN keeps its value for Baxing pages. Shuxie maps 横向 and 纵向 to their
        ' names, and any other 排列 becomes 左起纵向.
        Try
            主参数.Content = 行.内容
            主参数.Font = 行.字体
            主参数.Fsize = 行.字号
            主参数.Ziyang = 行.字样.ToString
            主参数.元素 = 行.元素
            主参数.重复 = 行.重复
            主参数.Wop = 行.文字透明度
            主参数.Tcolor = 行.文字颜色
            主参数.Lcolor = 行.默认字色
            主参数.Dige = 行.底格.Name
            主参数.Dop = 行.底格透明度
            主参数.Gop = 行.线框透明度
            主参数.外框透明度 = 行.外框透明度
            主参数.Dcolor = 行.底格颜色
            主参数.Gcolor = 行.线框颜色
            主参数.Bcolor = 行.外框颜色
            主参数.整体背景 = 行.整体背色
            主参数.BeiSe = 行.背景颜色
            主参数.背色形式 = 行.使用背景
            主参数.Csize = 行.尺寸
            主参数.XYN = If(主参数.Type = "Baxing",
                             主参数.XYN, New Size(行.列数, 行.行数))
            主参数.LTG = 行.坐标
            主参数.KuangJu = 行.框距
            主参数.外框 = 行.边框
            主参数.内框 = 行.内框
            主参数.行距 = 行.行距
            主参数.JianJu = 行.间距
            主参数.跨行 = 行.跨行
            主参数.Shuxie = IIf(行.排列 = 流式排列.横向, "横向书写",
                             IIf(行.排列 = 流式排列.纵向, "纵向书写",
                                "左起纵向"))
            主参数.Snum = IIf(主参数.Type = "Auto" Or 主参数.Type = "HanYin" Or 主参数.Type = "Wrap",
               IIf(行.重复 = 重复类型.鉴赏 Or 行.重复 = 重复类型.普通 Or 行.重复 = 重复类型.空白,
                   Int((行.行数 * 行.列数 / (行.跨行 + 1)) * IIf(主参数.Style = "Cp_002", 2, 1)),
                   IIf(行.重复 = 重复类型.带拼音, Int(行.行数 / (行.跨行 + 1)), 1)),
               主参数.Snum)
            主参数.Padding = 行.位移
            ' 内容 is reassigned only when it differs, and an empty content becomes a single space.
            ' 主面板.XYnum always takes columns × rows, even for Baxing pages.
            If 主面板.内容 <> 主参数.Content Then
                主面板.内容 = IIf(主参数.Content = "", " ", 主参数.Content)
            End If
            主面板.字体 = 主参数.Font
            主面板.字号 = 主参数.Fsize
            主面板.字样 = 行.字样
            主面板.元素 = 行.元素
            主面板.重复 = 行.重复
            主面板.文字透明 = 行.文字透明度
            主面板.Lcolor = 行.默认字色
            主面板.TColor = 行.文字颜色
            主面板.整体背景 = 行.整体背色
            主面板.背景色 = 行.背景颜色
            主面板.背色形式 = 行.使用背景
            主面板.底格 = 行.底格.Name
            主面板.底格透明 = 行.底格透明度
            主面板.框透 = 行.外框透明度
            主面板.边框透明 = 行.线框透明度
            主面板.DgColor = 行.底格颜色
            主面板.Bcolor = 行.外框颜色
            主面板.Gcolor = 行.线框颜色
            主面板.单元尺寸 = 行.尺寸
            主面板.内行 = 主参数.内行
            主面板.内列 = 主参数.内列
            主面板.XYnum = New Size(行.列数, 行.行数)
            主面板.表格偏移 = 行.坐标
            主面板.Weiyi = 行.位移
            主面板.框距 = 行.框距
            主面板.外框 = 行.边框
            主面板.内框 = 行.内框
            主面板.行距 = 行.行距
            主面板.间距 = 行.间距
            主面板.跨行 = 行.跨行
            主面板.书写 = 主参数.Shuxie
            主面板.sNum = 主参数.Snum
            主面板.ModiMain(操作对象.全局设置)
            ' After ModiMain redraws for 操作对象.全局设置, PageNum is called with "全局设置". Any exception
            ' in this method is swallowed.
            PageNum("全局设置")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub 全局设置_返回指令(指令 As 单元事件, 编号 As 事件内容)
        Select Case 指令
            ' Only 设置变更 shows the event's message through 提示; other commands are ignored.
            Case 单元事件.设置变更
                提示(编号.信息, 3)
        End Select
    End Sub

    Private Sub UpBtn_Click(sender As Object, e As RoutedEventArgs)

        ' Starts the program in the base directory, then End terminates this application at once.
        Process.Start(AppDomain.CurrentDomain.BaseDirectory & "upDate.exe")
        End

    End Sub

    Private Sub ZDouyin_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        Process.Start(教程网址)

    End Sub

    ''' <summary>
    ''' PreviewKeyUp tunnels, so these run before child controls see the key. Releasing an arrow key
    ''' calls 微调返回, and releasing either Ctrl key calls 特格属性显示.
    ''' </summary>
    Private Sub MainWindow_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        Select Case e.Key
            Case Key.Up, Key.Down, Key.Left, Key.Right
                主面板.微调返回()
            Case Key.LeftCtrl, Key.RightCtrl
                文特格设置.特格属性显示()
        End Select
    End Sub

    Private Sub 远程协助_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        Try

            ' A failure to start the program is ignored.
            Process.Start(AppDomain.CurrentDomain.BaseDirectory & "远程协助.exe")

        Catch ex As Exception

        End Try
    End Sub

    Private Sub MainWindow_StylusOutOfRange(sender As Object, e As StylusEventArgs) Handles Me.StylusOutOfRange
    End Sub

    Private Sub UpLog_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Process.Start with a web address opens it through the shell's default handler.
        Process.Start("https://txc.qq.com/products/000000/")

    End Sub

    Private Sub Zweixin_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' The dialog is modal and blocks the main window until closed.
        Dim show As New 扫码加微信
        show.ShowDialog()
    End Sub

End Class
