Public Class Form64
    ''' <summary>
    ''' The six types side by side: cell k (types 1-3 in the left column, 4-6 in the right one)
    ''' holds the 600 x 600 problem area of a hidden Form61, scaled to 300 x 300.
    ''' </summary>
    Public canvas As New Bitmap(600, 900)
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' Each type is drawn by its own hidden Form61, so the topic window the user sees keeps the
    ''' problem it shows.
    ''' </summary>
    Private Sub Form64_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        gc.FillRectangle(Brushes.White, 0, 0, canvas.Width, canvas.Height)
        For k As Integer = 1 To 6
            Dim f As New Form61
            Select Case k
                Case 1 : f.mon1()
                Case 2 : f.mon2()
                Case 3 : f.mon3()
                Case 4 : f.mon4()
                Case 5 : f.mon5()
                Case 6 : f.mon6()
            End Select
            gc.DrawImage(f.PictureBox1.Image, New Rectangle(((k - 1) \ 3) * 300, ((k - 1) Mod 3) * 300, 300, 300), New Rectangle(0, 0, 600, 600), GraphicsUnit.Pixel)
            f.Dispose()
        Next
        ' Divider between the two columns.
        gc.DrawLine(Pens.Black, 300, 0, 300, 900)
        PictureBox1.Image = canvas
    End Sub
End Class
