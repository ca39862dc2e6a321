''' <summary>
''' Re-asserts TopMost every five seconds from Timer1 to keep the form above other windows.
''' </summary>
Public Class UserForm1

    Private Sub UserForm1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '5秒間隔でタイマーを発生させる
        Timer1.Interval = 5000
        'タイマーをスタート
        Timer1.Start()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Toggling resets and re-applies the topmost state.
        TopMost = True
        TopMost = False
        TopMost = True

    End Sub
End Class
