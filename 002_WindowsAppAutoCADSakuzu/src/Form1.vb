''' <summary>
''' Runs Textwork.GetMain on a new Textwork each time Button1 is clicked.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim tw As New Textwork
        tw.GetMain()
    End Sub

End Class
