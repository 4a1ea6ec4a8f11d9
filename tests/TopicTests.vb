''' <summary>
''' For each topic form, Button1 to Button6 make six problems of type k and set monnum to k. Each
''' problem must be nonblank and have a nonblank answer in monkotas slot p + 20 or p + 30. The six
''' texts must differ. PictureBox1 must be drawn while PictureBox3 stays blank until Button7 draws
''' the answers. Button7 is also pressed once before any problem exists, and that click must not
''' fail.
''' </summary>
Public Class TopicTests
    Inherits UiTest

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(5)>
    <InlineData(6)>
    <InlineData(7)>
    Public Sub EachTypeMakesSixDifferentProblemsAndAnswerDrawsThem(n As Integer)
        Dim f = FormOf(n, 1)
        f.Show()
        Dim buttons As Button() = {Part(f, "Button1"), Part(f, "Button2"), Part(f, "Button3"), Part(f, "Button4"), Part(f, "Button5"), Part(f, "Button6")}
        ' The answer button before any problem has been made must not fail.
        Part(f, "Button7").PerformClick()
        For k = 1 To 6
            buttons(k - 1).PerformClick()
            Assert.Equal(k, f.monnum)
            Dim texts As New HashSet(Of String)
            For p = 1 To 6
                Assert.False(String.IsNullOrWhiteSpace(f.mondai(p)), $"type {k} place {p}")
                Assert.False(String.IsNullOrWhiteSpace(f.monkotas(p + 20) & f.monkotas(p + 30)), $"type {k} place {p} answer")
                texts.Add(f.mondai(p))
            Next
            Assert.Equal(6, texts.Count)
            Assert.True(Ink(Part(f, "PictureBox1").Image) > 0)
            Assert.Equal(0, Ink(Part(f, "PictureBox3").Image))
            Part(f, "Button7").PerformClick()
            Assert.True(Ink(Part(f, "PictureBox3").Image) > 0, $"type {k} answer panel")
        Next
    End Sub
End Class
