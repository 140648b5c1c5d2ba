Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Data.SqlClient

Partial Public Class ZhuChuang
    ''' <summary>
    ''' Holds the code read from the local settings under the key WLM. If that is empty,
    ''' ShengChenWLM may fill it from the server counter instead. It stays empty when neither step
    ''' yields a value.
    ''' </summary>
    Dim WangLuoMa As String = ""
    ''' <summary>
    ''' qumaxwlm, Updatecj and qubanbenxx all use this connection string, and each opens and closes
    ''' its own connection with it.
    ''' </summary>
    Dim myCnn As String = "Server=db-server.example;Initial Catalog=YOUR_DATABASE;" + _
                          "User ID=YOUR_USER_ID;password=YOUR_PASSWORD"  '定义myCnn 连接字符串
    ''' <summary>
    ''' All 24 cards share this brush as their resting background: DaoRuFJ assigns it at creation
    ''' and gridfjML restores it when the pointer leaves a card.
    ''' </summary>
    Dim MyImageBrushfjbj As New ImageBrush
    ''' <summary>
    ''' gridfjME swaps this brush onto the card under the pointer.
    ''' </summary>
    Dim MyImageBrushcsbj As New ImageBrush
    ''' <summary>
    ''' Both click handlers overwrite this before passing it to Process.Start, so this initial value
    ''' is never opened by itself.
    ''' </summary>
    Dim LianJieStr As String = "http://www.vendor-site.example/gb/software/JinChuFangZhongYi.msi"
    ''' <summary>
    ''' DaoRuFJ fills fjmc_alist, fjfy_alist, fjzz_alist, fjzc_alist and fangjialist in the same
    ''' loop, so index i in each of them refers to the same card. The name label's Tag holds the
    ''' record number of the record shown on that card.
    ''' </summary>
    Dim fjmc_alist As New ArrayList '列表内的方剂名称数组
    Dim fjfy_alist As New ArrayList '列表内的方剂来源数组
    Dim fjzz_alist As New ArrayList '列表内的方剂主治
    Dim fjzc_alist As New ArrayList '列表内的方剂组成
    ''' <summary>
    ''' Card grids indexed 0 to 23. gridfjMLBD uses IndexOf on this list to turn a clicked card back
    ''' into the shared index.
    ''' </summary>
    Dim fangjialist As New ArrayList '方剂列表数组
    ''' <summary>
    ''' Ordered column-0 values produced by the last search. XsChaXunJG pages through this list
    ''' while cxzt is 1.
    ''' </summary>
    Dim cxjg_alist As New ArrayList '查询结果指标数组
    ''' <summary>
    ''' qsind to zzind is the inclusive slot range, 0 to 23, so there are 24 cards. This matches the
    ''' 8 rows by 3 columns that DaoRuFJ adds to the outer grid.
    ''' </summary>
    Dim qsind As Integer = 0 '起始指标
    Dim zzind As Integer = 23 '终止指标
    ''' <summary>
    ''' Card i shows entry i + yejiange. For example, on the third page yejiange is 48, so card 5
    ''' shows entry 53.
    ''' </summary>
    Dim yejiange As Integer = 0 '当前页第一个方剂的序号，每翻一页加减24，0代表在第一页
    Dim jpxd_alist As New ArrayList '绝拼相等
    Dim jpxs_alist As New ArrayList '绝拼相似
    Dim qpxd_alist As New ArrayList '全拼相等
    Dim qpxs_alist As New ArrayList '全拼相似
    ''' <summary>
    ''' The paging handlers use this flag to pick their list: 0 pages datavfj directly, and 1 pages
    ''' cxjg_alist through XsChaXunJG.
    ''' </summary>
    Dim cxzt As Integer = 0 '0代表查看全部，1代表查询状态
    Dim jingque_alist As New ArrayList '记载着方剂系统编号的精确查询
    Dim mohu_alist As New ArrayList '记载着方剂系统编号的模糊查询
    Dim Keshi_alist As New ArrayList '根据科室
    ''' <summary>
    ''' While this is 1, every TextChanged search handler returns at once. QingKongTxt raises it
    ''' while it blanks the boxes so that the clearing itself starts no searches.
    ''' </summary>
    Dim gbtxtsr As Integer = 0 '别的文本输入后，清空其它文本时用来关闭查询时间效果（关闭：1，打开：0）
    Dim fjlx_alist As New ArrayList '方剂类型检索数组
    Dim bhyw_alist As New ArrayList '包含药物检索数组
    Dim txtfjfy_alist As New ArrayList '检索方剂来源的数组
    ''' <summary>
    ''' BuJu sits outside the Try, so the cards are still built even if Fillsj, the code check or
    ''' the thread start throws. In that case the exception text is only shown in a message box.
    ''' </summary>
    Private Sub ZhuChuang_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            Fillsj() '填充数据
            JianChaWLM() '检查网络码(注册码)
            ' The version check and possible download run on a separate thread so the database
            ' query and the file transfer do not block the window. IsBackground lets the process
            ' exit without waiting for that thread.
            Dim objthread As New System.Threading.ThreadStart(AddressOf GengXinJC)
            Dim newthread As New System.Threading.Thread(objthread)
            newthread.IsBackground = True
            newthread.Start()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        BuJu() '布局
    End Sub

#Region "检查网络码等模块"
    ''' <summary>
    ''' Delegates directly to jiachawlmstr.
    ''' </summary>
    Private Sub JianChaWLM()  '检查网络码

        jiachawlmstr()

    End Sub
    Private Sub jiachawlmstr()  '用选择检查网络码
        ' A stored code ends the check. Only when none is stored, and PanDuanWLLJ returns True, is
        ' a new one taken from the server.
        WangLuoMa = SelectOneStr("信息设置", "设置项目", "WLM", 2)
        If WangLuoMa = "" Then
            If PanDuanWLLJ() = True Then
                ShengChenWLM()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Takes the server counter's current value as this install's code, writes the value plus one
    ''' back, then stores the taken value locally. Example: the server holds "41", so WangLuoMa
    ''' becomes "41", the server gets "42" and local settings keep "41". The sentinel "ww" from
    ''' qumaxwlm means nothing could be read, so nothing changes.
    ''' </summary>
    Private Sub ShengChenWLM()   '生成网络码，自增1
        Dim wlmstrmax As String = qumaxwlm()
        If wlmstrmax <> "ww" Then
            WangLuoMa = wlmstrmax
            Dim wlmstrplus As Integer = Integer.Parse(wlmstrmax) + 1  '自增1
            Updatecj(wlmstrplus.ToString)   '将自增1写回数据库中
            BCWLMtoACCESS(wlmstrmax) '将vbcode保存在Access中 
        End If
    End Sub
    Private Sub BCWLMtoACCESS(wlmstr As String) '将vbcode存入Access中
        ' The value and the key WLM are packed into one string split by "^", in the same order as
        ' the comma-separated column list. The key matches the one jiachawlmstr reads back.
        UpdateRow("信息设置", "设置内容1,设置项目", wlmstr & "^WLM", "^")
    End Sub
    ''' <summary>
    ''' Returns "ww" when no row is read or the query throws, and "" when the column is NULL.
    ''' Otherwise it returns the stored string. If several rows match, the last one read wins.
    ''' </summary>
    Private Function qumaxwlm() As String  '取出数据库中的ww
        Dim projectstr As String = "ww"
        Try
            Dim nowCnn As New SqlConnection(myCnn)
            Dim mysqlcom As New SqlCommand
            mysqlcom.Connection = nowCnn
            mysqlcom.CommandText = "select 公用值 from 金处方中医公用 where 项名称=@xmc"
            mysqlcom.Parameters.AddWithValue("@xmc", "妙用方剂安装量")
            nowCnn.Open()
            Dim dr As SqlDataReader = mysqlcom.ExecuteReader
            Do While dr.Read = True
                Try
                    ' A failure on one row, such as a non-string column making GetString throw, is
                    ' swallowed by the inner Try, and projectstr keeps its previous value.
                    If dr.IsDBNull(0) = True Then
                        projectstr = ""
                    Else
                        projectstr = dr.GetString(0)
                    End If
                Catch

                End Try

            Loop
            nowCnn.Close()
            nowCnn.Dispose()
        Catch ex As Exception

        End Try
        ' Any connection or query exception is swallowed by the outer Try, so callers see only
        ' "ww" and must test for it.
        qumaxwlm = projectstr
    End Function
    ''' <summary>
    ''' Overwrites the counter row with the given value. Any failure is swallowed without notice, so
    ''' the caller cannot tell whether the write happened.
    ''' </summary>
    Private Sub Updatecj(xbm As String)  '更新数据库
        Try
            Dim nowCnn As New SqlConnection(myCnn)
            Dim mysqlcom As New SqlCommand("update 金处方中医公用 set 公用值=@mbsx where 项名称=@mbbianhao", nowCnn)
            mysqlcom.Parameters.AddWithValue("@mbsx", xbm)
            mysqlcom.Parameters.AddWithValue("@mbbianhao", "妙用方剂安装量")
            nowCnn.Open()
            mysqlcom.ExecuteNonQuery()
            nowCnn.Close()
            nowCnn.Dispose()
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Both brushes must be set up before DaoRuFJ runs, because every card takes MyImageBrushfjbj
    ''' as its background when it is created.
    ''' </summary>
    Private Sub BuJu() '布局

        MyImageBrushfjbj.ImageSource = New BitmapImage(New Uri("pack://application:,,,/TuPians/fangjibj.png", UriKind.RelativeOrAbsolute))
        MyImageBrushfjbj.AlignmentX = AlignmentX.Left
        MyImageBrushfjbj.Stretch = Stretch.Fill

        MyImageBrushcsbj.ImageSource = New BitmapImage(New Uri("pack://application:,,,/TuPians/fangjcsbj.png", UriKind.RelativeOrAbsolute))
        MyImageBrushcsbj.AlignmentX = AlignmentX.Left
        MyImageBrushcsbj.Stretch = Stretch.Fill

        DaoRuFJ()

    End Sub

    Private Sub CaiDan_MouseEnter(sender As Object, e As MouseEventArgs) Handles CaiDan.MouseEnter  '菜单元素锁定
        ' sender is typed Object, so Source is resolved late at run time. This only works on an
        ' Image-like control with Option Strict off.
        sender.Source = New BitmapImage(New Uri("pack://application:,,,/TuPians/caidan2.png", UriKind.RelativeOrAbsolute))

    End Sub

    Private Sub CaiDan_MouseLeave(sender As Object, e As MouseEventArgs) Handles CaiDan.MouseLeave '菜单元素离开
        sender.Source = New BitmapImage(New Uri("pack://application:,,,/TuPians/caidan1.png", UriKind.RelativeOrAbsolute))

    End Sub

    Private Sub XiaZai_MouseEnter(sender As Object, e As MouseEventArgs) Handles XiaZai.MouseEnter '菜单元素锁定
        sender.Source = New BitmapImage(New Uri("pack://application:,,,/TuPians/xiazai2.png", UriKind.RelativeOrAbsolute))

    End Sub

    Private Sub XiaZai_MouseLeave(sender As Object, e As MouseEventArgs) Handles XiaZai.MouseLeave '菜单元素离开
        sender.Source = New BitmapImage(New Uri("pack://application:,,,/TuPians/xiazai1.png", UriKind.RelativeOrAbsolute))

    End Sub

    ''' <summary>
    ''' Process.Start given a URL hands it to the shell, which opens it with the default handler.
    ''' </summary>
    Private Sub XiaZai_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles XiaZai.MouseLeftButtonDown     '打开链接
        LianJieStr = "http://www.vendor-site.example/gb/software/JinChuFangZhongYi.msi"
        System.Diagnostics.Process.Start(LianJieStr)
    End Sub

    Private Sub guanggao_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles guanggao.MouseLeftButtonDown
        LianJieStr = "http://www.vendor-site.example"
        System.Diagnostics.Process.Start(LianJieStr)
    End Sub


#Region "方剂页面内的元素响应特效 "
    Private Sub qbxs_MouseEnter(sender As Object, e As MouseEventArgs) Handles qbxs.MouseEnter
        ' The hover colour (219,115,39) is paired with the resting colour (25,118,190) restored on
        ' MouseLeave. Every search label uses the same pair.
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub qbxs_MouseLeave(sender As Object, e As MouseEventArgs) Handles qbxs.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub qbxs_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles qbxs.MouseLeftButtonDown
        ' Resets to the first page before leaving search mode, because ChaKanQuanBu keeps whatever
        ' offset it finds.
        yejiange = 0
        ChaKanQuanBu()
    End Sub
    Private Sub cxfjmc_MouseEnter(sender As Object, e As MouseEventArgs) Handles cxfjmc.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub cxfjmc_MouseLeave(sender As Object, e As MouseEventArgs) Handles cxfjmc.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub cxfjmc_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles cxfjmc.MouseLeftButtonDown

    End Sub

    Private Sub cxfjzz_MouseEnter(sender As Object, e As MouseEventArgs) Handles cxfjzz.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub cxfjzz_MouseLeave(sender As Object, e As MouseEventArgs) Handles cxfjzz.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub cxfjzz_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles cxfjzz.MouseLeftButtonDown

    End Sub
    Private Sub cxfjks_MouseEnter(sender As Object, e As MouseEventArgs) Handles cxfjks.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub cxfjks_MouseLeave(sender As Object, e As MouseEventArgs) Handles cxfjks.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub cxfjks_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles cxfjks.MouseLeftButtonDown

    End Sub

    Private Sub cxfjlx_MouseEnter(sender As Object, e As MouseEventArgs) Handles cxfjlx.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub cxfjlx_MouseLeave(sender As Object, e As MouseEventArgs) Handles cxfjlx.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub cxfjlx_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles cxfjlx.MouseLeftButtonDown

    End Sub
    Private Sub cxfjyw_MouseEnter(sender As Object, e As MouseEventArgs) Handles cxfjyw.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub cxfjyw_MouseLeave(sender As Object, e As MouseEventArgs) Handles cxfjyw.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub cxfjyw_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles cxfjyw.MouseLeftButtonDown

    End Sub

    Private Sub cxfjfy_MouseEnter(sender As Object, e As MouseEventArgs) Handles cxfjfy.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub cxfjfy_MouseLeave(sender As Object, e As MouseEventArgs) Handles cxfjfy.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub cxfjfy_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles cxfjfy.MouseLeftButtonDown

    End Sub


#End Region
#Region "方剂页面内的查看全部倒入方剂"
    ''' <summary>
    ''' Builds an outer grid of 3 columns by 8 rows, then 24 cards. Each card is an inner grid: the
    ''' name label goes in row 1, the source label in row 2, the indications label in row 3, and the
    ''' composition TextBlock spans rows 4 to 6. All of them sit in the wide middle column.
    ''' ChaKanQuanBu then fills the cards with the first page.
    ''' </summary>
    Private Sub DaoRuFJ()
        For n As Integer = 0 To 2
            Dim colDef As New ColumnDefinition()
            fangji.ColumnDefinitions.Add(colDef)
        Next
        For df As Integer = 0 To 7
            Dim rowDef As New RowDefinition()
            ' 200 equals the summed fixed row heights of a card (8+32+32+32+27+27+27+15), so one
            ' outer row fits exactly one card.
            rowDef.MinHeight = 200
            fangji.RowDefinitions.Add(rowDef)
        Next
        For i As Integer = qsind To zzind
            Dim fjgrid As New Grid
            fjgrid.Background = MyImageBrushfjbj
            fjgrid.Name = "f" & i.ToString
            fjgrid.MaxWidth = 260
            Dim szfj() As Double = {8, 32, 32, 32, 27, 27, 27, 15}
            For h As Integer = 0 To 7
                Dim rowdefz As New RowDefinition
                rowdefz.MinHeight = szfj(h)
                rowdefz.MaxHeight = szfj(h)
                fjgrid.RowDefinitions.Add(rowdefz)
            Next
            ' The middle column is at least 200 wide and the side columns are capped at 20, which
            ' fits within the card's MaxWidth of 260.
            Dim szlie() As Double = {15, 200, 15}
            For zu As Integer = 0 To 2
                Dim coldefz As New ColumnDefinition
                coldefz.MinWidth = szlie(zu)
                If zu <> 1 Then
                    ' The lower-case name still binds to MaxWidth because Visual Basic is
                    ' case-insensitive.
                    coldefz.maxwidth = 20
                End If

                fjgrid.ColumnDefinitions.Add(coldefz)
            Next
            Dim fjs0 As New Label
            fjs0.Name = "b" & i.ToString
            fjs0.Content = ""
            fjs0.FontSize = 20
            fjs0.VerticalAlignment = VerticalAlignment.Center
            fjs0.HorizontalAlignment = HorizontalAlignment.Center
            fjs0.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 255, 255, 255))
            Grid.SetRow(fjs0, 1)
            Grid.SetColumn(fjs0, 1)
            ' Labels are appended in creation order, so with qsind at 0 the list index equals i.
            fjmc_alist.Add(fjs0)
            fjgrid.Children.Add(fjs0)
            Dim fjs1 As New Label
            fjs1.Name = "f" & i.ToString
            fjs1.Content = ""
            fjs1.FontSize = 16


            fjs1.VerticalAlignment = VerticalAlignment.Center
            fjs1.HorizontalAlignment = HorizontalAlignment.Left
            fjs1.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
            Grid.SetRow(fjs1, 2)
            Grid.SetColumn(fjs1, 1)
            fjfy_alist.Add(fjs1)
            fjgrid.Children.Add(fjs1)

            Dim fjs2 As New Label
            fjs2.Name = "n" & i.ToString
            fjs2.Content = ""
            fjs2.FontSize = 16
            fjs2.VerticalAlignment = VerticalAlignment.Center
            fjs2.HorizontalAlignment = HorizontalAlignment.Left
            fjs2.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
            Grid.SetRow(fjs2, 3)
            Grid.SetColumn(fjs2, 1)
            fjzz_alist.Add(fjs2)
            fjgrid.Children.Add(fjs2)

            Dim fjs3 As New TextBlock
            fjs3.Name = "z" & i.ToString
            fjs3.Text = ""
            fjs3.FontSize = 16
            fjs3.LineHeight = 28
            fjs3.TextWrapping = TextWrapping.Wrap
            fjs3.VerticalAlignment = VerticalAlignment.Top
            fjs3.HorizontalAlignment = HorizontalAlignment.Left
            fjs3.Margin = New System.Windows.Thickness(4, 4, 0, 0)
            fjs3.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
            Grid.SetRow(fjs3, 4)
            ' Spanning rows 4 to 6 gives the composition 81 pixels. With a LineHeight of 28 and a
            ' top margin of 4, that is about two to three wrapped lines, which is why ChaKanQuanBu
            ' cuts the text at 29 characters.
            Grid.SetRowSpan(fjs3, 3)
            Grid.SetColumn(fjs3, 1)
            fjzc_alist.Add(fjs3)
            fjgrid.Children.Add(fjs3)

            ' Fills left to right, then top to bottom. For example, card 13 lands in column 13 Mod
            ' 3 = 1 and row 13 \ 3 = 4.
            Grid.SetColumn(fjgrid, i Mod 3)
            Grid.SetRow(fjgrid, i \ 3)   '这种用法很好
            AddHandler fjgrid.MouseEnter, New MouseEventHandler(AddressOf gridfjME)
            AddHandler fjgrid.MouseLeave, New MouseEventHandler(AddressOf gridfjML)
            AddHandler fjgrid.MouseLeftButtonDown, New MouseButtonEventHandler(AddressOf gridfjMLBD)
            fangjialist.Add(fjgrid)
            fangji.Children.Add(fjgrid)
        Next
        ChaKanQuanBu()  '将数据填充到
    End Sub
    Private Sub gridfjME(sender As Object, e As MouseEventArgs)
        ' sender is the card Grid the handler was attached to, with Background set late bound.
        sender.Background = MyImageBrushcsbj

    End Sub
    Private Sub gridfjML(sender As Object, e As MouseEventArgs)
        sender.Background = MyImageBrushfjbj

    End Sub
    Private Sub gridfjMLBD(sender As Object, e As MouseButtonEventArgs)
        ' The clicked card's position doubles as the index into fjmc_alist, whose Tag holds the
        ' record number set by the last fill. The title reuses the label text, so a long name
        ' arrives already cut to 8 characters and "…".
        Dim fjnum As Integer = fangjialist.IndexOf(sender)
        ' A new, non-modal window opens on every click. Setting Owner keeps it above this window.
        Dim fjChaKanYe As New FangJiChaKanYe
        fjChaKanYe.dqfjbh = fjmc_alist(fjnum).tag
        fjChaKanYe.Title = fjmc_alist(fjnum).Content.ToString

        fjChaKanYe.Owner = Me
        fjChaKanYe.Show()


    End Sub
#End Region

#Region "方剂页面内的查看全部和翻页方法"
    ''' <summary>
    ''' Card i shows datavfj row i + yejiange. Column 0 goes into the name label's Tag, column 4
    ''' becomes the name, column 7 the source, column 10 the indications and column 8 the
    ''' composition. Cards past the last row are hidden rather than cleared.
    ''' </summary>
    Private Sub ChaKanQuanBu()  '查看全部后时的处理方法
        cxjg_alist.Clear()  '清空数组
        cxzt = 0 '状态转换为0
        chaxjg.Content = "共 " & datavfj.Count.ToString & " 个方剂"
        Dim fjmcstr As String = ""
        Dim fjfystr As String = ""
        Dim fjzzstr As String = ""
        Dim fjzcstr As String = ""
        For i As Integer = qsind To zzind
            ' With 50 rows and yejiange 48, cards 0 and 1 show rows 48 and 49, and cards 2 to 23
            ' are hidden.
            If i + yejiange < datavfj.Count Then   '如果i+yejiange+1小于总数，那么按正常显示，否则的话，隐藏
                If fangjialist(i).Visibility = Visibility.Hidden Then
                    fangjialist(i).Visibility = Visibility.Visible
                End If
                fjmc_alist(i).Tag = datavfj.Item(i + yejiange).Item(0).ToString  '绑定方剂号
                fjmcstr = datavfj.Item(i + yejiange).Item(4).ToString

                ' Names shorter than 10 characters are shown whole. A name of 10 or more is cut to
                ' 8 characters plus "…". The source and indications fields switch at 9 characters,
                ' and the composition at 30 (kept to 29).
                If fjmcstr.Length < 10 Then '如果字符长度小于10
                    fjmc_alist(i).Content = fjmcstr
                Else
                    fjmc_alist(i).Content = fjmcstr.Substring(0, 8) & "…"
                End If
                fjfystr = datavfj.Item(i + yejiange).Item(7).ToString
                If fjfystr.Length < 9 Then
                    fjfy_alist(i).Content = "方源：" & fjfystr
                Else
                    fjfy_alist(i).Content = "方源：" & fjfystr.Substring(0, 8) & "…"
                End If

                fjzzstr = datavfj.Item(i + yejiange).Item(10).ToString
                If fjzzstr.Length < 9 Then
                    fjzz_alist(i).Content = "主治：" & fjzzstr
                Else
                    fjzz_alist(i).Content = "主治：" & fjzzstr.Substring(0, 8) & "…"
                End If

                fjzcstr = datavfj.Item(i + yejiange).Item(8).ToString
                If fjzcstr.Length < 30 Then
                    fjzc_alist(i).Text = "组成：" & fjzcstr
                Else
                    fjzc_alist(i).Text = "组成：" & fjzcstr.Substring(0, 29) & "…"
                End If

            Else
                fangjialist(i).Visibility = Visibility.Hidden

            End If
        Next
        ' Scrolls the first card into view so each new page starts at the top.
        fangjialist(0).BringIntoView()

    End Sub

    Private Sub shangyy_MouseEnter(sender As Object, e As MouseEventArgs) Handles shangyy.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub shangyy_MouseLeave(sender As Object, e As MouseEventArgs) Handles shangyy.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 255, 255, 255))

    End Sub

    Private Sub shangyy_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles shangyy.MouseLeftButtonDown
        ' Steps back 24 only if the result stays at 0 or above, so 24 goes to 0 and 0 stays put.
        ' The page is then redrawn from the list that matches cxzt.
        Select Case cxzt
            Case 0
                If yejiange - 24 >= 0 Then '已在第一页时不予翻页
                    yejiange = yejiange - 24
                    ChaKanQuanBu()
                End If

            Case 1
                If yejiange - 24 >= 0 Then '已在第一页时不予翻页
                    yejiange = yejiange - 24
                    XsChaXunJG()
                End If

        End Select
    End Sub

    Private Sub xiayy_MouseEnter(sender As Object, e As MouseEventArgs) Handles xiayy.MouseEnter
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub xiayy_MouseLeave(sender As Object, e As MouseEventArgs) Handles xiayy.MouseLeave
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 255, 255, 255))
    End Sub

    Private Sub xiayy_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles xiayy.MouseLeftButtonDown
        Select Case cxzt
            Case 0
                ' With 50 rows the offset goes 0, 24, 48. At 48 the next step would be 72, which
                ' is not below 50, so paging stops there.
                If yejiange + 24 < datavfj.Count Then '已在最后一页时不予翻页
                    yejiange = yejiange + 24
                    ChaKanQuanBu()
                End If
            Case 1
                If yejiange + 24 < cxjg_alist.Count Then '已在最后一页时不予翻页
                    yejiange = yejiange + 24
                    XsChaXunJG()
                End If

        End Select
    End Sub
