Partial Public Class FangJiChaKanYe
    ''' <summary>
    ''' Must be set before Loaded fires; a number with no matching row leaves the panel empty.
    ''' </summary>
    Public dqfjbh As String = "" '当前方剂系统编号

    Private Sub FangJiChaKanYe_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Rows.Find needs a primary key on table 0; the tests find rows there by 方剂系统编号.
        Dim fjrow As DataRow = SJDset.Tables(0).Rows.Find(dqfjbh)  '按主键查找方剂
        If fjrow Is Nothing Then
            Return
        End If
        ' Display order; each name must be a column of that table, or fjrow(lm) throws.
        Dim lieming() As String = {"方剂名", "方源", "组成", "功用", "主治", "禁忌", "病症索引", "科室", "分类", "二级分类"}
        For Each lm As String In lieming
            Dim btlabel As New Label  '标题
            btlabel.Content = lm & "："
            btlabel.FontSize = 16
            btlabel.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 25, 118, 190))
            fjnr.Children.Add(btlabel)
            Dim nrtext As New TextBlock  '内容
            ' A DBNull field prints as an empty string.
            nrtext.Text = fjrow(lm).ToString
            nrtext.FontSize = 16
            nrtext.TextWrapping = TextWrapping.Wrap
            nrtext.Margin = New System.Windows.Thickness(10, 0, 0, 8)
            fjnr.Children.Add(nrtext)
        Next
    End Sub
End Class
