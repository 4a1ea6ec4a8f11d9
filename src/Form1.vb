''' <summary>
''' Main launcher form: each button handler closes and then shows one or more other forms through
''' their default instances, so a click reopens that form instead of only bringing an already open
''' copy forward. Button9 opens seven forms in a fixed order, and the form itself moves to the
''' screen origin when it loads.
''' </summary>
Public Class Form1


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Closing a shown default instance disposes it, so the following Show gets a newly created
        ' form.
        Form11.Close()
        Form11.Show()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Form21.Close()
        Form21.Show()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Form31.Close()
        Form31.Show()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Form41.Close()
        Form41.Show()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Form51.Close()
        Form51.Show()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Form61.Close()
        Form61.Show()
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Form71.Close()
        Form71.Show()
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click


        ' The forms are shown from Form74 down to Form14, so Form14 is shown last and usually ends
        ' up on top.
        Form74.Close()
        Form74.Show()
        Form64.Close()
        Form64.Show()
        Form54.Close()
        Form54.Show()
        Form44.Close()
        Form44.Show()
        Form34.Close()
        Form34.Show()
        Form24.Close()
        Form24.Show()
        Form14.Close()
        Form14.Show()

    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click

        Form75.Close()
        Form75.Show()

    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Setting Top and Left to 0 puts the form at the top-left corner of the primary screen.
        Me.Top = 0
        Me.Left = 0

    End Sub


End Class
