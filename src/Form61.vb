Public Class Form61

    Public canvas As Bitmap = New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    Public pic As Bitmap = New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Public g4can1 As Bitmap = New Bitmap(600, 50)
    Dim g4c1 As Graphics = Graphics.FromImage(g4can1)

    ''' <summary>
    ''' img is 1300 px wide, but PictureBox1 shows only its left 600 px. g3 draws into img3 for
    ''' PictureBox3.
    ''' </summary>
    Dim img As Bitmap = New Bitmap(1300, 600)
    ''' <summary>
    ''' Every preview drawn by gyou2, gkakko and the mon routines goes through g onto img, and syoki
    ''' and the mon routines bind img to PictureBox1 after clearing it.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As Bitmap = New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' img3 is only 500 px wide, so the 600 px white fill in Button7 is clipped to the bitmap's own
    ''' width.
    ''' </summary>
    Dim img3 As Bitmap = New Bitmap(500, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As Bitmap = New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim fntcm As Font = New Font("Times New Roman", 23, FontStyle.Regular)
    Dim fnts As Font = New Font("ＭＳ Ｐ明朝", 16, FontStyle.Regular)
    ''' <summary>
    ''' fnt is the body font of both layout routines: plain characters, fraction digits, root signs,
    ''' unit tokens and the glyphs inside the stretched bracket tiles all use it.
    ''' </summary>
    Dim fnt As Font = New Font("ＭＳ 明朝", 20, FontStyle.Regular)
    Dim fntn As Font = New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnti As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc draws the single brace that kakko and gkakko stretch. It is larger than fnt so the
    ''' glyph keeps some weight when scaled to bai px.
    ''' </summary>
    Dim fntc As Font = New Font("Times New Roman", 26, FontStyle.Regular)
    ''' <summary>
    ''' fntcc draws variable letters, fntt small exponents and fnt ordinary text.
    ''' </summary>
    Dim fntcc As Font = New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntg As Font = New Font("ＭＳ 明朝", 16, FontStyle.Regular)
    Dim fntgi As Font = New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As Font = New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As Font = New Font("ＭＳ Ｐゴシック", 20, FontStyle.Regular)
    Dim fntt As Font = New Font("ＭＳ Ｐゴシック", 12, FontStyle.Regular)
    Dim fnte As Font = New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b is the only pen the drawing routines here use: fraction bars, root overlines and the
    ''' arc of the "¢" token.
    ''' </summary>
    Dim pen1b As Pen = New Pen(Color.Black, 1)
    Dim pen2b As Pen = New Pen(Color.Black, 2)
    Dim pen3b As Pen = New Pen(Color.Black, 3)
    Dim pen4b As Pen = New Pen(Color.Black, 4)
    Dim hpen As Pen = New Pen(Color.Black, 1)
    Dim npen As Pen = New Pen(Color.Black, 1)
    Dim pen1r As Pen = New Pen(Color.Red, 1)

    ''' <summary>
    ''' One shared Random feeds every generator. Next(a, b) returns a value from a up to b-1, so
    ''' every range below excludes its upper bound.
    ''' </summary>
    Dim rnd As New System.Random()

    ''' <summary>
    ''' Indexed as slot + 10*(field-1): mondai and monkotas hold 8 fields and moniti holds 14, for
    ''' up to 10 slots.
    ''' </summary>
    Public moniti(140) As Integer
    ''' <summary>
    ''' monkotas keeps each slot's answer strings, copied from mkota. Button7 reads mkota directly
    ''' instead, so it only ever shows the last problem generated.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' mondai keeps each slot's display strings, copied from monst. The mon routines also scan
    ''' mondai(1) to mondai(5) to reject repeated problems.
    ''' </summary>
    Public mondai(120) As String
    ''' <summary>
    ''' monnum is set by each mon routine and stays 0 until one has run. Button8 reads it to decide
    ''' which set to rebuild.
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
    ''' mkota(1) to mkota(8) hold one problem's answer lines. syoki blanks them and a generator
    ''' fills the ones it uses. mkota(1) and mkota(2) are the equations and mkota(3) and mkota(4)
    ''' the results, while triangle problems use mkota(2), mkota(4), mkota(5) and mkota(6).
    ''' </summary>
    Public mkota(10) As String
    ''' <summary>
    ''' monst(1) is the question text, or, for triangle problems, monst(1) to monst(3) are the three
    ''' equations and monst(4) the question. monst(2) doubles as the heading line of the answer
    ''' panel for the other kinds.
    ''' </summary>
    Public monst(10) As String

    ''' <summary>
    ''' itist holds vertical offsets in px. The previews draw at itist(1), itist(2), itist(3) and
    ''' itist(5), and syoki zeroes all 14 before each generator sets its own.
    ''' </summary>
    Public itist(14) As Integer

    ''' <summary>
    ''' gyou2 and gyou23 use this Shift_JIS byte count to tell half-width characters from full-width
    ''' ones.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        ' In Shift_JIS a half-width character such as "a" or "3" encodes to 1 byte and a
        ' full-width one such as "表" to 2, so a one-character string gives 1 or 2.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(
        stTarget)
    End Function
    ''' <summary>
    ''' Returns the whole string when iLength exceeds its length. A negative iLength makes Substring
    ''' throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String,
        ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            ' Example: sRight("abcde", 2) takes Substring(3) and gives "de", while sRight("ab", 5)
            ' gives "ab" unchanged.
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Same length rule as sRight, taken from the left.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String,
        ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            ' Example: sLeft("abcde", 2) gives "ab", and sLeft("ab", 5) returns "ab" unchanged.
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function
    Dim b10 As Boolean

    ''' <summary>
    ''' Stretches a "{" glyph to a height of bai px on img3 so it can span several answer lines.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)

        ' The brace is drawn once into a small white tile, so the stretch below scales the glyph
        ' together with its white background. The stretched rectangle therefore paints white over
        ' whatever was under it on img3.
        Dim img10 As Bitmap = New Bitmap(30, 60)
        Dim g10 As Graphics = Graphics.FromImage(img10)
        g10.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g10.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The tile's 60 px height becomes bai. With Button7's call kakko(7, 73, 150), it covers x
        ' from -3 to 27 and y from 60 to 210, which spans the equation lines drawn at 60 and 120.
        g3.DrawImage(img10, xx - 10, yy - 13, 30, bai)
        ' A new tile and Graphics are made on every call, so both are disposed here to free their
        ' GDI resources.
        g10.Dispose()
        img10.Dispose()
    End Sub
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)

        ' Same tile and scaling as kakko, but the result goes through g onto img for the problem
        ' preview rather than onto img3.
        Dim img10 As Bitmap = New Bitmap(30, 60)
        Dim g10 As Graphics = Graphics.FromImage(img10)
        g10.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g10.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img10, xx - 10, yy - 13, 30, bai)
        g10.Dispose()
        img10.Dispose()
    End Sub

    ''' <summary>
    ''' Lays out the marked-up text st on img starting at (xx, yy), wrapping at su full-width
    ''' characters per line. Letters a to z are drawn italic in fntcc, other characters in fnt, and
    ''' the marker characters below produce roots, fractions, exponents and brackets.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer,
            ByVal st As String, ByVal su As Integer)

        Dim x1 As Integer
        ' imgp is a single 50x100 scratch tile shared by all four bracket tokens. It is refilled
        ' white before each use and disposed when the method ends.
        Dim imgp As Bitmap = New Bitmap(50, 100)
        Dim gp As Graphics = Graphics.FromImage(imgp)
        ' bunn starts False on each call. A root in a denominator ("ß" or "á") also sets it, and
        ' it then stays on for the rest of the string unless a "Ý" turns it off.
        Dim bunn As Boolean = False
        Dim retu1 As Integer
        Dim retu2 As Integer
        retu1 = 0
        ' retu2 is the line pitch used when the text wraps. retu1 only records how wide the
        ' finished line was.
        retu2 = 40
        ' The 12 px shift means a stacked numerator, drawn at yy-12, starts exactly at the
        ' requested top.
        yy = 12 + yy
        ' x2 is the pen position in px measured from xx on the current line. Every token advances
        ' it by its own drawn width, and a wrap resets it to 0.
        Dim x2 As Integer = 0
        ' x3 counts width units for the wrap test: 1 for a letter, exponent or half-width
        ' character and 2 for a full-width one. Fractions and roots add their character counts
        ' plus 1.
        Dim x3 As Integer = 0
        Dim w1 As Integer = 0
        Dim w2 As Integer = 0
        Dim kotaba As String
        Dim kotaba2 As String
        ' The pass count is fixed from the starting length, and every pass drops one leading
        ' character at the bottom of the loop. Multi-character tokens below remove their body
        ' early and append spaces, so st still has a character for each remaining pass. The extra
        ' passes only consume those spaces.
        For i = 1 To st.Length
            ' "Þ" and "Ý" switch bunn on and off without drawing anything or advancing x2. bunn
            ' lowers plain denominator characters in stacked fractions.
            If Strings.Left(st, 1) = "Þ" Then
                bunn = True
            ElseIf (Strings.Left(st, 1) = "Ý") Then
                bunn = False
            Else
                If (Strings.Left(st, 1) >= "a") And (Strings.Left(st, i) < "{") Then
                    ' Italic letters are drawn 4 px above the line's own y, since yy-6+2 is yy-4.
                    g.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black,
                            xx + x2, yy - 6 + 2)
                    ' In the italic font "m" and "w" are wider than other letters, so they advance
                    ' 22 px where the rest advance 15.
                    If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                        x2 = x2 + 22
                    Else
                        x2 = x2 + 15
                    End If
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "~" Then
                    ' "~" and "¡" put a small 3 or 4 at the line's own y. "Ò" and "Ó" further down
                    ' draw a small 2 or 3 12 px higher, level with a fraction's numerator row.
                    g.DrawString("3", fntt, Brushes.Black, xx + x2 + 3, yy)
                    x2 = x2 + 12
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "¡" Then
                    g.DrawString("4", fntt, Brushes.Black, xx + x2 + 3, yy)
                    x2 = x2 + 12
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "Í" Then
                    ' Brackets are drawn into the reused 50x100 tile, which is refilled white each
                    ' time. The tile is then stretched to 50x200, twice its height.
                    gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                    gp.DrawString("(", fnt, Brushes.Black, -7, 0)
                    ' The stretched tile starts at yy-12, the same top as a fraction's numerator,
                    ' and doubling its height lets the bracket reach down past the denominator
                    ' row, as in the "Í#y/60#-#…#Ì" answer of Monq13.
                    g.DrawImage(imgp, xx + x2 + 5, yy - 12,
                            50, 200)
                    x2 = x2 + 11
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "Ì" Then
                    gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                    gp.DrawString(")", fnt, Brushes.Black, -4, 0)
                    g.DrawImage(imgp, xx + x2 + 3, yy - 12,
                            50, 200)
                    ' A closing bracket advances 14-5+3 = 12 px and an opening one 11 px, so a
                    ' bracketed pair adds 23 px around its contents.
                    x2 = x2 + 14 - 5 + 3
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "Ú" Then
                    gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                    gp.DrawString("{", fnt, Brushes.Black, -7, 0)
                    g.DrawImage(imgp, xx + x2 + 5, yy - 12,
                            50, 200)
                    x2 = x2 + 11
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "Ù" Then
                    gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                    gp.DrawString("}", fnt, Brushes.Black, -4, 0)
                    g.DrawImage(imgp, xx + x2 + 3, yy - 12,
                            50, 200)
                    x2 = x2 + 14 - 5 + 3
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "&" Then
                    ' Token "&body&" draws a root sign, the body after it and an overline across
                    ' the body. The closing "&" must be present, because without it IndexOf gives
                    ' -1 and Strings.Left throws. After the Remove calls st starts with the
                    ' closing marker, and the Remove at the loop end drops it. Example: "&3&"
                    ' advances x2 by 1*16+24 = 40 px.
                    st = st.Remove(0, 1) + "   "
                    Dim n As Integer = st.IndexOf("&")
                    kotaba = Strings.Left(st, n)
                    kotaba2 = ""
                    For ii = 1 To kotaba.Length + 2
                        kotaba2 += " "
                    Next
                    ' After this Remove, st starts with the closing "&", and the appended spaces
                    ' make up for the body characters that were removed before their own passes.
                    st = st.Remove(0, n) + kotaba2
                    g.DrawString("√", fnt, Brushes.Black,
                            xx + x2 + 3, yy)
                    g.DrawString(kotaba, fnt, Brushes.Black,
                            xx + x2 + 3 + 19, yy)
                    x2 = x2 + kotaba.Length * 16 + 24
                    x3 += kotaba.Length + 1
                    ' The overline starts kotaba.Length*16 px back from the new x2, so it covers
                    ' the body and not the root sign. For "&3&" from x2 = 0 it runs from xx+24 to
                    ' xx+40 at yy+1.
                    g.DrawLine(pen1b, xx + x2 - kotaba.Length * 16, yy + 1, xx + x2, yy + 1)
                ElseIf Strings.Left(st, 1) = "@" Then
                    ' Token "@text@" draws its body as one upright string in fnt, which is how
                    ' units such as "@m@" and "@cm@" avoid the italic letter path. Example: "@cm@"
                    ' advances 32 px and 2 width units.
                    st = st.Remove(0, 1) + "   "
                    Dim n As Integer = st.IndexOf("@")
                    kotaba = Strings.Left(st, n)
                    kotaba2 = ""
                    For ii = 1 To kotaba.Length + 2
                        kotaba2 += " "
                    Next
                    st = st.Remove(0, n) + kotaba2
                    g.DrawString(kotaba, fnt, Brushes.Black,
                            xx + x2 + 3, yy)
                    x2 = x2 + kotaba.Length * 16
                    x3 += kotaba.Length
                ElseIf Strings.Left(st, 1) = "¢" Then
                    ' Token "¢text¢" draws its body like "@" does, then adds a small arc over it.
                    ' The body must close with a second "¢", by the same rule as "&".
                    st = st.Remove(0, 1) + "   "
                    Dim n As Integer = st.IndexOf("¢")
                    kotaba = Strings.Left(st, n)
                    kotaba2 = ""
                    For ii = 1 To kotaba.Length + 2
                        kotaba2 += " "
                    Next
                    st = st.Remove(0, n) + kotaba2
                    g.DrawString(kotaba, fnt, Brushes.Black,
                            xx + x2 + 3, yy)
                    x2 = x2 + kotaba.Length * 16
                    x3 += kotaba.Length
                    ' The arc runs from 185° through 170°, the upper half of a 24x10 ellipse. For
                    ' a two-character body from x2 = 0, x2 ends at 32 and the ellipse spans xx+8
                    ' to xx+32, centred over the body.
                    g.DrawArc(pen1b, xx + x2 - kotaba.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                ElseIf Strings.Left(st, 1) = "Æ" Then
                    ' "Æ" draws a plus-minus sign by stacking "+" over "-".
                    g.DrawString("+", fnt, Brushes.Black,
                            xx + x2 + 3, yy - 2)
                    g.DrawString("-", fnt, Brushes.Black,
                            xx + x2 + 3, yy + 8)
                    x2 = x2 + 17
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "^" Then
                    ' "^" is the squared mark at the line's own y, as in "@cm@^" for square
                    ' centimetres in the area answers.
                    g.DrawString("2", fntt, Brushes.Black,
                            xx + x2 + 3, yy)
                    x2 = x2 + 12
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "Ò" Then
                    ' Same small 2 as "^", but raised 12 px to sit beside a fraction's numerator.
                    g.DrawString("2", fntt, Brushes.Black,
                            xx + x2 + 3, yy - 12)
                    x2 = x2 + 12
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "Ó" Then
                    g.DrawString("3", fntt, Brushes.Black,
                            xx + x2 + 3, yy - 12)
                    x2 = x2 + 12
                    x3 += 1
                ElseIf Strings.Left(st, 1) = "#" Then
                    ' Token "#num/den#": num runs up to the first "/" and den up to the next "#".
                    ' As with "&", both markers must be present, or IndexOf returns -1 and
                    ' Strings.Left throws.
                    st = st.Remove(0, 1) + "  "
                    Dim n As Integer = st.IndexOf("/")
                    Dim koba = Strings.Left(st, n)
                    ' The long runs of padding keep st from running out during the remaining fixed
                    ' passes. After the second Remove, st starts at the closing "#", which the
                    ' Remove at the bottom of the loop drops.
                    st = st.Remove(0, n + 1) + "                   　  "
                    n = st.IndexOf("#")
                    Dim koba2 = Strings.Left(st, n)
                    st = st.Remove(0, n) + "                    　 "
                    ' Every fraction, including the whole-number forms below, starts 2 px after
                    ' the previous character.
                    x2 = x2 + 2
                    ' A numerator of "0" draws a plain 0 on the text line whatever the denominator
                    ' is, so "#0/5#" shows as 0 and advances 15 px.
                    If koba = "0" Then
                        g.DrawString("0", fnt, Brushes.Black,
                                xx + x2, yy)
                        x2 = x2 + 15
                        x3 += 1
                    ElseIf (koba2 = "1") Then
                        ' A denominator of "1" prints the numerator on the text line as an integer
                        ' at 15 px per character. For example, "#22/1#" reads 22 and advances 30
                        ' px.
                        g.DrawString(koba, fnt, Brushes.Black,
                           xx + x2, yy)
                        x2 = x2 + koba.Length * 15
                        x3 += koba.ToString.Length
                    Else
                        ' The shorter part is centred by shifting it 7 px, about half a character,
                        ' for each character of length difference. For example, "#3/10#" shifts
                        ' the numerator 7 px right.
                        If (koba.ToString.Length < koba2.ToString.Length) Then
                            Dim sa, kx, flag, ra As Integer
                            Dim nn, hasi, zure As Integer
                            sa = (koba2.ToString.Length - koba.ToString.Length) * 7
                            kx = xx + x2 + 5
                            flag = 0
                            ra = 0
                            nn = 0
                            zure = 0
                            hasi = 0
                            ' kx is the absolute x of the next numerator character. Each character
                            ' adds 14 px, a root 17 px and "^" 10 px, and every character is drawn
                            ' sa px further right to centre it over the longer denominator.
                            For i2 As Integer = 0 To koba.Length - 1
                                ' A root in the numerator widens the bar by flag (6 px) and moves
                                ' the denominator right by zure (2 px).
                                If koba.Substring(i2, 1) = "√" Then
                                    g.DrawString("√", fnt, Brushes.Black,
                                       kx + sa, yy - 12)
                                    ra = kx + 20
                                    kx = kx + 17
                                    flag = 6
                                    zure = 2
                                    w1 = kx
                                    ' w2 counts the characters from the root to the end of the
                                    ' numerator, root included. For "√5", w2 = 2.
                                    w2 = koba.Length - koba.IndexOf("√")
                                ElseIf (koba.Substring(i2, 1) = "Æ") Then
                                    g.DrawString("+", fnt, Brushes.Black,
                                       kx + sa, yy - 14)
                                    g.DrawString("-", fnt, Brushes.Black,
                                       kx + sa, yy - 4)
                                    kx = kx + 14
                                ElseIf koba.Substring(i2, 1) = "^" Then
                                    g.DrawString("2", fntt, Brushes.Black,
                                       kx + sa + 4, yy - 12)
                                    kx = kx + 10
                                Else
                                    If (koba.Substring(i2, 1) >= "a") And (koba.Substring(i2, 1) <= "z") Then
                                        ' "y" is drawn 20 px above yy, while the other italic
                                        ' letters sit 15 px above it.
                                        If koba.Substring(i2, 1) = "y" Then
                                            g.DrawString(koba.Substring(i2, 1), fntcc, Brushes.Black,
                                            kx + sa, yy - 12 - 5 - 3)
                                        Else
                                            g.DrawString(koba.Substring(i2, 1), fntcc, Brushes.Black,
                                            kx + sa, yy - 12 - 5 + 2)
                                        End If
                                    Else
                                        g.DrawString(koba.Substring(i2, 1), fnt, Brushes.Black,
                                        kx + sa, yy - 12)
                                    End If
                                    kx = kx + 14
                                End If
                                ' nn records where the first "+" or "-" after the root starts, so
                                ' the overline stops before that sign instead of running to the
                                ' end of the numerator.
                                If flag = 6 Then
                                    If koba.Substring(i2, 1) = "+" Or koba.Substring(i2, 1) = "-" Then
                                        nn = kx + 5 - 14
                                    End If
                                End If
                            Next
                            If koba.IndexOf("√") >= 0 Then
                                ' In this branch the overline length comes from w2, starting just
                                ' past the root. For "√5" it spans 15*2-7 = 23 px at yy-11.
                                g.DrawLine(pen1b, w1 + sa, yy - 11, w1 + sa + 15 * w2 - 7, yy - 11)
                            End If
                            ' Denominator characters sit on a row 23 px below the numerator, 15 px
                            ' apart from xx+x2+5, with no centring shift, because this branch has
                            ' the longer denominator.
                            For i2 As Integer = 0 To koba2.Length - 1
                                If (koba2.Substring(i2, 1) >= "a") And (koba2.Substring(i2, 1) <= "z") Then
                                    g.DrawString(koba2.Substring(i2, 1), fntcc, Brushes.Black,
                                        xx + x2 + 5 + 15 * i2, 23 + yy - 12 - 5 + 2)
                                ElseIf koba2.Substring(i2, 1) = "^" Then
                                    g.DrawString("2", fntt, Brushes.Black,
                                        xx + x2 + 5 + 15 * i2, 23 + yy - 12 + 2)
                                ElseIf koba2.Substring(i2, 1) = "ß" Then
                                    g.DrawString("√", fnt, Brushes.Black,
                                        xx + x2 + 5 + 15 * i2, 23 + yy - 8)
                                    bunn = True
                                    g.DrawLine(pen1b, xx + x2 + 15 + 15 * (i2 + 1),
                                        25 + yy - 9, xx + x2 + 15 + 15 * (i2 + 1) + 10,
                                        25 + yy - 9)
                                ElseIf koba2.Substring(i2, 1) = "á" Then
                                    g.DrawString("√", fnt, Brushes.Black,
                                        xx + x2 + 5 + 15 * i2, 23 + yy - 8)
                                    bunn = True
                                    g.DrawLine(pen1b, xx + x2 + 15 + 15 * (i2 + 1),
                                        25 + yy - 9, xx + x2 + 15 + 15 * (i2 + 1) + 25,
                                        25 + yy - 9)
                                Else
                                    If bunn = False Then
                                        g.DrawString(koba2.Substring(i2, 1), fnt, Brushes.Black,
                                            xx + x2 + 5 + 15 * i2, 23 + yy - 12)
                                        g.DrawString(koba2.Substring(i2, 1), fnt, Brushes.Black,
                                            xx + x2 + 5 + 15 * i2, 23 + yy - 12)
                                    Else

                                        ' With bunn on, plain denominator characters drop 4 px,
                                        ' from yy+11 to yy+15, to sit under the root's overline.
                                        g.DrawString(koba2.Substring(i2, 1), fnt, Brushes.Black,
                                            xx + x2 + 5 + 15 * i2,
                                            23 + yy - 8)
                                    End If
                                End If
                            Next
                            ' Here the bar follows the denominator: x1 = 13 px per character + 5.
                            ' For "#3/10#", x1 = 31, the bar runs from xx+x2+5 to xx+x2+44 at
                            ' yy+13, and x2 grows by 43.
                            x1 = koba2.ToString.Length * 13 + 5
                            g.DrawLine(pen1b, xx + x2 + 5, 25 + yy - 12,
                                   xx + x2 + x1 + 13, 25 + yy - 12)
                            x2 = x2 + x1 + 7 + 5
                            ' The fraction counts as its denominator length plus one width unit
                            ' for the wrap test. "#3/10#" adds 3.
                            x3 += koba2.ToString.Length + 1
                        Else
                            Dim sa, kx, flag, ra As Integer
                            Dim nn, hasi, zure As Integer
                            ' Here the numerator is at least as long, so sa shifts the denominator
                            ' right instead. For "#12/5#" the 5 moves 7 px.
                            sa = (koba.ToString.Length - koba2.ToString.Length) * 7
                            kx = xx + x2 + 5
                            flag = 0
                            ra = 0
                            nn = 0
                            zure = 0
                            hasi = 0
                            ' This loop matches the one above, except that the numerator is drawn
                            ' without the sa shift, since it is the wider part.
                            For i2 As Integer = 0 To koba.Length - 1
                                If koba.Substring(i2, 1) = "√" Then
                                    g.DrawString("√", fnt, Brushes.Black,
                                       kx, yy - 12)
                                    ra = kx + 20
                                    kx = kx + 17
                                    flag = 6
                                    zure = 2
                                ElseIf (koba.Substring(i2, 1) = "Æ") Then
                                    g.DrawString("+", fnt, Brushes.Black,
                                       kx, yy - 14)
                                    g.DrawString("-", fnt, Brushes.Black,
                                       kx, yy - 4)
                                    kx = kx + 14
                                ElseIf koba.Substring(i2, 1) = "^" Then
                                    g.DrawString("2", fntt, Brushes.Black,
                                       kx + 4, yy - 12)
                                    kx = kx + 10
                                Else
                                    If (koba.Substring(i2, 1) >= "a") And (koba.Substring(i2, 1) <= "z") Then
                                        g.DrawString(koba.Substring(i2, 1), fntcc, Brushes.Black,
                                        kx, yy - 12 - 5)
                                    Else
                                        g.DrawString(koba.Substring(i2, 1), fnt, Brushes.Black,
                                                    kx, yy - 12)
                                    End If
                                    kx = kx + 14
                                End If
                                If flag = 6 Then
                                    If koba.Substring(i2, 1) = "+" Or koba.Substring(i2, 1) = "-" Then
                                        nn = kx + 5 - 14
                                    End If
                                End If
                            Next
                            If flag = 6 Then
                                ' Example numerator "√3+1" from kx = X: ra = X+20, then "3" ends
                                ' at X+31, "+" sets nn = X+36, and "1" leaves hasi = X+64. The
                                ' overline therefore runs from X+20 to X+36 and covers only the 3.
                                hasi = kx + 5
                                If hasi > nn And nn > 0 Then
                                    g.DrawLine(pen1b, ra, yy - 11, nn, yy - 11)
                                Else
                                    g.DrawLine(pen1b, ra, yy - 11, hasi, yy - 11)
                                End If
                            End If
                            For i2 As Integer = 0 To koba2.Length - 1
                                If (koba2.Substring(i2, 1) >= "a") And (koba2.Substring(i2, 1) <= "z") Then
                                    ' zure moves every denominator character 2 px right once the
                                    ' numerator holds a root, on top of the sa centring.
                                    g.DrawString(koba2.Substring(i2, 1), fntcc, Brushes.Black,
                                    xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 12 - 5 + 2)
                                ElseIf koba2.Substring(i2, 1) = "^" Then
                                    g.DrawString("2", fntt, Brushes.Black,
                                    xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 12 + 2)
                                ElseIf koba2.Substring(i2, 1) = "ß" Then
                                    g.DrawString("√", fnt, Brushes.Black,
                                        xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 8)
                                    bunn = True
                                    g.DrawLine(pen1b, xx + x2 + 15 + sa + zure + 15 * (i2 + 1),
                                    25 + yy - 9, xx + x2 + 15 + sa + zure + 15 * (i2 + 1) + 10,
                                    25 + yy - 9)
                                ElseIf koba2.Substring(i2, 1) = "á" Then
                                    g.DrawString("√", fnt, Brushes.Black,
                                        xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 8)
                                    bunn = True
                                    g.DrawLine(pen1b, xx + x2 + 15 + sa + zure + 15 * (i2 + 1),
                                    25 + yy - 9, xx + x2 + 15 + sa + zure + 15 * (i2 + 1) + 25,
                                    25 + yy - 9)
                                Else
                                    If bunn = False Then
                                        g.DrawString(koba2.Substring(i2, 1), fnt, Brushes.Black,
                                            xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 12)
                                    Else
                                        g.DrawString(koba2.Substring(i2, 1), fnt, Brushes.Black,
                                        xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 8)
                                    End If
                                End If
                            Next
                            ' Here the bar follows the numerator: x1 = 14 px per character + 5,
                            ' and a root adds flag = 6 px. For "#12/5#" the bar runs from xx+x2+5
                            ' to xx+x2+40, and x2 grows by 40.
                            x1 = koba.ToString.Length * 14 + 5
                            g.DrawLine(pen1b, xx + x2 + 5, 25 + yy - 12,
                            xx + x2 + x1 + 7 + flag, 25 + yy - 12)
                            x2 = x2 + x1 + 7 + 5 + flag - 5
                            x3 += koba.ToString.Length + 1
                        End If
                    End If
                Else
                    ' A character whose Shift_JIS byte count equals its length is single-byte: it
                    ' advances 14 px and one width unit. Any other character advances 28 px and
                    ' two units. The exception is "°", which counts two units but advances only 12
                    ' px.
                    g.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + x2, yy)
                    If Strings.Left(st, 1).Length = LenB((Strings.Left(st, 1))) Then
                        x2 = x2 + 14
                        x3 += 1
                    Else
                        If Strings.Left(st, 1) = "°" Then
                            x2 = x2 + 12
                        Else
                            x2 = x2 + 28
                        End If
                        x3 += 2
                    End If
                End If
            End If
            ' The line wraps once it reaches su*2 width units or 27*su px. With su = 20 that is 40
            ' units or past 540 px. Lines are retu2 = 40 px apart.
            If x3 >= su * 2 Or x2 > 27 * su Then
                ' If the next character is a period or comma, it is drawn at the end of this line
                ' and removed, so punctuation never starts a line. The appended space keeps st
                ' long enough for the fixed pass count.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + x2, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                ' A wrap keeps xx, so continuation lines start at the same left edge as the first
                ' line. It also leaves bunn as it was.
                retu1 = x2
                x3 = 0
                yy = yy + retu2
                x2 = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' The tile and its Graphics belong to this call and are released once the whole string has
        ' been drawn.
        gp.Dispose()
        imgp.Dispose()
    End Sub
    ''' <summary>
    ''' Same layout as gyou2, drawn on img3 for the answer panel. There is no "Þ"/"Ý" switch and no
    ''' "ß"/"á" handling here, so those characters are drawn as plain text.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer,
            ByVal st As String, ByVal su As Integer)

        ' The locals play the same roles as in gyou2: x2 is the pen offset in px, x3 the width
        ' units for wrapping and retu2 the 40 px line pitch.
        Dim x1 As Integer

        Dim imgp As Bitmap = New Bitmap(50, 100)
        Dim gp As Graphics = Graphics.FromImage(imgp)
        Dim retu1 As Integer
        Dim retu2 As Integer
        retu1 = 0
        retu2 = 40
        yy = 12 + yy
        Dim x2 As Integer = 0
        Dim x3 As Integer = 0
        Dim kotaba As String
        Dim kotaba2 As String
        ' Tokens and padding follow the same rules as in gyou2, and every draw here goes to g3
        ' rather than g.
        For i = 1 To st.Length
            If (Strings.Left(st, 1) >= "a") And (Strings.Left(st, i) < "{") Then
                g3.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black,
                        xx + x2, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    x2 = x2 + 22
                Else
                    x2 = x2 + 15
                End If
                x3 += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fntt, Brushes.Black, xx + x2 + 3, yy)
                x2 = x2 + 12
                x3 += 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g3.DrawString("4", fntt, Brushes.Black, xx + x2 + 3, yy)
                x2 = x2 + 12
                x3 += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gp.DrawString("(", fnt, Brushes.Black, -7, 0)
                g3.DrawImage(imgp, xx + x2 + 5, yy - 12,
                        50, 200)
                x2 = x2 + 11
                x3 += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gp.DrawString(")", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(imgp, xx + x2 + 3, yy - 12,
                        50, 200)
                x2 = x2 + 14 - 5 + 3
                x3 += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gp.DrawString("{", fnt, Brushes.Black, -7, 0)
                g3.DrawImage(imgp, xx + x2 + 5, yy - 12,
                        50, 200)
                x2 = x2 + 11
                x3 += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gp.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gp.DrawString("}", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(imgp, xx + x2 + 3, yy - 12,
                        50, 200)
                x2 = x2 + 14 - 5 + 3
                x3 += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                ' Example on the answer panel: "@cm@^" from x2 = 0 draws "cm" at xx+3 and moves x2
                ' to 32, then "^" puts a small 2 at xx+35 and leaves x2 at 44.
                st = st.Remove(0, 1) + "   "
                Dim n As Integer = st.IndexOf("&")
                kotaba = Strings.Left(st, n)
                kotaba2 = ""
                For ii = 1 To kotaba.Length + 2
                    kotaba2 += " "
                Next
                st = st.Remove(0, n) + kotaba2
                g3.DrawString("√", fnt, Brushes.Black,
                        xx + x2 + 3, yy)
                g3.DrawString(kotaba, fnt, Brushes.Black,
                        xx + x2 + 3 + 19, yy)
                x2 = x2 + kotaba.Length * 16 + 24
                x3 += kotaba.Length + 1
                g3.DrawLine(pen1b, xx + x2 - kotaba.Length * 16, yy + 1, xx + x2, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                Dim n As Integer = st.IndexOf("@")
                kotaba = Strings.Left(st, n)
                kotaba2 = ""
                For ii = 1 To kotaba.Length + 2
                    kotaba2 += " "
                Next
                st = st.Remove(0, n) + kotaba2
                g3.DrawString(kotaba, fnt, Brushes.Black,
                        xx + x2 + 3, yy)
                x2 = x2 + kotaba.Length * 16
                x3 += kotaba.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                Dim n As Integer = st.IndexOf("¢")
                kotaba = Strings.Left(st, n)
                kotaba2 = ""
                For ii = 1 To kotaba.Length + 2
                    kotaba2 += " "
                Next
                st = st.Remove(0, n) + kotaba2
                g3.DrawString(kotaba, fnt, Brushes.Black,
                        xx + x2 + 3, yy)
                x2 = x2 + kotaba.Length * 16
                x3 += kotaba.Length
                g3.DrawArc(pen1b, xx + x2 - kotaba.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fnt, Brushes.Black,
                        xx + x2 + 3, yy - 2)
                g3.DrawString("-", fnt, Brushes.Black,
                        xx + x2 + 3, yy + 8)
                x2 = x2 + 17
                x3 += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fntt, Brushes.Black,
                        xx + x2 + 3, yy)
                x2 = x2 + 12
                x3 += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fntt, Brushes.Black,
                        xx + x2 + 3, yy - 12)
                x2 = x2 + 12
                x3 += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fntt, Brushes.Black,
                        xx + x2 + 3, yy - 12)
                x2 = x2 + 12
                x3 += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' The same "#num/den#" parsing as gyou2, with longer padding runs. A missing "/"
                ' or closing "#" throws here too.
                st = st.Remove(0, 1) + "  "
                Dim n As Integer = st.IndexOf("/")
                Dim koba = Strings.Left(st, n)
                st = st.Remove(0, n + 1) + "                                       　  "
                n = st.IndexOf("#")
                Dim koba2 = Strings.Left(st, n)
                st = st.Remove(0, n) + "                                    　 "
                x2 = x2 + 2
                If koba = "0" Then
                    g3.DrawString("0", fnt, Brushes.Black,
                            xx + x2, yy)
                    x2 = x2 + 15
                    x3 += 1
                ElseIf (koba2 = "1") Then
                    g3.DrawString(koba, fnt, Brushes.Black,
                           xx + x2, yy)
                    x2 = x2 + koba.Length * 15
                    x3 += koba.ToString.Length
                Else
                    If (koba.ToString.Length < koba2.ToString.Length) Then
                        Dim sa, kx, flag, ra As Integer
                        Dim nn, hasi, zure As Integer
                        ' sa centres the shorter numerator: a one-character numerator over a
                        ' three-character denominator moves right by 14 px.
                        sa = (koba2.ToString.Length - koba.ToString.Length) * 7
                        kx = xx + x2 + 5
                        flag = 0
                        ra = 0
                        nn = 0
                        zure = 0
                        hasi = 0
                        For i2 As Integer = 0 To koba.Length - 1
                            If koba.Substring(i2, 1) = "√" Then
                                g3.DrawString("√", fnt, Brushes.Black,
                                   kx + sa, yy - 12)
                                ra = kx + 20
                                kx = kx + 17
                                flag = 6
                                zure = 2
                            ElseIf (koba.Substring(i2, 1) = "Æ") Then
                                g3.DrawString("+", fnt, Brushes.Black,
                                   kx + sa, yy - 14)
                                g3.DrawString("-", fnt, Brushes.Black,
                                   kx + sa, yy - 4)
                                kx = kx + 14
                            ElseIf koba.Substring(i2, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black,
                                   kx + sa + 4, yy - 12 + 2)
                                kx = kx + 10
                            Else
                                If (koba.Substring(i2, 1) >= "a") And (koba.Substring(i2, 1) <= "z") Then
                                    If koba.Substring(i2, 1) = "y" Then
                                        g3.DrawString(koba.Substring(i2, 1), fntcc, Brushes.Black,
                                        kx + sa, yy - 12 - 5 - 3)
                                    Else
                                        g3.DrawString(koba.Substring(i2, 1), fntcc, Brushes.Black,
                                                   kx + sa, yy - 12 - 5 + 2)
                                    End If
                                Else
                                    g3.DrawString(koba.Substring(i2, 1), fnt, Brushes.Black,
                                    kx + sa, yy - 12)
                                End If
                                kx = kx + 14
                            End If
                            If flag = 6 Then
                                If koba.Substring(i2, 1) = "+" Or koba.Substring(i2, 1) = "-" Then
                                    nn = kx + 5 - 14
                                End If
                            End If
                        Next
                        If flag = 6 Then
                            hasi = kx + 5
                            If hasi > nn And nn > 0 Then
                                ' This branch draws the numerator sa px to the right, so both ends
                                ' of the overline are shifted by sa to stay over it. The nn and
                                ' hasi rules are the same as in the other branch.
                                g3.DrawLine(pen1b, ra + sa, yy - 11, nn + sa, yy - 11)
                            Else
                                g3.DrawLine(pen1b, ra + sa, yy - 11, hasi + sa, yy - 11)
                            End If
                        End If
                        For i2 As Integer = 0 To koba2.Length - 1
                            ' Denominators on the answer panel only treat letters and "^"
                            ' specially. Every other character, including a root marker, is drawn
                            ' as plain fnt text.
                            If (koba2.Substring(i2, 1) >= "a") And (koba2.Substring(i2, 1) <= "z") Then
                                g3.DrawString(koba2.Substring(i2, 1), fntcc, Brushes.Black,
                                    xx + x2 + 5 + 15 * i2, 23 + yy - 12 - 5 + 2)
                            ElseIf koba2.Substring(i2, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black,
                                    xx + x2 + 5 + 15 * i2, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(koba2.Substring(i2, 1), fnt, Brushes.Black,
                                    xx + x2 + 5 + 15 * i2, 23 + yy - 12)
                            End If
                        Next
                        x1 = koba2.ToString.Length * 13 + 5
                        g3.DrawLine(pen1b, xx + x2 + 5, 25 + yy - 12,
                               xx + x2 + x1 + 13, 25 + yy - 12)
                        x2 = x2 + x1 + 7 + 5
                        x3 += koba2.ToString.Length + 1
                    Else
                        Dim sa, kx, flag, ra As Integer
                        Dim nn, hasi, zure As Integer
                        ' Example "#22/3#", the shape of a fractional area answer: sa = 7 puts the
                        ' 3 under the middle, x1 = 33 makes the bar run from xx+x2+5 to xx+x2+40,
                        ' and the fraction advances 42 px in all, counting the 2 px gap.
                        sa = (koba.ToString.Length - koba2.ToString.Length) * 7
                        kx = xx + x2 + 5
                        flag = 0
                        ra = 0
                        nn = 0
                        zure = 0
                        hasi = 0
                        For i2 As Integer = 0 To koba.Length - 1
                            If koba.Substring(i2, 1) = "√" Then
                                g3.DrawString("√", fnt, Brushes.Black,
                                   kx, yy - 12)
                                ra = kx + 20
                                kx = kx + 17
                                flag = 6
                                zure = 2
                            ElseIf (koba.Substring(i2, 1) = "Æ") Then
                                g3.DrawString("+", fnt, Brushes.Black,
                                   kx, yy - 14)
                                g3.DrawString("-", fnt, Brushes.Black,
                                   kx, yy - 4)
                                kx = kx + 14
                            ElseIf koba.Substring(i2, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black,
                                   kx + 4, yy - 12)
                                kx = kx + 10
                            Else
                                If (koba.Substring(i2, 1) >= "a") And (koba.Substring(i2, 1) <= "z") Then
                                    g3.DrawString(koba.Substring(i2, 1), fntcc, Brushes.Black,
                                        kx, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(koba.Substring(i2, 1), fnt, Brushes.Black,
                                        kx, yy - 12)
                                End If
                                kx = kx + 14
                            End If
                            If flag = 6 Then
                                If koba.Substring(i2, 1) = "+" Or koba.Substring(i2, 1) = "-" Then
                                    nn = kx + 5 - 14
                                End If
                            End If
                        Next
                        If flag = 6 Then
                            hasi = kx + 5
                            If hasi > nn And nn > 0 Then
                                g3.DrawLine(pen1b, ra, yy - 11, nn, yy - 11)
                            Else
                                g3.DrawLine(pen1b, ra, yy - 11, hasi, yy - 11)
                            End If
                        End If
                        For i2 As Integer = 0 To koba2.Length - 1
                            If (koba2.Substring(i2, 1) >= "a") And (koba2.Substring(i2, 1) <= "z") Then
                                g3.DrawString(koba2.Substring(i2, 1), fntcc, Brushes.Black,
                                    xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 12 - 5 + 2)
                            ElseIf koba2.Substring(i2, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black,
                                    xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(koba2.Substring(i2, 1), fnt, Brushes.Black,
                                    xx + x2 + 5 + sa + zure + 15 * i2, 23 + yy - 12)
                            End If
                        Next
                        ' Without a root, flag is 0, so the bar ends x1+7 px after the fraction
                        ' start and the next character starts 5 px beyond that.
                        x1 = koba.ToString.Length * 14 + 5
                        g3.DrawLine(pen1b, xx + x2 + 5, 25 + yy - 12,
                               xx + x2 + x1 + 7 + flag, 25 + yy - 12)
                        x2 = x2 + x1 + 7 + 5 + flag - 5
                        x3 += koba.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + x2, yy)
                If Strings.Left(st, 1).Length = LenB((Strings.Left(st, 1))) Then
                    x2 = x2 + 14
                    x3 += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        x2 = x2 + 12
                    Else
                        x2 = x2 + 28
                    End If
                    x3 += 2
                End If
            End If
            ' Button7 passes su = 18, so answer lines wrap at 36 width units or past 486 px.
            If x3 >= su * 2 Or x2 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + x2, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                retu1 = x2
                x3 = 0
                yy = yy + retu2
                x2 = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' The bracket tile is released at the end of each call, as in gyou2.
        gp.Dispose()
        imgp.Dispose()
    End Sub

    ''' <summary>
    ''' Clears both pictures and the per-problem outputs before a generator fills them. monst(5) and
    ''' above are not cleared here.
    ''' </summary>
    Sub syoki()
        ' Each fill covers only the area of its PictureBox, and the reassignments make both boxes
        ' show the freshly cleared bitmaps.
        g.FillRectangle(Brushes.White, 0, 0,
              PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = img
        g3.FillRectangle(Brushes.White, 0, 0,
              PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        ' Only monst(1) to monst(4) are blanked. Every generator then sets monst(1) to monst(5)
        ' itself.
        For i = 1 To 4
            monst(i) = ""
        Next
        ' mkota(1) to mkota(8) are blanked so a generator that fills fewer answer lines leaves the
        ' others empty rather than stale.
        For i = 1 To 8
            mkota(i) = ""
        Next
        ' itist is zeroed so that only the offsets the new generator sets are nonzero.
        For i = 1 To 14
            itist(i) = 0
        Next
    End Sub
    Sub Monq11()
        ' syoki runs first so that the pictures and the previous problem's scratch values are
        ' cleared before new ones are written.
        syoki()
        monnum = 1
        Dim un As String
        ' The upper bound of Next is exclusive, so points are 2 to 10. n ≠ m gives x+y=s1 and
        ' nx+my=s2 a single solution. Example: n=3, m=5, 7 heads and 9 tails give s1=16 and s2=66.
        Dim n As Integer = rnd.Next(2, 11)
        Dim m As Integer
        Do
            m = rnd.Next(2, 11)
        Loop Until n <> m
        ' Head and tail counts are 5 to 20 each and must differ, so the answer never has x = y.
        Dim n1 As Integer = rnd.Next(5, 21)
        Dim m1 As Integer
        Do
            m1 = rnd.Next(5, 21)
        Loop Until n1 <> m1
        ' s1 is the number of tosses and s2 the score, which makes (n1, m1) the unique solution of
        ' the two equations in mkota(1) and mkota(2).
        Dim s1 As Integer = n1 + m1
        Dim s2 As Integer = n * n1 + m * m1
        ' mkota(3) and mkota(4) are the results and mkota(1) and mkota(2) the equations that
        ' Button7 draws under the brace.
        mkota(3) = "表 " + n1.ToString + "回"
        mkota(4) = "裏 " + m1.ToString + "回"
        mkota(1) = "x+y=" + s1.ToString
        mkota(2) = n.ToString + "x+" + m.ToString + "y=" + s2.ToString
        ' The question embeds the points per side, the toss count and the total score. Its
        ' full-width characters make gyou2 count 2 width units each.
        un = "　スタートは0点からで，コインを投げ表が出たら" + n.ToString + "点加え，裏が出たら" + m.ToString + "点加えるゲームがある。" + s1.ToString + "回投げ" + s2.ToString + "点のとき，表と裏はそれぞれ何回出たか，表をx回，裏をy回として連立方程式をつくり，それぞれの回数を求めなさい。"

        monst(1) = un
        ' monst(2) becomes the heading that Button7 draws at the top of the answer panel.
        monst(2) = "連立方程式"
        ' monst(3) and monst(4) are set to a space, not "", so both of Button7's checks pass and
        ' it draws the equations and the results.
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        ' The question is drawn at the top of the preview, and itist(4) is stored per slot through
        ' moniti.
        itist(1) = 0
        itist(4) = 240
    End Sub
    Sub Monq12()
        ' Same pattern as Monq11: clear, draw random values, build the answers and the question,
        ' then set the layout values.
        syoki()
        monnum = 2
        Dim un As String
        ' Speed n3 is 10 to 109 m/s and length m3 is 40 to 100 m in steps of 20. Fully crossing a
        ' bridge covers bridge+train, so m1 = n3*n1 - m3. From fully inside until starting to
        ' leave covers bridge-train, so m2 = n3*n2 + m3. m1 stays positive because n3*n1 ≥ 200 >
        ' m3. Example: n3=20, m3=60, n1=25, n2=30 give m1=440 and m2=660.
        Dim n3 As Integer = rnd.Next(10, 110)
        Dim m3 As Integer = rnd.Next(2, 6) * 20
        Dim n1 As Integer = rnd.Next(20, 30)
        ' m1 is the first bridge's length: in n1 seconds the train covers the bridge plus its own
        ' length.
        Dim m1 As Integer = n3 * n1 - m3
        Dim n2 As Integer
        Do
            ' The second time is 25 to 39 s and differs from n1, so the two equations are never
            ' multiples of each other in x alone.
            n2 = rnd.Next(25, 40)
        Loop Until n1 <> n2
        Dim m2 As Integer = n3 * n2 + m3
        ' "@m@" keeps the unit upright through the "@" token of gyou2 and gyou23.
        mkota(3) = "速さ 秒速" + n3.ToString + "@m@"
        mkota(4) = "長さ " + m3.ToString + "@m@"
        ' With the example, 440+60 = 25×20 and 660-60 = 30×20, so x = 20 and y = 60 satisfy both
        ' equations.
        mkota(1) = m1.ToString + "+y=" + n1.ToString + "x"
        mkota(2) = m2.ToString + "-y=" + n2.ToString + "x"
        ' The question places the numbers and "@m@" units inside the Japanese text. Each "@m@"
        ' advances 16 px in the preview.
        un = "　電車が，" + m1.ToString + "@m@の第１鉄橋を渡り始めてから渡り終わるまで" + n1.ToString + "秒かかった。また，この電車が，" + m2.ToString + "@m@の第２鉄橋に入り終わってから出始めるまでに" + n2.ToString + "秒かかった。速さを秒速x@m@，電車の長さをy@m@として連立方程式をつくり，電車の速さと長さを求めなさい。"

        monst(1) = un
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260
    End Sub

    ''' <summary>
    ''' Tunnel problem, computed in whole metres and tenths of a minute. n4 is the up train's time
    ''' in tenths, shown as n4/10 minutes. n1 and n2 are in km/h, so the distance in metres for t
    ''' tenths at v km/h is v*t/60*100.
    ''' </summary>
    Sub Monq13()
        ' This generator may loop many times before it settles, because each attempt is accepted
        ' only when the distances and the ratio come out whole.
        syoki()
        monnum = 3
        Dim un As String
        Dim n1 As Integer
        Dim n2 As Integer
        Dim n3 As Integer
        Dim n4 As Integer
        Dim kl As Integer
        Dim ks As Integer
        Dim ks2 As Integer
        Dim ks3 As Integer
        Dim mm As Integer
        Dim sum1 As Integer
        Dim sum2 As Integer
        Dim sum3 As Integer
        Do
            Do
                ' Speed is 36 to 60 km/h in steps of 3, skipping multiples of 5.
                n1 = rnd.Next(12, 21) * 3
            Loop Until n1 Mod 5 <> 0
            ' n3 is the up train's length in metres, added to the distance its front covers.
            n3 = 40
            n4 = 0
            Do
                n4 += 1
                ' kl is the distance the up train covers in n4 tenths plus its own 40 m. The
                ' search stops at a whole number of hundreds above 80 with n4 over 15. Past 150
                ' tenths, a new speed is drawn and the count restarts.
                kl = n4 * n1 / 60 * 100 + n3
                ' Because / is floating-point division, kl is rounded when stored in the Integer,
                ' and ks tests that rounded number of metres.
                ks = kl Mod 100

                If n4 > 150 Then
                    n4 = 0
                    Do
                        n1 = rnd.Next(12, 21) * 3
                    Loop Until n1 Mod 5 <> 0
                End If
            Loop Until ks = 0 And kl > 80 And n4 > 15
            Do
                ' Down speed is 45 to 120 km/h, a multiple of 3 but not of 5, and above n1-10.
                n2 = rnd.Next(15, 41) * 3
            Loop Until n2 Mod 5 <> 0 And n1 < n2 + 10
            ' n3 now holds the down train's length of 20 m, which is subtracted in mm.
            n3 = 20
            sum2 = 0
            ' sum2 is the delay in tenths before the down train enters. mm is the down train's
            ' distance in the remaining n4-sum2 tenths, less its 20 m. If sum2 passes n4, the
            ' delay restarts from 0 with a new speed from 36 to 60.
            Do
                sum2 += 1
                If n4 - sum2 < 0 Then
                    sum2 = 0
                    Do
                        n2 = rnd.Next(12, 21) * 3
                    Loop Until n1 < n2 + 10 And n2 Mod 5 <> 0
                Else
                    ' Like kl, mm is rounded to an Integer. ks2 is then taken from the latest mm,
                    ' including after a restart of sum2.
                    mm = n2 * (n4 - sum2) / 60 * 100 - n3
                End If
                ks2 = mm Mod 100
            Loop Until ks2 = 0

            ' Mod binds looser than /, so sum1 ends as the largest common divisor up to 100 of
            ' kl/100 and mm/100. ks2:ks3 is then the meeting point's ratio in lowest terms.
            sum1 = 1
            For i = 1 To 100
                If kl / 100 Mod i = 0 And mm / 100 Mod i = 0 Then
                    sum1 = i
                End If
            Next
            ' Both quotients are exact because sum1 divides both kl/100 and mm/100. In the example
            ' 10 and 4 become 5 and 2.
            ks2 = kl / 100 / sum1
            ks3 = mm / 100 / sum1
            ' sum3 equals (kl+mm)/100 exactly when sum1 is 1, so the outer Loop Until only accepts
            ' a ratio that actually reduces. In the example 14 reduces to 7.
            sum3 = ks2 + ks3
        Loop Until sum3 <> (kl + mm) / 100
        ' Example: n1 = 36 and n4 = 16 give kl = 960+40 = 1000. n2 = 42 and sum2 = 10 give mm =
        ' 420-20 = 400. The ratio 10:4 reduces to 5:2. The tunnel is 1.4 km, y = 1.6 min and the
        ' delay is 1 min.
        mkota(3) = "長さ " + ((kl + mm) / 1000).ToString + "@km@"
        mkota(4) = "時間 " + (n4 / 10).ToString + "分"
        ' 0.04 and 0.02 are the 40 m and 20 m train lengths in km. With the example, 5/7*1.4-0.04
        ' = 0.96 = 36*1.6/60, and 2/7*1.4+0.02 = 0.42 = 42*(1.6/60-1/60).
        mkota(1) = "#" + ks2.ToString + "/" + (ks2 + ks3).ToString +
                   "#x-0.04=" + n1.ToString + "×#y/60#"
        ' Í and Ì draw the tall brackets around y/60 minus the delay over 60, which both fractions
        ' need.
        mkota(2) = "#" + ks3.ToString + "/" + (ks2 + ks3).ToString +
                   "#x+0.02=" + n2.ToString + "Í#y/60#-#" + (sum2 / 10).ToString + "/60#Ì"
        ' Unit tokens such as "@km@" keep the units upright, and the ratio ks2:ks3 is written with
        ' a plain colon.
        un = "　上り電車の長さが40@m@で時速" + n1.ToString + "@km@，下り電車の長さが20@m@で時速" + n2.ToString + "@km@で走行している。上り電車が完全にトンネルに入り終わってから" + (sum2 / 10).ToString + "分後に，下り電車の先頭がトンネルに入り始めた。その後，上り電車側からトンネル" + ks2.ToString + ":" + ks3.ToString + "の地点で上り電車の先頭部分と下りの電車の最後尾がすれ違った。トンネルの長さをx@km@，上り電車がトンネルに入り終わってから，上り電車の先頭が下り電車の最後尾とすれ違うまでの時間をy分として連立方程式をつくり，それぞれの値を求めなさい。"

        ' The question is long, so Monq13 sets the largest itist(4) of the generators.
        monst(1) = un
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 460
    End Sub
    ''' <summary>
    ''' A(0,l1) lies on the y axis with l1 from 5 to 9. B(m2,n2) has m2 from -9 to -2 and C(l3,m3)
    ''' has l3 from 2 to 9, so B is left of the axis and C is right of it. n2 and m3 lie from -9 to
    ''' 4 and differ.
    ''' </summary>
    Sub Monq14()
        ' Builds a triangle problem: three equations whose pairwise solutions are the vertices,
        ' with the area as the answer.
        syoki()
        monnum = 4
        Dim n As Integer = 0
        Dim un, u1, u2, u3, u4, u5, u6, u7, u8, u9 As String
        ' l1 is from 5 to 9, and n2 and m3 are 4 - (0 to 13), which keeps every vertex y below
        ' A's.
        Dim l1 As Integer = rnd.Next(5, 10)
        Dim m2 As Integer = -1 * rnd.Next(2, 10)
        Dim n2 As Integer = 4 - rnd.Next(0, 14)
        ' l3 is from 2 to 9, so C always lies to the right of the y axis and B to the left.
        Dim l3 As Integer = rnd.Next(2, 10)
        Dim m3 As Integer
        Dim m12 As Integer
        Do
            m3 = 4 - rnd.Next(0, 14)
        Loop Until n2 <> m3
        Dim m45, m65, m66 As Integer
        Dim menseki, m46 As Integer
        ' Line (1) through A and B is (l1-n2)x + m2*y = l1*m2. Its x coefficient is at least 1
        ' because n2 ≤ 4 < l1.
        m45 = l1 - n2
        m65 = m2
        m66 = l1 * m2
        Dim ichi As Integer = 1
        ' Divides the equation by the largest common divisor up to 10 of its three numbers, which
        ' is not always the full gcd. The integer /= is exact because ichi divides each value.
        For i1 As Integer = 1 To 10
            If m45 Mod i1 = 0 And m65 Mod i1 = 0 And m66 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        m45 /= ichi
        m65 /= ichi
        m66 /= ichi
        ' A coefficient of 1 is written with no digit and -1 as "-" alone. A positive y
        ' coefficient gets an explicit "+".
        If m45 > 0 Then
            If m45 = 1 Then
                u1 = ""
            Else
                u1 = m45.ToString
            End If
        Else
            If m45 = -1 Then
                u1 = "-"
            Else
                u1 = m45.ToString
            End If
        End If
        ' With the example, m65 = -3 gives "-3" and equation (1) reads "5x-3y=-18". A value of 1
        ' would read "x+y".
        If m65 > 0 Then
            If m65 = 1 Then
                u5 = "+"
            Else
                u5 = "+" + m65.ToString
            End If
        Else
            If m65 = -1 Then
                u5 = "-"
            Else
                u5 = m65.ToString
            End If
        End If
        ' un is equation (1), whose solution with equation (2) is A.
        un = u1 + "x" + u5 + "y=" + m66.ToString
        ' Line (2) through A and C is (l1-m3)x + l3*y = l1*l3.
        m45 = l1 - m3
        m65 = l3
        m66 = l1 * l3
        ichi = 1
        For i1 As Integer = 1 To 10
            If m45 Mod i1 = 0 And m65 Mod i1 = 0 And m66 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        m45 /= ichi
        m65 /= ichi
        m66 /= ichi
        If m45 > 0 Then
            If m45 = 1 Then
                u2 = ""
            Else
                u2 = m45.ToString
            End If
        Else
            If m45 = -1 Then
                u2 = "-"
            Else
                u2 = m45.ToString
            End If
        End If
        If m65 > 0 Then
            If m65 = 1 Then
                u6 = "+"
            Else
                u6 = "+" + m65.ToString
            End If
        Else
            If m65 = -1 Then
                u6 = "-"
            Else
                u6 = m65.ToString
            End If
        End If
        ' u3 is equation (2). Its y coefficient l3 is at least 2, so it is never written as a bare
        ' "+" or "-".
        u3 = u2 + "x" + u6 + "y=" + m66.ToString
        ' Line (3) through B and C is (n2-m3)x + (l3-m2)y = m2(n2-m3) + n2(l3-m2). n2 ≠ m3 keeps
        ' the x term.
        m12 = n2 - m3
        m65 = l3 - m2
        m66 = m2 * (n2 - m3) + n2 * (l3 - m2)
        ichi = 1
        For i1 As Integer = 1 To 10
            If m12 Mod i1 = 0 And m65 Mod i1 = 0 And m66 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        m12 /= ichi
        m65 /= ichi
        m66 /= ichi
        If m12 > 0 Then
            If m12 = 1 Then
                u4 = ""
            Else
                u4 = m12.ToString
            End If
        Else
            If m12 = -1 Then
                u4 = "-"
            Else
                u4 = m12.ToString
            End If
        End If
        If m65 > 0 Then
            If m65 = 1 Then
                u7 = "+"
            Else
                u7 = "+" + m65.ToString
            End If
        Else
            If m65 = -1 Then
                u7 = "-"
            Else
                u7 = m65.ToString
            End If
        End If
        ' u8 is equation (3), whose solutions with (1) and (2) are B and C.
        u8 = u4 + "x" + u7 + "y=" + m66.ToString
        ' n15/m15 is where line (3) crosses the y axis. The axis splits the triangle, so area =
        ' (l1 - n15/m15)*(|m2|+l3)/2, kept as menseki/(2*m15) and reduced by its largest common
        ' divisor up to 100. The height is positive because the intercept lies between n2 and m3,
        ' both below l1.
        Dim n15 As Integer = n2 * (l3 - m2) + m2 * (n2 - m3)
        ' m15 = l3 - m2 is the horizontal width of the triangle, from 4 to 18, so it is never
        ' zero.
        Dim m15 As Integer = l3 - m2
        ichi = 1
        For i1 As Integer = 1 To 30
            If n15 Mod i1 = 0 And m15 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        ' Reducing by a common factor leaves the intercept n15/m15 unchanged. In the example, -2/7
        ' is already in lowest terms.
        n15 /= ichi
        m15 /= ichi
        ' Example: l1 = 6, B(-3,1), C(4,-2) give 5x-3y=-18, 2x+y=6 and 3x+7y=-2. The intercept is
        ' -2/7, and menseki = 44*7 = 308 over 14 reduces to 22.
        menseki = (l1 * m15 - n15) * (Math.Abs(m2) + l3)
        ichi = 1
        For i1 As Integer = 1 To 100
            If menseki Mod i1 = 0 And (m15 * 2) Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        ' ichi divides both values, so these divisions are exact. In the example m46 ends as 1 and
        ' the area prints as a whole number.
        m66 = menseki / ichi
        m46 = (m15 * 2) / ichi
        ' mkota(1) = " " marks a triangle problem. Button7 then draws the vertices and the area
        ' instead of the brace and equations.
        mkota(1) = " "
        ' n stays 0, so A is always printed as (0, l1) on the y axis.
        mkota(2) = "Ａ(" + n.ToString + "," + l1.ToString + ")"
        mkota(5) = "Ｂ(" + m2.ToString + "," + n2.ToString + ")"
        mkota(6) = "Ｃ(" + l3.ToString + "," + m3.ToString + ")"
        ' The area appears as a whole number when the reduced denominator is 1, otherwise as a
        ' "#num/den#" fraction.
        If m46 = 1 Then
            ' "@cm@^" renders as cm with a small 2 through the "@" and "^" tokens.
            mkota(4) = "面積 " + (m66).ToString + "@cm@^"
        Else
            mkota(4) = "面積 #" + (m66).ToString + "/" + m46.ToString + "#@cm@^"
        End If
        ' The three equations fill monst(1) to monst(3). Because mon4 compares monst(1) only, its
        ' repeat check looks at equation (1) alone.
        monst(1) = "   " + un + "････(1)"
        monst(2) = "   " + u3 + "････(2)"
        monst(3) = "   " + u8 + "････(3)"
        u9 = "　上の3つの式において，(1)と(2)の連立方程式の解を座標とする点(x,y)を点Ａ，同様に(1)と(3)の解を点Ｂ，(2)と(3)の解を点Ｃとするとき，それぞれの座標を求め，三つの点でつくられる三角形の面積を求めなさい。ただし，座標の1目盛を1@cm@としなさい。"

        ' monst(4) holds the shared question text, which mon4 and mon5 draw at itist(5).
        monst(4) = u9
        ' itist(1) to itist(3) space the three equations 40 px apart and itist(5) places the
        ' question below them.
        itist(1) = 0
        itist(2) = 40
        itist(3) = 80
        itist(4) = 400
        itist(5) = 120
    End Sub

    ''' <summary>
    ''' A(l1,n2), B(m2,l3), C(n3,m12) with m2 &lt; l1 &lt; n3, and n2 above both l3 and m12. So A is
    ''' the top vertex and its x lies between those of B and C. Under these rules every coefficient
    ''' stays nonzero, and l3 ≠ m12 keeps line (3)'s x term.
    ''' </summary>
    Sub Monq15()
        ' Builds the same kind of triangle problem as Monq14, but places A anywhere above B and C
        ' rather than on the y axis.
        syoki()
        monnum = 5
        Dim un, u1, u2, u3, u4, u5, u6, u7, u8, u9 As String
        ' l1 is -5 to 5 and n2 is 5 to 9. The loops below redraw m2 and n3 until B lies left of A
        ' and C right of it.
        Dim l1 As Integer = 5 - rnd.Next(0, 11)
        Dim m2 As Integer
        Dim n2 As Integer = rnd.Next(5, 10)
        Do
            ' m2 is 5 - (0 to 15) = -10 to 5, and is redrawn until it is below l1.
            m2 = 5 - rnd.Next(0, 16)
        Loop Until l1 > m2
        Dim l3 As Integer
        Do
            l3 = 5 - rnd.Next(0, 16)
        Loop Until n2 > l3
        Dim n3 As Integer
        Do
            n3 = -4 + rnd.Next(0, 16)
        Loop Until l1 < n3
        Dim m12 As Integer
        Do
            m12 = 5 - rnd.Next(0, 16)
        Loop Until l3 <> m12 And m12 < n2
        ' Line (1) through A and B is (n2-l3)x + (m2-l1)y = l1(n2-l3) + n2(m2-l1). Substituting
        ' either point makes both sides equal.
        Dim m45 As Integer = n2 - l3
        Dim m5 As Integer = m2 - l1
        Dim l8 As Integer
        l8 = l1 * (n2 - l3) + n2 * (m2 - l1)
        Dim n4, n5, n6, n7, n8 As Integer
        Dim ichi As Integer = 1
        ' With the example, the raw (1) is 6x-2y=-12. The largest common divisor up to 10 is 2,
        ' which gives 3x-y=-6.
        For i1 As Integer = 1 To 10
            If m45 Mod i1 = 0 And m5 Mod i1 = 0 And l8 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        m45 /= ichi
        m5 /= ichi
        l8 /= ichi
        If m45 > 0 Then
            If m45 = 1 Then
                u1 = ""
            Else
                u1 = m45.ToString
            End If
        Else
            If m45 = -1 Then
                u1 = "-"
            Else
                u1 = m45.ToString
            End If
        End If
        If m5 > 0 Then
            If m5 = 1 Then
                u5 = "+"
            Else
                u5 = "+" + m5.ToString
            End If
        Else
            If m5 = -1 Then
                u5 = "-"
            Else
                u5 = m5.ToString
            End If
        End If
        un = u1 + "x" + u5 + "y=" + l8.ToString
        ' Line (2) through A and C is (n2-m12)x + (n3-l1)y = l1(n2-m12) + n2(n3-l1). Both
        ' coefficients are positive under the drawing rules.
        m45 = n2 - m12
        m5 = n3 - l1
        l8 = l1 * (n2 - m12) + n2 * (n3 - l1)
        ichi = 1
        For i1 As Integer = 1 To 10
            If m45 Mod i1 = 0 And m5 Mod i1 = 0 And l8 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        m45 /= ichi
        m5 /= ichi
        l8 /= ichi
        If m45 > 0 Then
            If m45 = 1 Then
                u2 = ""
            Else
                u2 = m45.ToString
            End If
        Else
            If m45 = -1 Then
                u2 = "-"
            Else
                u2 = m45.ToString
            End If
        End If
        If m5 > 0 Then
            If m5 = 1 Then
                u6 = "+"
            Else
                u6 = "+" + m5.ToString
            End If
        Else
            If m5 = -1 Then
                u6 = "-"
            Else
                u6 = m5.ToString
            End If
        End If
        u3 = u2 + "x" + u6 + "y=" + l8.ToString
        ' Line (3) through B and C is (l3-m12)x + (n3-m2)y = m2(l3-m12) + l3(n3-m2). Its y
        ' coefficient n3-m2 is always positive.
        m45 = l3 - m12
        m5 = n3 - m2
        l8 = m2 * (l3 - m12) + l3 * (n3 - m2)
        ichi = 1
        For i1 As Integer = 1 To 10
            If m45 Mod i1 = 0 And m5 Mod i1 = 0 And l8 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        m45 /= ichi
        m5 /= ichi
        l8 /= ichi
        If m45 > 0 Then
            If m45 = 1 Then
                u8 = ""
            Else
                u8 = m45.ToString
            End If
        Else
            If m45 = -1 Then
                u8 = "-"
            Else
                u8 = m45.ToString
            End If
        End If
        If m5 > 0 Then
            If m5 = 1 Then
                u7 = "+"
            Else
                u7 = "+" + m5.ToString
            End If
        Else
            If m5 = -1 Then
                u7 = "-"
            Else
                u7 = m5.ToString
            End If
        End If
        u4 = u8 + "x" + u7 + "y=" + l8.ToString
        ' n4/n5 is the y of line BC at x = l1. The vertical line through A splits the triangle, so
        ' area = (n2 - n4/n5)*(n3-m2)/2 = n6/(2*n5), reduced by the largest common divisor up to
        ' 100.
        n4 = l3 * (n3 - m2) + (l1 - m2) * (m12 - l3)
        ' n5 is the horizontal width n3-m2 of the triangle. In the example n4/n5 = 4/6 reduces to
        ' 2/3.
        n5 = n3 - m2
        ichi = 1
        For i1 As Integer = 1 To 100
            If n4 Mod i1 = 0 And n5 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        n4 /= ichi
        n5 /= ichi
        ' Example: A(0,6), B(-2,0), C(4,2) give 3x-y=-6, x+y=6 and -x+3y=2. BC at x = 0 is 2/3,
        ' and n6 = 16*6 = 96 over 6 gives an area of 16.
        n6 = (n2 * n5 - n4) * (n3 - m2)
        ichi = 1
        For i1 As Integer = 1 To 100
            If n6 Mod i1 = 0 And n5 * 2 Mod i1 = 0 Then
                ichi = i1
            End If
        Next
        ' n7 and n8 are the reduced area numerator and denominator, and n8 = 1 selects the
        ' whole-number format below.
        n7 = n6 / ichi
        n8 = (n5 * 2) / ichi
        ' " " in mkota(1) routes Button7 to the vertex-and-area layout.
        mkota(1) = " "
        mkota(2) = "Ａ(" + l1.ToString + "," + n2.ToString + ")"
        mkota(5) = "Ｂ(" & m2.ToString & "," & l3.ToString & ")"
        mkota(6) = "Ｃ(" & n3.ToString & "," & m12.ToString & ")"
        If n8 = 1 Then
            mkota(4) = "面積 " + n7.ToString + "@cm@^"
        Else
            mkota(4) = "面積 #" + n7.ToString + "/" + n8.ToString + "#@cm@^"
        End If
        ' The equations are labelled (1) to (3) in the order the question refers to them.
        monst(1) = "   " + un + "････(1)"
        monst(2) = "   " + u3 + "････(2)"
        monst(3) = "   " + u4 + "････(3)"
        u9 = "　上の3つの式において，(1)と(2)の連立方程式の解を座標とする点(x,y)を点Ａ，同様に(1)と(3)の解を点Ｂ，(2)と(3)の解を点Ｃとするとき，それぞれの座標を求め，三つの点でつくられる三角形の面積を求めなさい。ただし，座標の1目盛を1@cm@としなさい。"

        monst(4) = u9
        itist(1) = 0
        itist(2) = 40
        itist(3) = 80
        itist(4) = 400
        itist(5) = 120
    End Sub
    Sub Monq16()
        ' Same pattern as Monq11 with masses and counts in place of points and tosses.
        syoki()
        monnum = 6
        Dim un As String
        ' Masses are 20 to 60 g and 20 to 90 g in tens and differ. Counts are 5 to 19 and differ.
        Dim n3 As Integer = rnd.Next(2, 7) * 10
        Dim m3 As Integer
        Do
            m3 = rnd.Next(2, 10) * 10
        Loop Until n3 <> m3
        Dim n1 As Integer = rnd.Next(5, 20)
        Dim m1 As Integer
        Do
            m1 = rnd.Next(5, 20)
        Loop Until n1 <> m1
        ' Example: 30 g and 50 g with 7 of A and 9 of B give a total of 16 items and 660 g.
        Dim n4 As Integer = n1 + m1
        Dim m2 As Integer = n1 * n3 + m1 * m3
        mkota(3) = "Ａ " + n1.ToString + "個"
        mkota(4) = "Ｂ " + m1.ToString + "個"
        mkota(1) = "x+y=" + n4.ToString
        mkota(2) = n3.ToString + "x+" + m3.ToString + "y=" + m2.ToString
        ' "@g@" keeps the gram unit upright in the layout routines.
        un = "　形，色，大きさが同じで質量が違う" + n3.ToString + "@g@のＡと" + m3.ToString + "@g@のＢの物質が合計で" + n4.ToString + "個あった。また，全体の質量を量ったところ" + m2.ToString + "@g@であった。Ａの個数をx個，Ｂの個数をy個として連立方程式をつくり，それぞれの個数を求めなさい。"

        monst(1) = un
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 280
    End Sub
    ''' <summary>
    ''' Builds a set of six coin problems in slots 1 to 6, then previews the last one generated.
    ''' </summary>
    Sub mon1()
        ' monnum lets Button8 rebuild the same kind of set later.
        monnum = 1
        ' Both pictures are cleared first, img over the preview area and img3 over its left 300
        ' px, so no answers from an earlier problem remain.
        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)
        g3.FillRectangle(Brushes.White,
                    0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim tti As Integer
        ' moncou fixes both the set size and the reach of the repeat check below.
        Dim moncou As Integer = 6
        For i As Integer = 1 To moncou
            ' Only field 1 of each slot is blanked here. The loop below overwrites every field of
            ' slots 1 to 6 anyway.
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            ' The first 14 entries are seeded from itist as the previous generator left it. The
            ' loop then overwrites indices 1 to 6 and 11 to 14, so 7 to 10 keep the seeded values.
            moniti(i) = itist(i)
        Next

        tti = 0
        For i = 1 To moncou
            tti += 1
            Dim un, ge As String
            Dim flu1 As Boolean = False
            ' Regenerates while the text equals any of mondai(1) to mondai(5).
            Do
                ge = ""
                un = ""
                flu1 = False
                ' Each attempt runs a full generator, including syoki, so the pictures are cleared
                ' again on every try.
                Monq11()
                un = monst(1)
                ' mondai(1) to mondai(5) are checked. Entries not yet refilled in this run still
                ' hold problems from the previous set, so repeats of those are rejected too.
                For k As Integer = 1 To moncou - 1
                    If un = mondai(k) Then
                        flu1 = True
                    End If
                Next
            Loop Until flu1 = False
            ' Field k of problem t is stored at index t + 10*(k-1). For example, mkota(4) of
            ' problem 3 goes to monkotas(33).
            mondai(tti) = monst(1)
            mondai(tti + 10) = monst(2)
            mondai(tti + 20) = monst(3)
            mondai(tti + 30) = monst(4)
            mondai(tti + 40) = monst(5)
            mondai(tti + 50) = monst(6)
            mondai(tti + 60) = monst(7)
            mondai(tti + 70) = monst(8)

            ' The answer fields use the same slot + 10*(field-1) layout as the question fields.
            monkotas(tti) = mkota(1)
            monkotas(tti + 10) = mkota(2)
            monkotas(tti + 20) = mkota(3)
            monkotas(tti + 30) = mkota(4)
            monkotas(tti + 40) = mkota(5)
            monkotas(tti + 50) = mkota(6)
            monkotas(tti + 60) = mkota(7)
            monkotas(tti + 70) = mkota(8)

            ' All 14 layout offsets are stored per slot, up to index 136 for slot 6.
            moniti(tti) = itist(1)
            moniti(tti + 10) = itist(2)
            moniti(tti + 20) = itist(3)
            moniti(tti + 30) = itist(4)
            moniti(tti + 40) = itist(5)
            moniti(tti + 50) = itist(6)
            moniti(tti + 60) = itist(7)
            moniti(tti + 70) = itist(8)
            moniti(tti + 80) = itist(9)
            moniti(tti + 90) = itist(10)
            moniti(tti + 100) = itist(11)
            moniti(tti + 110) = itist(12)
            moniti(tti + 120) = itist(13)
            moniti(tti + 130) = itist(14)
        Next

        ' The last generator's syoki already bound img to PictureBox1, so this fill only wipes it
        ' before the preview is drawn.
        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)

        ' monst(1) still holds the sixth generated problem, so the preview shows that one,
        ' numbered by the button.
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)
        ' su = 20 wraps the question at 40 width units or past 540 px, starting 20 px right of the
        ' number label.
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img

    End Sub

    Sub mon2()
        ' Same flow as mon1, built from Monq12 problems.
        monnum = 2
        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)
        g3.FillRectangle(Brushes.White,
                    0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim tti As Integer
        Dim moncou As Integer = 6
        For i As Integer = 1 To moncou
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next

        tti = 0
        For i = 1 To moncou
            tti += 1
            Dim un, ge As String
            Dim flu1 As Boolean = False
            Do
                ge = ""
                un = ""
                flu1 = False
                ' Each attempt generates a new train-and-bridge problem, which is kept only if its
                ' text is new.
                Monq12()
                un = monst(1)
                For k As Integer = 1 To moncou - 1
                    If un = mondai(k) Then
                        flu1 = True
                    End If
                Next
            Loop Until flu1 = False
            mondai(tti) = monst(1)
            mondai(tti + 10) = monst(2)
            mondai(tti + 20) = monst(3)
            mondai(tti + 30) = monst(4)
            mondai(tti + 40) = monst(5)
            mondai(tti + 50) = monst(6)
            mondai(tti + 60) = monst(7)
            mondai(tti + 70) = monst(8)
            monkotas(tti) = mkota(1)
            monkotas(tti + 10) = mkota(2)
            monkotas(tti + 20) = mkota(3)
            monkotas(tti + 30) = mkota(4)
            monkotas(tti + 40) = mkota(5)
            monkotas(tti + 50) = mkota(6)
            monkotas(tti + 60) = mkota(7)
            monkotas(tti + 70) = mkota(8)

            moniti(tti) = itist(1)
            moniti(tti + 10) = itist(2)
            moniti(tti + 20) = itist(3)
            moniti(tti + 30) = itist(4)
            moniti(tti + 40) = itist(5)
            moniti(tti + 50) = itist(6)
            moniti(tti + 60) = itist(7)
            moniti(tti + 70) = itist(8)
            moniti(tti + 80) = itist(9)
            moniti(tti + 90) = itist(10)
            moniti(tti + 100) = itist(11)
            moniti(tti + 110) = itist(12)
            moniti(tti + 120) = itist(13)
            moniti(tti + 130) = itist(14)
        Next

        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)

        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)
        ' Only monst(1) is drawn, because this kind is a single question paragraph.
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    Sub mon3()
        monnum = 3
        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)
        g3.FillRectangle(Brushes.White,
                    0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim tti As Integer
        Dim moncou As Integer = 6
        For i As Integer = 1 To moncou
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next

        tti = 0
        For i = 1 To moncou
            tti += 1
            Dim un, ge As String
            Dim flu1 As Boolean = False
            Do
                ge = ""
                un = ""
                flu1 = False
                ' Monq13 can take several internal attempts per call before its values come out
                ' whole.
                Monq13()
                un = monst(1)
                For k As Integer = 1 To moncou - 1
                    If un = mondai(k) Then
                        flu1 = True
                    End If
                Next
            Loop Until flu1 = False
            mondai(tti) = monst(1)
            mondai(tti + 10) = monst(2)
            mondai(tti + 20) = monst(3)
            mondai(tti + 30) = monst(4)
            mondai(tti + 40) = monst(5)
            mondai(tti + 50) = monst(6)
            mondai(tti + 60) = monst(7)
            mondai(tti + 70) = monst(8)
            monkotas(tti) = mkota(1)
            monkotas(tti + 10) = mkota(2)
            monkotas(tti + 20) = mkota(3)
            monkotas(tti + 30) = mkota(4)
            monkotas(tti + 40) = mkota(5)
            monkotas(tti + 50) = mkota(6)
            monkotas(tti + 60) = mkota(7)
            monkotas(tti + 70) = mkota(8)

            moniti(tti) = itist(1)
            moniti(tti + 10) = itist(2)
            moniti(tti + 20) = itist(3)
            moniti(tti + 30) = itist(4)
            moniti(tti + 40) = itist(5)
            moniti(tti + 50) = itist(6)
            moniti(tti + 60) = itist(7)
            moniti(tti + 70) = itist(8)
            moniti(tti + 80) = itist(9)
            moniti(tti + 90) = itist(10)
            moniti(tti + 100) = itist(11)
            moniti(tti + 110) = itist(12)
            moniti(tti + 120) = itist(13)
            moniti(tti + 130) = itist(14)
        Next

        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)

        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    Sub mon4()
        monnum = 3
        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)
        g3.FillRectangle(Brushes.White,
                    0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim tti As Integer
        Dim moncou As Integer = 6
        For i As Integer = 1 To moncou
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next

        tti = 0
        For i = 1 To moncou
            tti += 1
            Dim un, ge As String
            Dim flu1 As Boolean = False
            Do
                ge = ""
                un = ""
                flu1 = False
                ' For triangle problems the repeat test compares monst(1), which holds equation
                ' (1).
                Monq14()
                un = monst(1)
                For k As Integer = 1 To moncou - 1
                    If un = mondai(k) Then
                        flu1 = True
                    End If
                Next
            Loop Until flu1 = False
            mondai(tti) = monst(1)
            mondai(tti + 10) = monst(2)
            mondai(tti + 20) = monst(3)
            mondai(tti + 30) = monst(4)
            mondai(tti + 40) = monst(5)
            mondai(tti + 50) = monst(6)
            mondai(tti + 60) = monst(7)
            mondai(tti + 70) = monst(8)
            monkotas(tti) = mkota(1)
            monkotas(tti + 10) = mkota(2)
            monkotas(tti + 20) = mkota(3)
            monkotas(tti + 30) = mkota(4)
            monkotas(tti + 40) = mkota(5)
            monkotas(tti + 50) = mkota(6)
            monkotas(tti + 60) = mkota(7)
            monkotas(tti + 70) = mkota(8)

            moniti(tti) = itist(1)
            moniti(tti + 10) = itist(2)
            moniti(tti + 20) = itist(3)
            moniti(tti + 30) = itist(4)
            moniti(tti + 40) = itist(5)
            moniti(tti + 50) = itist(6)
            moniti(tti + 60) = itist(7)
            moniti(tti + 70) = itist(8)
            moniti(tti + 80) = itist(9)
            moniti(tti + 90) = itist(10)
            moniti(tti + 100) = itist(11)
            moniti(tti + 110) = itist(12)
            moniti(tti + 120) = itist(13)
            moniti(tti + 130) = itist(14)
        Next

        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)

        ' The three equations stack 40 px apart at itist(1) to itist(3), and the question follows
        ' at itist(5).
        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        gyou2(20, itist(2), monst(2), 20)
        gyou2(20, itist(3), monst(3), 20)
        gyou2(20, itist(5), monst(4), 20)
        PictureBox1.Image = img
    End Sub


    Sub mon5()
        monnum = 3
        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)
        g3.FillRectangle(Brushes.White,
                    0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim tti As Integer
        Dim moncou As Integer = 6
        For i As Integer = 1 To moncou
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next

        tti = 0
        For i = 1 To moncou
            tti += 1
            Dim un, ge As String
            Dim flu1 As Boolean = False
            Do
                ge = ""
                un = ""
                flu1 = False
                ' Same repeat test as mon4, applied to Monq15's equation (1).
                Monq15()
                un = monst(1)
                For k As Integer = 1 To moncou - 1
                    If un = mondai(k) Then
                        flu1 = True
                    End If
                Next
            Loop Until flu1 = False
            mondai(tti) = monst(1)
            mondai(tti + 10) = monst(2)
            mondai(tti + 20) = monst(3)
            mondai(tti + 30) = monst(4)
            mondai(tti + 40) = monst(5)
            mondai(tti + 50) = monst(6)
            mondai(tti + 60) = monst(7)
            mondai(tti + 70) = monst(8)
            monkotas(tti) = mkota(1)
            monkotas(tti + 10) = mkota(2)
            monkotas(tti + 20) = mkota(3)
            monkotas(tti + 30) = mkota(4)
            monkotas(tti + 40) = mkota(5)
            monkotas(tti + 50) = mkota(6)
            monkotas(tti + 60) = mkota(7)
            monkotas(tti + 70) = mkota(8)

            moniti(tti) = itist(1)
            moniti(tti + 10) = itist(2)
            moniti(tti + 20) = itist(3)
            moniti(tti + 30) = itist(4)
            moniti(tti + 40) = itist(5)
            moniti(tti + 50) = itist(6)
            moniti(tti + 60) = itist(7)
            moniti(tti + 70) = itist(8)
            moniti(tti + 80) = itist(9)
            moniti(tti + 90) = itist(10)
            moniti(tti + 100) = itist(11)
            moniti(tti + 110) = itist(12)
            moniti(tti + 120) = itist(13)
            moniti(tti + 130) = itist(14)
        Next

        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)

        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)
        ' The label sits 13 px below itist(1), level with the first equation's text.
        gyou2(20, itist(1), monst(1), 20)
        gyou2(20, itist(2), monst(2), 20)
        gyou2(20, itist(3), monst(3), 20)
        gyou2(20, itist(5), monst(4), 20)
        PictureBox1.Image = img
    End Sub


    Sub mon6()
        monnum = 3
        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)
        g3.FillRectangle(Brushes.White,
                    0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim tti As Integer
        Dim moncou As Integer = 6
        For i As Integer = 1 To moncou
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next

        tti = 0
        For i = 1 To moncou
            tti += 1
            Dim un, ge As String
            Dim flu1 As Boolean = False
            Do
                ge = ""
                un = ""
                flu1 = False
                ' Monq16 problems have a single question line like Monq11, so only monst(1) is
                ' drawn below.
                Monq16()
                un = monst(1)
                For k As Integer = 1 To moncou - 1
                    If un = mondai(k) Then
                        flu1 = True
                    End If
                Next
            Loop Until flu1 = False
            mondai(tti) = monst(1)
            mondai(tti + 10) = monst(2)
            mondai(tti + 20) = monst(3)
            mondai(tti + 30) = monst(4)
            mondai(tti + 40) = monst(5)
            mondai(tti + 50) = monst(6)
            mondai(tti + 60) = monst(7)
            mondai(tti + 70) = monst(8)
            monkotas(tti) = mkota(1)
            monkotas(tti + 10) = mkota(2)
            monkotas(tti + 20) = mkota(3)
            monkotas(tti + 30) = mkota(4)
            monkotas(tti + 40) = mkota(5)
            monkotas(tti + 50) = mkota(6)
            monkotas(tti + 60) = mkota(7)
            monkotas(tti + 70) = mkota(8)

            moniti(tti) = itist(1)
            moniti(tti + 10) = itist(2)
            moniti(tti + 20) = itist(3)
            moniti(tti + 30) = itist(4)
            moniti(tti + 40) = itist(5)
            moniti(tti + 50) = itist(6)
            moniti(tti + 60) = itist(7)
            moniti(tti + 70) = itist(8)
            moniti(tti + 80) = itist(9)
            moniti(tti + 90) = itist(10)
            moniti(tti + 100) = itist(11)
            moniti(tti + 110) = itist(12)
            moniti(tti + 120) = itist(13)
            moniti(tti + 130) = itist(14)
        Next

        g.FillRectangle(Brushes.White,
                    0, 0, 600, 600)

        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)
        ' The preview shows the last of the six generated problems.
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles _
        Button1.Click
        ' Each click builds a new set of six coin problems and replaces the preview.
        mon1()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles _
        Button2.Click
        mon2()
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles _
        Button3.Click
        mon3()
    End Sub
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles _
        Button4.Click
        mon4()
    End Sub
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles _
        Button5.Click
        mon5()
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles _
        Button6.Click
        mon6()
    End Sub
    ''' <summary>
    ''' monnum 0 means no set has been generated since the form opened.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles _
        Button8.Click
        ' The error box appears before any set exists. Otherwise the set is rebuilt and both
        ' windows reopen.
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。",
                            "エラー",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        Else

            ' Regenerates a new set for the stored monnum before the print windows open.
            Select Case monnum
                ' Values 1 to 6 pick the matching mon routine. Any other value skips regeneration,
                ' but the windows still reopen.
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

            ' Close disposes the shown default instance, and the next access creates a new one
            ' that reads the new set.
            Form62.Close()
            Form62.Show()
            Form63.Close()
            Form63.Show()
        End If
    End Sub

    ''' <summary>
    ''' Draws the answers of the last generated problem, the sixth of the set.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles _
        Button7.Click
        g3.FillRectangle(Brushes.White,
               0, 0, 600, 600)
        ' Every generator assigns monst(2) and syoki only sets it to "", so it is Nothing only
        ' before any generator has run.
        If monst(2) Is Nothing Then Exit Sub
        If mkota(1) <> " " Then
            ' The heading at y = 10 is monst(2) with su = 18, so it wraps at 36 units or past 486
            ' px.
            gyou23(0, 10, monst(2), 18)
            ' Generators that set monst(3) to a space get the braced equation block. An empty
            ' string skips it.
            If monst(3) <> "" Then
                ' The brace is stretched to 150 px to span the equation lines at 60 and 120.
                kakko(7, 73, 150)
                ' The two equations start 20 px in, to the right of the brace.
                gyou23(20, 60, mkota(1), 18)
                gyou23(20, 120, mkota(2), 18)
            End If
            ' monst(4) works as a second switch, controlling the block of result lines.
            If monst(4) <> "" Then
                ' The results sit 80 px below the last equation, at 200 and 240.
                gyou23(20, 200, mkota(3), 18)
                gyou23(20, 240, mkota(4), 18)
            End If
        Else
            ' Triangle problems show vertices A, B and C at 60, 100 and 140 and the area at 240.
            gyou23(20, 60, mkota(2), 18)
            gyou23(20, 100, mkota(5), 18)
            gyou23(20, 140, mkota(6), 18)
            gyou23(20, 240, mkota(4), 18)
        End If
        ' Rebinding the image makes PictureBox3 show the new drawing.
        PictureBox3.Image = img3

    End Sub

    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' Clicking the preview offers to copy whatever image PictureBox1 currently shows.
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？",
                                                     "",
                                                     MessageBoxButtons.YesNo,
            MessageBoxIcon.Information)

        If result = DialogResult.Yes Then
            With PictureBox1
                ' The image is checked because SetDataObject rejects a null data object.
                If Not (.Image Is Nothing) Then
                    ' Passing True keeps the image on the clipboard after the program exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    Private Sub PictureBox3_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？",
                                                     "",
                                                     MessageBoxButtons.YesNo,
            MessageBoxIcon.Information)

        If result = DialogResult.Yes Then
            ' Same copy flow for the answer panel's image.
            With PictureBox3
                If Not (.Image Is Nothing) Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Closes both print windows together with this form.
    ''' </summary>
    Private Sub Form61_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        ' Closing the default instances of Form62 and Form63 keeps them from staying open after
        ' this form is gone.
        Form62.Close()
        Form63.Close()
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles _
        Button9.Click
        ' Close before Show so the window is rebuilt with the current data.
        Form65.Close()
        Form65.Show()
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        ' The same close-then-show pattern as Button9, applied to Form64.
        Form64.Close()
        Form64.Show()
    End Sub
End Class
