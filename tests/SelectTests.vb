Imports System.Linq
Imports System.Text.RegularExpressions

Public Class SelectTests
    Inherits UiTest

    ''' <summary>
    ''' These are 1-based type numbers for places 1 to 6, and a combo takes the number minus one as
    ''' its index. Place 1 gets type 6 at index 5.
    ''' </summary>
    Private Shared ReadOnly Order As Integer() = {6, 4, 2, 5, 3, 1}

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(5)>
    <InlineData(6)>
    <InlineData(7)>
    Public Sub ChosenTypesGoToTheAnswerSheetAndAnEmptyPlaceOpensNothing(n As Integer)
        Dim f = FormOf(n, 1)
        f.Show()
        ' On topic form n, Button9 opens its selection form FormN5.
        Part(f, "Button9").PerformClick()
        Dim s = FormOf(n, 5)
        Assert.True(s.Visible)
        For p = 1 To 5
            Part(s, "ComboBox" & p).SelectedIndex = Order(p - 1) - 1
        Next
        ' Only five of the six places are filled, so Button1 must raise the error message and
        ' leave FormN7 closed.
        Assert.Equal("エラー:問題が選ばれていません。", MessageOf(Sub() Part(s, "Button1").PerformClick()))
        Assert.False(IsOpen("Form" & n & "7"))

        ' The sixth place gets type 1 (index 0), and RadioButton2 picks the plain body font
        ' checked below.
        Part(s, "ComboBox6").SelectedIndex = Order(5) - 1
        Part(s, "RadioButton2").Checked = True
        Part(s, "Button1").PerformClick()
        Dim a = FormOf(n, 7)
        Assert.True(a.Visible)
        ' The answer sheet must carry all 100 entries of the three arrays unchanged.
        For i = 1 To 100
            Assert.Equal(s.mondai(i), a.mondai(i))
            Assert.Equal(s.monkotas(i), a.monkotas(i))
            Assert.Equal(s.moniti(i), a.moniti(i))
        Next
        Assert.Equal(6, Enumerable.Range(1, 6).Select(Function(p) CStr(s.mondai(p))).Where(Function(t) t.Trim() <> "").Distinct().Count())
        Assert.True(Ink(Part(a, "PictureBox1").Image) > 0)
        Assert.False(BodyFont(a).Bold)
        ' Selecting never writes into the topic form's own problems, and & "" turns Nothing into
        ' "" for the comparison.
        Assert.Equal("", f.mondai(1) & "")
    End Sub

    ''' <summary>The opening of a problem text with its numbers blanked, which tells topic 7's types apart.</summary>
    Private Shared Function Opening(text As String) As String
        ' ASCII and full-width digits and dots become "#", so two draws of the same type share an
        ' opening, and "x=12.5" reads "x=#". Texts shorter than ten characters throw.
        Return Regex.Replace(text, "[0-9０-９.]+", "#").Substring(0, 10)
    End Function

    <Fact>
    Public Sub MenuSelectPutsTopicSevenTypesInTheChosenOrder()
        Forms.Form1.Show()
        Forms.Form1.Button8.PerformClick()
        Dim s = Forms.Form75
        Assert.True(s.Visible)
        For p = 1 To 6
            CType(s.Controls("ComboBox" & p), ComboBox).SelectedIndex = Order(p - 1) - 1
        Next
        CType(s.Controls("Button1"), Button).PerformClick()
        Dim sample As New Form71
        Dim generators = {"Monq11", "Monq12", "Monq13", "Monq14", "Monq15", "Monq16"}
        For p = 1 To 6
            ' Place p runs the generator of type Order(p − 1) on a separate Form71, so place 1
            ' runs Monq16, and its opening must match Form77's problem at p.
            CallByName(sample, generators(Order(p - 1) - 1), CallType.Method)
            Assert.Equal(Opening(sample.monst(1)), Opening(Forms.Form77.mondai(p)))
        Next
        sample.Dispose()
    End Sub
End Class
