<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    ''' <summary>
    ''' The subclass reaches the protected OnCreateMainForm and MainForm, so startup runs without
    ''' starting a message loop.
    ''' </summary>
    Private Class App
        Inherits _2年連立文章印刷.My.MyApplication
        Public Function Main() As Form
            OnCreateMainForm()
            Return MainForm
        End Function
    End Class

    <Fact>
    Public Sub StartMakesForm1TheMainFormAndItsButtonsOpenTheTopics()
        Dim menu = New App().Main()
        ' Startup must choose the default instance of Form1 as the main form.
        Assert.Same(Forms.Form1, menu)
        menu.Show()
        Dim buttons = {Forms.Form1.Button1, Forms.Form1.Button2, Forms.Form1.Button3, Forms.Form1.Button4, Forms.Form1.Button5, Forms.Form1.Button6, Forms.Form1.Button7}
        For Each b In buttons
            b.PerformClick()
        Next
        Dim topics As Form() = {Forms.Form11, Forms.Form21, Forms.Form31, Forms.Form41, Forms.Form51, Forms.Form61, Forms.Form71}
        ' Each of the seven menu buttons must have opened its topic form, and each is closed
        ' afterwards.
        For Each f In topics
            Assert.True(f.Visible, f.Name)
            f.Close()
        Next
        menu.Close()
    End Sub
End Class
