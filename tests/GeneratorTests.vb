Imports System.Linq
Imports System.Text.RegularExpressions

''' <summary>
''' Rules the problem generators must keep over many random draws: every problem has one
''' positive, well-written answer.
''' </summary>
Public Class GeneratorTests

    ''' <summary>
    ''' Each generator named by monq is run 500 times on one Form21, and every number in mkota(3)
    ''' followed by mkota(4) must be above zero.
    ''' </summary>
    <Theory>
    <InlineData("Monq11")>
    <InlineData("Monq12")>
    Public Sub PopulationsStayPositive(monq As String)
        Using f As New _2年連立文章印刷.Form21
            For run = 1 To 500
                CallByName(f, monq, CallType.Method)
                ' The optional minus makes a negative value parse as negative so that it fails,
                ' while "12.5" parses as 12.5 and passes; the failure message shows both strings.
                For Each m As Match In Regex.Matches(f.mkota(3) & f.mkota(4), "-?[\d.]+")
                    Assert.True(CDbl(m.Value) > 0, $"{f.mkota(3)} {f.mkota(4)}")
                Next
            Next
        End Using
    End Sub

    <Theory>
    <InlineData("Monq15")>
    <InlineData("Monq16")>
    Public Sub TotalTimeIsWrittenInWholeHours(monq As String)
        Using f As New _2年連立文章印刷.Form21
            For run = 1 To 2000
                CallByName(f, monq, CallType.Method)
                ' Only a total written as hours and minutes is checked: "3時間15分" passes, "2時間75分"
                ' fails, and a text without that form passes.
                Dim m = Regex.Match(f.monst(1), "(\d+)時間(\d+)分")
                Assert.True(Not m.Success OrElse CInt(m.Groups(2).Value) < 60, f.monst(1))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ReverseProblemHasBothUnknownsInItsEquations()
        Using f As New _2年連立文章印刷.Form31
            For run = 1 To 500
                f.Monq14()
                ' The equation text must never begin with "0a" or contain "a0b", so a zero never
                ' stands next to an unknown.
                Assert.DoesNotMatch("^0a|a0b", f.mkota(1))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ThreeItemProblemHasOneSolution()
        Using f As New _2年連立文章印刷.Form71
            For run = 1 To 2000
                f.Monq16()
                ' Each of the three equations becomes its x, y and z coefficients. Skip(1) drops
                ' the whole-match group, and an empty coefficient counts as 1, so "x+2y+3z=" gives
                ' {1, 2, 3}.
                Dim rows = {f.mkota(2), f.mkota(3), f.mkota(5)}.Select(
                    Function(s) Regex.Match(s, "^(\d*)x\+(\d*)y\+(\d*)z=").Groups.Cast(Of Group)().Skip(1).Select(
                        Function(g) If(g.Value = "", 1, CInt(g.Value))).ToArray()).ToArray()
                ' The determinant is expanded along the first row, and a nonzero value means one
                ' solution. For rows {1,1,1}, {1,2,3}, {2,1,1} it is 1·(2−3) − 1·(1−6) + 1·(1−4) =
                ' 1.
                Dim det = rows(0)(0) * (rows(1)(1) * rows(2)(2) - rows(2)(1) * rows(1)(2)) -
                          rows(0)(1) * (rows(1)(0) * rows(2)(2) - rows(2)(0) * rows(1)(2)) +
                          rows(0)(2) * (rows(1)(0) * rows(2)(1) - rows(2)(0) * rows(1)(1))
                Assert.NotEqual(0, det)
            Next
        End Using
    End Sub
End Class
