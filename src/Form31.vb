''' <summary>
''' Builds word problems that lead to a pair of simultaneous linear equations, in six kinds, with
''' random numbers picked so both unknowns come out whole, and draws them as pictures. A button runs
''' one of mon1 to mon6, which calls its Monq generator six times, skips repeated question text, and
''' files each result into mondai, monkotas and moniti. The current problem lives in monst, mkota
''' and itist. gyou2 draws the question onto img for PictureBox1, and Button7 later draws the
''' equations and values onto img3 through gyou23. monnum lets Button8 regenerate the same kind.
''' </summary>
Public Class Form31
    Public canvas As Bitmap = New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    Public pic As Bitmap = New Bitmap(600, 600)
    Private pg As Graphics = Graphics.FromImage(pic)
    Public g4can1 As Bitmap = New Bitmap(600, 50)
    Private g4c1 As Graphics = Graphics.FromImage(g4can1)
    ''' <summary>
    ''' Question picture, 1300 by 600 pixels, drawn through g by gyou2, gkakko and the mon methods,
    ''' then shown in PictureBox1 and copied to the clipboard from there.
    ''' </summary>
    Private img As Bitmap = New Bitmap(1300, 600)
    Private g As Graphics = Graphics.FromImage(img)
    Private img2 As Bitmap = New Bitmap(600, 600)
    Private g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Answer picture, 500 by 600 pixels, drawn through g3 by gyou23 and kakko, then shown in
    ''' PictureBox3; Button7 repaints only its left 230 pixels.
    ''' </summary>
    Private img3 As Bitmap = New Bitmap(500, 600)
    Private g3 As Graphics = Graphics.FromImage(img3)
    Private img4 As Bitmap = New Bitmap(600, 600)
    Private g4 As Graphics = Graphics.FromImage(img4)
    Private fntcm As Font = New Font("Times New Roman", 23)
    Private fnts As Font = New Font("ＭＳ Ｐ明朝", 16)
    Private fnt As Font = New Font("ＭＳ 明朝", 20)
    Private fntn As Font = New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Private fnti As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' Large upright Latin font used only to render the "{" that kakko and gkakko then stretch to a
    ''' chosen height.
    ''' </summary>
    Private fntc As Font = New Font("Times New Roman", 26)
    ''' <summary>
    ''' Italic Latin font for single lowercase letters, so variables such as x and y stand apart
    ''' from the upright body text drawn in fnt.
    ''' </summary>
    Private fntcc As Font = New Font("Times New Roman", 22, FontStyle.Italic)
    Private fntg As Font = New Font("ＭＳ 明朝", 16)
    Private fntgi As Font = New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Private fntge As Font = New Font("Times New Roman", 16, FontStyle.Italic)
    Private fnt1 As Font = New Font("ＭＳ Ｐゴシック", 20)
    ''' <summary>
    ''' Small font for the raised digits 2, 3 and 4 and for squares inside fractions; its small size
    ''' next to fnt at the same top edge makes the digit read as an exponent.
    ''' </summary>
    Private fntt As Font = New Font("ＭＳ Ｐゴシック", 12)
    Private fnte As Font = New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' One-pixel black pen for fraction bars, root overlines and the arc over ¢ runs.
    ''' </summary>
    Private pen1b As Pen = New Pen(Color.Black, 1)
    Private pen2b As Pen = New Pen(Color.Black, 2)
    Private pen3b As Pen = New Pen(Color.Black, 3)
    Private pen4b As Pen = New Pen(Color.Black, 4)
    Private hpen As Pen = New Pen(Color.Black, 1)
    Private npen As Pen = New Pen(Color.Black, 1)
    Private pen1r As Pen = New Pen(Color.Red, 1)
    ''' <summary>
    ''' One Random shared by every generator, so quick repeated calls keep drawing fresh values
    ''' instead of reseeding from a near-identical clock value.
    ''' </summary>
    Private rnd As New Random()
    ''' <summary>
    ''' Layout values for the six problems of the last batch: itist(n) of problem hh sits at
    ''' moniti(hh + 10 * (n - 1)), so fourteen values for six problems reach index 136 at most.
    ''' </summary>
    Public moniti(140) As Integer
    ''' <summary>
    ''' Answer lines of the batch, filed like moniti: mkota(n) of problem hh goes to monkotas(hh +
    ''' 10 * (n - 1)); for example the third problem's second equation lands in monkotas(13).
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Question pieces of the batch, filed the same way from monst; mondai(1) to mondai(6) hold the
    ''' main question texts, and the duplicate check in the mon methods reads mondai(1) to
    ''' mondai(5).
    ''' </summary>
    Public mondai(120) As String
    ''' <summary>
    ''' Number of the generator that ran last, 1 to 6; it starts at 0 so Button8 can tell that
    ''' nothing has been generated yet.
    ''' </summary>
    Public monnum As Integer
    Public dai As String
    Public kota As String
    Public dai1 As String
    Public dai2 As String
    Public zan1 As String
    Public zan2 As String
    Public za(100) As String
    ''' <summary>
    ''' Answer of the current problem: mkota(1) and mkota(2) are the two equations, mkota(3) and
    ''' mkota(4) the two solved values; syoki blanks entries 1 to 8 before each generation.
    ''' </summary>
    Public mkota(10) As String
    ''' <summary>
    ''' Question of the current problem: monst(1) is the main text, monst(2) a heading, monst(3) and
    ''' monst(4) extra rows (a single space when unused), and monst(5) a layout marker; Button7 also
    ''' reads monst(2) to monst(4).
    ''' </summary>
    Public monst(10) As String
    ''' <summary>
    ''' Vertical positions and other layout numbers for the current problem; every generator sets
    ''' itist(1) to 0 and itist(4), and Monq14 also sets the row positions read by mon4.
    ''' </summary>
    Public itist(14) As Integer
    Dim b10 As Boolean

    ''' <summary>
    ''' Counts the bytes the text needs in Shift_JIS, where half-width characters take one byte and
    ''' full-width ones two: "a" gives 1 and "あ" gives 2, which is how the drawing code tells narrow
    ''' characters from wide ones.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter than iLength;
    ''' for example sRight("abcde", 2) gives "de" and sRight("ab", 5) gives "ab". iLength is
    ''' expected to be zero or more.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, _
                             ByVal iLength As Integer) As String

        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If


    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter than iLength;
    ''' for example sLeft("abcde", 2) gives "ab". iLength is expected to be zero or more.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, _
                               ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function 'sLeft

    ''' <summary>
    ''' Draws a tall "{" on the answer picture: the glyph is rendered into a 30 by 60 white tile and
    ''' stretched to a height of bai, so bai 150 makes it 2.5 times its drawn height. The tile's
    ''' white background covers what was under it, so call this before drawing the text beside it.
    ''' </summary>
    Public Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img5 As New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The tile lands 10 pixels left of and 13 pixels above (xx, yy), offsets that line the
        ' glyph's visible curve up with the given point.
        g3.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' Same stretched "{" as kakko, but drawn on the question picture through g; mon4 uses it to
    ''' group the two given equations.
    ''' </summary>
    Public Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img5 As New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub


    ''' <summary>
    ''' Draws st at (xx, yy) on the question picture, one character per pass, reading a small markup
    ''' for fractions, roots, powers and tall brackets. w is the pixel advance on the current line
    ''' and x counts half-width units. A line wraps when x reaches su * 2 or w passes 27 * su.
    ''' Control returns after every character of the original length has been consumed.
    ''' </summary>
    Public Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer) 'st:文字 xx,yy:座標
        Dim i, j, k, w, x, z, h As Integer
        Dim xxx As Integer
        Dim boll As Boolean
        Dim a, b, s As String
        Dim d, u, y As Integer
        Dim zan1, zan2, zan3 As Integer
        Dim w1, w2, w3 As Integer
        ' Scratch tile for the tall brackets: each bracket is drawn into this 50 by 100 white
        ' tile, which is then stretched to 50 by 200 on the picture.
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        boll = False
        ' Line pitch: each wrap moves yy down 40 pixels.
        d = 40
        ' Shifts the whole text 12 pixels down, which leaves room above the first line for
        ' fraction numerators drawn 12 pixels higher.
        yy = 12 + yy
        w = 0
        x = 0
        xxx = st.Length
        ' The count is fixed at the starting length, and each pass consumes the first character of
        ' st. Branches that swallow several characters pad st with spaces, so later passes still
        ' find characters to remove; those spaces end up drawn as blank cells after the text.
        For i = 1 To xxx

            ' Þ and Ý draw nothing and take up no room; they switch boll on and off. While boll is
            ' on, plain denominator characters are drawn 4 pixels lower, which lines them up with
            ' a root placed in the same denominator.
            If Mid(st, 1, 1) = "Þ" Then
                boll = True
            Else
                If Mid(st, 1, 1) = "Ý" Then
                    boll = False
                Else

                    ' A lowercase letter is drawn in the italic font, raised 4 pixels to match the
                    ' upright text; m and w advance 22 pixels and every other letter 15. Each
                    ' counts as one unit.
                    If Mid(st, 1, 1) >= "a" And Mid(st, 1, i) < "{" Then
                        g.DrawString(Mid(st, 1, 1), fntcc, Brushes.Black, xx + w, yy - 6 + 2)
                        If Mid(st, 1, 1) = "m" Or Mid(st, 1, 1) = "w" Then
                            w = w + 22
                        Else
                            w = w + 15
                        End If

                        x = x + 1
                    Else

                        ' ~ and ¡ stand for a raised 3 and a raised 4, drawn in the small font 3
                        ' pixels in and advancing 12 pixels.
                        If Mid(st, 1, 1) = "~" Then
                            g.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy)
                            w = w + 12
                            x = x + 1
                        Else

                            If Mid(st, 1, 1) = "¡" Then
                                g.DrawString("4", fntt, Brushes.Black, xx + w + 3, yy)
                                w = w + 12
                                x = x + 1
                            Else
                                ' Í, Ì, Ú and Ù draw "(", ")", "{" and "}" through the scratch
                                ' tile at double height, starting 12 pixels above the line, so the
                                ' bracket spans a numerator, bar and denominator. The negative x
                                ' offsets inside the tile trim the glyph's side bearing.
                                If Mid(st, 1, 1) = "Í" Then
                                    g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g5.DrawString("(", fnt, Brushes.Black, -7, 0)
                                    g.DrawImage(img5, xx + w + 5, yy - 12, 50, 200)
                                    w = w + 11 - 6 + 6
                                    x = x + 1
                                Else
                                    If Mid(st, 1, 1) = "Ì" Then
                                        g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g5.DrawString(")", fnt, Brushes.Black, -4, 0)
                                        g.DrawImage(img5, xx + w + 3, yy - 12, 50, 200)
                                        w = w + 14 - 5 + 3
                                        x = x + 1
                                    Else
                                        If Mid(st, 1, 1) = "Ú" Then
                                            g5.FillRectangle(Brushes.White, 0, 0, 50, 100)

                                            g5.DrawString("{", fnt, Brushes.Black, -7, 0)
                                            g.DrawImage(img5, xx + w + 5, yy - 12, 50, 200)
                                            w = w + 11
                                            x = x + 1
                                        Else
                                            If Mid(st, 1, 1) = "Ù" Then
                                                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                                g5.DrawString("}", fnt, Brushes.Black, -4, 0)
                                                g.DrawImage(img5, xx + w + 3, yy - 12, 50, 200)
                                                w = w + 14 - 5 + 3
                                                x = x + 1
                                            Else

                                                ' &text& draws a square root: the √ sign, then the
                                                ' text 19 pixels to its right, then an overline. For
                                                ' text "3", w grows by 1 * 16 + 24 = 40 and x by 2.
                                                If Mid(st, 1, 1) = "&" Then
                                                    ' The opening & is dropped and three spaces
                                                    ' appended, so IndexOf then finds the closing &,
                                                    ' which must be present. After the inner text is cut
                                                    ' out, the closing & stays in front and is removed
                                                    ' by the usual end-of-pass Remove; the added spaces
                                                    ' exceed the characters consumed.
                                                    st = st.Remove(0, 1) + "   "
                                                    k = st.IndexOf("&")
                                                    a = Mid(st, 1, k)
                                                    s = ""
                                                    For jj = 1 To a.Length + 2
                                                        s = s + " "
                                                    Next
                                                    st = st.Remove(0, k) + s
                                                    g.DrawString("√", fnt, Brushes.Black, xx + w + 3, yy)
                                                    g.DrawString(a, fnt, Brushes.Black, xx + w + 3 + 19, yy)
                                                    w = w + a.Length * 16 + 24
                                                    x = x + a.Length + 1
                                                    ' The overline runs over the last a.Length * 16
                                                    ' pixels of the advance just added, 1 pixel below
                                                    ' yy, so it covers the text but not the √ sign.
                                                    g.DrawLine(pen1b, xx + w - (a.Length * 16), yy + 1, xx + w, yy + 1)
                                                Else


                                                    ' @text@ draws a run as it is in the upright font,
                                                    ' at 16 pixels per character. This bypasses the
                                                    ' italic letter branch; Monq12 writes its gram unit
                                                    ' as @g@ so the g stays upright.
                                                    If Mid(st, 1, 1) = "@" Then
                                                        st = st.Remove(0, 1) + "   "
                                                        k = st.IndexOf("@")
                                                        a = Mid(st, 1, k)
                                                        s = ""
                                                        For jj = 1 To a.Length + 2
                                                            s = s + " "
                                                        Next
                                                        st = st.Remove(0, k) + s
                                                        g.DrawString(a, fnt, Brushes.Black, xx + w + 3, yy)
                                                        w = w + a.Length * 16
                                                        x = x + a.Length
                                                    Else

                                                        ' ¢text¢ draws the run like @ does and then adds an
                                                        ' arc over it.
                                                        If Mid(st, 1, 1) = "¢" Then
                                                            st = st.Remove(0, 1) + "   "
                                                            k = st.IndexOf("¢")
                                                            a = Mid(st, 1, k)
                                                            s = ""
                                                            For jj = 1 To a.Length + 2
                                                                s = s + " "
                                                            Next
                                                            st = st.Remove(0, k) + s
                                                            g.DrawString(a, fnt, Brushes.Black, xx + w + 3, yy)
                                                            w = w + a.Length * 16
                                                            x = x + a.Length
                                                            ' The arc is a 24 by 10 ellipse piece from 185 to
                                                            ' 355 degrees. That is its upper half, since y grows
                                                            ' downwards. Its left edge sits half the run's width
                                                            ' plus 8 pixels back from the new end of the line.
                                                            g.DrawArc(pen1b, xx + w - a.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

                                                        Else


                                                            ' Æ draws a plus sign with a minus sign 10 pixels
                                                            ' below it, so the pair reads as a plus-or-minus
                                                            ' sign; it advances 17 pixels.
                                                            If Mid(st, 1, 1) = "Æ" Then
                                                                g.DrawString("+", fnt, Brushes.Black, xx + w + 3, yy - 2)
                                                                g.DrawString("-", fnt, Brushes.Black, xx + w + 3, yy + 8)
                                                                w = w + 17
                                                                x = x + 1
                                                            Else
                                                                ' ^ is a raised 2 level with the line, like ~. Ò and
                                                                ' Ó draw 2 and 3 a further 12 pixels up, which lifts
                                                                ' them to numerator height.
                                                                If Mid(st, 1, 1) = "^" Then
                                                                    g.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy)
                                                                    w = w + 12
                                                                    x = x + 1
                                                                Else
                                                                    If Mid(st, 1, 1) = "Ò" Then
                                                                        g.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                        w = w + 12
                                                                        x = x + 1
                                                                    Else
                                                                        If Mid(st, 1, 1) = "Ó" Then
                                                                            g.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                            w = w + 12
                                                                            x = x + 1
                                                                        Else
                                                                            ' #a/b# draws a fraction. Everything between # and /
                                                                            ' becomes the numerator a, and everything up to the
                                                                            ' closing # becomes the denominator b. As with the
                                                                            ' other runs, the consumed text is replaced by
                                                                            ' trailing spaces, so both / and the closing # must
                                                                            ' be present.
                                                                            If Mid(st, 1, 1) = "#" Then
                                                                                st = st.Remove(0, 1) + "  "
                                                                                k = st.IndexOf("/")
                                                                                a = Mid(st, 1, k)
                                                                                st = st.Remove(0, k + 1) + "                   　  "
                                                                                k = st.IndexOf("#")
                                                                                b = Mid(st, 1, k)
                                                                                st = st.Remove(0, k) + "                    　 "
                                                                                w = w + 2
                                                                                ' A zero numerator is drawn as a bare 0 and one that
                                                                                ' sits over a denominator of 1 as plain text, so
                                                                                ' fractions such as #0/5# and #7/1# print as 0 and
                                                                                ' 7.
                                                                                If a = "0" Then
                                                                                    g.DrawString("0", fnt, Brushes.Black, xx + w, yy)
                                                                                    w = w + 15
                                                                                    x = x + 1
                                                                                Else

                                                                                    If b = "1" Then
                                                                                        g.DrawString(a, fnt, Brushes.Black, xx + w, yy)
                                                                                        w = w + a.Length * 15
                                                                                        x = x + a.ToString.Length
                                                                                    Else
                                                                                        ' When the numerator is shorter, it is centred over
                                                                                        ' the denominator: zan1 is half the length gap in
                                                                                        ' pixels, at 14 pixels per character. For #3/x+2#,
                                                                                        ' zan1 = (3 - 1) * 7 = 14.
                                                                                        If a.ToString.Length < b.ToString.Length Then
                                                                                            '上段の方が短いとき
                                                                                            zan1 = (b.ToString.Length - a.ToString.Length) * 7
                                                                                            zan2 = 0
                                                                                            w1 = xx + w + 5
                                                                                            w2 = 0
                                                                                            j = 0
                                                                                            u = 0
                                                                                            zan3 = 0
                                                                                            For h = 0 To a.Length - 1
                                                                                                ' A √ in the numerator takes 17 pixels. w3 keeps
                                                                                                ' where its radicand begins for the overline, and
                                                                                                ' zan2 = 6 widens the bar. zan3 is set but is read
                                                                                                ' only by the denominator of the other branch.
                                                                                                If a.Substring(h, 1) = "√" Then
                                                                                                    g.DrawString("√", fnt, Brushes.Black, w1 + zan1, yy - 12)
                                                                                                    w2 = w1 + 15 + 5
                                                                                                    w1 = w1 + 15 + 2
                                                                                                    zan2 = 6
                                                                                                    zan3 = 2
                                                                                                    w3 = w1
                                                                                                Else

                                                                                                    If a.Substring(h, 1) = "Æ" Then
                                                                                                        g.DrawString("+", fnt, Brushes.Black, w1 + zan1, yy - 14)
                                                                                                        g.DrawString("-", fnt, Brushes.Black, w1 + zan1, yy - 4)
                                                                                                        w1 = w1 + 14
                                                                                                    Else
                                                                                                        If a.Substring(h, 1) = "^" Then
                                                                                                            g.DrawString("2", fntt, Brushes.Black, w1 + zan1 + 4, yy - 12)
                                                                                                            w1 = w1 + 10
                                                                                                        Else

                                                                                                            If a.Substring(h, 1) >= "a" And a.Substring(h, 1) <= "z" Then
                                                                                                                g.DrawString(a.Substring(h, 1), fntcc, Brushes.Black, w1 + zan1, yy - 12 - 5 + 2)
                                                                                                            Else
                                                                                                                g.DrawString(a.Substring(h, 1), fnt, Brushes.Black, w1 + zan1, yy - 12)
                                                                                                            End If

                                                                                                            w1 = w1 + 14
                                                                                                        End If

                                                                                                    End If

                                                                                                End If


                                                                                                ' After a root, each + or - in the numerator records
                                                                                                ' in j where that sign starts, so a later overline
                                                                                                ' can stop before the term that follows it.
                                                                                                If zan2 = 6 Then
                                                                                                    If a.Substring(h, 1) = "+" Or a.Substring(h, 1) = "-" Then
                                                                                                        j = w1 + 5 - 14
                                                                                                    End If
                                                                                                End If

                                                                                            Next
                                                                                            ' The overline starts at the radicand and spans 15
                                                                                            ' pixels for each character from the √ to the end of
                                                                                            ' the numerator, less 7 pixels; for "√5" that is 15
                                                                                            ' * 2 - 7 = 23 pixels.
                                                                                            If a.IndexOf("√") >= 0 Then
                                                                                                g.DrawLine(pen1b, w3 + zan1, yy - 11, w3 + zan1 + 15 * a.Substring(a.IndexOf("√")).Length - 7, yy - 11)
                                                                                            End If

                                                                                            ' Denominator characters sit 23 pixels below the
                                                                                            ' numerator's line, at 15 pixels per character
                                                                                            ' index, with the same italic-letter and raised-2
                                                                                            ' rules as the main text.
                                                                                            For h = 0 To b.Length - 1

                                                                                                If b.Substring(h, 1) >= "a" And b.Substring(h, 1) <= "z" Then
                                                                                                    g.DrawString(b.Substring(h, 1), fntcc, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    If b.Substring(h, 1) = "^" Then
                                                                                                        g.DrawString("2", fntt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 12 + 2)
                                                                                                    Else

                                                                                                        ' ß and á in a denominator draw a √ sign 4 pixels
                                                                                                        ' lower with an overline 10 or 25 pixels long; they
                                                                                                        ' also turn boll on, so the plain characters that
                                                                                                        ' follow drop by the same 4 pixels.
                                                                                                        If b.Substring(h, 1) = "ß" Then
                                                                                                            g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 8)
                                                                                                            boll = True
                                                                                                            g.DrawLine(pen1b, xx + w + 15 + 15 * (h + 1), 25 + yy - 9, xx + w + 15 + 15 * (h + 1) + 10, 25 + yy - 9)
                                                                                                        Else

                                                                                                            If b.Substring(h, 1) = "á" Then
                                                                                                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 8)
                                                                                                                boll = True
                                                                                                                g.DrawLine(pen1b, xx + w + 15 + 15 * (h + 1), 25 + yy - 9, xx + w + 15 + 15 * (h + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If boll = False Then
                                                                                                                    g.DrawString(b.Substring(h, 1), fnt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 12)
                                                                                                                    g.DrawString(b.Substring(h, 1), fnt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(b.Substring(h, 1), fnt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 8)
                                                                                                                End If

                                                                                                            End If

                                                                                                        End If

                                                                                                    End If

                                                                                                End If


                                                                                            Next
                                                                                            ' The bar spans b.Length * 13 + 5 pixels plus 8; for
                                                                                            ' b = "x+2" it runs from 5 to 57 pixels past w, at
                                                                                            ' yy + 13, and the line then advances 56 pixels.
                                                                                            z = b.ToString.Length * 13 + 5
                                                                                            g.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 13, 25 + yy - 12)
                                                                                            w = w + z + 7 + 5
                                                                                            x = x + b.ToString.Length + 1
                                                                                        Else
                                                                                            '上段の方が長い時
                                                                                            zan1 = (a.ToString.Length - b.ToString.Length) * 7
                                                                                            ' When the numerator is at least as long, the
                                                                                            ' numerator starts at the left and the denominator
                                                                                            ' is shifted right by zan1 instead; for #12x/5# the
                                                                                            ' shift is (3 - 1) * 7 = 14 pixels.
                                                                                            w1 = xx + w + 5
                                                                                            zan2 = 0
                                                                                            w2 = 0
                                                                                            j = 0
                                                                                            u = 0
                                                                                            zan3 = 0
                                                                                            For h = 0 To a.Length - 1
                                                                                                If a.Substring(h, 1) = "√" Then
                                                                                                    g.DrawString("√", fnt, Brushes.Black, w1, yy - 12)
                                                                                                    w2 = w1 + 15 + 5
                                                                                                    w1 = w1 + 15 + 2
                                                                                                    zan2 = 6
                                                                                                    zan3 = 2
                                                                                                Else

                                                                                                    If a.Substring(h, 1) = "Æ" Then
                                                                                                        g.DrawString("+", fnt, Brushes.Black, w1, yy - 14)
                                                                                                        g.DrawString("-", fnt, Brushes.Black, w1, yy - 4)
                                                                                                        w1 = w1 + 14
                                                                                                    Else
                                                                                                        If a.Substring(h, 1) = "^" Then
                                                                                                            g.DrawString("2", fntt, Brushes.Black, w1 + 4, yy - 12)
                                                                                                            w1 = w1 + 10
                                                                                                        Else
                                                                                                            If a.Substring(h, 1) >= "a" And a.Substring(h, 1) <= "z" Then
                                                                                                                g.DrawString(a.Substring(h, 1), fntcc, Brushes.Black, w1, yy - 12 - 5)
                                                                                                            Else
                                                                                                                g.DrawString(a.Substring(h, 1), fnt, Brushes.Black, w1, yy - 12)
                                                                                                            End If

                                                                                                            w1 = w1 + 14
                                                                                                        End If

                                                                                                    End If

                                                                                                End If

                                                                                                If zan2 = 6 Then
                                                                                                    If a.Substring(h, 1) = "+" Or a.Substring(h, 1) = "-" Then
                                                                                                        j = w1 + 5 - 14

                                                                                                    End If
                                                                                                End If


                                                                                            Next
                                                                                            ' The overline runs from just past the √ to the end
                                                                                            ' of the numerator. When a + or - came after the
                                                                                            ' root, it stops at the start of the last such sign,
                                                                                            ' so only the radicand is covered.
                                                                                            If zan2 = 6 Then
                                                                                                u = w1 + 5

                                                                                                If u > j And j > 0 Then
                                                                                                    g.DrawLine(pen1b, w2, yy - 11, j, yy - 11)
                                                                                                Else
                                                                                                    g.DrawLine(pen1b, w2, yy - 11, u, yy - 11)
                                                                                                End If


                                                                                            End If


                                                                                            ' Denominator positions add zan1 and zan3, so after
                                                                                            ' a root in the numerator the denominator moves
                                                                                            ' another 2 pixels to stay centred under the wider
                                                                                            ' top.
                                                                                            For h = 0 To b.Length - 1
                                                                                                If b.Substring(h, 1) >= "a" And b.Substring(h, 1) <= "z" Then
                                                                                                    g.DrawString(b.Substring(h, 1), fntcc, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    If b.Substring(h, 1) = "^" Then
                                                                                                        g.DrawString("2", fntt, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 12 + 2)
                                                                                                    Else

                                                                                                        If b.Substring(h, 1) = "ß" Then
                                                                                                            g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 8)
                                                                                                            boll = True
                                                                                                            g.DrawLine(pen1b, xx + w + 15 + zan1 + zan3 + 15 * (h + 1), 25 + yy - 9, xx + w + 15 + zan1 + zan3 + 15 * (h + 1) + 10, 25 + yy - 9)
                                                                                                        Else

                                                                                                            If b.Substring(h, 1) = "á" Then
                                                                                                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 8)
                                                                                                                boll = True
                                                                                                                g.DrawLine(pen1b, xx + w + 15 + zan1 + zan3 + 15 * (h + 1), 25 + yy - 9, xx + w + 15 + zan1 + zan3 + 15 * (h + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If boll = False Then
                                                                                                                    g.DrawString(b.Substring(h, 1), fnt, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(b.Substring(h, 1), fnt, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 8)
                                                                                                                End If
                                                                                                            End If

                                                                                                        End If

                                                                                                    End If

                                                                                                End If

                                                                                            Next
                                                                                            ' The bar width follows the numerator at 14 pixels
                                                                                            ' per character plus 5, widened by 6 when the
                                                                                            ' numerator holds a root; for "12x" the bar runs
                                                                                            ' from 5 to 59 pixels past w.
                                                                                            z = a.ToString.Length * 14 + 5
                                                                                            g.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 7 + zan2, 25 + yy - 12)
                                                                                            w = w + z + 7 + 5 + zan2 - 5
                                                                                            x = x + a.ToString.Length + 1
                                                                                        End If

                                                                                    End If

                                                                                End If


                                                                            Else

                                                                                ' Any other character is drawn upright. Its width is
                                                                                ' judged by its Shift_JIS byte count: one byte
                                                                                ' advances 14 pixels and one unit, while two bytes
                                                                                ' advance 28 pixels and two units.
                                                                                g.DrawString(Mid(st, 1, 1), fnt, Brushes.Black, xx + w, yy)
                                                                                If Mid(st, 1, 1).Length = LenB(Mid(st, 1, 1)) Then
                                                                                    w = w + 14
                                                                                    x = x + 1
                                                                                Else
                                                                                    ' The degree sign counts as two bytes, but its glyph
                                                                                    ' is narrow, so it advances only 12 pixels while
                                                                                    ' still counting two units.
                                                                                    If Mid(st, 1, 1) = "°" Then
                                                                                        w = w + 12
                                                                                    Else
                                                                                        w = w + 28
                                                                                    End If
                                                                                    x = x + 2
                                                                                End If

                                                                            End If

                                                                        End If

                                                                    End If

                                                                End If

                                                            End If

                                                        End If

                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End If

            ' With su = 20, the line breaks after 40 half-width units (20 full-width characters)
            ' or once the advance passes 540 pixels, whichever comes first.
            If x >= su * 2 Or w > 27 * su Then
                ' If a full stop or comma comes next, it is drawn at the end of this line instead
                ' of starting the next one. The current character is removed here, with a space
                ' appended to keep the length, so the end-of-pass Remove takes the punctuation
                ' away.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + w, yy)
                    st &= " "
                    st = st.Remove(0, 1)
                End If
                y = w
                x = 0
                yy = yy + d
                w = 0

            End If

            ' Consumes the character handled in this pass; every branch leaves the character it
            ' handled at the front of st for this line to drop.
            st = st.Remove(0, 1)

        Next
        ' The scratch tile and its Graphics belong to this call alone and are released here; the
        ' shared pictures stay alive.
        g5.Dispose()
        img5.Dispose()


    End Sub

    ''' <summary>
    ''' Same layout as gyou2, but it draws on the answer picture through g3. The difference:
    ''' denominators read only letters, "^" and plain characters.
    ''' </summary>
    Public Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer) 'st:文字 xx,yy:座標
        Dim i, j, k, w, x, z, h As Integer
        Dim a, b, s As String
        Dim d, u, y As Integer
        Dim zan1, zan2, zan3 As Integer
        Dim w1, w2 As Integer
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        ' Same 40-pixel line pitch and 12-pixel top offset as gyou2. This version has no branch
        ' for Þ or Ý and keeps no boll flag, so denominators are always drawn at one height.
        d = 40
        yy = 12 + yy
        w = 0
        x = 0
        For i = 1 To st.Length

            ' Lowercase letters use the italic font with the same 15 and 22 pixel advances as
            ' gyou2, so the answer lines and the question text space variables alike.
            If Mid(st, 1, 1) >= "a" And Mid(st, 1, i) < "{" Then
                g3.DrawString(Mid(st, 1, 1), fntcc, Brushes.Black, xx + w, yy - 6 + 2)
                If Mid(st, 1, 1) = "m" Or Mid(st, 1, 1) = "w" Then
                    w = w + 22
                Else
                    w = w + 15
                End If

                x = x + 1
            Else

                If Mid(st, 1, 1) = "~" Then
                    g3.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy)
                    w = w + 12
                    x = x + 1
                Else

                    If Mid(st, 1, 1) = "¡" Then
                        g3.DrawString("4", fntt, Brushes.Black, xx + w + 3, yy)
                        w = w + 12
                        x = x + 1
                    Else
                        If Mid(st, 1, 1) = "Í" Then
                            g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g5.DrawString("(", fnt, Brushes.Black, -7, 0)
                            g3.DrawImage(img5, xx + w + 5, yy - 12, 50, 200)
                            w = w + 11 - 6 + 6
                            x = x + 1
                        Else
                            If Mid(st, 1, 1) = "Ì" Then
                                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g5.DrawString(")", fnt, Brushes.Black, -4, 0)
                                g3.DrawImage(img5, xx + w + 3, yy - 12, 50, 200)
                                w = w + 14 - 5 + 3
                                x = x + 1
                            Else
                                If Mid(st, 1, 1) = "Ú" Then
                                    g5.FillRectangle(Brushes.White, 0, 0, 50, 100)

                                    g5.DrawString("{", fnt, Brushes.Black, -7, 0)
                                    g3.DrawImage(img5, xx + w + 5, yy - 12, 50, 200)
                                    w = w + 11
                                    x = x + 1
                                Else
                                    If Mid(st, 1, 1) = "Ù" Then
                                        g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g5.DrawString("}", fnt, Brushes.Black, -4, 0)
                                        g3.DrawImage(img5, xx + w + 3, yy - 12, 50, 200)
                                        w = w + 14 - 5 + 3
                                        x = x + 1
                                    Else

                                        ' Square roots, plain @ runs and ¢ runs follow the same
                                        ' padding rules as in gyou2: each needs its closing
                                        ' marker, and the consumed text becomes trailing spaces.
                                        If Mid(st, 1, 1) = "&" Then
                                            st = st.Remove(0, 1) + "   "
                                            k = st.IndexOf("&")
                                            a = Mid(st, 1, k)
                                            s = ""
                                            For jj = 1 To a.Length + 2
                                                s = s + " "
                                            Next
                                            st = st.Remove(0, k) + s
                                            g3.DrawString("√", fnt, Brushes.Black, xx + w + 3, yy)
                                            g3.DrawString(a, fnt, Brushes.Black, xx + w + 3 + 19, yy)
                                            w = w + a.Length * 16 + 24
                                            x = x + a.Length + 1
                                            g3.DrawLine(pen1b, xx + w - (a.Length * 16), yy + 1, xx + w, yy + 1)
                                        Else


                                            If Mid(st, 1, 1) = "@" Then
                                                st = st.Remove(0, 1) + "   "
                                                k = st.IndexOf("@")
                                                a = Mid(st, 1, k)
                                                s = ""
                                                For jj = 1 To a.Length + 2
                                                    s = s + " "
                                                Next
                                                st = st.Remove(0, k) + s
                                                g3.DrawString(a, fnt, Brushes.Black, xx + w + 3, yy)
                                                w = w + a.Length * 16
                                                x = x + a.Length
                                            Else

                                                If Mid(st, 1, 1) = "¢" Then
                                                    st = st.Remove(0, 1) + "   "
                                                    k = st.IndexOf("¢")
                                                    a = Mid(st, 1, k)
                                                    s = ""
                                                    For jj = 1 To a.Length + 2
                                                        s = s + " "
                                                    Next
                                                    st = st.Remove(0, k) + s
                                                    g3.DrawString(a, fnt, Brushes.Black, xx + w + 3, yy)
                                                    w = w + a.Length * 16
                                                    x = x + a.Length
                                                    g3.DrawArc(pen1b, xx + w - a.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

                                                Else


                                                    If Mid(st, 1, 1) = "Æ" Then
                                                        g3.DrawString("+", fnt, Brushes.Black, xx + w + 3, yy - 2)
                                                        g3.DrawString("-", fnt, Brushes.Black, xx + w + 3, yy + 8)
                                                        w = w + 17
                                                        x = x + 1
                                                    Else
                                                        If Mid(st, 1, 1) = "^" Then
                                                            g3.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy)
                                                            w = w + 12
                                                            x = x + 1
                                                        Else
                                                            If Mid(st, 1, 1) = "Ò" Then
                                                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                w = w + 12
                                                                x = x + 1
                                                            Else
                                                                If Mid(st, 1, 1) = "Ó" Then
                                                                    g3.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                    w = w + 12
                                                                    x = x + 1
                                                                Else
                                                                    ' The fraction parsing pads with more spaces than
                                                                    ' gyou2 does, but the rule is the same: the padding
                                                                    ' outnumbers what is consumed, so the end-of-pass
                                                                    ' Remove always has characters left.
                                                                    If Mid(st, 1, 1) = "#" Then
                                                                        st = st.Remove(0, 1) + "  "
                                                                        k = st.IndexOf("/")
                                                                        a = Mid(st, 1, k)
                                                                        st = st.Remove(0, k + 1) + "                                       　  "
                                                                        k = st.IndexOf("#")
                                                                        b = Mid(st, 1, k)
                                                                        st = st.Remove(0, k) + "                                    　 "
                                                                        w = w + 2
                                                                        If a = "0" Then
                                                                            g3.DrawString("0", fnt, Brushes.Black, xx + w, yy)
                                                                            w = w + 15
                                                                            x = x + 1
                                                                        Else

                                                                            If b = "1" Then
                                                                                g3.DrawString(a, fnt, Brushes.Black, xx + w, yy)
                                                                                w = w + a.Length * 15
                                                                                x = x + a.ToString.Length
                                                                            Else
                                                                                If a.ToString.Length < b.ToString.Length Then
                                                                                    '上段の方が短いとき
                                                                                    zan1 = (b.ToString.Length - a.ToString.Length) * 7
                                                                                    zan2 = 0
                                                                                    w1 = xx + w + 5
                                                                                    w2 = 0
                                                                                    j = 0
                                                                                    u = 0
                                                                                    zan3 = 0
                                                                                    For h = 0 To a.Length - 1
                                                                                        If a.Substring(h, 1) = "√" Then
                                                                                            g3.DrawString("√", fnt, Brushes.Black, w1 + zan1, yy - 12)
                                                                                            w2 = w1 + 15 + 5
                                                                                            w1 = w1 + 15 + 2
                                                                                            zan2 = 6
                                                                                            zan3 = 2
                                                                                        Else

                                                                                            If a.Substring(h, 1) = "Æ" Then
                                                                                                g3.DrawString("+", fnt, Brushes.Black, w1 + zan1, yy - 14)
                                                                                                g3.DrawString("-", fnt, Brushes.Black, w1 + zan1, yy - 4)
                                                                                                w1 = w1 + 14
                                                                                            Else
                                                                                                If a.Substring(h, 1) = "^" Then
                                                                                                    g3.DrawString("2", fntt, Brushes.Black, w1 + zan1 + 4, yy - 12 + 2)
                                                                                                    w1 = w1 + 10
                                                                                                Else
                                                                                                    If a.Substring(h, 1) >= "a" And a.Substring(h, 1) <= "z" Then
                                                                                                        g3.DrawString(a.Substring(h, 1), fntcc, Brushes.Black, w1 + zan1, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(a.Substring(h, 1), fnt, Brushes.Black, w1 + zan1, yy - 12)
                                                                                                    End If

                                                                                                    w1 = w1 + 14
                                                                                                End If

                                                                                            End If

                                                                                        End If

                                                                                        If zan2 = 6 Then
                                                                                            If a.Substring(h, 1) = "+" Or a.Substring(h, 1) = "-" Then
                                                                                                j = w1 + 5 - 14
                                                                                            End If
                                                                                        End If


                                                                                    Next
                                                                                    ' In this shorter-numerator branch, the root
                                                                                    ' overline is drawn from the recorded start to the
                                                                                    ' last + or - sign or to the end, shifted by zan1
                                                                                    ' like the centred numerator.
                                                                                    If zan2 = 6 Then
                                                                                        u = w1 + 5
                                                                                        If u > j And j > 0 Then
                                                                                            g3.DrawLine(pen1b, w2 + zan1, yy - 11, j + zan1, yy - 11)
                                                                                        Else
                                                                                            g3.DrawLine(pen1b, w2 + zan1, yy - 11, u + zan1, yy - 11)
                                                                                        End If
                                                                                    End If

                                                                                    For h = 0 To b.Length - 1

                                                                                        If b.Substring(h, 1) >= "a" And b.Substring(h, 1) <= "z" Then
                                                                                            g3.DrawString(b.Substring(h, 1), fntcc, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                        Else
                                                                                            If b.Substring(h, 1) = "^" Then
                                                                                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 12 + 2)
                                                                                            Else
                                                                                                g3.DrawString(b.Substring(h, 1), fnt, Brushes.Black, xx + w + 5 + 15 * h, 23 + yy - 12)
                                                                                            End If

                                                                                        End If


                                                                                    Next
                                                                                    z = b.ToString.Length * 13 + 5
                                                                                    g3.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 13, 25 + yy - 12)
                                                                                    w = w + z + 7 + 5
                                                                                    x = x + b.ToString.Length + 1
                                                                                Else
                                                                                    '上段の方が長い時
                                                                                    zan1 = (a.ToString.Length - b.ToString.Length) * 7
                                                                                    w1 = xx + w + 5
                                                                                    zan2 = 0
                                                                                    w2 = 0
                                                                                    j = 0
                                                                                    u = 0
                                                                                    zan3 = 0
                                                                                    For h = 0 To a.Length - 1
                                                                                        If a.Substring(h, 1) = "√" Then
                                                                                            g3.DrawString("√", fnt, Brushes.Black, w1, yy - 12)
                                                                                            w2 = w1 + 15 + 5
                                                                                            w1 = w1 + 15 + 2
                                                                                            zan2 = 6
                                                                                            zan3 = 2
                                                                                        Else

                                                                                            If a.Substring(h, 1) = "Æ" Then
                                                                                                g3.DrawString("+", fnt, Brushes.Black, w1, yy - 14)
                                                                                                g3.DrawString("-", fnt, Brushes.Black, w1, yy - 4)
                                                                                                w1 = w1 + 14
                                                                                            Else
                                                                                                If a.Substring(h, 1) = "^" Then
                                                                                                    g3.DrawString("2", fntt, Brushes.Black, w1 + 4, yy - 12)
                                                                                                    w1 = w1 + 10
                                                                                                Else
                                                                                                    If a.Substring(h, 1) >= "a" And a.Substring(h, 1) <= "z" Then
                                                                                                        g3.DrawString(a.Substring(h, 1), fntcc, Brushes.Black, w1, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(a.Substring(h, 1), fnt, Brushes.Black, w1, yy - 12)
                                                                                                    End If
                                                                                                    w1 = w1 + 14
                                                                                                End If

                                                                                            End If

                                                                                        End If

                                                                                        If zan2 = 6 Then
                                                                                            If a.Substring(h, 1) = "+" Or a.Substring(h, 1) = "-" Then
                                                                                                j = w1 + 5 - 14

                                                                                            End If
                                                                                        End If


                                                                                    Next
                                                                                    If zan2 = 6 Then
                                                                                        u = w1 + 5

                                                                                        If u > j And j > 0 Then
                                                                                            g3.DrawLine(pen1b, w2, yy - 11, j, yy - 11)
                                                                                        Else
                                                                                            g3.DrawLine(pen1b, w2, yy - 11, u, yy - 11)
                                                                                        End If


                                                                                    End If


                                                                                    For h = 0 To b.Length - 1
                                                                                        If b.Substring(h, 1) >= "a" And b.Substring(h, 1) <= "z" Then
                                                                                            g3.DrawString(b.Substring(h, 1), fntcc, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                        Else
                                                                                            If b.Substring(h, 1) = "^" Then
                                                                                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 12 + 2)
                                                                                            Else
                                                                                                g3.DrawString(b.Substring(h, 1), fnt, Brushes.Black, xx + w + 5 + zan1 + zan3 + 15 * h, 23 + yy - 12)
                                                                                            End If

                                                                                        End If

                                                                                    Next
                                                                                    z = a.ToString.Length * 14 + 5
                                                                                    g3.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 7 + zan2, 25 + yy - 12)
                                                                                    w = w + z + 7 + 5 + zan2 - 5
                                                                                    x = x + a.ToString.Length + 1
                                                                                End If

                                                                            End If

                                                                        End If


                                                                    Else

                                                                        ' Plain characters use the same Shift_JIS width rule
                                                                        ' as gyou2: 14 pixels for one byte, 28 for two, 12
                                                                        ' for the degree sign.
                                                                        g3.DrawString(Mid(st, 1, 1), fnt, Brushes.Black, xx + w, yy)
                                                                        If Mid(st, 1, 1).Length = LenB(Mid(st, 1, 1)) Then
                                                                            w = w + 14
                                                                            x = x + 1
                                                                        Else
                                                                            If Mid(st, 1, 1) = "°" Then
                                                                                w = w + 12
                                                                            Else
                                                                                w = w + 28
                                                                            End If
                                                                            x = x + 2
                                                                        End If


                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            ' Button7 passes su = 18, so answer lines break at 36 half-width units or past 486
            ' pixels.
            If x >= su * 2 Or w > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + w, yy)
                    st &= " "
                    st = st.Remove(0, 1)
                End If
                y = w
                x = 0
                yy = yy + d
                w = 0

            End If

            st = st.Remove(0, 1)

        Next
        g5.Dispose()
        img5.Dispose()

    End Sub
    ''' <summary>
    ''' Resets the state of the current problem before a generator fills it. Both pictures are
    ''' whitened to their boxes' sizes and reattached. monst(1) to monst(4), mkota(1) to mkota(8)
    ''' and itist(1) to itist(14) are blanked, so nothing left by a previous kind shows through.
    ''' </summary>
    Public Sub syoki()

        g.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = img
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        For i = 1 To 4
            monst(i) = ""
        Next
        For i = 1 To 8
            mkota(i) = ""
        Next
        For mo = 1 To 14
            itist(mo) = 0
        Next


    End Sub
    ''' <summary>
    ''' Bread problem: j1 buns of one kind and k1 of the other, both from 50 to 150 in steps of 10
    ''' and different. Percentages aa and bb, above 70 and different, are chosen so each sold count
    ''' is whole. The answer is x = j1 and y = k1.
    ''' </summary>
    Public Sub Monq11()

        syoki()
        monnum = 1
        Dim j1, k1, x, y, z, m As Integer
        Dim xx As String
        j1 = (rnd.Next(5, 16)) * 10
        Do
            k1 = (rnd.Next(5, 16)) * 10
        Loop While j1 = k1
        ' Finds the first aa from 71 up with j1 * aa divisible by 100. For j1 = 50 that is 72,
        ' since 50 * 72 = 3600, and for j1 = 120 it is 75.
        Dim aa As Integer = 70
        Do
            aa = aa + 1
            x = (j1 * aa) Mod 100
            ' If no percentage up to 96 works, a new j1 is drawn and the search restarts from 71.
            If aa > 96 Then
                j1 = (rnd.Next(5, 16)) * 10
                aa = 70
            End If
        Loop While x <> 0
        ' The same search for bb also skips bb equal to aa. With aa = 72 and k1 = 150, bb = 72 is
        ' rejected, so bb becomes 74.
        Dim bb As Integer = 70
        Do
            bb = bb + 1
            y = (k1 * bb) Mod 100
            If bb > 96 Then
                k1 = (rnd.Next(5, 16)) * 10
                bb = 70
            End If
        Loop While (y <> 0) Or Not (aa <> bb)

        z = j1 + k1
        ' Each term is whole because of the searches, so the Double division lands exactly on the
        ' Integer. With 50 at 72% and 120 at 75%, m = 36 + 90 = 126.
        m = (j1 * aa / 100) + (k1 * bb / 100)

        mkota(3) = "あんぱん" & CType(j1, String) & "個"
        mkota(4) = "クリームパン" & CType(k1, String) & "個"
        mkota(1) = "x+y=" & z.ToString
        ' The percentages print as decimals, giving for example "0.72x+0.75y=126".
        mkota(2) = (aa / 100).ToString & "x+" & (bb / 100).ToString & "y=" & m.ToString
        xx = "　あるパン屋では，あんパンとクリームパンを合わせて" & z.ToString & "個つくった。午前中にそのうち，" & _
            "あんパンは" & aa.ToString & "％，クリームパンは" & bb.ToString & "％，合わせて" & m.ToString & "個売れた。あんパンをx個，クリームパンをy個つくったとし連立方程式をつくり，それぞれのつくった個数を求めなさい。"


        ' Only the main text, a heading and blank extra rows are used, so mon1 draws one line
        ' block and Button7 shows the heading with two equations and two values.
        monst(1) = xx
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        ' itist(1) = 0 puts the question at the top of the picture; itist(4) is copied into moniti
        ' for other users.
        itist(1) = 0
        itist(4) = 300

    End Sub
    ''' <summary>
    ''' Mixing problem: j1 grams at a% and k1 grams at b% salt, both amounts from 50 to 500 in steps
    ''' of 50 and the percentages even values from 2 to 12. These are redrawn until the mixture has
    ''' a whole-number percentage n1.
    ''' </summary>
    Public Sub Monq12()

        syoki()
        monnum = 2
        Dim j1, k1, a, b, x, y, z, m, n1 As Integer
        Dim xx As String

        j1 = (rnd.Next(1, 11)) * 50
        ' j1 is drawn once. k1, a and b are redrawn until the total salt m (in hundredths of a
        ' gram) divides evenly by the total mass z and the two masses differ; b is always kept
        ' different from a.
        Do
            k1 = (rnd.Next(1, 11)) * 50
            a = (rnd.Next(1, 7)) * 2

            Do
                b = (rnd.Next(1, 7)) * 2
            Loop While a = b
            z = j1 + k1
            m = (j1 * a) + (k1 * b)

        Loop While Not ((m Mod z = 0) And (j1 <> k1))
        ' For 100 g at 4% and 300 g at 8%: z = 400 and m = 400 + 2400 = 2800, so n1 = 7.
        n1 = m / z
        ' The gram unit is wrapped as @g@ so the drawing routines print it upright instead of as
        ' an italic variable.
        mkota(3) = a.ToString & "%食塩水" & j1.ToString & "@g@"
        mkota(4) = b.ToString & "%食塩水" & k1.ToString & "@g@"
        mkota(1) = "x+y=" & z.ToString
        ' Salt masses print in grams, so the second equation of the example reads
        ' "0.04x+0.08y=28".
        mkota(2) = (a / 100).ToString & "x+" & (b / 100).ToString & "y=" & (m / 100).ToString
        xx = "　花子さんは，" & n1.ToString & "％の食塩水を" & z.ToString & "@g@つくりたいと考え，" & a.ToString & "％の食塩水x@g@と，" & b.ToString & _
           "％の食塩水y@g@を混ぜつくった。このとき成り立つ連立方程式をつくり，それぞれの食塩水の質量を求めなさい。"


        monst(1) = xx
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0
        itist(4) = 360

    End Sub
    ''' <summary>
    ''' Price problem: apples at c = a + b yen and persimmons at a yen, bought h and i at a time. On
    ''' a sale day the prices drop by d and e tenths and f and g more pieces are bought. The answer
    ''' is x = h and y = i.
    ''' </summary>
    Public Sub Monq13()

        syoki()
        monnum = 3
        Dim x, a, b, c, d, e, f, g, h, i, j, k, l, m, zz As Integer
        Dim aa, bb, n As String

        ' a runs from 100 to 150 and b from 20 to 50, both in steps of 10, so c is also a multiple
        ' of 10.
        a = (rnd.Next(10, 16)) * 10
        b = (rnd.Next(2, 6)) * 10
        c = a + b
        ' d and e are different discounts of 1 to 3 tenths.
        d = rnd.Next(1, 4)
        Do
            e = rnd.Next(1, 4)
        Loop While d = e
        ' The fruit with the larger discount gets two extra pieces and the other one.
        If d > e Then
            f = 2
            g = 1
        Else
            f = 1
            g = 2
        End If
        ' h runs from 3 to 7 and i from 4 to 8, never equal.
        h = (rnd.Next(3, 8))
        Do
            i = (rnd.Next(4, 9))
        Loop While h = i
        ' Cost on the first visit: h apples at c yen plus i persimmons at a yen.
        j = h * c + i * a
        ' Since a and c are multiples of 10, each discounted price is whole. With a = 120, c =
        ' 150, d = 2, e = 1, h = 3 and i = 5: k = 150 * 8 * 5 / 10 + 120 * 9 * 6 / 10 = 600 + 648
        ' = 1248.
        k = ((c * (10 - d) * (h + f)) / 10) + ((a * (10 - e) * (i + g)) / 10)

        mkota(3) = "りんご " + h.ToString + "個"
        mkota(4) = "柿 " + i.ToString + "個"
        mkota(1) = c.ToString & "x+" & a.ToString & "y=" & j.ToString
        ' For that example the second equation reads "120(x+2)+108(y+1)=1248".
        mkota(2) = (c * (10 - d) / 10).ToString & "(x+" & f.ToString & ")+" & (a * (10 - e) / 10).ToString & "(y+" & g.ToString & ")=" & k.ToString

        aa = "　Ａ店で2週間前に" & c.ToString & "円のりんごと" & a.ToString & "円の柿をそれぞれ数個買ったら" & j.ToString & "円だった。" &
            "次に特売日にりんごと柿を買いに行ったら，2週間前の値段のりんごが" & d.ToString & "割引き，柿が" & e.ToString & "割引きだったので，" &
            "2週間前より，りんごは" & f.ToString & "個，柿は" & g.ToString & "個多く買ったら" & k.ToString & "円だった。" &
            "2週間前に買った個数をりんごx個，柿y個として連立方程式をつくり，その個数を求めなさい。"

        monst(1) = aa
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0
        itist(4) = 360

    End Sub
    ''' <summary>
    ''' Reverse problem: a system in x and y whose coefficients hold the unknowns a and b, with its
    ''' solution given. The student builds the system in a and b.
    ''' </summary>
    Public Sub Monq14()

        syoki()
        monnum = 4
        Dim i, j, k, l, m, n As Integer
        Dim a, b, c, d, e As String
        ' i and j run from -8 to 9, are nonzero and differ from each other.
        Do
            i = 9 - rnd.Next(0, 18)
        Loop While i = 0
        Do
            j = 9 - rnd.Next(0, 18)
        Loop While i = j Or j = 0
        ' k and l are redrawn until they are nonzero and different; each lies from -9 to 10 and
        ' becomes the answer a = k, b = l.
        Do
            k = 10 - rnd.Next(0, 20)
            l = 10 - rnd.Next(0, 20)
        Loop Until Not (k = l) And k <> 0 And l <> 0

        ' The right-hand sides come from putting x = i and y = j into ax + by and 2ax - 3by.
        m = k * i + l * j
        n = 2 * k * i - 3 * l * j
        mkota(3) = "a=" & k.ToString
        mkota(4) = "b=" & l.ToString
        Dim i1 As String
        Dim j1 As String
        ' A coefficient of 1 is left out and -1 becomes a bare minus sign, so "1a" and "-1a" never
        ' appear.
        If i = 1 Then
            i1 = ""
        Else
            If i = -1 Then
                i1 = "-"
            Else
                i1 = i.ToString
            End If
        End If

        ' The second coefficient always carries its own sign, with +1 and -1 reduced to "+" and
        ' "-".
        If j = 1 Then
            j1 = "+"
        Else
            If j = -1 Then
                j1 = "-"
            Else
                If j > 0 Then
                    j1 = "+" & j.ToString
                Else
                    j1 = j.ToString
                End If

            End If
        End If
        Dim j2 As String
        ' The coefficient of b in the second equation is -3 * j, which can never be 1 or -1, so
        ' only its sign needs handling. 2 * i likewise never needs the 1 rule.
        If -3 * j > 0 Then
            j2 = "+" & (-3 * j).ToString
        Else
            j2 = (-3 * j).ToString
        End If

        ' With i = 2, j = -3, k = 4 and l = 5: m = 8 - 15 = -7 and n = 16 + 45 = 61, giving
        ' "2a-3b=-7" and "4a+9b=61".
        mkota(1) = i1 & "a" & j1 & "b=" & m.ToString
        mkota(2) = (2 * i).ToString & "a" & j2 & "b=" & n.ToString

        b = "　連立方程式"
        ' The leading spaces indent the two given equations so they sit right of the brace that
        ' mon4 draws.
        a = "              ax+by=" & m.ToString
        c = "              2ax-3by=" & n.ToString
        d = "の解がx=" & i.ToString & ",y=" & j.ToString & "であった。このときのaとbに成り立つ連立方程式をつくり，aとbの値を求めなさい。"


        monst(1) = a
        monst(2) = b
        monst(3) = c
        monst(4) = d
        ' The layout marker names the brace; mon4 draws the question in four rows at itist(1),
        ' itist(2), itist(3) and itist(5).
        monst(5) = "kakko"

        ' Rows at 0, 30, 50 and 100 pixels put the heading above the braced pair and the closing
        ' sentence below it.
        itist(1) = 0
        itist(2) = 30
        itist(3) = 50
        itist(4) = 300
        itist(5) = 100
        itist(6) = 0

    End Sub
    ''' <summary>
    ''' Stamp problem: one of four fixed postage amounts with a-yen and 20-yen stamps. The count x
    ''' of a-yen stamps is restricted so the 20-yen count y comes out whole and positive.
    ''' </summary>
    Public Sub Monq15()

        syoki()
        monnum = 5
        Dim j1, k1, x, y, z, m, a, b, c, d As Integer
        Dim xx As String
        ' Case 0 uses even x from 2 to 8 with 30-yen stamps, because 300 - 30x is a multiple of 20
        ' only for even x. Cases 1 to 3 use odd x; for example 710 with x = 13 gives y = (710 -
        ' 650) / 20 = 3.
        Select Case rnd.Next(0, 4)
            Case 0
                a = 30 : b = 20 : c = 300 : x = (rnd.Next(1, 5)) * 2
                ' The Double division is exact for every x a case allows, so y takes a whole
                ' value.
                y = (c - a * x) / b
                d = x : m = y
            Case 1
                a = 30 : b = 20 : c = 350 : x = (rnd.Next(1, 5)) * 2 + 1
                y = (c - a * x) / b
                d = x : m = y
            Case 2
                a = 50 : b = 20 : c = 510 : x = (rnd.Next(2, 5)) * 2 + 1
                y = (c - a * x) / b
                d = x : m = y
            Case 3
                a = 50 : b = 20 : c = 710 : x = (rnd.Next(2, 7)) * 2 + 1
                y = (c - a * x) / b
                d = x : m = y
        End Select
        ' z equals the postage c again, since y was derived from it.
        z = a * x + b * y
        mkota(3) = a.ToString & "円切手 " & d.ToString & "枚"
        mkota(4) = "20円切手 " & m.ToString & "枚"
        mkota(1) = "x+y=" & (x + y).ToString
        mkota(2) = a.ToString & "x+" & (b).ToString & "y=" & z.ToString
        xx = "　規格外の郵便を送ろうと考え，料金を調べたところ" & c.ToString & "円だった。家にあった手持ちの切手は，" & a.ToString & "円切手と20円切手だった。" & _
            "手持ちの切手から合計" & (x + y).ToString & "枚使うと，丁度郵便料金になる。使う" & a.ToString & "円切手をx枚，20円切手をy枚とし連立方程式をつくり，" &
            "それぞれの枚数を求めなさい。"

        monst(1) = xx
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0
        itist(4) = 360


    End Sub
    ''' <summary>
    ''' Price problem with the unit prices as the answer: pencils at g yen and notebooks at h yen,
    ''' bought in two different mixes.
    ''' </summary>
    Public Sub Monq16()

        syoki()
        monnum = 6
        Dim a, b, c, d, e, f, g, h As Integer
        Dim xx As String
        ' a runs from 2 to 9; b, c and d run from 2 to 10, with c kept different from a.
        a = rnd.Next(2, 10)
        Do
            c = rnd.Next(2, 11)
        Loop While a = c

        b = rnd.Next(2, 11)

        ' d is redrawn until it differs from b and a * d differs from b * c. A nonzero determinant
        ' ad - bc means the pair of equations has exactly one solution. For a = 2, b = 3, c = 5, d
        ' = 4 it is 8 - 15 = -7.
        Do
            d = rnd.Next(2, 11)

        Loop Until Not (b = d) And Not (a * d = b * c)

        ' g runs from 40 to 70 and h from 100 to 170, both in steps of 10.
        g = (rnd.Next(4, 8)) * 10
        h = (rnd.Next(10, 18)) * 10
        ' With the example counts and g = 50, h = 120: e = 100 + 360 = 460 and f = 250 + 480 =
        ' 730.
        e = g * a + h * b
        f = g * c + h * d

        mkota(3) = "鉛筆 " & g.ToString & "円"
        mkota(4) = "ノート " & h.ToString & "円"
        mkota(1) = a.ToString & "x+" & b.ToString & "y=" & e.ToString
        mkota(2) = c.ToString & "x+" & d.ToString & "y=" & f.ToString
        xx = "　鉛筆" & a.ToString & "本とノート" & b.ToString & "冊の代金は" & e.ToString & "円，鉛筆" & c.ToString & "本とノート" &
            d.ToString & "冊の代金は" & f.ToString & "円である。鉛筆をx円，ノートをy円とし連立方程式をつくり，xとyの値を求めなさい。"

        monst(1) = xx
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0
        itist(4) = 200


    End Sub
    ''' <summary>
    ''' Produces a batch of six bread problems. The last one generated is drawn on the question
    ''' picture with the label 1.
    ''' </summary>
    Public Sub mon1()
        monnum = 1
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim hh As Integer
        Dim xx As String
        Dim mond As String
        Dim boll3 As Boolean
        Dim su As Integer
        su = 6
        ' Clears the first six answer slots before the batch is filled.
        For i = 1 To su
            monkotas(i) = ""
        Next
        ' Seeds moniti(1) to moniti(14) from itist as it stands, which is whatever the previous
        ' generation left. The writes below cover index hh + 10k, so moniti(7) to moniti(10) keep
        ' these seeded values.
        For i = 1 To 14
            moniti(i) = itist(i)
        Next


        hh = 0
        ' hh is the slot, 1 to 6, for the problem being generated.
        For i = 1 To su
            hh = hh + 1
            ' Regenerates while the new question text equals any of mondai(1) to mondai(5) as they
            ' stand at that moment. That includes earlier problems of this batch and text still
            ' left from a previous batch.
            Do
                xx = ""
                mond = ""
                boll3 = False
                Monq11()
                mond = monst(1)
                For j = 1 To su - 1
                    If mond = mondai(j) Then
                        boll3 = True
                    End If

                Next


            Loop While boll3
            ' Files the current problem into slot hh. Field n goes to index hh + 10 * (n - 1), for
            ' example monst(3) of the fourth problem to mondai(24).
            mondai(hh) = monst(1)
            mondai(hh + 10) = monst(2)
            mondai(hh + 20) = monst(3)
            mondai(hh + 30) = monst(4)
            mondai(hh + 40) = monst(5)
            mondai(hh + 50) = monst(6)
            mondai(hh + 60) = monst(7)
            mondai(hh + 70) = monst(8)
            monkotas(hh) = mkota(1)
            monkotas(hh + 10) = mkota(2)
            monkotas(hh + 20) = mkota(3)
            monkotas(hh + 30) = mkota(4)
            monkotas(hh + 40) = mkota(5)
            monkotas(hh + 50) = mkota(6)
            monkotas(hh + 60) = mkota(7)
            monkotas(hh + 70) = mkota(8)

            ' Layout values are filed the same way, all fourteen of them, up to index hh + 130.
            moniti(hh) = itist(1)
            moniti(hh + 10) = itist(2)
            moniti(hh + 20) = itist(3)
            moniti(hh + 30) = itist(4)
            moniti(hh + 40) = itist(5)
            moniti(hh + 50) = itist(6)
            moniti(hh + 60) = itist(7)
            moniti(hh + 70) = itist(8)
            moniti(hh + 80) = itist(9)
            moniti(hh + 90) = itist(10)
            moniti(hh + 100) = itist(11)
            moniti(hh + 110) = itist(12)
            moniti(hh + 120) = itist(13)
            moniti(hh + 130) = itist(14)


        Next
        ' Only the last generated problem is drawn, because monst still holds it. The label sits
        ' 13 pixels below itist(1) to line up with gyou2's own 12-pixel offset.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same batch and drawing steps as mon1, using the mixing generator and the label 2.
    ''' </summary>
    Public Sub mon2()
        monnum = 2
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim hh As Integer
        Dim xx As String
        Dim mond As String
        Dim boll3 As Boolean
        Dim su As Integer
        su = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next


        hh = 0
        For i = 1 To su
            hh = hh + 1
            Do
                xx = ""
                mond = ""
                boll3 = False
                Monq12()
                mond = monst(1)
                For j = 1 To su - 1
                    If mond = mondai(j) Then
                        boll3 = True
                    End If

                Next


            Loop While boll3
            mondai(hh) = monst(1)
            mondai(hh + 10) = monst(2)
            mondai(hh + 20) = monst(3)
            mondai(hh + 30) = monst(4)
            mondai(hh + 40) = monst(5)
            mondai(hh + 50) = monst(6)
            mondai(hh + 60) = monst(7)
            mondai(hh + 70) = monst(8)
            monkotas(hh) = mkota(1)
            monkotas(hh + 10) = mkota(2)
            monkotas(hh + 20) = mkota(3)
            monkotas(hh + 30) = mkota(4)
            monkotas(hh + 40) = mkota(5)
            monkotas(hh + 50) = mkota(6)
            monkotas(hh + 60) = mkota(7)
            monkotas(hh + 70) = mkota(8)

            moniti(hh) = itist(1)
            moniti(hh + 10) = itist(2)
            moniti(hh + 20) = itist(3)
            moniti(hh + 30) = itist(4)
            moniti(hh + 40) = itist(5)
            moniti(hh + 50) = itist(6)
            moniti(hh + 60) = itist(7)
            moniti(hh + 70) = itist(8)
            moniti(hh + 80) = itist(9)
            moniti(hh + 90) = itist(10)
            moniti(hh + 100) = itist(11)
            moniti(hh + 110) = itist(12)
            moniti(hh + 120) = itist(13)
            moniti(hh + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same batch and drawing steps as mon1, using the apple and persimmon generator and the label
    ''' 3.
    ''' </summary>
    Public Sub mon3()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim hh As Integer
        Dim xx As String
        Dim mond As String
        Dim boll3 As Boolean
        Dim su As Integer
        su = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next


        hh = 0
        For i = 1 To su
            hh = hh + 1
            Do
                xx = ""
                mond = ""
                boll3 = False
                Monq13()
                mond = monst(1)
                For j = 1 To su - 1
                    If mond = mondai(j) Then
                        boll3 = True
                    End If

                Next


            Loop While boll3
            mondai(hh) = monst(1)
            mondai(hh + 10) = monst(2)
            mondai(hh + 20) = monst(3)
            mondai(hh + 30) = monst(4)
            mondai(hh + 40) = monst(5)
            mondai(hh + 50) = monst(6)
            mondai(hh + 60) = monst(7)
            mondai(hh + 70) = monst(8)
            monkotas(hh) = mkota(1)
            monkotas(hh + 10) = mkota(2)
            monkotas(hh + 20) = mkota(3)
            monkotas(hh + 30) = mkota(4)
            monkotas(hh + 40) = mkota(5)
            monkotas(hh + 50) = mkota(6)
            monkotas(hh + 60) = mkota(7)
            monkotas(hh + 70) = mkota(8)

            moniti(hh) = itist(1)
            moniti(hh + 10) = itist(2)
            moniti(hh + 20) = itist(3)
            moniti(hh + 30) = itist(4)
            moniti(hh + 40) = itist(5)
            moniti(hh + 50) = itist(6)
            moniti(hh + 60) = itist(7)
            moniti(hh + 70) = itist(8)
            moniti(hh + 80) = itist(9)
            moniti(hh + 90) = itist(10)
            moniti(hh + 100) = itist(11)
            moniti(hh + 110) = itist(12)
            moniti(hh + 120) = itist(13)
            moniti(hh + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Batch of six reverse problems. Because Monq14 runs after this method's own monnum
    ''' assignment, the value left in monnum is the generator's.
    ''' </summary>
    Public Sub mon4()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim hh As Integer
        Dim xx As String
        Dim mond As String
        Dim boll3 As Boolean
        Dim su As Integer
        su = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next


        hh = 0
        For i = 1 To su
            hh = hh + 1
            Do
                xx = ""
                mond = ""
                boll3 = False
                Monq14()
                mond = monst(1)
                For j = 1 To su - 1
                    If mond = mondai(j) Then
                        boll3 = True
                    End If

                Next


            Loop While boll3
            mondai(hh) = monst(1)
            mondai(hh + 10) = monst(2)
            mondai(hh + 20) = monst(3)
            mondai(hh + 30) = monst(4)
            mondai(hh + 40) = monst(5)
            mondai(hh + 50) = monst(6)
            mondai(hh + 60) = monst(7)
            mondai(hh + 70) = monst(8)
            monkotas(hh) = mkota(1)
            monkotas(hh + 10) = mkota(2)
            monkotas(hh + 20) = mkota(3)
            monkotas(hh + 30) = mkota(4)
            monkotas(hh + 40) = mkota(5)
            monkotas(hh + 50) = mkota(6)
            monkotas(hh + 60) = mkota(7)
            monkotas(hh + 70) = mkota(8)

            moniti(hh) = itist(1)
            moniti(hh + 10) = itist(2)
            moniti(hh + 20) = itist(3)
            moniti(hh + 30) = itist(4)
            moniti(hh + 40) = itist(5)
            moniti(hh + 50) = itist(6)
            moniti(hh + 60) = itist(7)
            moniti(hh + 70) = itist(8)
            moniti(hh + 80) = itist(9)
            moniti(hh + 90) = itist(10)
            moniti(hh + 100) = itist(11)
            moniti(hh + 110) = itist(12)
            moniti(hh + 120) = itist(13)
            moniti(hh + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)
        ' The brace is drawn first: its white tile would otherwise cover text placed under it. It
        ' is stretched to 150 pixels to span the two given equations.
        gkakko(200, 10, 150)
        ' Draws the four rows at the positions Monq14 stored. The closing sentence, monst(4), goes
        ' at itist(5) so it sits below the brace.
        gyou2(20, itist(1), monst(1), 20)
        gyou2(20, itist(2), monst(2), 20)
        gyou2(20, itist(3), monst(3), 20)
        gyou2(20, itist(5), monst(4), 20)

        PictureBox1.Image = img

    End Sub
    ''' <summary>
    ''' Same batch and drawing steps as mon1, using the stamp generator and the label 5; the
    ''' generator's monnum is the one left behind.
    ''' </summary>
    Public Sub mon5()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim hh As Integer
        Dim xx As String
        Dim mond As String
        Dim boll3 As Boolean
        Dim su As Integer
        su = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next


        hh = 0
        For i = 1 To su
            hh = hh + 1
            Do
                xx = ""
                mond = ""
                boll3 = False
                Monq15()
                mond = monst(1)
                For j = 1 To su - 1
                    If mond = mondai(j) Then
                        boll3 = True
                    End If

                Next


            Loop While boll3
            mondai(hh) = monst(1)
            mondai(hh + 10) = monst(2)
            mondai(hh + 20) = monst(3)
            mondai(hh + 30) = monst(4)
            mondai(hh + 40) = monst(5)
            mondai(hh + 50) = monst(6)
            mondai(hh + 60) = monst(7)
            mondai(hh + 70) = monst(8)
            monkotas(hh) = mkota(1)
            monkotas(hh + 10) = mkota(2)
            monkotas(hh + 20) = mkota(3)
            monkotas(hh + 30) = mkota(4)
            monkotas(hh + 40) = mkota(5)
            monkotas(hh + 50) = mkota(6)
            monkotas(hh + 60) = mkota(7)
            monkotas(hh + 70) = mkota(8)

            moniti(hh) = itist(1)
            moniti(hh + 10) = itist(2)
            moniti(hh + 20) = itist(3)
            moniti(hh + 30) = itist(4)
            moniti(hh + 40) = itist(5)
            moniti(hh + 50) = itist(6)
            moniti(hh + 60) = itist(7)
            moniti(hh + 70) = itist(8)
            moniti(hh + 80) = itist(9)
            moniti(hh + 90) = itist(10)
            moniti(hh + 100) = itist(11)
            moniti(hh + 110) = itist(12)
            moniti(hh + 120) = itist(13)
            moniti(hh + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same batch and drawing steps as mon1, using the pencil and notebook generator and the label
    ''' 6; the generator's monnum is the one left behind.
    ''' </summary>
    Public Sub mon6()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim hh As Integer
        Dim xx As String
        Dim mond As String
        Dim boll3 As Boolean
        Dim su As Integer
        su = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next


        hh = 0
        For i = 1 To su
            hh = hh + 1
            Do
                xx = ""
                mond = ""
                boll3 = False
                Monq16()
                mond = monst(1)
                For j = 1 To su - 1
                    If mond = mondai(j) Then
                        boll3 = True
                    End If

                Next


            Loop While boll3
            mondai(hh) = monst(1)
            mondai(hh + 10) = monst(2)
            mondai(hh + 20) = monst(3)
            mondai(hh + 30) = monst(4)
            mondai(hh + 40) = monst(5)
            mondai(hh + 50) = monst(6)
            mondai(hh + 60) = monst(7)
            mondai(hh + 70) = monst(8)
            monkotas(hh) = mkota(1)
            monkotas(hh + 10) = mkota(2)
            monkotas(hh + 20) = mkota(3)
            monkotas(hh + 30) = mkota(4)
            monkotas(hh + 40) = mkota(5)
            monkotas(hh + 50) = mkota(6)
            monkotas(hh + 60) = mkota(7)
            monkotas(hh + 70) = mkota(8)

            moniti(hh) = itist(1)
            moniti(hh + 10) = itist(2)
            moniti(hh + 20) = itist(3)
            moniti(hh + 30) = itist(4)
            moniti(hh + 40) = itist(5)
            moniti(hh + 50) = itist(6)
            moniti(hh + 60) = itist(7)
            moniti(hh + 70) = itist(8)
            moniti(hh + 80) = itist(9)
            moniti(hh + 90) = itist(10)
            moniti(hh + 100) = itist(11)
            moniti(hh + 110) = itist(12)
            moniti(hh + 120) = itist(13)
            moniti(hh + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub


    ''' <summary>
    ''' Each of the six buttons makes a fresh batch of its own kind and shows its last problem.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        mon1()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        mon2()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        mon3()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        mon4()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        mon5()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        mon6()
    End Sub

    ''' <summary>
    ''' Regenerates a batch of the kind last made, chosen by monnum, then reopens Form32 and Form33.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click

        ' monnum is still 0 when no generator has run since the form opened, so an error message
        ' is shown instead.
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            Select Case monnum
                Case 1
                    mon1()

                Case 2
                    mon2()

                Case 3
                    mon3()

                Case 4
                    mon4()

                Case 5
                    mon5()

                Case 6
                    mon6()

            End Select
            ' Closing a default form instance disposes it, so the following Show brings up a new
            ' instance instead of the old window.
            Form32.Close()
            Form32.Show()
            Form33.Close()
            Form33.Show()
        End If
    End Sub

    ''' <summary>
    ''' Draws the answer for the current problem on the left of the answer picture: the heading,
    ''' then the braced pair of equations, then the two values, all with su = 18.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        g3.FillRectangle(Brushes.White, 0, 0, 230, 600)
        ' monst(2) stays Nothing until a generator has run. In that case only the cleared area is
        ' left, and the picture box is not reassigned.
        If monst(2) Is Nothing Then Exit Sub
        gyou23(0, 10, monst(2), 18)
        ' Every generator sets monst(3) and monst(4) to either text or a single space, so after
        ' any generation both blocks are drawn.
        If monst(3) <> "" Then
            ' kakko places its brace at (-3, 60) with a height of 150 pixels. That spans the
            ' equation rows drawn at 60 and 120.
            kakko(7, 73, 150)
            gyou23(20, 60, mkota(1), 18)
            gyou23(20, 120, mkota(2), 18)
        End If
        If monst(4) <> "" Then
            gyou23(20, 200, mkota(3), 18)
            gyou23(20, 240, mkota(4), 18)
        End If

        PictureBox3.Image = img3
    End Sub

    ''' <summary>
    ''' Clicking the question picture offers to copy it to the clipboard as an image.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick

        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "",
        MessageBoxButtons.YesNo,
        MessageBoxIcon.Information)

        If result = DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    ' Passing True keeps the copied image on the clipboard after the program
                    ' exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Same copy offer for the answer picture.
    ''' </summary>
    Private Sub PictureBox3_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "",
        MessageBoxButtons.YesNo,
        MessageBoxIcon.Information)

        If result = DialogResult.Yes Then
            With PictureBox3
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Closes Form32 and Form33 together with this form.
    ''' </summary>
    Private Sub Form31_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Form32.Close()
        Form33.Close()
    End Sub

    ''' <summary>
    ''' Reopens Form35 as a new instance each time.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Form35.Close()
        Form35.Show()
    End Sub

    ''' <summary>
    ''' Reopens Form34 as a new instance each time.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Form34.Close()
        Form34.Show()
    End Sub
End Class
