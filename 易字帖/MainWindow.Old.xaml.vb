' Main window of a copybook page editor. It takes choices from the setting controls, the page
' toolbar and the child dialogs, writes them into the template model Newp, copies them onto the
' Page control and then calls the matching Modi* method to redraw. Most redraws go through a
' thread-pool hop and then a SystemIdle BeginInvoke, so they run later on the UI thread. On load
' it wires the child-window events and starts background jobs: version check, ini read, periodic
' user-info polling, proxy id fetch and shortcut creation. Their results come back through
' Dispatcher.Invoke. Page counts come from DragPc/DragPn for "Drag" templates and from content
' length divided by Newp.Snum for all others.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports ZitieControl
Imports FenmetraControls
Imports CyvoTo
Imports System.Windows.Media
Imports FenmetraPanel
Imports Newtonsoft.Json


Public Class MainWindow
    Inherits WindowBase
    ''' <summary>
    ''' Lets WaitShow be marshalled onto the UI thread with Dispatcher.Invoke; s = True shows the
    ''' wait overlay and m becomes its text.
    ''' </summary>
    Public Delegate Sub WaitHandler(ByVal s As Boolean, ByVal m As String)
    ''' <summary>
    ''' Carries the proxy string from the background fetch to setProxy on the UI thread.
    ''' </summary>
    Public Delegate Sub ProHandler(ByVal s As String)
    Private Sig As New sign

    Private txtWin As New Editor
    Private Pwin As New Print
    Private Sc As New Shengcheng
    Private Bgwin As New BgPic
    Private Awin As New Align
    Private Fwin As New FontsLib
    ''' <summary>
    ''' Reads the ini file at Para.IniPath; values are delivered through the ReIni event, which
    ''' RwIni_ReIni handles.
    ''' </summary>
    Private RwIni As New Profile(Para.IniPath)
    Private wx As New Weixin
    Private DgSel As New DigeSel
    Private CellSet As New Cell
    ''' <summary>
    ''' Current template model. Index_ReAction replaces it wholesale, each setting handler writes
    ''' here before copying to Page, and Save serialises this object.
    ''' </summary>
    Private Newp As New FenmetraPanel.Page
    ''' <summary>
    ''' Page count last computed by PageNum for non-drag templates.
    ''' </summary>
    Private Pnum As Integer = 1
    Private BuSel As New bushou
    ''' <summary>
    ''' Drives the periodic GetUid polling started in WhileUid; SetUid sets its Key to False to stop
    ''' the loop.
    ''' </summary>
    Private Sleep As New Sleep(0, 2000)

    ''' <summary>
    ''' Last character offset from the adjust dialog, stored scaled by 300 in Ajc_ReAdjustC_XY and
    ''' reset to the origin by SetFont.
    ''' </summary>
    Private Ajcs As New Mpoint(0.0, 0.0) 
    ''' <summary>
    ''' Current page and page count for "Drag" templates, set only by Page_RePage; PageNum and the
    ''' Npage/Lpage navigation use them instead of Pctrl's values.
    ''' </summary>
    Private DragPn As Integer = 1
    Private DragPc As Integer = 1


    Public Delegate Sub ObjHandler(ByVal o As Object, ByVal v As String)

    ''' <summary>
    ''' Applies a setting key s picked in a setting control. A visible Index means no template is
    ''' loaded yet, so nothing is applied. A non-empty ActiveKey list restricts which keys the
    ''' current template accepts.
    ''' </summary>
    Private Sub ReSelect(ByVal s As String)
        If Index.Visibility = Windows.Visibility.Visible Then
            MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing)
            Return
        End If
        '检查模板是否支持更改
        If Newp.ActiveKey.Count > 0 Then
            ' List.Find returns Nothing when no key matches, and VB string comparison treats
            ' Nothing as equal to "", so this branch runs for a key the template does not list.
            ' Setting() then puts the controls back to Newp's values, undoing the user's pick.
            If Newp.ActiveKey.Find(Function(x As String)
                                       Return If(x = s, True, False)
                                   End Function) = "" Then
                MsgBox("当前模板暂不支持此功能设置，谢谢合作。", 200)
                Setting()
                Return
            End If
        End If
        ' Each branch stores the choice on Newp first and then queues the apply step. The pool
        ' thread only posts a SystemIdle BeginInvoke, so the current input handler finishes and
        ' the UI repaints before the page rebuild runs on the UI thread.
        Select Case s
            Case "Enable"

            Case "A3", "A4", "B5", "16K"
                Newp.Paper = s
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetPage()))
                                             End Sub)
            Case "横向", "纵向"
                Newp.Pfx = s
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetPage()))
                                             End Sub)
            Case "硬笔", "软笔", "毛笔"
                Newp.Tool = s
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetTool()))
                                             End Sub)
            Case "楷书", "行书", "行楷书", "隶书", "瘦金"
                Newp.Shuti = s
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetFont()))
                                             End Sub)
            Case "加载"
                Try
                    ' An empty path is treated as "nothing picked". Any exception while picking or
                    ' loading is swallowed, which leaves the font unchanged.
                    Dim strFileName As String = (New Ford).GetAs(AppDomain.CurrentDomain.BaseDirectory & "Fonts",
                                                                 "字体文件 (*.TTF)|*.TTF")
                    If strFileName <> "" Then
                        ' Only the first font family found in the file is used.
                        Dim mf As FontFamily = Fonts.GetFontFamilies(strFileName)(0)
                        Fwin_ReFont(mf)
                    End If

                Catch ex As Exception

                End Try
            Case "黄金格", "八卦格", "回字格", "米字格", "田字格", "方格", "线格"
                Newp.Dige = s
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetDige()))
                                             End Sub)
            ' The chosen grid comes back through DgSel_ReAct, which applies it the same way as the
            ' grid cases above.
            Case "更多格"
                DgSel.Show()
            Case "横向书写", "纵向书写", "纵向书写左起"
                Newp.Shuxie = s
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetShuxie()))
                                             End Sub)
            Case "实心字", "空心字"
                Newp.Ziyang = s
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetZiyang()))
                                             End Sub)
            Case "弹出文字编辑窗口"
                ' "Bushou" templates pick items in BuSel, whose result arrives in BuSel_ReBu.
                ' Other templates edit text in txtWin, whose result arrives in Win_ReCon.
                If Newp.Style = "Bushou" Then
                    BuSel.Show()
                Else
                    txtWin.Input = Newp.Content
                    txtWin.Show()
                End If

            Case "弹出背景编辑窗口"
                Bgwin.ShowDialog()
            Case "弹出注脚设置窗口"
                Sig.ShowDialog()
        End Select
    End Sub

    ''' <summary>
    ''' Grid chosen in the extended picker; same store-then-deferred-SetDige path as the built-in
    ''' grid keys in ReSelect.
    ''' </summary>
    Private Sub DgSel_ReAct(ByVal s As String)
        Newp.Dige = s
        ThreadPool.QueueUserWorkItem(Sub()
                                         Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetDige()))
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Shows the loading overlay and then pumps pending dispatcher work, so the overlay can paint
    ''' before SetPage's synchronous rebuild blocks the UI thread.
    ''' </summary>
    Private Sub Doevent()
        Dim da = New DoEvents()
        PageLi_ReAction("ShowLoading", "页面生成中，请稍后……")
        da.DoEvents()

    End Sub

    ''' <summary>
    ''' Copies paper, orientation and tool from Newp onto Page and then rebuilds the page size.
    ''' Exceptions are only traced, so the page keeps whatever state it reached.
    ''' </summary>
    Private Sub SetPage()
        Try
            Doevent()
            '设置纸张大小

            Page.Page = Newp.Paper
            Page.Fx = Newp.Pfx
            Page.Tool = Newp.Tool

            '设置间距比例
            VWPC.Value = 50
            Page.ModiPageSize()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' After the tool is set on Page, the grid count XYNUM and cell size Csize are read back into
    ''' Newp before ModiTool runs. Saved files and the AjC dialog (which divides by Csize.Width)
    ''' therefore see the values for the new tool.
    ''' </summary>
    Private Sub SetTool()
        '设置工具

        Page.Tool = Newp.Tool
        Newp.XYN = Page.XYNUM
        Newp.Csize = Page.Csize
        Page.ModiTool()
        ' The page count is recomputed after a tool change.
        PageNum()
    End Sub

    ''' <summary>
    ''' Applies the writing style to Page and then resets the size slider and the character offset,
    ''' so a new font starts from its base size and an unshifted position.
    ''' </summary>
    Private Sub SetFont()
        '字体更改

        Page.Tool = Newp.Tool
        Page.Shuti = Newp.Shuti
        '新版没有粗细笔画的选择，时间和空间讲究
        Page.GetFont()
        '修改字体
        Page.ModiFont()
        '设置笔画粗细比例
        WSPC.Value = 50
        Ajcs = New Mpoint(0.0, 0.0)
        '又是一个公用函数
        Ajc_ReAdjustC_XY(New Point(0.0, 0.0))
    End Sub

    Private Sub SetDige()
        '修改格子
        Page.Dige = Newp.Dige
        Page.ModiDige()
        ' The page count is recomputed after a grid change.
        PageNum()
    End Sub

    Private Sub SetShuxie()
        '设置书写
        Page.Shuxie = Newp.Shuxie
        Page.ModiShuxie()
    End Sub

    Private Sub SetZiyang()
        '设置字样
        Page.Ziyang = Newp.Ziyang
        Page.ModiZiyang()
    End Sub

    ''' <summary>
    ''' n is 1-based as shown in Pctrl, while Page.ModiCon takes a 0-based index: going to page 3
    ''' calls ModiCon(2).
    ''' </summary>
    Private Sub GotoPage(n As Integer)
        Pctrl.NowPage = n
        Page.ModiCon(n - 1)
    End Sub

    ''' <summary>
    ''' Dispatches overlay and dialog requests. The overlay cases go through Dispatcher.Invoke, so
    ''' they can be called from worker threads and run inline when already on the UI thread.
    ''' </summary>
    Private Sub PageLi_ReAction(ByVal Act As String, ByVal Msg As String)
        Select Case Act
            Case "ShowLoading"
                Dim e As New WaitHandler(AddressOf WaitShow)
                Dispatcher.Invoke(e, True, Msg)
            Case "HideLoading"
                Dim e As New WaitHandler(AddressOf WaitShow)
                Dispatcher.Invoke(e, False, Msg)
            Case "ShowWx"
                Select Case Msg
                    Case "Bind"
                        wx.Type = "Bind"
                        ' Removing the handler before adding it keeps exactly one subscription
                        ' however often the dialog is opened; RemoveHandler does nothing when no
                        ' handler is attached.
                        RemoveHandler wx.ReAction, AddressOf ReAction
                        AddHandler wx.ReAction, AddressOf ReAction
                        wx.ShowDialog()
                    Case "Vip"
                        wx.Type = "Vip"
                        RemoveHandler wx.ReAction, AddressOf ReAction
                        AddHandler wx.ReAction, AddressOf ReAction
                        wx.ShowDialog()
                End Select
            Case "ShowDo"
                Dim do_0 As New donate
                do_0.ShowDialog()
        End Select
    End Sub

    ''' <summary>
    ''' The text is updated even when hiding. Only the Hidden/Visible pair is toggled, so an overlay
    ''' in the Collapsed state is left as it is by both branches.
    ''' </summary>
    Private Sub WaitShow(ByVal s As Boolean, ByVal m As String)
        Wait.Text = m
        If s = False Then
            If Wait.Visibility = Windows.Visibility.Visible Then
                Wait.Visibility = Windows.Visibility.Hidden
            End If
        Else
            If Wait.Visibility = Windows.Visibility.Hidden Then
                Wait.Visibility = Windows.Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Progress from Page during save, print and PDF export. "Save"/"Print" show the status text in
    ''' the print window, "Over" clears it and hides the window, and "SavePdf" shows the loading
    ''' overlay with the message.
    ''' </summary>
    Private Sub Page_RePrint(ByVal typ As String, ByVal str As String)
        Select Case typ
            Case "Save", "Print"
                Pwin.Sta = str
            Case "Over"
                Pwin.Sta = ""
                Pwin.Hide()
            Case "SavePdf"
                PageLi_ReAction("ShowLoading", str)
        End Select
    End Sub

    ''' <summary>
    ''' Items picked in the BuSel picker are added to the drag page.
    ''' </summary>
    Private Sub BuSel_ReBu(li As BuziLi)
        Page.AddDrag(li)
    End Sub

    ''' <summary>
    ''' Loads a template p. It validates p, makes it the current model, builds a Template.MainPanel
    ''' from its fields, applies it, adds it to Page as page 1, then recomputes page counts and
    ''' syncs the alignment window and setting controls. On any exception the error is shown, and
    ''' Index stays hidden if it was already hidden.
    ''' </summary>
    Private Sub Index_ReAction(p As FenmetraPanel.Page)
        Try
            '检验是否正确传入对象
            If p.Snum <= 0 Then
                MsgBox("当前模板出现未知错误，请联系软件作者解决")
                Return
            End If
            Newp = p

            Index.Visibility = Windows.Visibility.Hidden
            Dim tpl As New Template.MainPanel
            tpl.Sty = Newp.Style
            tpl.Page = Newp.Paper
            tpl.Fx = Newp.Pfx
            tpl.XYnum = Newp.XYN
            tpl.Dige = Newp.Dige
            tpl.LTG = Newp.LTG
            tpl.Shuxie = Newp.Shuxie
            tpl.Font = Newp.Font
            '给模板设置文字缩进
            tpl.Weiyi = Newp.Padding
            ' Empty content is replaced by a single space for the template only; Newp.Content
            ' itself stays empty.
            tpl.Input = IIf(Newp.Content = "", " ", Newp.Content)
            tpl.Shiti = Newp.Ziyang
            tpl.Fsize = Newp.Fsize
            tpl.Csize = Newp.Csize
            ' An empty Type becomes "Auto" for the template, while Page.Ptyp below still receives
            ' the raw Newp.Type.
            tpl.Ptype = IIf(Newp.Type = "", "Auto", Newp.Type)
            tpl.Otype = Newp.Ftyp
            '向背景编辑器传入数据
            tpl.Bli = Newp.Pic
            Bgwin.BgLi = Newp.Pic
            tpl.Dop = Newp.Dop
            tpl.Wop = Newp.Wop
            ' The controller resets to page 1 before the template is built and added as page 1.
            Pctrl.NowPage = 1
            tpl.ModiAll()
            tpl.ModiBg()
            Page.Tool = Newp.Tool
            Page.Page = Newp.Paper
            Page.Ptyp = Newp.Type
            Page.Fx = Newp.Pfx
            Page.Shuxie = Newp.Shuxie
            Page.Dige = Newp.Dige
            Page.AddGp(tpl, 1)
            PageNum()
            Awin.DFXY_GRID = Newp.LTG
            Awin.DFXY_TXT = New Point(Newp.Padding.Left, Newp.Padding.Top)
            Setting()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Trace.WriteLine(ex.ToString)
            MsgBox("当前模板出现未知错误，并且程序暂时无法进行自动修复，请访问download.example并下载最新软件进行覆盖。")
        End Try


    End Sub

    ''' <summary>
    ''' Puts every setting control back on the current Newp values. Each control is switched to
    ''' EnableType.Del before its selection Sli changes and back to EnableType.Ed afterwards; keep
    ''' that bracket for any control added here. The method ends by resetting the view scale to 1.0.
    ''' </summary>
    Private Sub Setting()
        '设置模板切换处的转变
        '纸张
        Page_Set.Enable = EnableType.Del
        Page_Set.Sli = Newp.Paper
        Page_Set.Enable = EnableType.Ed
        '横向纵向
        Fx_Set.Enable = EnableType.Del
        Fx_Set.Sli = Newp.Pfx
        Fx_Set.Enable = EnableType.Ed
        '软硬笔
        Tool_Set.Enable = EnableType.Del
        Tool_Set.Sli = Newp.Tool
        Tool_Set.Enable = EnableType.Ed
        '楷行隶
        Shuti_Set.Enable = EnableType.Del
        Shuti_Set.Sli = Newp.Shuti
        Shuti_Set.Enable = EnableType.Ed
        '更改图模
        Dige_Set.Enable = EnableType.Del
        Dige_Set.Sli = Newp.Dige
        Dige_Set.Enable = EnableType.Ed
        '横竖
        Shuxie_set.Enable = EnableType.Del
        Shuxie_set.Sli = Newp.Shuxie
        Shuxie_set.Enable = EnableType.Ed
        '形体
        Ziyang_set.Enable = EnableType.Del
        Ziyang_set.Sli = Newp.Ziyang
        Ziyang_set.Enable = EnableType.Ed
        '设置页码
        VWPC.Value = 50
    End Sub

    ''' <summary>
    ''' Computes the page count in three ways. "Drag" reuses the counts reported by Page_RePage.
    ''' "PinYin" counts characters for ZiMu and space-separated words for CiZu. Every other type
    ''' counts characters of Newp.Content. Each count is divided by Snum and rounded up.
    ''' </summary>
    Private Sub PageNum()
        If Newp.Type = "Drag" Then
            Pctrl.Pagecount = DragPc
            Pctrl.NowPage = DragPn
            Page.ModiPcount(DragPc)
            Return
        End If
        If Newp.Type = "PinYin" Then
            Page.Content = Newp.Content
            ' Default for PinYin styles other than ZiMu/CiZu: plain character count.
            Dim Pnum_0 = Len(Newp.Content) / Newp.Snum
            Select Case Newp.Style
                Case "ZiMu"
                    Pnum_0 = Len(Newp.Content) / Newp.Snum
                Case "CiZu"
                    ' Splitting on a single space counts empty entries too: "a  b" gives 3 units.
                    ' Empty content still gives 1 unit, so the result is 1 page, not 0.
                    Pnum_0 = Split(Newp.Content, " ").Length / Newp.Snum
            End Select
            '地址的取整
            Pnum = Int(Pnum_0) + IIf((Pnum_0 - Int(Pnum_0)) > 0, 1, 0)

            Page.ModiPcount(Pnum)
            Pctrl.Pagecount = Pnum
            Return
        End If
        '指定文章计数
        Page.Content = Newp.Content
        Dim n0 = Len(Newp.Content) / Newp.Snum
        ''地址的取整

        Pnum = Int(n0) + IIf((n0 - Int(n0)) > 0, 1, 0)
        Page.ModiPcount(Pnum)
        Pctrl.Pagecount = Pnum
    End Sub

    ''' <summary>
    ''' End terminates the whole process, including the background polling loop.
    ''' </summary>
    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        End
    End Sub

    Private Sub Font_Set_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub Print_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Subscribes to the Sleep loop's ticks and runs its While loop on a pool thread; each tick
    ''' re-queries user info through GetUid.
    ''' </summary>
    Private Sub WhileUid()
        '客户端如果长时间没有发送请求，则可能导致主站检测不到客户端，导致部分数据无法更新，所以使用该方法防止客户端时长时间不活动
        '使用外部特殊线程While防止主线程资源被占用（似乎在主线程也可以）
        AddHandler Sleep.ReB, AddressOf Sleep_ReB
        ThreadPool.QueueUserWorkItem(AddressOf Sleep.While)
    End Sub

    ''' <summary>
    ''' Each call creates a new Api, subscribes to that instance only and runs its request on a pool
    ''' thread; the result arrives in A_ReUid on that thread.
    ''' </summary>
    Private Sub GetUid()
        Trace.WriteLine("Guid:" & Now())
        Dim api As New Api()
        api.Cid = Comm.ClientId
        AddHandler api.ReUid, AddressOf A_ReUid
        ThreadPool.QueueUserWorkItem(AddressOf api.GetUid)
    End Sub

    Delegate Sub StrHandler(ByVal s As User)

    ''' <summary>
    ''' Runs on the worker thread and blocks it with Dispatcher.Invoke until SetUid has finished on
    ''' the UI thread.
    ''' </summary>
    Private Sub A_ReUid(ByVal s As User)
        Dim outputdel As New StrHandler(AddressOf SetUid)
        Dispatcher.Invoke(outputdel, s)
    End Sub

    ''' <summary>
    ''' Applies fetched user info. It hides the bind and VIP buttons that no longer apply and closes
    ''' the wx dialog if it is open for the matching purpose. It passes the user to Page for
    ''' printing and records SoftId. Any exception is swallowed, so only the steps before it take
    ''' effect.
    ''' </summary>
    Private Sub SetUid(ByVal s As User)
        Try
            Comm.uInfo = s
            If Comm.uInfo.Bind = True Then
                BindBtn.Visibility = Windows.Visibility.Hidden
                wx.Bind = True
                Try
                    If wx.Type = "Bind" Then
                        wx.Hide()
                    End If
                Catch ex As Exception

                End Try
            End If
            If Comm.uInfo.Vip = True Then
                VipBtn.Visibility = Windows.Visibility.Hidden
                wx.Vip = True
                Try
                    If wx.Type = "Vip" Then

                        wx.Hide()
                    End If
                Catch ex As Exception

                End Try
            End If
            '将Id发送到打印类
            Page.uInfo = s
            '设置记录ID
            userID = Comm.uInfo.SoftId
            ' Polling stops only once the user is both bound and VIP; until then every Sleep tick
            ' fetches again.
            If Comm.uInfo.Vip = True And Comm.uInfo.Bind = True Then
                '用户已绑定并成为付费VIP，停止循环
                Sleep.Key = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Raised by the Sleep loop on its own thread. GetUid only queues work and touches no UI, so it
    ''' can be called from there.
    ''' </summary>
    Private Sub Sleep_ReB(ByVal i As Integer)
        Trace.WriteLine(Now())
        GetUid()
    End Sub


    ''' <summary>
    ''' Grid opacity slider: Tag shows the value as an integer, and the Page update is deferred to
    ''' idle.
    ''' </summary>
    Private Sub Slider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        DOPC.Tag = CInt(DOPC.Value).ToString()
        ThreadPool.QueueUserWorkItem(Sub()
                                         Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetDigeOp()))
                                     End Sub)

    End Sub

    Private Sub SetDigeOp()
        '获取数值
        Page.ModiPageDop(CInt(DOPC.Value))
    End Sub


    ''' <summary>
    ''' Text opacity slider: same deferred pattern as the grid opacity slider.
    ''' </summary>
    Private Sub WOPC_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        WOPC.Tag = CInt(WOPC.Value).ToString()

        ThreadPool.QueueUserWorkItem(Sub()
                                         Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetWenziOp()))
                                     End Sub)
    End Sub

    Private Sub SetWenziOp()
        Page.ModiPageWop(CInt(WOPC.Value))
    End Sub


    ''' <summary>
    ''' The label is the slider value doubled as a percentage: 50 shows "100%" and 75 shows "150%".
    ''' </summary>
    Private Sub WSPC_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        WSPC.Tag = (CInt(WSPC.Value * 2)).ToString() & "%"

        ThreadPool.QueueUserWorkItem(Sub()
                                         Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetWenziSize()))
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Scales from the base size Newp.Fsize without changing it: base 40 with slider 75 gives 40 *
    ''' 75 / 100 * 2 = 60.
    ''' </summary>
    Private Sub SetWenziSize()
        '字号的更改
        Page.Fsize = CInt(Newp.Fsize * WSPC.Value / 100 * 2)
        Page.Font = Newp.Font
        Page.ModiFont()
    End Sub


    ''' <summary>
    ''' Label is value doubled as a percentage, matching the scale SetViewSize applies.
    ''' </summary>
    Private Sub VWPC_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        VWPC.Tag = (CInt(VWPC.Value * 2)).ToString() & "%"

        ThreadPool.QueueUserWorkItem(Sub()
                                         Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetViewSize()))
                                     End Sub)
    End Sub

    ''' <summary>
    ''' View scale is the slider value divided by 50: 50 gives 1.0 and 100 gives 2.0.
    ''' </summary>
    Private Sub SetViewSize()
        Page.ModiView(VWPC.Value / 100 * 2)
    End Sub

    ''' <summary>
    ''' Wires each child-window event once for the window's lifetime, then runs the startup jobs.
    ''' Most jobs only queue background work, so their results arrive later through the handlers
    ''' wired here.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AddHandler txtWin.ReCon, AddressOf Win_ReCon
        AddHandler Bgwin.ReBG, AddressOf Bgwin_ReBG
        AddHandler Fwin.ReFont, AddressOf Fwin_ReFont
        AddHandler Fwin.ReFsize, AddressOf Fwin_ReFsize
        AddHandler Awin.MoveVal, AddressOf Awin_MoveVal
        AddHandler Pwin.ReAct, AddressOf Pwin_ReAct
        AddHandler RwIni.ReIni, AddressOf RwIni_ReIni
        AddHandler Sig.ReFoot, AddressOf Sig_ReFoot
        AddHandler CellSet.Reaction, AddressOf CellSet_Reaction
        AddHandler BuSel.ReBu, AddressOf BuSel_ReBu
        AddHandler DgSel.ReAct, AddressOf DgSel_ReAct
        AddHandler Sc.ReAct, AddressOf Sc_ReAct

        NowVer.Text = "版本：" & Para.PubVer

        '写在开头，避免因为后续脚本出错导致无法执行该步骤
        '检查版本
        VerSion()

        '判断是否弹出更新日志（从Ini文件判断）
        Getini()
        '跟客户数据更新保持联系，在线watch了
        WhileUid()
        SubFn.RegEzt()
        Sopen()
        Bh()

        Proxy()
        创建快捷方式()
    End Sub

    ''' <summary>
    ''' Runs kjfs.创建 on a pool thread so it does not block the UI thread.
    ''' </summary>
    Private Sub 创建快捷方式()
        Dim kjfs As New 快捷方式
        ThreadPool.QueueUserWorkItem(AddressOf kjfs.创建)
    End Sub

    Private Sub Bh()
        Dim b As New GetBh()
        b.GetCH()
    End Sub

    ''' <summary>
    ''' Fetches the proxy id on a pool thread; the reply reaches setProxy on the UI thread through
    ''' Px_ReProXY.
    ''' </summary>
    Private Sub Proxy()
        Dim px As New ZitieControl.Proxy()
        AddHandler px.ReProXY, AddressOf Px_ReProXY
        ThreadPool.QueueUserWorkItem(AddressOf px.Id)
    End Sub

    Private Sub Px_ReProXY(s As String)
        Dim getData As New ProHandler(AddressOf setProxy)
        Dispatcher.Invoke(getData, s)
    End Sub

    ''' <summary>
    ''' Strips CR and LF from the reply and stores the id on Page, the wx dialog and Comm; the
    ''' donate dialog later reads Comm.Proxy.
    ''' </summary>
    Private Sub setProxy(s As String)
        s = s.Replace(vbCr, "").Replace(vbLf, "")
        Page.SaleId = s
        wx.Proxy = s
        Comm.Proxy = s
    End Sub

    ''' <summary>
    ''' Menu commands from the window base. CopyR's dialog can end the program through ReAction's
    ''' "END".
    ''' </summary>
    Private Sub MainWindow_PowerEve(s As String) Handles Me.PowerEve
        Select Case s
            Case "CopyR"
                Dim CR As New CopyRight
                AddHandler CR.ReAction, AddressOf ReAction
                CR.ShowDialog()

            Case "Weixin"
                RemoveHandler wx.ReAction, AddressOf ReAction
                AddHandler wx.ReAction, AddressOf ReAction
                wx.ShowDialog()
            Case "UpLog"
                Dim UpL As New UpLog
                UpL.ShowDialog()
            Case "Donate"
                Dim don As New donate
                don.ProxyId = Comm.Proxy

                don.ShowDialog()
        End Select
    End Sub

    ''' <summary>
    ''' "END" terminates the process. "WxClose" re-fetches user info so bind or VIP changes made in
    ''' the dialog are applied.
    ''' </summary>
    Private Sub ReAction(ByVal a As String)
        Select Case a
            Case "END"
                End
            Case "WxClose"
                GetUid()
        End Select
    End Sub

    Private Sub CellSet_Reaction(t As String, s As Double)
        Page.ModiCell(s)
    End Sub

    ''' <summary>
    ''' Posts Action=Version together with Para.MyVer to Para.Server on a dedicated thread; the
    ''' reply reaches post_ReGet on that thread.
    ''' </summary>
    Private Sub VerSion()
        Dim Li As New List(Of KeyValuePair(Of String, String))
        Li.Add(New KeyValuePair(Of String, String)("Action", "Version"))
        Li.Add(New KeyValuePair(Of String, String)("Over", Para.MyVer))
        Dim post As New HttpPost(Para.Server, Li)
        AddHandler post.ReGet, AddressOf post_ReGet
        Dim th As New Thread(AddressOf post.Send)
        th.Start()


    End Sub

    ''' <summary>
    ''' A numeric reply greater than Para.MyVer launches the updater and ends the program: a reply
    ''' of "12" with MyVer 11 updates. A non-numeric reply makes CInt throw, which is caught, and
    ''' nothing happens.
    ''' </summary>
    Private Sub post_ReGet(s As String)
        Try
            If CInt(s) > Para.MyVer Then
                Trace.WriteLine("ServerHigh")
                '新版升级
                Process.Start(AppDomain.CurrentDomain.BaseDirectory & Para.Upexe)
                End
            Else
                Trace.WriteLine("ServerLow")

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The value read is delivered to RwIni_ReIni with the key "Base_ShowMSG", i.e. section and key
    ''' joined by an underscore.
    ''' </summary>
    Private Sub Getini()
        RwIni.isection = "Base"
        RwIni.iKey = "ShowMSG"
        RwIni.ReadIni()
    End Sub

    Private Sub RwIni_ReIni(ByVal A As String, ByVal S As String)
        Select Case A
            Case "Base_ShowMSG"
                Select Case S
                    Case "True"
                    Case Else
                        Dim CR As New CopyRight
                        CR.ShowDialog()
                End Select
        End Select
    End Sub


    ''' <summary>
    ''' The list is stored on both Page and Newp, so saved files keep the background; the redraw is
    ''' deferred to idle.
    ''' </summary>
    Private Sub Bgwin_ReBG(bl As List(Of Bgpic))
        '给打印页传数据
        Page.Bli = bl
        Newp.Pic = bl
        Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub()
                                                                             Page.ModiBg()
                                                                         End Sub))
    End Sub

    ''' <summary>
    ''' "TXT" updates Newp.Padding and Page.Weiyi. "GRID" updates only Page.LTG, leaving Newp.LTG as
    ''' loaded.
    ''' </summary>
    Private Sub Awin_MoveVal(ByVal t As String, xy As Point)
        Select Case t
            Case "TXT"
                '将段首移动设置保存到模板内
                Newp.Padding = New Thickness(xy.X, xy.Y, 0, 0)
                Page.Weiyi = New Thickness(xy.X, xy.Y, 0, 0) '保存文字缩进的位置
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetWeiyi()))
                                             End Sub)
            Case "GRID"
                Page.LTG = xy
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetLTG()))
                                             End Sub)
        End Select
    End Sub

    Private Sub SetWeiyi()
        Page.ModiWeiyi()
    End Sub

    Private Sub SetLTG()
        Page.ModiLTG()
    End Sub

    ''' <summary>
    ''' Sets Page's size back to the base Newp.Fsize, not the size scaled by the WSPC slider.
    ''' </summary>
    Private Sub Fwin_ReFont(f As FontFamily)
        Newp.Font = f
        Page.Font = f
        Page.Fsize = Newp.Fsize
        Page.ModiFont()
    End Sub

    ''' <summary>
    ''' The new base size is stored in Newp and applied to Page unscaled.
    ''' </summary>
    Private Sub Fwin_ReFsize(s As Integer)
        Newp.Fsize = CInt(s)
        Page.Fsize = Newp.Fsize
        Page.ModiFont()
    End Sub

    ''' <summary>
    ''' Print orientation is passed as 0 for "纵向" and 1 for any other value.
    ''' </summary>
    Private Sub Pwin_ReAct(ByVal a As String, n As Integer)
        Select Case a
            Case "save"
                Page.SavePanel(n)
            Case "Print"
                Page.PrintPanel(n, IIf(Newp.Pfx = "纵向", 0, 1))
            Case "pDpi"
                Page.Pdpi = n
        End Select
    End Sub


    ''' <summary>
    ''' The dialog is hidden before saving starts.
    ''' </summary>
    Private Sub Sc_ReAct(ByVal a As String, Id As Integer)
        Select Case a
            Case "pDpi"
                Page.Pdpi = Id
            Case "savePNG"
                Sc.Hide()
                Page.SavePanel(0)
            Case "savePDF"
                Sc.Hide()
                Page.SavePdf()
        End Select
    End Sub

    Private Sub Sig_ReFoot(ByVal a As String)
        Select Case a
            Case "Change"
                Page.ModFoot()
            Case "ELogo"
                Page.ModiLogo()
        End Select
    End Sub

    ''' <summary>
    ''' Newp.Content must be set before PageNum, which reads it. Errors are only logged to Tlog.
    ''' </summary>
    Private Sub Win_ReCon(s As String)
        Try
            Newp.Content = s
            PageNum()
            Page.Content = s
            Page.ModiCon()
        Catch ex As Exception
            Tlog.WriteLine(Now & vbTab & "Main_Recon" & vbTab & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' When started with a file path, deserialises that file into a new Page model and loads it
    ''' like "Open" does; errors are shown in a message box.
    ''' </summary>
    Private Sub Sopen()
        Try
            If Para.StartPath <> "" Then
                Dim ReadPj As New MyJson With {.Obj = Newp, .Path = Para.StartPath}
                Dim D_tmp As FenmetraPanel.Page = JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(ReadPj.ReadJsonD)
                Index_ReAction(D_tmp)
            End If
        Catch ex As Exception

            MsgBox(ex.Message.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' s is kept scaled by 300 in Ajcs and applied to Page scaled by the cell size. For example, s
    ''' = (0.1, -0.05) with Csize 80x80 gives ModiXY(8, -4) and Ajcs (30, -15).
    ''' </summary>
    Private Sub Ajc_ReAdjustC_XY(ByVal s As Point)
        '存储下来然后绘制搭配
        Ajcs.X = s.X * 300
        Ajcs.Y = s.Y * 300
        Page.ModiXY(New Point(s.X * Newp.Csize.Width, s.Y * Newp.Csize.Height))
    End Sub

    Private Sub DigeColor_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub UpDown_ReAction(A As String)
        Wait.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Toolbar commands. Commands that need a loaded template first check that Index is hidden.
    ''' </summary>
    Private Sub pageCtr_ReAction(Act As String)
        Select Case Act
            Case "New"
                Index.Visibility = Windows.Visibility.Visible
            Case "Open"
                Dim Neo As New Microsoft.Win32.OpenFileDialog
                Neo.Filter = "易字帖文件(*.Ezt)|*.ezt"
                If Neo.ShowDialog() = True Then
                    Dim d_fn As String = Neo.FileName
                    Dim ReadPj As New MyJson With {.Obj = Newp, .Path = d_fn}
                    Dim D_tmp As FenmetraPanel.Page = JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(ReadPj.ReadJsonD)
                    Index_ReAction(D_tmp)
                End If
            Case "Font"
                If Index.Visibility = Windows.Visibility.Hidden Then
                    Fwin.Show()
                Else
                    MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing)
                End If
            Case "Align"
                If Index.Visibility = Windows.Visibility.Hidden Then
                    Adjust.Visibility = Windows.Visibility.Visible
                Else
                    MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing)
                End If
            Case "ColorSet"
                If Index.Visibility = Windows.Visibility.Hidden Then
                    Cojust.Visibility = Windows.Visibility.Visible
                Else
                    MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing)
                End If
            Case "GridSet"
                If Index.Visibility = Windows.Visibility.Hidden Then
                    Dgjust.Visibility = Windows.Visibility.Visible
                Else
                    MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing)
                End If
            Case "Print"
                If Index.Visibility = Windows.Visibility.Hidden Then
                    Pwin.Show()
                    GetUid()
                Else
                    MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing)
                End If
            Case "Save"
                ' Uses "not Visible" rather than "Hidden", so a Collapsed Index also counts as a
                ' loaded template.
                If Index.Visibility <> Windows.Visibility.Visible Then

                    Dim Neo As New Microsoft.Win32.SaveFileDialog
                    Neo.Filter = "易字帖文件(*.Ezt)|*.ezt"
                    Neo.AddExtension = True
                    Neo.RestoreDirectory = True
                    If Neo.ShowDialog() = True Then
                        Dim d_fn As String = Neo.FileName.ToString
                        ' For drag pages the content is read back from Page before serialising
                        ' Newp.
                        If Newp.Type = "Drag" Then
                            Newp.Content = Page.GetCon()
                            MsgBox(Newp.Content)
                        End If
                        Dim writeJson As New MyJson With {.Obj = Newp, .Path = d_fn}
                        writeJson.SaveJsonDes()
                    End If

                Else
                    MessageBoxY.Warning("请先选择模板，然后进行保存", 600, Nothing)
                End If


            Case "RowAdd"
                ' RowAdd and RowLess change XYN.Width, while ColAdd and ColLess change XYN.Height,
                ' by one each; "Drag" templates are excluded.
                If Newp.Type = "Drag" Then
                    MsgBox("此功能对当前模块无效")
                    Return
                End If
                Newp.XYN = New Size(Newp.XYN.Width() + 1, Newp.XYN.Height())
                Page.ModiXySize(Newp.XYN)

            Case "RowLess"
                If Newp.Type = "Drag" Then
                    MsgBox("此功能对当前模块无效")
                    Return
                End If
                Newp.XYN = New Size(Newp.XYN.Width() - 1, Newp.XYN.Height())

                Page.ModiXySize(Newp.XYN)

            Case "ColAdd"
                If Newp.Type = "Drag" Then
                    MsgBox("此功能对当前模块无效")
                    Return
                End If
                Newp.XYN = New Size(Newp.XYN.Width(), Newp.XYN.Height() + 1)

                Page.ModiXySize(Newp.XYN)

            Case "ColLess"
                If Newp.Type = "Drag" Then
                    MsgBox("此功能对当前模块无效")
                    Return
                End If
                Newp.XYN = New Size(Newp.XYN.Width(), Newp.XYN.Height() - 1)

                Page.ModiXySize(Newp.XYN)

            Case "AjC"
                Dim rg As New AdJustChar With {.Name = Newp.Dige}
                With rg
                    ' Uses the same 300 scale as Ajc_ReAdjustC_XY: Fsize 40 with Csize width 80
                    ' gives 150.
                    .Fsize = (Newp.Fsize * 300) / Newp.Csize.Width
                    .FontF = Newp.Font
                    AddHandler .ReAdjustC_XY, AddressOf Ajc_ReAdjustC_XY
                    .ShowDialog()

                End With
            Case "AjG"
                Awin.Show()
            Case "AjL"
                CellSet.OSize = Newp.Csize
                CellSet.ShowDialog()
            Case "CoG"
                Dim pk As New Cpick
                AddHandler pk.ReColor, AddressOf Pick_ReColor
                pk.ShowDialog()
            Case "CoT"
                Dim pk As New Cpick
                AddHandler pk.ReColor, AddressOf Pick_T_ReColor
                pk.ShowDialog()
            Case "HideAj"
                Adjust.Visibility = Windows.Visibility.Hidden
            Case "HideCj"
                Cojust.Visibility = Windows.Visibility.Hidden
            Case "HideGj"
                Dgjust.Visibility = Windows.Visibility.Hidden
            ' A fractional Pagecount is rounded up, and drag templates use DragPc. Nothing happens
            ' on the last page: NowPage 3 of 3 stays.
            Case "Npage"
                Dim pn As Integer = Int(Pctrl.NowPage)
                Dim pc As Integer = Int(Pctrl.Pagecount) + IIf((Pctrl.Pagecount - Int(Pctrl.Pagecount)) > 0, 1, 0)
                If Newp.Type = "Drag" Then
                    pc = DragPc
                End If
                If pn >= pc Then
                    Return
                End If
                pn = pn + 1
                GotoPage(pn)
            ' Going back stops at page 1.
            Case "Ppage"
                Dim pn As Integer = Int(Pctrl.NowPage)
                If pn <= 1 Then
                    Return
                End If
                pn = pn - 1
                GotoPage(pn)
            Case "Fpage"
                GotoPage(1)
            ' Jumps to the last page, taken from DragPc for drag templates.
            Case "Lpage"
                Dim pc As Integer = Pctrl.Pagecount
                If Newp.Type = "Drag" Then
                    pc = DragPc
                End If
                GotoPage(pc)
            Case "Generate"
                If Index.Visibility = Windows.Visibility.Hidden Then
                    Sc.ShowDialog()
                Else
                    MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' The colour string from the picker is converted by ColorFn.C2Rgb; CoG sets Page.Bcolor and
    ''' CoT sets Page.Tcolor.
    ''' </summary>
    Private Sub Pick_ReColor(ByVal c As String)
        Page.Bcolor = New SolidColorBrush(ColorFn.C2Rgb(c))
    End Sub

    Private Sub Pick_T_ReColor(ByVal c As String)
        Page.Tcolor = New SolidColorBrush(ColorFn.C2Rgb(c))
    End Sub

    ''' <summary>
    ''' Same single-subscription pattern as the ShowWx cases in PageLi_ReAction.
    ''' </summary>
    Private Sub VipBtn_Click(sender As Object, e As RoutedEventArgs)
        wx.Type = "Vip"

        RemoveHandler wx.ReAction, AddressOf ReAction
        AddHandler wx.ReAction, AddressOf ReAction
        wx.ShowDialog()
    End Sub

    Private Sub BindBtn_Click(sender As Object, e As RoutedEventArgs)
        wx.Type = "Bind"
        RemoveHandler wx.ReAction, AddressOf ReAction
        AddHandler wx.ReAction, AddressOf ReAction
        wx.ShowDialog()
    End Sub

    ''' <summary>
    ''' Page reports the drag page count n and current page i. They are cached for PageNum and
    ''' navigation and pushed to the controller.
    ''' </summary>
    Private Sub Page_RePage(n As Integer, i As Integer)
        DragPc = n
        DragPn = i
        Trace.WriteLine("MainWindow>RePage>>>")
        Pctrl.Pagecount = DragPc
        Pctrl.NowPage = DragPn
        Page.ModiPcount(DragPc)
    End Sub
End Class
