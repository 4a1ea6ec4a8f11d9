Public Class Form55
    ''' <summary>
    ''' The chosen problems, stored as Form51.monK stores its batch: field m of place p sits at
    ''' index p + 10*(m - 1). Form57 copies indexes 1-100 from here.
    ''' </summary>
    Public moniti(140) As Integer, monkotas(100), mondai(120) As String, monnum As Integer
    Public za(100) As String

    ''' <summary>
    ''' Makes one problem of the chosen type for each of the six places, each differing from the
    ''' places before it, and opens the answer sheet Form57 for them.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim cb() As ComboBox = {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox6}
        For p As Integer = 0 To 5
            If cb(p).SelectedIndex < 0 Then
                MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Next
        ' A hidden Form51 generates the problems, so the topic window keeps its own batch.
        Dim f As New Form51
        Dim kantin As Boolean
        For p As Integer = 1 To 6
            Do
                kantin = False
                Select Case cb(p - 1).SelectedIndex + 1
                    Case 1 : f.Monq11()
                    Case 2 : f.Monq12()
                    Case 3 : f.Monq13()
                    Case 4 : f.Monq14()
                    Case 5 : f.Monq15()
                    Case 6 : f.Monq16()
                End Select
                For ii As Integer = 1 To p - 1
                    If f.monst(1) = mondai(ii) Then
                        kantin = True
                    End If
                Next
            Loop While kantin = True
            For m As Integer = 1 To 8
                mondai(p + 10 * (m - 1)) = f.monst(m)
                monkotas(p + 10 * (m - 1)) = f.mkota(m)
            Next
            For m As Integer = 1 To 14
                moniti(p + 10 * (m - 1)) = f.itist(m)
            Next
        Next
        f.Dispose()
        ' Closing before Show replaces an open sheet with a new default instance.
        Form57.Close()
        Form57.Show()
    End Sub
End Class