#End Region

    Private Sub CaiDan_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles CaiDan.MouseLeftButtonDown  '点击菜单后的处理

        ' The menu window is non-modal. A new instance opens on each click, owned by this window.
        Dim cdck As New CaiDanChuangKou
        cdck.Owner = Me
        cdck.Show()
    End Sub

#Region "查询元素响应"
    ''' <summary>
    ''' Finds the longest text in each of columns 0 to 16 across all rows and writes it as
    ''' "index-length;" pairs into Txtfjzz. Writing there fires Txtfjzz_TextChanged, which runs a
    ''' search on that text unless gbtxtsr is 1.
    ''' </summary>
    Private Sub JISuanMaxZiChang()  '寻找最大的字符长度，方便在页面上显示，暂时不用这种方法（不好）

        Dim maxziduan(16) As Integer
        For i As Integer = 0 To 16  '初始化数组
            maxziduan(i) = 0
        Next
        For k = 0 To datavfj.Count - 1
            For fang As Integer = 0 To 16
                If datavfj(k)(fang).ToString.Length > maxziduan(fang) Then  '遍历，比较
                    maxziduan(fang) = datavfj(k)(fang).ToString.Length
                End If
            Next

        Next
        Dim ceshistr As String = ""
        For i As Integer = 0 To 16
            ceshistr = ceshistr & i.ToString & "-" & maxziduan(i).ToString & ";  "
        Next


        Txtfjzz.Text = ceshistr
    End Sub
    Private Sub Txtfjmc_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txtfjmc.GotFocus

        QingKongTxt()
    End Sub

    Private Sub Txtfjmc_KeyDown(sender As Object, e As KeyEventArgs) Handles Txtfjmc.KeyDown
        ' Enter or Down moves focus around the cycle name → indications → department → type →
        ' ingredients → source → name.
        If e.Key = Key.Return Or e.Key = Key.Down Then
            Txtfjzz.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Each row goes into at most one bucket, because the ElseIf chain stops at the first hit. The
    ''' priority is: exact match on column 5, exact match on column 6, prefix of column 5, prefix of
    ''' column 6. Results are joined in that order. Example: for input "mhw", a row whose column 5
    ''' is "mhw" lands in the first group, and one whose column 5 is "mhwz" lands in the third.
    ''' </summary>
    Private Sub Txtfjmc_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txtfjmc.TextChanged
        If gbtxtsr = 1 Then '当往别的文本中输入后进行到这里可以直接返回
            Return
        End If
        jpxd_alist.Clear()  '绝拼相等
        jpxs_alist.Clear()  '绝拼相似
        qpxd_alist.Clear()   '全拼相等
        qpxs_alist.Clear()     '全拼相似
        cxjg_alist.Clear()
        '将文本内容相关的查询出来
        '总体上的方法是，先将文本内容清除头尾空格后，如果不是仅含有空格的话，那么就进行查询
        '先把绝拼相等的放入数组，然后是全拼相等的，然后是绝拼相似的，
        '然后是全拼相似的

        Dim txtnr As String = sender.Text.Trim()
        Dim jpstr As String = ""
        Dim qpstr As String = ""
        Dim xs As String = ""
        ' For blank input the lists stay cleared, but search mode is still switched on below.
        ' XsChaXunJG then reports 0 matches and hides every card instead of going back to the full
        ' list.
        If txtnr = "" Then '如果是个空白str，那么就不进行查询
        Else
            For j As Integer = 0 To datavfj.Count - 1  '遍历方剂数组
                jpstr = datavfj.Item(j).Item(5).ToString  '绝拼
                qpstr = datavfj.Item(j).Item(6).ToString  '全拼
                xs = datavfj.Item(j).Item(0).ToString    '方剂号
                If jpstr = txtnr Then
                    jpxd_alist.Add(xs)  '相等的话，就把它加到相等的数组里
                ElseIf qpstr = txtnr Then
                    qpxd_alist.Add(xs)  '相等的话，就把它加到相等的数组里
                ElseIf jpstr.StartsWith(txtnr, StringComparison.Ordinal) Then  '就像是有一个原则，凡是精准的，不可以被其它比较模糊的所替代
                    jpxs_alist.Add(xs)  '相似的话，就把它加到相似的数组里
                ElseIf qpstr.StartsWith(txtnr, StringComparison.Ordinal) Then
                    qpxs_alist.Add(xs)  '相似的话，就把它加到相似的数组里
                End If

            Next
            If jpxd_alist.Count > 0 Then  '对于相等的，只要绝拼和全拼不同时相等，两者取1就可以了
                For i As Integer = 0 To jpxd_alist.Count - 1
                    cxjg_alist.Add(jpxd_alist(i))
                Next
            End If
            If qpxd_alist.Count > 0 Then
                For i As Integer = 0 To qpxd_alist.Count - 1
                    cxjg_alist.Add(qpxd_alist(i))
                Next
            End If
            If jpxs_alist.Count > 0 Then
                For i As Integer = 0 To jpxs_alist.Count - 1
                    cxjg_alist.Add(jpxs_alist(i))
                Next
            End If
            If qpxs_alist.Count > 0 Then
                For i As Integer = 0 To qpxs_alist.Count - 1
                    cxjg_alist.Add(qpxs_alist(i))
                Next
            End If
        End If

        cxzt = 1
        yejiange = 0 '将页面跳到第一页
        XsChaXunJG()

    End Sub

    ''' <summary>
    ''' Each collected column-0 value is looked up again by Find on the 方剂系统编号 sort key. This relies
    ''' on column 0 holding that same key, since every search handler collects column 0. Setting
    ''' Sort reorders the view, so later full-list pages in ChaKanQuanBu follow that order.
    ''' </summary>
    Private Sub XsChaXunJG() '查询结果的显示
        chaxjg.Content = "共" & cxjg_alist.Count.ToString & " 个方剂符合条件"
        Dim fjmcstr As String = ""
        Dim fjfystr As String = ""
        Dim fjzzstr As String = ""
        Dim fjzcstr As String = ""
        Dim fjhang As Integer = -1
        For i = qsind To zzind 'i代表0到23的数字
            If i + yejiange < cxjg_alist.Count Then  '如果i+yejiange+1小于总数，那么按正常显示，否则的话，隐藏
                If fangjialist(i).Visibility = Visibility.Hidden Then '如果可以正常显示的话，就使它可见
                    fangjialist(i).Visibility = Visibility.Visible
                End If
                datavfj.Sort = "方剂系统编号"  '将数组排序
                ' Find returns the position in the sorted view, or -1 if the key is absent.
                fjhang = datavfj.Find(cxjg_alist(i + yejiange).ToString)  '查找系统编号 
                fjmc_alist(i).Tag = datavfj.Item(fjhang).Item(0).ToString  '绑定方剂号
                fjmcstr = datavfj.Item(fjhang).Item(4).ToString

                If fjmcstr.Length < 10 Then '如果字符长度小于10
                    fjmc_alist(i).Content = fjmcstr
                Else
                    fjmc_alist(i).Content = fjmcstr.Substring(0, 8) & "…"
                End If
                fjfystr = datavfj.Item(fjhang).Item(7).ToString
                If fjfystr.Length < 9 Then
                    fjfy_alist(i).Content = "方源：" & fjfystr
                Else
                    fjfy_alist(i).Content = "方源：" & fjfystr.Substring(0, 8) & "…"
                End If

                fjzzstr = datavfj.Item(fjhang).Item(10).ToString
                If fjzzstr.Length < 9 Then
                    fjzz_alist(i).Content = "主治：" & fjzzstr
                Else
                    fjzz_alist(i).Content = "主治：" & fjzzstr.Substring(0, 8) & "…"
                End If

                fjzcstr = datavfj.Item(fjhang).Item(8).ToString
                If fjzcstr.Length < 30 Then
                    fjzc_alist(i).Text = "组成：" & fjzcstr
                Else
                    fjzc_alist(i).Text = "组成：" & fjzcstr.Substring(0, 29) & "…"
                End If
            Else
                fangjialist(i).Visibility = Visibility.Hidden

            End If
        Next
        fangjialist(0).BringIntoView()
    End Sub


    Private Sub Txtfjzz_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txtfjzz.GotFocus
        QingKongTxt()
    End Sub

    Private Sub Txtfjzz_KeyDown(sender As Object, e As KeyEventArgs) Handles Txtfjzz.KeyDown
        If e.Key = Key.Return Or e.Key = Key.Down Then
            Txtfjks.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Substring search in column 12 first. Rows without a match there are checked in column 10,
    ''' and column-12 matches are listed ahead of column-10 ones. A row matching both appears only
    ''' once, in the first group.
    ''' </summary>
    Private Sub Txtfjzz_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txtfjzz.TextChanged
        If gbtxtsr = 1 Then '当往别的文本中输入后进行到这里可以直接返回
            Return
        End If
        jingque_alist.Clear()   '精确查找方剂主治
        mohu_alist.Clear()        '模糊查找方剂主治
        cxjg_alist.Clear()    ' 最终汇集查找结果
        '将文本内容相关的查询出来
        '总体上的方法是，先将文本内容清除头尾空格后，如果不是仅含有空格的话，那么就进行查询

        Dim txtnr As String = sender.Text.Trim()
        Dim bzstr As String = ""
        Dim zzstr As String = ""
        Dim xs As String = ""
        If txtnr = "" Then '如果是个空白str，那么就不进行查询
        Else
            For j As Integer = 0 To datavfj.Count - 1  '遍历方剂数组
                bzstr = datavfj.Item(j).Item(12).ToString  '方剂病症 
                zzstr = datavfj.Item(j).Item(10).ToString  '方剂主治 
                xs = datavfj.Item(j).Item(0).ToString    '方剂号
                If bzstr.IndexOf(txtnr) >= 0 Then
                    jingque_alist.Add(xs)  '如果字符包含，那么把它加到精准数组中
                ElseIf zzstr.IndexOf(txtnr) >= 0 Then
                    mohu_alist.Add(xs)  '如果包含的话，那么加入到模糊查询中
                End If

            Next
            If jingque_alist.Count > 0 Then
                For i As Integer = 0 To jingque_alist.Count - 1
                    cxjg_alist.Add(jingque_alist(i))
                Next
            End If
            If mohu_alist.Count > 0 Then
                For i As Integer = 0 To mohu_alist.Count - 1
                    cxjg_alist.Add(mohu_alist(i))
                Next
            End If
        End If
        cxzt = 1
        yejiange = 0 '将页面跳到第一页
        XsChaXunJG()
    End Sub
    Private Sub QingKongTxt() '单一检索时，每个文本获取焦点就清空其它文本
        ' Only in single-search mode, when RBone is checked, are the other boxes blanked. In the
        ' other mode each box keeps its text, but every handler replaces cxjg_alist with its own
        ' results, so the most recently edited box decides what is shown.
        If RBone.IsChecked = True Then '如果模式是单一检索模式的话，那么每一个文本开始获取焦点时，就清空其它的文本。
            gbtxtsr = 1
            Txtfjmc.Text = ""
            Txtfjzz.Text = ""
            Txtfjks.Text = ""
            Txtfjlx.Text = ""
            Txtfjyw.Text = ""
            Txtfjfy.Text = ""
            ' Reset after all six assignments, so a later keystroke in any box searches normally
            ' again.
            gbtxtsr = 0

        End If
    End Sub
    Private Sub Txtfjks_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txtfjks.GotFocus
        QingKongTxt()

    End Sub

    Private Sub Txtfjks_KeyDown(sender As Object, e As KeyEventArgs) Handles Txtfjks.KeyDown
        If e.Key = Key.Return Or e.Key = Key.Down Then
            Txtfjlx.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Substring search in column 13 only.
    ''' </summary>
    Private Sub Txtfjks_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txtfjks.TextChanged
        If gbtxtsr = 1 Then '当往别的文本中输入后进行到这里可以直接返回
            Return
        End If
        Keshi_alist.Clear()
        cxjg_alist.Clear()    ' 最终汇集查找结果
        '将文本内容相关的查询出来
        '总体上的方法是，先将文本内容清除头尾空格后，如果不是仅含有空格的话，那么就进行查询

        Dim txtnr As String = sender.Text.Trim()
        Dim ksstr As String = ""
        Dim xs As String = ""
        If txtnr = "" Then '如果是个空白str，那么就不进行查询
        Else
            For j As Integer = 0 To datavfj.Count - 1  '遍历方剂数组
                ksstr = datavfj.Item(j).Item(13).ToString  '方剂科室 
                xs = datavfj.Item(j).Item(0).ToString    '方剂号

                If ksstr.IndexOf(txtnr) >= 0 Then
                    Keshi_alist.Add(xs)  '如果字符包含，那么把它加到精准数组中
                End If

            Next
            If Keshi_alist.Count > 0 Then
                For i As Integer = 0 To Keshi_alist.Count - 1
                    cxjg_alist.Add(Keshi_alist(i))
                Next
            End If
        End If
        cxzt = 1
        yejiange = 0 '将页面跳到第一页
        XsChaXunJG()

    End Sub

    Private Sub Txtfjfy_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txtfjfy.GotFocus
        QingKongTxt()
    End Sub

    Private Sub Txtfjlx_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txtfjlx.GotFocus
        QingKongTxt()
    End Sub

    Private Sub Txtfjyw_GotFocus(sender As Object, e As RoutedEventArgs) Handles Txtfjyw.GotFocus
        QingKongTxt()
    End Sub

    Private Sub Txtfjlx_KeyDown(sender As Object, e As KeyEventArgs) Handles Txtfjlx.KeyDown
        If e.Key = Key.Return Or e.Key = Key.Down Then
            Txtfjyw.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Substring search in column 14 only.
    ''' </summary>
    Private Sub Txtfjlx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txtfjlx.TextChanged
        If gbtxtsr = 1 Then '当往别的文本中输入后进行到这里可以直接返回
            Return
        End If
        fjlx_alist.Clear()
        cxjg_alist.Clear()    ' 最终汇集查找结果
        '将文本内容相关的查询出来
        '总体上的方法是，先将文本内容清除头尾空格后，如果不是仅含有空格的话，那么就进行查询

        Dim txtnr As String = sender.Text.Trim()
        Dim lxstr As String = ""
        Dim xs As String = ""
        If txtnr = "" Then '如果是个空白str，那么就不进行查询
        Else
            For j As Integer = 0 To datavfj.Count - 1  '遍历方剂数组
                xs = datavfj.Item(j).Item(0).ToString    '方剂号
                lxstr = datavfj.Item(j).Item(14).ToString  '方剂类型
                If lxstr.IndexOf(txtnr) >= 0 Then
                    fjlx_alist.Add(xs)  '如果字符包含，那么把它加到精准数组中
                End If

            Next
            If fjlx_alist.Count > 0 Then
                For i As Integer = 0 To fjlx_alist.Count - 1
                    cxjg_alist.Add(fjlx_alist(i))
                Next
            End If
        End If
        cxzt = 1
        yejiange = 0 '将页面跳到第一页
        XsChaXunJG()
    End Sub

    Private Sub Txtfjyw_KeyDown(sender As Object, e As KeyEventArgs) Handles Txtfjyw.KeyDown
        If e.Key = Key.Return Or e.Key = Key.Down Then
            Txtfjfy.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Full-width commas become ASCII before splitting, and a row qualifies only when every term
    ''' occurs in column 8. Example: "当归，川芎" becomes two terms, and a row needs both. A trailing
    ''' comma adds an empty term, which IndexOf always finds at 0, so "当归," behaves like "当归".
    ''' </summary>
    Private Sub Txtfjyw_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txtfjyw.TextChanged
        If gbtxtsr = 1 Then '当往别的文本中输入后进行到这里可以直接返回
            Return
        End If
        bhyw_alist.Clear()
        cxjg_alist.Clear()    ' 最终汇集查找结果
        '将文本内容相关的查询出来
        '总体上的方法是，先将文本内容清除头尾空格后，如果不是仅含有空格的话，那么就进行查询

        Dim txtnr As String = sender.Text.Trim()
        Dim hszjs As Integer
        Dim zcstr As String = ""
        Dim xs As String = ""
        hszjs = 0
        If txtnr = "" Then '如果是个空白str，那么就不进行查询
        Else
            txtnr = txtnr.Replace("，", ",")
            Dim ywsz() = txtnr.Split(",")  '将字符串切割成数组

            For j As Integer = 0 To datavfj.Count - 1  '遍历方剂数组
                xs = datavfj.Item(j).Item(0).ToString    '方剂号
                zcstr = datavfj.Item(j).Item(8).ToString  '药物组成 
                hszjs = 0 '每次都将集数设置为0
                For k As Integer = 0 To ywsz.Count - 1   '遍历字符数组
                    If zcstr.IndexOf(ywsz(k)) >= 0 Then  '如果能查到此项的话
                        hszjs = hszjs + 1
                    End If
                Next
                If hszjs = ywsz.Count Then  '如果所含有的等于关键词的总数的话，就可以加入方剂中
                    bhyw_alist.Add(xs)
                End If
            Next

            If bhyw_alist.Count > 0 Then
                For i As Integer = 0 To bhyw_alist.Count - 1
                    cxjg_alist.Add(bhyw_alist(i))
                Next
            End If
        End If
        cxzt = 1
        yejiange = 0 '将页面跳到第一页
        XsChaXunJG()

    End Sub


    Private Sub Txtfjfy_KeyDown(sender As Object, e As KeyEventArgs) Handles Txtfjfy.KeyDown
        If e.Key = Key.Return Or e.Key = Key.Down Then
            Txtfjmc.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Substring search in column 7 only.
    ''' </summary>
    Private Sub Txtfjfy_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Txtfjfy.TextChanged
        If gbtxtsr = 1 Then '当往别的文本中输入后进行到这里可以直接返回
            Return
        End If
        txtfjfy_alist.Clear()
        cxjg_alist.Clear()    ' 最终汇集查找结果
        '将文本内容相关的查询出来
        '总体上的方法是，先将文本内容清除头尾空格后，如果不是仅含有空格的话，那么就进行查询

        Dim txtnr As String = sender.Text.Trim()
        Dim fystr As String = ""
        Dim xs As String = ""
        If txtnr = "" Then '如果是个空白str，那么就不进行查询
        Else
            For j As Integer = 0 To datavfj.Count - 1  '遍历方剂数组
                xs = datavfj.Item(j).Item(0).ToString    '方剂号
                fystr = datavfj.Item(j).Item(7).ToString  '方剂来源
                If fystr.IndexOf(txtnr) >= 0 Then
                    txtfjfy_alist.Add(xs)  '如果字符包含，那么把它加到精准数组中
                End If

            Next
            If txtfjfy_alist.Count > 0 Then
                For i As Integer = 0 To txtfjfy_alist.Count - 1
                    cxjg_alist.Add(txtfjfy_alist(i))
                Next
            End If
        End If
        cxzt = 1
        yejiange = 0 '将页面跳到第一页
        XsChaXunJG()
    End Sub

#End Region

#Region "打开窗口后，验证安装包版本，安装包大小信息并下载程序"
    ''' <summary>
    ''' Holds the server value between GengXinJC and BaoCunBBXXtoAccess, so the local copy is
    ''' written only after a download completes.
    ''' </summary>
    Dim bbxxstr As String = ""
    ''' <summary>
    ''' The server value has the form size, "V", version, for example "12345V2". Any value that is
    ''' non-empty, not "ww" and differs from the stored one starts the check. The size part is
    ''' written to a text file, and the download runs unless an existing file already has that exact
    ''' byte length. In that case nothing is saved, so the same comparison repeats on every start.
    ''' </summary>
    Private Sub GengXinJC()  '在打开窗口后更新安装包，此安装包是此程序附带的安装包
        '只存本版本的大小和版本信息
        '先将保存的信息与数据库信息比对，只要不相等，那么就下载此程序,考虑到了首次，文件不存在，用户删除文件的情况
        '此程序将检测文件是否存在，要检查文件的大小
        '下载的过程中，一定要存放在其它目录中
        Dim bcqbbxx As String = SelectOneStr("信息设置", "设置项目", "BANBENXX", 2)
        bbxxstr = ""
        ' Without a network interface the query is skipped, bbxxstr stays "" and the check ends.
        If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable Then
            bbxxstr = qubanbenxx()
        End If
        If bbxxstr <> "" And bbxxstr <> "ww" AndAlso bbxxstr <> bcqbbxx Then  '发现新版，也排除其中一个数据到了一半，此时终止了软件情况。
            '下载完成后才写入版本信息，这样只要下载不成功，那么重新运行软件时就会重新启动下载
            Dim zdwjdaxiaopath As String = "linshi\wjdaxiao.txt"
            ' Only element 0, the size, is used here. It is compared as text against the file
            ' length, so "12345" matches a file of 12345 bytes.
            Dim bbxxsz() = bbxxstr.Split("V")  ' bbxxsz(0)是大小；bbxxsz(1)是版本号
            '创建文件夹
            If IO.Directory.Exists("linshi") = False Then
                ' Relative paths resolve against the process's current working directory, not
                ' necessarily the executable's folder.
                IO.Directory.CreateDirectory("linshi")
            End If
            IO.File.WriteAllText(zdwjdaxiaopath, bbxxsz(0))
            Dim banbenautopath As String = "linshi\妙用方剂V2.exe"
            '判断磁盘上
            Dim wjxinxi As System.IO.FileInfo
            If IO.File.Exists(banbenautopath) Then
                wjxinxi = New System.IO.FileInfo(banbenautopath)
                If wjxinxi.Length.ToString <> bbxxsz(0) Then
                    webclientDownLoadwj()
                End If
            Else
                webclientDownLoadwj()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Downloads synchronously on the background thread, overwriting the same target path. Any
    ''' failure is swallowed, so the version is not saved and the next launch retries.
    ''' </summary>
    Private Sub webclientDownLoadwj()

        Dim pach As String = "https://www.vendor-download.example/gb/software/妙用方剂V2.exe"
        Dim fname As String = "linshi\妙用方剂V2.exe"
        Dim myWebClient As New System.Net.WebClient()
        Try
            myWebClient.DownloadFile(pach, fname)
            BaoCunBBXXtoAccess()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub BaoCunBBXXtoAccess() '保存版本信息到数据库中

        ' Repeats the guard from GengXinJC because this method reads the shared field directly.
        If bbxxstr <> "" And bbxxstr <> "ww" Then
            UpdateRow("信息设置", "设置内容1,设置项目", bbxxstr & "^BANBENXX", "^")
        End If

    End Sub
    ''' <summary>
    ''' Same read pattern as qumaxwlm: "ww" when nothing is read or the query fails, and "" for
    ''' NULL. Here, however, errors are also shown in a message box.
    ''' </summary>
    Private Function qubanbenxx() As String '取版本信息，如果取的信息是""，那么就采用现在的版本信息覆盖原版本信息
        Dim projectstr As String = "ww"
        Try
            ' Using disposes the connection even when the query throws, and the explicit Close
            ' inside it only ends it earlier.
            Using nowCnn As New SqlConnection(myCnn)
                Dim mysqlcom As New SqlCommand
                mysqlcom.Connection = nowCnn
                mysqlcom.CommandText = "select 公用值 from 金处方中医公用 where 项名称=@xmc"
                mysqlcom.Parameters.AddWithValue("@xmc", "妙用方剂版本及大小")
                nowCnn.Open()
                Dim dr As SqlDataReader = mysqlcom.ExecuteReader
                Do While dr.Read = True
                    Try
                        If dr.IsDBNull(0) = True Then
                            projectstr = ""
                        Else
                            projectstr = dr.GetString(0)
                        End If

                    Catch
                    End Try
                Loop
                nowCnn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        qubanbenxx = projectstr
    End Function

#End Region
    
End Class
