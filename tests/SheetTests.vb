''' <summary>
''' This test checks the question and answer sheets of each topic. Button8 before any problem raises
''' the error message and opens neither sheet. After Button1, Button8 opens FormN2 and FormN3, which
''' both copy the topic's six problems. The answer line of every cell stays empty on the question
''' sheet and holds ink on the answer sheet. Both sheets use a bold body font until RadioButton2 is
''' chosen and Button8 reopens them. Closing the topic form disposes both sheets.
''' </summary>
Public Class SheetTests
    Inherits UiTest

    ''' <summary>The answer line of cell k in a sheet's 610 x 908 preview, right of its label.</summary>
    Private Shared Function AnswerLine(k As Integer) As Rectangle
        ' Cells 1 to 3 fill the left column and 4 to 6 the right, and layout units are scaled to
        ' the preview. For k = 5, xx = 653 and yy = 645, which gives the rectangle (400, 580, 206,
        ' 21).
        Dim xx = If(k <= 3, 0, 653), yy = ((k - 1) Mod 3) * 645
        Return New Rectangle(CInt((200 + xx) * 610 / 1300), CInt((592 + yy) * 908 / 1935), CInt(440 * 610 / 1300), CInt(44 * 908 / 1935))
    End Function

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(5)>
    <InlineData(6)>
    <InlineData(7)>
    Public Sub SameSixProblemsGoOnBothSheetsAndTheAnswersOnlyOnTheAnswerSheet(n As Integer)
        Dim f = FormOf(n, 1)
        f.Show()
        Assert.Equal("エラー:問題が選ばれていません。", MessageOf(Sub() Part(f, "Button8").PerformClick()))
        Assert.False(IsOpen("Form" & n & "2") OrElse IsOpen("Form" & n & "3"))

        Part(f, "Button1").PerformClick()
        Part(f, "Button8").PerformClick()
        Dim q = FormOf(n, 2), a = FormOf(n, 3)
        Assert.True(q.Visible AndAlso a.Visible)
        For p = 1 To 6
            Assert.Equal(f.mondai(p), q.mondai(p))
            Assert.Equal(f.mondai(p), a.mondai(p))
            Assert.Equal(0, Ink(Part(q, "PictureBox1").Image, AnswerLine(p)))
            Assert.True(Ink(Part(a, "PictureBox1").Image, AnswerLine(p)) > 0, $"answer {p}")
        Next
        Assert.True(Ink(Part(q, "PictureBox1").Image) > 0)
        Assert.True(Ink(Part(a, "PictureBox1").Image) > Ink(Part(q, "PictureBox1").Image))
        Assert.True(BodyFont(q).Bold AndAlso BodyFont(a).Bold)

        Part(f, "RadioButton2").Checked = True
        Part(f, "Button8").PerformClick()
        q = FormOf(n, 2)
        a = FormOf(n, 3)
        Assert.False(BodyFont(q).Bold OrElse BodyFont(a).Bold)

        f.Close()
        Assert.True(q.IsDisposed AndAlso a.IsDisposed)
    End Sub
End Class
