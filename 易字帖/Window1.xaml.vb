' A test window for writing-grid styles and pinyin data. One button steps through the named grid
' styles, draws each one in TestPbox and saves PGrid as a PNG. Other buttons queue work on pool
' threads: parsing a pinyin CSV, decrypting a data file and looking up a hanzi. The events from
' that work are raised off the UI thread, so handlers go through the Dispatcher before touching
' ShowStr.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls


Partial Public Class Window1
    Public Delegate Sub TempHandler(ByVal s As String)
    ''' <summary>
    ''' Cn counts clicks and picks a name from Li, Pd supplies the grid for that name, and NewStr
    ''' and Hl collect the pinyin table built by Txt_MyEvent.
    ''' </summary>
    Dim Cn As Integer = 0
    Dim Pd As New FenmetraPanel.PathDige(New Size(300, 300))
    Dim Li As New List(Of String)
    Dim Hl As New CyvoTo.HanYinLibrary
    Dim NewStr As String = ""
    Public Sub New()

        ' 此调用是 InitializeComponent 所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub Window1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Path数组
        Li.Add("黄金格")
        Li.Add("八卦格")
        Li.Add("八卦1")
        Li.Add("八卦2")
        Li.Add("八卦3")

        Li.Add("九宫格")
        Li.Add("井字格")
        Li.Add("虚宫格")
        Li.Add("小米格")

        Li.Add("方圆格")
        Li.Add("方圆1")
        Li.Add("方圆2")
        Li.Add("方圆3")
        Li.Add("方圆4")
        Li.Add("方圆5")
        Li.Add("方圆6")
        Li.Add("方圆7")

        Li.Add("回字格")
        Li.Add("回字1")
        Li.Add("回字2")
        Li.Add("回字3")
        Li.Add("回字4")
        Li.Add("回字5")

        Li.Add("菱形格")
        Li.Add("菱形1")
        Li.Add("菱形2")
        Li.Add("菱形3")

        Li.Add("钻石格")
        Li.Add("钻石1")
        Li.Add("钻石2")
        Li.Add("钻石3")

        Li.Add("米字格")
        Li.Add("米格1")
        Li.Add("米格2")
        Li.Add("米格3")

        Li.Add("田字格")
        Li.Add("田格2")
        Li.Add("四线三格")

        Li.Add("拼音中心")
        Li.Add("拼音约束")
        Li.Add("拼音界限")

        Li.Add("八眸格")


        ' The sample string is made of the characters RePlaceD emits, shown in the first family of
        ' the bundled font file.
        ShowStr.Content = "`____1234567890-=~!@#$%^&*()+"
        Dim Arr As ICollection(Of FontFamily) = Fonts.GetFontFamilies(AppDomain.CurrentDomain.BaseDirectory() + "Fonts\拼音-练字.ttf")
        ShowStr.FontFamily = Arr(0)
    End Sub


    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        ' Cn is incremented before indexing, so the first click shows Li(1) "八卦格", and the 42nd
        ' click wraps to index 0.
        Cn += 1
        Pd.Name = Li(Cn Mod Li.Count)
        Dim Xa As FenmetraPanel.XArr
        Xa = Pd.Li
        ' Names longer than three characters get no border: "四线三格" gives thickness 0, and "黄金格"
        ' gives 1.
        If (Pd.Name).Length > 3 Then
            TestPbox.BorderThickness = New Thickness(0)
        Else
            TestPbox.BorderThickness = New Thickness(1)
        End If
        Pname.Content = Pd.Name
        TestPbox.Dige = Xa.Shi
        TestPbox.Xuge = Xa.Xu
        ' PGrid is rendered at 96 dpi to a PNG under 临时文件, named after the style.
        Dim GB As New FenmetraPanel.GridToBmp()
        GB.RenderVisaulToBitmap(AppDomain.CurrentDomain.BaseDirectory() + "\临时文件\" + Pd.Name + ".png ", PGrid, 96)
    End Sub

    Private Sub TestPbox_PreviewMouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)

    End Sub

    Private Sub TestPbox_PreviewMouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs)

    End Sub
    ''' <summary>
    ''' Returns 16 points at distance R from the centre of S for the arguments 11.25, 33.75 …
    ''' 348.75; X uses Sin, Y uses Cos, and each point is traced.
    ''' </summary>
    Private Function Point16(ByVal S As Size, ByVal R As Double) As List(Of Point)
        Dim ReL As New List(Of Point)
        Trace.WriteLine("输出坐标系")
        For i As Integer = 0 To 15
            Dim Pt As New Point
            Pt.X = S.Width / 2 + CyvoTo.Triangle.Sin(11.25 + i * 22.5) * R
            Pt.Y = S.Height / 2 + CyvoTo.Triangle.Cos(11.25 + i * 22.5) * R
            Trace.WriteLine(i & "::::::" & Pt.X & "," & Pt.Y)
            ReL.Add(Pt)
        Next
        Return ReL
    End Function


    Private Sub Excel_Click(sender As Object, e As RoutedEventArgs)
        Dim path As String = "D:\VS2017\WPF\易字帖\易字帖\bin\Release\py1.csv"

        Dim txt As New CyvoTo.Text(path)
        txt._ThSleep = 1
        AddHandler txt.MyEvent, AddressOf Txt_MyEvent
        ' GetByL runs on a pool thread, so Txt_MyEvent is raised off the UI thread.
        System.Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                   txt.GetByL()
                                               End Sub)

    End Sub
    Private Sub t_Re(ByVal a As String, ByVal s As String)
        Dim mHandler As New TempHandler(AddressOf ShowRe)
        If a = "Run" Then
            MyBase.Dispatcher.Invoke(mHandler, s)
        Else
            MsgBox("完成")
        End If

    End Sub
    Private Sub ShowRe(ByVal s As String)
        ShowStr.Content = s
    End Sub
    ''' <summary>
    ''' Each line holds a hanzi, then "hanzi:" and comma-separated pinyin. For "数:shù,shǔ" it adds
    ''' an entry with both readings to Hl and appends "数,sh*,sh&amp;" and a line break to NewStr;
    ''' empty pieces are skipped.
    ''' </summary>
    Private Sub Txt_MyEvent(ByVal a As String, ByVal s As String)
        Dim Sh As String = Mid(s, 1, 1)
        Dim T2 As Array = Strings.Split(s.Replace(Sh & ":", ""), ",")
        Dim Hy As New CyvoTo.HanYinEntry
        Hy.Hz = Sh
        NewStr = NewStr & Sh

        For i As Integer = 0 To UBound(T2)
            If Len(T2(i)) > 0 Then
                Hy.Py.Add(T2(i))
                Dim Sp As String = T2(i)
                Sp = RePlaceD(Sp)
                NewStr = NewStr & "," & Sp
            End If
        Next
        NewStr = NewStr & vbCrLf
        Hl.Li.Add(Hy)
        ' "RunList" events only echo non-empty lines; any other value writes all of NewStr to
        ' HzPy.txt. Neither NewStr nor Hl is reset, so both keep every line received since the
        ' window opened.
        If a = "RunList" Then
            If s.Length > 0 Then
                Dim mHandler As New TempHandler(AddressOf ShowRe)
                MyBase.Dispatcher.Invoke(mHandler, s)
                Return
            End If
        Else
            Dim TXT As New CyvoTo.Text
            Dim ss As String = "D:\VS2017\WPF\易字帖\易字帖\bin\Release\HzPy.txt"
            TXT.CreatNewFile(ss, NewStr)

            MsgBox("整理完成")


        End If


    End Sub


    ''' <summary>
    ''' Maps each tone-marked vowel to one ASCII character: ā á ǎ à become 1–4, ō ó ǒ ò become 5–8,
    ''' ē é ě è become 9 0 - =, the i, u and ü series become shifted digits, and a plain ü becomes
    ''' v, so "lǜ" gives "l+".
    ''' </summary>
    Private Function RePlaceD(ByVal s As String) As String
        s = s.Replace("ā", "1").Replace("á", "2").Replace("ǎ", "3").Replace("à", "4")
        s = s.Replace("ō", "5").Replace("ó", "6").Replace("ǒ", "7").Replace("ò", "8")
        s = s.Replace("ē", "9").Replace("é", "0").Replace("ě", "-").Replace("è", "=")
        s = s.Replace("ī", "!").Replace("í", "@").Replace("ǐ", "#").Replace("ì", "$")
        s = s.Replace("ū", "%").Replace("ú", "^").Replace("ǔ", "&").Replace("ù", "*")
        s = s.Replace("ǖ", "(").Replace("ǘ", ")").Replace("ǚ", "_").Replace("ǜ", "+")
        s = s.Replace("ü", "v")
        Return s
    End Function

    ''' <summary>
    ''' Receives the decrypted text, shows its length and saves it to py2.txt.
    ''' </summary>
    Private Sub Des_ReturnStr(ByVal s As String)
        MsgBox(s.Length)
        Dim TXT As New CyvoTo.Text
        Dim ss As String = "D:\VS2017\WPF\易字帖\易字帖\bin\Release\py2.txt"
        TXT.CreatNewFile(ss, s)
        MsgBox("OOK")
    End Sub

    Private Sub ReadDes_Click(sender As Object, e As RoutedEventArgs)
        Dim ss As String = "D:\VS2017\WPF\易字帖\易字帖\bin\Release\hzpy.dll"
        Dim Tx As New CyvoTo.DesDecryptor("", ss)
        Tx.TheKey = "YOUR_DES_KEY"
        AddHandler Tx.ReturnStr, AddressOf Des_ReturnStr
        System.Threading.ThreadPool.QueueUserWorkItem(Sub() Tx.ReadStr())

    End Sub

    Private Sub ReadCSV_Click(sender As Object, e As RoutedEventArgs)
        ' Looks up "数" on a pool thread, and HzPy_ReHP shows the hanzi of the entry that comes
        ' back.
        Dim Hz As New FenmetraPanel.HanziPinyin
        Hz.Schar = "数"
        AddHandler Hz.ReHP, AddressOf HzPy_ReHP
        System.Threading.ThreadPool.QueueUserWorkItem(Sub() Hz.Search())

    End Sub

    Private Sub TxtMyEvent(ByVal a As String, ByVal s As String)
        MsgBox(s.Length)

        Dim arr As Array = Strings.Split(s, vbCrLf)
        For i As Integer = 0 To UBound(arr)

        Next
    End Sub

    Private Sub HzPy_ReHP(ByVal hp As CyvoTo.HanYinEntry)

        MsgBox(hp.Hz)
    End Sub

    ''' <summary>
    ''' Reapplies the font from Window1_Loaded on every text change.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim Arr As ICollection(Of FontFamily) = Fonts.GetFontFamilies(AppDomain.CurrentDomain.BaseDirectory() + "Fonts\拼音-练字.ttf")
        ShowStr.FontFamily = Arr(0)
    End Sub
End Class
