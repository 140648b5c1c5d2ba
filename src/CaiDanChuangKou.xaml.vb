Partial Public Class CaiDanChuangKou
    ''' <summary>
    ''' Hover colour for tuichu; the leave handler below restores the normal colour.
    ''' </summary>
    Private Sub tuichu_MouseEnter(sender As Object, e As MouseEventArgs) Handles tuichu.MouseEnter
        ' Late-bound: sender is Object, so a sender without Foreground fails at run time.
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 219, 115, 39))
    End Sub

    Private Sub tuichu_MouseLeave(sender As Object, e As MouseEventArgs) Handles tuichu.MouseLeave
        ' Restores the blue that FangJiChaKanYe uses for its field titles.
        sender.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
    End Sub

    Private Sub tuichu_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles tuichu.MouseLeftButtonDown  '关闭主窗口，退出程序
        ' Closing Owner ends the program, so Owner must be set before this menu is shown.
        Me.Owner.Close()
    End Sub
End Class
