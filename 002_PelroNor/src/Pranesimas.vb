''' <summary>
''' A self-closing notice: on load it places itself near the primary screen's centre and starts a
''' timer whose first tick closes it.
''' </summary>
Public Class Pranesimas
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        Me.Close()
    End Sub
    Private Sub Pranesimas_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim screenHeight As Integer = Screen.PrimaryScreen.Bounds.Height
        Dim screenWidth As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim startHeight As Integer = CInt((screenHeight / 2) - (Me.Height / 2))
        Dim startWidth As Integer = CInt((screenWidth / 2) - (Me.Width / 2))
        ' This is shifted 150 pixels up and left of the centre, e.g. a 1080-high screen and
        ' 200-high form gives 440, then 290.
        Me.SetDesktopLocation(startWidth - 150, startHeight - 150)
        Timer1.Start()
    End Sub
End Class
