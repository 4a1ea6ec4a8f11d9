Imports System.Linq
Public Class ShowTests
    Inherits UiTest

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(5)>
    <InlineData(6)>
    <InlineData(7)>
    Public Sub ShowDrawsAllSixTypesAndTheTopicKeepsItsProblem(n As Integer)
        Dim f = FormOf(n, 1)
        f.Show()
        ' Button3 makes type 3, and the picture is copied so that it can be compared after the
        ' show form opens.
        Part(f, "Button3").PerformClick()
        Dim texts = Enumerable.Range(1, 6).Select(Function(p) CStr(f.mondai(p))).ToList()
        Dim shown As New Bitmap(CType(Part(f, "PictureBox1").Image, Image))

        Part(f, "Button11").PerformClick()
        Dim s = FormOf(n, 4)
        Assert.True(s.Visible)
        For k = 0 To 5
            ' The show form lays six 290-pixel cells in two columns of three, with k \ 3 picking
            ' the column. Each cell must hold ink.
            Assert.True(Ink(Part(s, "PictureBox1").Image, New Rectangle((k \ 3) * 300 + 5, (k Mod 3) * 300 + 5, 290, 290)) > 0, $"cell {k + 1}")
        Next
        ' Opening the show form must leave the topic's type, its texts and its picture as they
        ' were.
        Assert.Equal(3, f.monnum)
        Assert.Equal(texts, Enumerable.Range(1, 6).Select(Function(p) CStr(f.mondai(p))).ToList())
        Dim now As New Bitmap(CType(Part(f, "PictureBox1").Image, Image))
        ' Every third pixel in each direction is compared, which keeps the loop short.
        For y = 0 To shown.Height - 1 Step 3
            For x = 0 To shown.Width - 1 Step 3
                Assert.Equal(shown.GetPixel(x, y), now.GetPixel(x, y))
            Next
        Next
    End Sub

    <Fact>
    Public Sub MenuShowOpensAllSevenTopics()
        Forms.Form1.Show()
        ' Button9 on the menu must open the show form FormN4 of each of the seven topics.
        Forms.Form1.Button9.PerformClick()
        For n = 1 To 7
            Assert.True(IsOpen("Form" & n & "4"), "Form" & n & "4")
        Next
    End Sub
End Class
