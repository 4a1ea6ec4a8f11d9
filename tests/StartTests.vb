<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    Private Class App
        Inherits _2年連立文章印刷.My.MyApplication
        Public Function Main() As Form
            OnCreateMainForm()
            Return MainForm
        End Function
    End Class

    <Fact>
    Public Sub StartMakesForm1TheMainForm()
        Dim f = New App().Main()
        Assert.Same(_2年連立文章印刷.My.MyProject.Forms.Form1, f)
        f.Show()
        _2年連立文章印刷.My.MyProject.Forms.Form1.Button2.PerformClick()
        Assert.True(_2年連立文章印刷.My.MyProject.Forms.Form21.Visible)
        f.Close()
    End Sub
End Class
