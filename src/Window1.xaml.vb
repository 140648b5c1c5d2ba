' Splash window: loading starts a 500 ms DispatcherTimer, and on its tenth tick, about five
' seconds in, the timer stops, ZhuChuang opens and this window closes.
Imports System.Windows.Threading
Partial Public Class hanyinye
    Dim n As Integer = 0

    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded
        JiShi()
    End Sub

    Private Sub JiShi()
        Dim dts As DispatcherTimer = New DispatcherTimer()
        dts.Interval = TimeSpan.FromMilliseconds(500)
        AddHandler dts.Tick, AddressOf TimercsT

        dts.Start()
    End Sub

    Private Sub TimercsT(ByVal sender As Object, ByVal e As EventArgs)
        n += 1
        If n > 9 Then
            sender.Stop()
            Dim 主窗口 As New ZhuChuang
            主窗口.Show()
            Me.Close()
        End If

    End Sub

End Class
