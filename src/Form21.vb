' Generates six randomized word problems at a time on simultaneous linear equations (populations,
' admission prices, sheets of paper, travel time and distance), stores them in public arrays and
' renders them as images in two picture boxes. A button handler calls one of the mon routines,
' which runs its Monq generator repeatedly, rejecting repeated texts, and files each problem's
' text, equations, answers and layout numbers into mondai, monkotas and moniti. The generators
' pass results through the shared scratch fields monst, mkota and itist, which syoki empties at
' the start of each generation, so after a mon routine they describe the sixth problem of its set.
' That problem's text is laid out on img by gyou2, and Button7 lays out its equations and answers
' on img3 through gyou23 and kakko; both layout routines read a small markup in the strings for
' roots, fractions, exponents, tall brackets and upright runs. Button8 rebuilds the current set
' and reopens two other forms.
Imports System
Imports system.IO
Public Class Form21
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    Public pic As New Bitmap(300 * 2, 300 * 2)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Public g4can1 As New Bitmap(600, 50)
    Dim g4c1 As Graphics = Graphics.FromImage(g4can1)
    ''' <summary>
    ''' Main 1300×600 surface shown in PictureBox1; the field g paints on it. Inside gyou2 it is
    ''' reached as Me.g, because gyou2 declares its own local g.
    ''' </summary>
    Dim img As New Bitmap(650 * 2, 300 * 2)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(300 * 2, 300 * 2)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' 300×600 surface shown in PictureBox3 through g3; Button7 writes the heading, equations and
    ''' answers here via gyou23 and kakko.
    ''' </summary>
    Dim img3 As New Bitmap(150 * 2, 300 * 2)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(300 * 2, 300 * 2)
    Dim g4 As Graphics = Graphics.FromImage(img4)


    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    ''' <summary>
    ''' Base font for most glyphs. gyou2 and gyou23 hard-code its advances (14 px for a one-byte
    ''' character, 28 px for a two-byte one, 16 px per character in @, &amp; and ¢ runs), so
    ''' resizing it means changing those constants too.
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' Large font used only for the stretched brace tile in kakko and gkakko.
    ''' </summary>
    Dim fntc As New Font("Times New Roman", 26)
    ''' <summary>
    ''' Italic font for lowercase a–z, so variables such as x and y print slanted; letters advance
    ''' 15 px, or 22 px for m and w.
    ''' </summary>
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    ''' <summary>
    ''' Small font for the exponent digits of the ^, Ò, Ó, ~ and ¡ markers; drawn at the same top
    ''' coordinate as the base font, the smaller glyph sits high like an exponent.
    ''' </summary>
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' Thin pen for fraction bars, root overlines and the arc of the ¢ marker.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)

    Dim pen1r As New Pen(Color.Red, 1)
    ''' <summary>
    ''' One Random shared by all six generators, so consecutive calls within a mon loop keep drawing
    ''' from the same sequence.
    ''' </summary>
    Dim rnd As New Random()
    ''' <summary>
    ''' Result store for a set of six problems: field k of problem p sits at index p + 10·k, e.g.
    ''' problem 3's first answer string, mkota(3), lands in monkotas(23). moniti holds 14 integer
    ''' fields (top index used 136), mondai and monkotas 8 string fields (top index used 76). monnum
    ''' stays 0 until a set is built and tells Button8 which set to rebuild.
    ''' </summary>
    Public moniti(140) As Integer, monkotas(100), mondai(120) As String, monnum As Integer
    Public dai, kota, dai1, dai2, zan1, zan2 As String
    ''' <summary>
    ''' Scratch outputs of the current generator: monst(1) is the problem text, monst(2) the
    ''' heading, monst(3) and monst(4) must be non-empty for Button7 to draw equations and answers;
    ''' mkota(1..2) hold the equations, mkota(3..4) the answers; itist holds 14 layout integers,
    ''' itist(1) being the y where the text starts. Index 0 of each is not used.
    ''' </summary>
    Public za(100), mkota(10), monst(10) As String, itist(14) As Integer

    ''' <summary>
    ''' Byte count of the string in Shift_JIS: one-byte characters (ASCII, half-width katakana)
    ''' count 1 and full-width ones 2, so for a single character LenB equals Length exactly when it
    ''' is narrow, e.g. "x" gives 1 and "人" gives 2. gyou2 and gyou23 use this to pick a 14 px or 28
    ''' px advance.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        LenB = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Last iLength characters, or the whole string when iLength exceeds its length. A negative
    ''' iLength passes a start past the end to Substring, which throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' First iLength characters, or the whole string when it is shorter, e.g. sLeft("abc", 5)
    ''' returns "abc". A negative length throws from Substring.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Draws a tall "{" on img3: the glyph is rendered into an opaque white 30×60 tile, which is
    ''' stretched to 30 wide and bai high with its corner 10 px left of and 13 px above (xx, yy).
    ''' Button7's call kakko(7, 73, 150) puts the tile at (-3, 60) spanning y 60 to 210, beside
    ''' equations drawn at y 60 and 120. Anything already under the tile is painted white.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim k As New Bitmap(30, 60)
        Dim k2 As Graphics = Graphics.FromImage(k)
        k2.FillRectangle(Brushes.White, 0, 0, 30, 60)

        k2.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(k, xx - 10, yy - 13, 30, bai)
        ' The tile and its Graphics are created per call and disposed once DrawImage has copied
        ' them onto the page.
        k2.Dispose()
        k.Dispose()
    End Sub


    ''' <summary>
    ''' Same stretched brace as kakko, drawn on img through the field g instead of img3.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim k As New Bitmap(30, 60)
        Dim k2 As Graphics = Graphics.FromImage(k)
        k2.FillRectangle(Brushes.White, 0, 0, 30, 60)

        k2.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(k, xx - 10, yy - 13, 30, bai)
        k2.Dispose()
        k.Dispose()
    End Sub

    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim n, n2, i, a2, a3, d2, d3, d4, dmotonumber, dsakinumber, dkou, dko, dkoend, ksiti As Integer
        Dim dmoto, dsaki As String
        Dim z As Integer
        ' ss is a 50×100 scratch tile for stretched brackets, and the local g below draws on it,
        ' hiding the field g: inside this method plain g means the tile and Me.g means the page.
        Dim ss As Bitmap = New Bitmap(50, 100)
        Dim g As Graphics = Graphics.FromImage(ss)
        Dim ue As Boolean = False

        Dim dmotomoto As Integer

        ' i is the line pitch in pixels; yy moves down 12 so the first line starts below the
        ' caller's y.
        i = 40
        yy = 12 + yy
        n = 0
        n2 = 0
        Dim dm As Integer
        Dim leng As Integer = st.Length
        For s As Integer = 1 To leng
            ' Þ and Ý switch ue on and off without drawing or advancing; ue only lowers the plain
            ' characters of fraction bottom rows by 4 px.
            If Strings.Left(st, 1) = "Þ" Then
                ue = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                ue = False

            ElseIf (Strings.Left(st, 1) >= "a" And Strings.Left(st, s) < "{") Then
                Me.g.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black, xx + n, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    n = n + 22
                Else
                    n = n + 15
                End If
                n2 = n2 + 1

            ElseIf Strings.Left(st, 1) = "~" Then
                ' ~ and ¡ print a small 3 or 4 as an exponent; each takes 12 px and one unit.
                Me.g.DrawString("3", fntt, Brushes.Black, xx + n + 3, yy)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                Me.g.DrawString("4", fntt, Brushes.Black, xx + n + 3, yy)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' Í, Ì, Ú and Ù give tall brackets: the glyph is drawn into the freshly whitened
                ' tile ss, and the 50×100 tile is stretched to 50×200, doubling its height, from
                ' 12 px above the line. The tile is opaque, so earlier drawing inside that 50×200
                ' area is covered. Opening brackets advance 11 px, closing ones 12 px.
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("(", fnt, Brushes.Black, -7, 0)

                Me.g.DrawImage(ss, xx + n + 5, yy - 12, 50, 50 * 4)
                n = n + 11
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString(")", fnt, Brushes.Black, -4, 0)

                Me.g.DrawImage(ss, xx + n + 3, yy - 12, 50, 50 * 4)
                n = n + 14 - 5 + 3
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("{", fnt, Brushes.Black, -7, 0)

                Me.g.DrawImage(ss, xx + n + 5, yy - 12, 50, 50 * 4)
                n = n + 11
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("}", fnt, Brushes.Black, -4, 0)

                Me.g.DrawImage(ss, xx + n + 3, yy - 12, 50, 50 * 4)
                n = n + 14 - 5 + 3
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                a2 = st.IndexOf("&")
                dmoto = Strings.Left(st, a2)
                Dim h1 As String = ""
                For z = 1 To dmoto.Length + 2
                    h1 += " "
                Next
                st = st.Remove(0, a2) + h1
                Me.g.DrawString("√", fnt, Brushes.Black, xx + n + 3, yy)
                Me.g.DrawString(dmoto, fnt, Brushes.Black, xx + n + 3 + 19, yy)
                n = n + dmoto.Length * 16 + 24
                n2 = n2 + dmoto.Length + 1
                ' The overline starts dmoto.Length·16 px back from the new line end, so it spans
                ' the radicand drawn 19 px after the root sign rather than the sign itself.
                Me.g.DrawLine(pen1b, xx + n - dmoto.Length * 16, yy + 1, xx + n, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                a2 = st.IndexOf("@")
                dmoto = Strings.Left(st, a2)
                Dim h1 As String = ""
                For z = 1 To dmoto.Length + 2
                    h1 += " "
                Next
                st = st.Remove(0, a2) + h1
                Me.g.DrawString(dmoto, fnt, Brushes.Black, xx + n + 3, yy)
                n = n + dmoto.Length * 16
                n2 = n2 + dmoto.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                a2 = st.IndexOf("¢")
                dmoto = Strings.Left(st, a2)
                Dim h1 As String = ""
                For z = 1 To dmoto.Length + 2
                    h1 += " "
                Next
                st = st.Remove(0, a2) + h1
                Me.g.DrawString(dmoto, fnt, Brushes.Black, xx + n + 3, yy)
                n = n + dmoto.Length * 16
                n2 = n2 + dmoto.Length
                Me.g.DrawArc(pen1b, xx + n - dmoto.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                Me.g.DrawString("+", fnt, Brushes.Black, xx + n + 3, yy - 2)
                Me.g.DrawString("-", fnt, Brushes.Black, xx + n + 3, yy + 8)
                n = n + 17
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                Me.g.DrawString("2", fntt, Brushes.Black, xx + n + 3, yy)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                Me.g.DrawString("2", fntt, Brushes.Black, xx + n + 3, yy - 12)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                Me.g.DrawString("3", fntt, Brushes.Black, xx + n + 3, yy - 12)
                n = n + 12
                n2 = n2 + 1

            ElseIf Strings.Left(st, 1) = "#" Then '分数のひっくり
                st = st.Remove(0, 1) + "  "

                d2 = st.IndexOf("/")
                dmoto = Strings.Left(st, d2)
                ' Pads st so the passes the fraction consumed still find characters; the padding
                ' later prints as blank advance after the text.
                st = st.Remove(0, d2 + 1) + "                   　  "
                d2 = st.IndexOf("#")
                dsaki = Strings.Left(st, d2)
                st = st.Remove(0, d2) + "                    　 "

                ' A 2 px gap before every fraction form.
                n = n + 2
                ' A top row of exactly "0" prints a lone 0 with no bar or bottom row.
                If dmoto = "0" Then
                    Me.g.DrawString("0", fnt, Brushes.Black, xx + n, yy)
                    n = n + 15
                    n2 = n2 + 1
                ElseIf dsaki = "1" Then '約分パターン
                    Me.g.DrawString(dmoto, fnt, Brushes.Black, xx + n, yy)
                    n = n + dmoto.Length * 15
                    n2 = n2 + dmoto.ToString.Length
                ElseIf dmoto.ToString.Length < dsaki.ToString.Length Then
                    '８５/１２
                    '３
                    '１２／８５＋７０
                    d3 = dsaki.ToString.Length - dmoto.ToString.Length
                    ' Top row shorter than the bottom: it shifts right 7 px per missing character
                    ' to sit over the centre. For "#x/40#": a2 = 7, the bar is 2·13 + 5 = 31 px
                    ' (drawn from xx+n+5 to xx+n+44), and n grows by 31 + 12 = 43 with 3 units.
                    a2 = (d3) * 7
                    a3 = xx + n + 5
                    dkou = 0 : dko = 0 : dkoend = 0 : dsakinumber = 0 : dmotonumber = 0

                    ' Draws the top row character by character at a 14 px pitch (10 px after ^). A
                    ' √ records in d4 where the radicand begins, sets dkou to 6 and dsakinumber to
                    ' 2.
                    For z = 0 To dmoto.Length - 1
                        If dmoto.Substring(z, 1) = "√" Then
                            Me.g.DrawString("√", fnt, Brushes.Black, a3 + a2, yy - 12)
                            dko = a3 + 15 + 5
                            a3 = a3 + 15 + 2
                            dkou = 6
                            dsakinumber = 2
                            d4 = a3
                            ' dmotomoto counts the characters from the √ to the end of the top
                            ' row, the √ included; the overline drawn after the loop is 15 px per
                            ' counted character minus 7, e.g. 23 px for "√3".
                            dmotomoto = dmoto.Length - dmoto.IndexOf("√")
                        ElseIf dmoto.Substring(z, 1) = "Æ" Then
                            Me.g.DrawString("+", fnt, Brushes.Black, a3 + a2, yy - 14)
                            Me.g.DrawString("-", fnt, Brushes.Black, a3 + a2, yy - 4)
                            a3 = a3 + 14
                        ElseIf dmoto.Substring(z, 1) = "^" Then
                            Me.g.DrawString("2", fntt, Brushes.Black, a3 + a2 + 4, yy - 12)
                            a3 = a3 + 10
                        Else
                            If dmoto.Substring(z, 1) >= "a" And dmoto.Substring(z, 1) <= "z" Then
                                Me.g.DrawString(dmoto.Substring(z, 1), fntcc, Brushes.Black, a3 + a2, yy - 12 - 5 + 2)
                            Else
                                Me.g.DrawString(dmoto.Substring(z, 1), fnt, Brushes.Black, a3 + a2, yy - 12)
                            End If
                            a3 = a3 + 14
                        End If
                        If dkou = 6 Then
                            If dmoto.Substring(z, 1) = "+" Or dmoto.Substring(z, 1) = "-" Then
                                dmotonumber = a3 + 5 - 14
                            End If
                        End If
                    Next


                    If dmoto.IndexOf("√") >= 0 Then
                        Me.g.DrawLine(pen1b, d4 + a2, yy - 11, d4 + a2 + 15 * dmotomoto - 7, yy - 11)
                    End If
                    ' Bottom row at a 15 px pitch. ß and á print a root with a 10 px or 25 px
                    ' overline and set ue, after which plain characters sit 4 px lower. Nothing
                    ' here clears ue, so it carries on into every later fraction in this call
                    ' until a Ý.
                    For z = 0 To dsaki.Length - 1
                        If dsaki.Substring(z, 1) >= "a" And dsaki.Substring(z, 1) <= "z" Then
                            Me.g.DrawString(dsaki.Substring(z, 1), fntcc, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 12 - 5 + 2)
                        ElseIf dsaki.Substring(z, 1) = "^" Then
                            Me.g.DrawString("2", fntt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 12 + 2)
                        ElseIf dsaki.Substring(z, 1) = "ß" Then
                            Me.g.DrawString("√", fnt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 8)
                            ue = True
                            Me.g.DrawLine(pen1b, xx + n + 15 + 15 * (z + 1), 25 + yy - 9, xx + n + 15 + 15 * (z + 1) + 10, 25 + yy - 9)
                        ElseIf dsaki.Substring(z, 1) = "á" Then
                            Me.g.DrawString("√", fnt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 8)
                            ue = True
                            Me.g.DrawLine(pen1b, xx + n + 15 + 15 * (z + 1), 25 + yy - 9, xx + n + 15 + 15 * (z + 1) + 25, 25 + yy - 9)
                        Else
                            If ue = False Then
                                Me.g.DrawString(dsaki.Substring(z, 1), fnt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 12)
                                Me.g.DrawString(dsaki.Substring(z, 1), fnt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 12)
                            Else
                                Me.g.DrawString(dsaki.Substring(z, 1), fnt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 8)
                            End If
                        End If
                    Next

                    dm = dsaki.ToString.Length * 13 + 5
                    Me.g.DrawLine(pen1b, xx + n + 5, 25 + yy - 12, xx + n + dm + 13, 25 + yy - 12)

                    n = n + dm + 7 + 5
                    n2 = n2 + dsaki.ToString.Length + 1
                Else
                    '８５/１２
                    '３
                    '１２／８５＋７０
                    d3 = dmoto.ToString.Length - dsaki.ToString.Length
                    ' Top row at least as long as the bottom: the bottom row shifts right 7 px per
                    ' character of difference, plus 2 px when the top holds a root. For "#12/5#":
                    ' a2 = 7, the bar is 2·14 + 5 = 33 px and n grows by 33 + 7 = 40 with 3 units;
                    ' a root adds dkou = 6 to both the bar and the advance.
                    a2 = (d3) * 7
                    a3 = xx + n + 5
                    dkou = 0 : dko = 0 : dkoend = 0 : dsakinumber = 0 : dmotonumber = 0

                    ' Same top-row pass as the other branch but without the a2 shift; dko lands 3
                    ' px past the advance given to the root glyph.
                    For z = 0 To dmoto.Length - 1
                        If dmoto.Substring(z, 1) = "√" Then
                            Me.g.DrawString("√", fnt, Brushes.Black, a3, yy - 12)
                            dko = a3 + 15 + 5
                            a3 = a3 + 15 + 2
                            dkou = 6
                            dsakinumber = 2
                        ElseIf dmoto.Substring(z, 1) = "Æ" Then
                            Me.g.DrawString("+", fnt, Brushes.Black, a3, yy - 14)
                            Me.g.DrawString("-", fnt, Brushes.Black, a3, yy - 4)
                            a3 = a3 + 14
                        ElseIf dmoto.Substring(z, 1) = "^" Then
                            Me.g.DrawString("2", fntt, Brushes.Black, a3 + 4, yy - 12)
                            a3 = a3 + 10
                        Else
                            If dmoto.Substring(z, 1) >= "a" And dmoto.Substring(z, 1) <= "z" Then
                                Me.g.DrawString(dmoto.Substring(z, 1), fntcc, Brushes.Black, a3, yy - 12 - 5)
                            Else
                                Me.g.DrawString(dmoto.Substring(z, 1), fnt, Brushes.Black, a3, yy - 12)
                            End If
                            a3 = a3 + 14
                        End If
                        ' Each + or - after a root moves dmotonumber to 5 px into that sign, so it
                        ' ends at the last such sign.
                        If dkou = 6 Then
                            If dmoto.Substring(z, 1) = "+" Or dmoto.Substring(z, 1) = "-" Then
                                dmotonumber = a3 + 5 - 14
                            End If
                        End If
                    Next

                    ' The root overline runs from dko to dmotonumber when a sign followed the
                    ' root, otherwise to 5 px past the row's end. For "√3+1" starting at A: dko =
                    ' A+20, the + moves a3 to A+45 and dmotonumber to A+36, so only the 3 is
                    ' covered.
                    If dkou = 6 Then
                        dkoend = a3 + 5
                        If dkoend > dmotonumber And dmotonumber > 0 Then
                            Me.g.DrawLine(pen1b, dko, yy - 11, dmotonumber, yy - 11)
                        Else
                            Me.g.DrawLine(pen1b, dko, yy - 11, dkoend, yy - 11)
                        End If
                    End If


                    For z = 0 To dsaki.Length - 1
                        If dsaki.Substring(z, 1) >= "a" And dsaki.Substring(z, 1) <= "z" Then
                            Me.g.DrawString(dsaki.Substring(z, 1), fntcc, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 12 - 5 + 2)
                        ElseIf dsaki.Substring(z, 1) = "^" Then
                            Me.g.DrawString("2", fntt, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 12 + 2)
                        ElseIf dsaki.Substring(z, 1) = "ß" Then
                            Me.g.DrawString("√", fnt, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 8)
                            ue = True
                            Me.g.DrawLine(pen1b, xx + n + 15 + a2 + dsakinumber + 15 * (z + 1), 25 + yy - 9, xx + n + 15 + a2 + dsakinumber + 15 * (z + 1) + 10, 25 + yy - 9)
                        ElseIf dsaki.Substring(z, 1) = "á" Then
                            Me.g.DrawString("√", fnt, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 8)
                            ue = True
                            Me.g.DrawLine(pen1b, xx + n + 15 + a2 + dsakinumber + 15 * (z + 1), 25 + yy - 9, xx + n + 15 + a2 + dsakinumber + 15 * (z + 1) + 25, 25 + yy - 9)
                        Else
                            If ue = False Then
                                Me.g.DrawString(dsaki.Substring(z, 1), fnt, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 12)
                            Else
                                Me.g.DrawString(dsaki.Substring(z, 1), fnt, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 8)
                            End If
                        End If
                    Next

                    dm = dmoto.ToString.Length * 14 + 5
                    Me.g.DrawLine(pen1b, xx + n + 5, 25 + yy - 12, xx + n + dm + 7 + dkou, 25 + yy - 12)

                    n = n + dm + 7 + 5 + dkou - 5 '分子の長さ＋分数棒の長さ/＋ルート長さ
                    n2 = n2 + dmoto.ToString.Length + 1
                End If
            Else
                ' Any other character prints in the base font, and LenB sets its width: a one-byte
                ' character advances 14 px and one unit, a two-byte one 28 px and two units,
                ' except the degree sign, which advances 12 px but still counts two.
                Me.g.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + n, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    n = n + 14
                    n2 = n2 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        n = n + 12
                    Else
                        n = n + 28
                    End If
                    n2 = n2 + 2
                End If
            End If

            ' Wrap test after every pass; with su = 20, twenty full-width characters reach n2 = 40
            ' (and 560 px) and break. When the next character is a period or comma, full- or
            ' half-width, it is printed at the end of this line instead of opening the next; one
            ' space is appended and one character removed so the pass-end Remove then drops that
            ' punctuation.
            If n2 >= su * 2 Or n > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    Me.g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + n, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                ' New line: 40 px down, pixel and unit counters reset.
                ksiti = n : n2 = 0
                yy = yy + i
                n = 0
            End If
            st = st.Remove(0, 1)

        Next
        ' Only the scratch tile is disposed; the page's Graphics stays open for later calls.
        g.Dispose()
        ss.Dispose()
    End Sub


    ''' <summary>
    ''' Same layout engine as gyou2 but painting on img3 through Me.g3; Button7 calls it with su =
    ''' 18, i.e. 36 units or 486 px per line. It has no Þ/Ý switch and no ß/á roots in fraction
    ''' bottom rows, and in the shorter-top fraction branch its root overline is built from dko and
    ''' dmotonumber shifted by a2. Its local g again draws on the tile ss, not the page.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim n, n2, i, a2, a3, d2, d3, dmotonumber, dsakinumber, dkou, dko, dkoend, ksiti As Integer
        Dim dmoto, dsaki As String
        Dim z As Integer
        Dim ss As Bitmap = New Bitmap(50, 100)
        Dim g As Graphics = Graphics.FromImage(ss)


        i = 40
        yy = 12 + yy
        n = 0
        n2 = 0
        Dim dm As Integer
        Dim leng As Integer = st.Length
        For s As Integer = 1 To leng
            ' Lowercase a–z in italic, as in gyou2; characters not matched by any branch below
            ' fall to the plain-text branch.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, s) < "{" Then
                Me.g3.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black, xx + n, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    n = n + 22
                Else
                    n = n + 15
                End If
                n2 = n2 + 1

            ElseIf Strings.Left(st, 1) = "~" Then
                Me.g3.DrawString("3", fntt, Brushes.Black, xx + n + 3, yy)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                Me.g3.DrawString("4", fntt, Brushes.Black, xx + n + 3, yy)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("(", fnt, Brushes.Black, -7, 0)

                Me.g3.DrawImage(ss, xx + n + 5, yy - 12, 50, 50 * 4)
                n = n + 11
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString(")", fnt, Brushes.Black, -4, 0)

                Me.g3.DrawImage(ss, xx + n + 3, yy - 12, 50, 50 * 4)
                n = n + 14 - 5 + 3
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("{", fnt, Brushes.Black, -7, 0)

                Me.g3.DrawImage(ss, xx + n + 5, yy - 12, 50, 50 * 4)
                n = n + 11
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("}", fnt, Brushes.Black, -4, 0)

                Me.g3.DrawImage(ss, xx + n + 3, yy - 12, 50, 50 * 4)
                n = n + 14 - 5 + 3
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                a2 = st.IndexOf("&")
                dmoto = Strings.Left(st, a2)
                Dim h1 As String = ""
                For z = 1 To dmoto.Length + 2
                    h1 += " "
                Next
                st = st.Remove(0, a2) + h1
                Me.g3.DrawString("√", fnt, Brushes.Black, xx + n + 3, yy)
                Me.g3.DrawString(dmoto, fnt, Brushes.Black, xx + n + 3 + 19, yy)
                n = n + dmoto.Length * 16 + 24
                n2 = n2 + dmoto.Length + 1
                Me.g3.DrawLine(pen1b, xx + n - dmoto.Length * 16, yy + 1, xx + n, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                a2 = st.IndexOf("@")
                dmoto = Strings.Left(st, a2)
                Dim h1 As String = ""
                For z = 1 To dmoto.Length + 2
                    h1 += " "
                Next
                st = st.Remove(0, a2) + h1
                Me.g3.DrawString(dmoto, fnt, Brushes.Black, xx + n + 3, yy)
                n = n + dmoto.Length * 16
                n2 = n2 + dmoto.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                a2 = st.IndexOf("¢")
                dmoto = Strings.Left(st, a2)
                Dim h1 As String = ""
                For z = 1 To dmoto.Length + 2
                    h1 += " "
                Next
                st = st.Remove(0, a2) + h1
                Me.g3.DrawString(dmoto, fnt, Brushes.Black, xx + n + 3, yy)
                n = n + dmoto.Length * 16
                n2 = n2 + dmoto.Length
                Me.g3.DrawArc(pen1b, xx + n - dmoto.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                Me.g3.DrawString("+", fnt, Brushes.Black, xx + n + 3, yy - 2)
                Me.g3.DrawString("-", fnt, Brushes.Black, xx + n + 3, yy + 8)
                n = n + 17
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                Me.g3.DrawString("2", fntt, Brushes.Black, xx + n + 3, yy)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                Me.g3.DrawString("2", fntt, Brushes.Black, xx + n + 3, yy - 12)
                n = n + 12
                n2 = n2 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                Me.g3.DrawString("3", fntt, Brushes.Black, xx + n + 3, yy - 12)
                n = n + 12
                n2 = n2 + 1

            ElseIf Strings.Left(st, 1) = "#" Then '分数のひっくり
                st = st.Remove(0, 1) + "  "

                d2 = st.IndexOf("/")
                dmoto = Strings.Left(st, d2)
                st = st.Remove(0, d2 + 1) + "                                       　  "
                d2 = st.IndexOf("#")
                dsaki = Strings.Left(st, d2)
                st = st.Remove(0, d2) + "                                    　 "

                n = n + 2
                If dmoto = "0" Then
                    Me.g3.DrawString("0", fnt, Brushes.Black, xx + n, yy)
                    n = n + 15
                    n2 = n2 + 1
                ElseIf dsaki = "1" Then '約分パターン
                    Me.g3.DrawString(dmoto, fnt, Brushes.Black, xx + n, yy)
                    n = n + dmoto.Length * 15
                    n2 = n2 + dmoto.ToString.Length
                ElseIf dmoto.ToString.Length < dsaki.ToString.Length Then
                    '８５/１２
                    '３
                    '１２／８５＋７０
                    d3 = dsaki.ToString.Length - dmoto.ToString.Length
                    a2 = (d3) * 7
                    a3 = xx + n + 5
                    dkou = 0 : dko = 0 : dkoend = 0 : dsakinumber = 0 : dmotonumber = 0

                    For z = 0 To dmoto.Length - 1
                        If dmoto.Substring(z, 1) = "√" Then
                            Me.g3.DrawString("√", fnt, Brushes.Black, a3 + a2, yy - 12)

                            dko = a3 + 15 + 5
                            a3 = a3 + 15 + 2
                            dkou = 6
                            dsakinumber = 2
                        ElseIf dmoto.Substring(z, 1) = "Æ" Then
                            Me.g3.DrawString("+", fnt, Brushes.Black, a3 + a2, yy - 14)
                            Me.g3.DrawString("-", fnt, Brushes.Black, a3 + a2, yy - 4)
                            a3 = a3 + 14
                        ElseIf dmoto.Substring(z, 1) = "^" Then
                            Me.g3.DrawString("2", fntt, Brushes.Black, a3 + a2 + 4, yy - 12 + 2)
                            a3 = a3 + 10
                        Else
                            If dmoto.Substring(z, 1) >= "a" And dmoto.Substring(z, 1) <= "z" Then
                                Me.g3.DrawString(dmoto.Substring(z, 1), fntcc, Brushes.Black, a3 + a2, yy - 12 - 5 + 2)
                            Else
                                Me.g3.DrawString(dmoto.Substring(z, 1), fnt, Brushes.Black, a3 + a2, yy - 12)
                            End If
                            a3 = a3 + 14
                        End If
                        If dkou = 6 Then
                            If dmoto.Substring(z, 1) = "+" Or dmoto.Substring(z, 1) = "-" Then
                                dmotonumber = a3 + 5 - 14
                            End If
                        End If
                    Next
                    ' The top row in this branch was drawn a2 px to the right, so both overline
                    ' endpoints carry the same a2 shift.
                    If dkou = 6 Then
                        dkoend = a3 + 5
                        If dkoend > dmotonumber And dmotonumber > 0 Then
                            Me.g3.DrawLine(pen1b, dko + a2, yy - 11, dmotonumber + a2, yy - 11)
                        Else
                            Me.g3.DrawLine(pen1b, dko + a2, yy - 11, dkoend + a2, yy - 11)
                        End If
                    End If

                    ' Bottom row at a 15 px pitch; only letters and ^ get special handling in this
                    ' method.
                    For z = 0 To dsaki.Length - 1
                        If dsaki.Substring(z, 1) >= "a" And dsaki.Substring(z, 1) <= "z" Then
                            Me.g3.DrawString(dsaki.Substring(z, 1), fntcc, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 12 - 5 + 2)
                        ElseIf dsaki.Substring(z, 1) = "^" Then
                            Me.g3.DrawString("2", fntt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 12 + 2)
                        Else
                            Me.g3.DrawString(dsaki.Substring(z, 1), fnt, Brushes.Black, xx + n + 5 + 15 * z, 23 + yy - 12)
                        End If
                    Next

                    dm = dsaki.ToString.Length * 13 + 5
                    Me.g3.DrawLine(pen1b, xx + n + 5, 25 + yy - 12, xx + n + dm + 13, 25 + yy - 12)

                    n = n + dm + 7 + 5
                    n2 = n2 + dsaki.ToString.Length + 1
                Else
                    '８５/１２
                    '３
                    '１２／８５＋７０
                    d3 = dmoto.ToString.Length - dsaki.ToString.Length
                    a2 = (d3) * 7
                    a3 = xx + n + 5
                    dkou = 0 : dko = 0 : dkoend = 0 : dsakinumber = 0 : dmotonumber = 0

                    For z = 0 To dmoto.Length - 1
                        If dmoto.Substring(z, 1) = "√" Then
                            Me.g3.DrawString("√", fnt, Brushes.Black, a3, yy - 12)
                            dko = a3 + 15 + 5
                            a3 = a3 + 15 + 2
                            dkou = 6
                            dsakinumber = 2
                        ElseIf dmoto.Substring(z, 1) = "Æ" Then
                            Me.g3.DrawString("+", fnt, Brushes.Black, a3, yy - 14)
                            Me.g3.DrawString("-", fnt, Brushes.Black, a3, yy - 4)
                            a3 = a3 + 14
                        ElseIf dmoto.Substring(z, 1) = "^" Then
                            Me.g3.DrawString("2", fntt, Brushes.Black, a3 + 4, yy - 12)
                            a3 = a3 + 10
                        Else
                            If dmoto.Substring(z, 1) >= "a" And dmoto.Substring(z, 1) <= "z" Then
                                Me.g3.DrawString(dmoto.Substring(z, 1), fntcc, Brushes.Black, a3, yy - 12 - 5 + 2)
                            Else
                                Me.g3.DrawString(dmoto.Substring(z, 1), fnt, Brushes.Black, a3, yy - 12)
                            End If
                            a3 = a3 + 14
                        End If
                        If dkou = 6 Then
                            If dmoto.Substring(z, 1) = "+" Or dmoto.Substring(z, 1) = "-" Then
                                dmotonumber = a3 + 5 - 14
                            End If
                        End If
                    Next

                    If dkou = 6 Then
                        dkoend = a3 + 5
                        If dkoend > dmotonumber And dmotonumber > 0 Then
                            Me.g3.DrawLine(pen1b, dko, yy - 11, dmotonumber, yy - 11)
                        Else
                            Me.g3.DrawLine(pen1b, dko, yy - 11, dkoend, yy - 11)
                        End If
                    End If

                    For z = 0 To dsaki.Length - 1
                        If dsaki.Substring(z, 1) >= "a" And dsaki.Substring(z, 1) <= "z" Then
                            Me.g3.DrawString(dsaki.Substring(z, 1), fntcc, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 12 - 5 + 2)
                        ElseIf dsaki.Substring(z, 1) = "^" Then
                            Me.g3.DrawString("2", fntt, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 12 + 2)
                        Else
                            Me.g3.DrawString(dsaki.Substring(z, 1), fnt, Brushes.Black, xx + n + 5 + a2 + dsakinumber + 15 * z, 23 + yy - 12)
                        End If
                    Next

                    dm = dmoto.ToString.Length * 14 + 5
                    Me.g3.DrawLine(pen1b, xx + n + 5, 25 + yy - 12, xx + n + dm + 7 + dkou, 25 + yy - 12)

                    n = n + dm + 7 + 5 + dkou - 5 '分子の長さ＋分数棒の長さ/＋ルート長さ
                    n2 = n2 + dmoto.ToString.Length + 1
                End If
            Else
                Me.g3.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + n, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    n = n + 14
                    n2 = n2 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        n = n + 12
                    Else
                        n = n + 28
                    End If
                    n2 = n2 + 2
                End If
            End If
            ' Same wrap and punctuation carry as gyou2, with the limits set by su.
            If n2 >= su * 2 Or n > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    Me.g3.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + n, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                ksiti = n : n2 = 0
                yy = yy + i
                n = 0
            End If
            st = st.Remove(0, 1)
        Next
        g.Dispose()
        ss.Dispose()
    End Sub


    ''' <summary>
    ''' Prepares for a new problem: whitens both page bitmaps over the size of their picture boxes,
    ''' reattaches them, and empties monst(1..4), mkota(1..8) and itist(1..14). Every generator
    ''' calls it first, so slots a generator does not fill, such as mkota(5..8), reach the stores
    ''' empty rather than carried over from an earlier problem.
    ''' </summary>
    Sub syoki()
        g.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = img

        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        For ii = 1 To 4
            monst(ii) = ""
        Next
        For ii = 1 To 8
            mkota(ii) = ""
        Next
        For ii = 1 To 14
            itist(ii) = 0
        Next

    End Sub

    ''' <summary>
    ''' Population problem: five years ago the districts held x and y people; since then the south
    ''' grew a2% and the north shrank a3%, and the total rose by a5. Equations: x + y = a4 and
    ''' (a2/100)x - (a3/100)y = a5. Example a2 = 5, a3 = 3, a1 = 2, multiplier 4: a4 = 8·2·100 =
    ''' 1600, a5 = 8·4 = 32, x = (3·1600 + 3200)/8 = 1000, y = (8000 - 3200)/8 = 600, and 50 - 18 =
    ''' 32 checks.
    ''' </summary>
    Sub Monq11()
        Dim mondaist As String
        Dim a1, a2, a3, a4, a5, a6, a7 As Integer
        syoki()

        monnum = 1

        '南地区と北地区に分けて調べたところ，5年前の両地区合わせた人口は２７４００人でした。今年は，5年前と比べて，南地区の人口が５％増え，北地区の人口が５％減り，合計で５００人増えました。5年前の南地区の人口をX(人)，北地区の人口をY(人)として連立方程式をつくり，それぞれの人数を求めなさい。


        a2 = rnd.Next(2, 16)
        ' a3 (2–10) must differ from a2 (2–15); Next's upper bounds are exclusive.
        Do
            a3 = rnd.Next(2, 11)
        Loop While a2 = a3
        a1 = rnd.Next(1, 10)
        ' Both a4 and a5 are multiples of a2 + a3, so the divisions below give whole numbers: x =
        ' 100(a1·a3 + k) and y = 100(a1·a2 - k) for the drawn k.
        a4 = (a2 + a3) * a1 * 100 '両地区の人口
        ' k is drawn from 1 to min(10, a2·a1 - 1), which keeps y at 100 or more; a2·a1 is at least
        ' 2, so the range is never empty.
        a5 = (a2 + a3) * rnd.Next(1, Math.Min(11, a2 * a1)) '増えた人の合計
        a6 = (a3 * a4 + a5 * 100) / (a2 + a3)
        a7 = (a2 * a4 - a5 * 100) / (a2 + a3)
        ' Answers go to mkota(3) and mkota(4), equations to mkota(1) and mkota(2); the percentage
        ' coefficients print as decimals, e.g. 0.05 for 5%.
        mkota(3) = "南地区 " & a6.ToString & "人"
        mkota(4) = "北地区 " & a7.ToString & "人"
        mkota(1) = "x+y=" & a4.ToString
        mkota(2) = (a2 / 100).ToString & "x-" & (a3 / 100).ToString & "y=" & a5.ToString
        mondaist = "　ある地区の人口を南地区と北地区にわけて調べたところ，５年前の両地区合わせた人口は" & a4.ToString & "人でした。今年は５年前と比べて，南地区の人口が" & a2.ToString & "％増え，北地区の人口が" & a3.ToString & "％減り，合計で" & a5.ToString & "人増えました。5年前の南地区の人口をx人，北地区の人口をy人として連立方程式をつくり，それぞれの人数を求めなさい。"
        ' monst(3) to monst(5) become a single space, which is non-empty and so lets Button7 draw
        ' the equation and answer blocks.
        monst(1) = mondaist
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        ' itist(1) = 0 places the text at the top of img; itist(4) is only copied into moniti by
        ' the mon routines.
        itist(1) = 0
        itist(4) = 360
    End Sub

    ''' <summary>
    ''' Same draw as Monq11, but the unknowns are this year's populations, so x + y = a4 + a5 and
    ''' x/(1 + a2/100) + y/(1 - a3/100) = a4. With the Monq11 example, this year's south is
    ''' 1.05·1000 = 1050 and north 0.97·600 = 582, summing to 1632 = 1600 + 32.
    ''' </summary>
    Sub Monq12()
        Dim mondaist As String
        Dim a1, a2, a3, a4, a5, a6, a7 As Integer
        syoki()

        monnum = 2

        '南地区と北地区に分けて調べたところ，5年前の両地区合わせた人口は３４５００人でした。今年は，５年前と比べて，南地区の人口が１５％増え，北地区の人口が１０％減り，今年の両地区合わせた人口は３５８３５人になりました。５年後の南地区と北地区の人口は，それぞれ何人になるか求めなさい。

        'x*x100+5000+y*x100-5000+I=A
        a2 = rnd.Next(2, 16)
        Do
            a3 = rnd.Next(2, 11)
        Loop While a2 = a3
        a1 = rnd.Next(1, 10)
        a4 = (a2 + a3) * a1 * 100 '両地区の人口
        a5 = (a2 + a3) * rnd.Next(1, Math.Min(11, a2 * a1)) '増えた人の合計
        a6 = (a3 * a4 + a5 * 100) / (a2 + a3)
        a7 = (a2 * a4 - a5 * 100) / (a2 + a3)
        mkota(3) = "南地区 " & ((100 + a2) / 100 * a6).ToString & "人"
        mkota(4) = "北地区 " & ((100 - a3) / 100 * a7).ToString & "人"
        mkota(1) = "x+y=" & (a4 + a5).ToString
        ' The second equation uses the #top/bottom# markup, e.g. "#1/1.05#x+#1/0.97#y=1600", which
        ' gyou23 renders as built-up fractions.
        mkota(2) = "#1/" & ((100 + a2) / 100).ToString & "#x+#1/" & ((100 - a3) / 100).ToString & "#y=" & a4.ToString
        mondaist = "　ある地区の人口を南地区と北地区にわけて調べたところ，５年前の両地区合わせた人口は" & a4.ToString & "人でした。今年は５年前と比べて，南地区の人口が" & a2.ToString & "％増え，北地区の人口が" & a3.ToString & "％減り，合計で" & a5.ToString & "人増えました。今年度の南地区の人口をx人，北地区の人口をy人として連立方程式をつくり，それぞれの人数を求めなさい。"
        monst(1) = mondaist
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0
        itist(4) = 360
    End Sub


    ''' <summary>
    ''' Admission problem: adult price a1 and junior price a03, where a2 adults and a4 juniors cost
    ''' a6, and a3 adults and a5 juniors cost a7. Example a03 = 300, a1 = 700, a2 = 2, a4 = 4, a3 =
    ''' 3, a5 = 5: a6 = 1400 + 1200 = 2600 and a7 = 2100 + 1500 = 3600.
    ''' </summary>
    Sub Monq13()
        Dim mondaist As String
        Dim a1, a2, a3, a4, a5, a6, a7, a8, a9, a03 As Integer
        syoki()

        monnum = 3

        ' The junior price is 200–500 and the adult price 200–600 above it, both whole hundreds.
        a03 = rnd.Next(2, 6) * 100 'こども
        a1 = a03 + rnd.Next(2, 7) * 100 'おとな
        a2 = rnd.Next(2, 6) '4人の時は5にしてある
        Do
            a3 = rnd.Next(2, 10)
        Loop While a2 = a3
        a4 = rnd.Next(2, 6)
        Do
            a5 = rnd.Next(2, 10)
        Loop While a4 = a5 Or a2 * a5 = a4 * a3
        a6 = a1 * a2 + a03 * a4
        a7 = a1 * a3 + a03 * a5
        mkota(3) = "大人 " & a1.ToString & "円"
        mkota(4) = "中学生 " & a03.ToString & "円"
        mkota(1) = a2.ToString & "x+" & a4.ToString & "y=" & a6.ToString
        mkota(2) = a3.ToString & "x+" & a5.ToString & "y=" & a7.ToString
        mondaist = "　あるイベントの入場料は，大人" & a2.ToString & "人と中学生" & a4.ToString & "人では" & a6.ToString & "円，大人" & a3.ToString & "人と中学生" & a5.ToString & "人では" & a7.ToString & "円である。大人１人，中学生１人のそれぞれの入場料を大人x円，y円として連立方程式をつくりそれぞれの入場料を求めなさい。"
        monst(1) = mondaist
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0
        itist(4) = 260
    End Sub


    ''' <summary>
    ''' Paper problem: with x members and y sheets, handing out a2 each leaves a3 over (y = a2x +
    ''' a3), and with a9 more sheets a1 each uses them all (y + a9 = a1x). Subtracting gives (a1 -
    ''' a2)x = a3 + a9, so a9 is searched for to make that division exact.
    ''' </summary>
    Sub Monq14()
        Dim mondaist As String
        Dim a1, a2, a3, a4, a5, a6, a7, a8, a9, a0 As Integer
        syoki()

        monnum = 4

        a2 = rnd.Next(3, 7)
        ' a1 exceeds a2 by 2–6; that difference is the divisor a1 - a2.
        a1 = a2 + rnd.Next(2, 7)
        a3 = rnd.Next(10, 20)
        a9 = 1
        ' a9 counts up from 2 until a3 + a9 is a multiple of a1 - a2 giving more than 4 members;
        ' past 31 a new a3 is drawn and a9 restarts. Example a2 = 4, a1 = 7, a3 = 12: a9 = 2
        ' leaves remainder 2, a9 = 3 gives 15/3 = 5 members, and y = 5·4 + 12 = 32, with 32 + 3 =
        ' 35 = 7·5.
        Do
            a9 = a9 + 1
            a7 = (a3 + a9) Mod (a1 - a2)
            If a9 > 31 Then
                a3 = rnd.Next(10, 20)
                a9 = 1
            End If
            a8 = (a3 + a9) / (a1 - a2)
        Loop While a7 <> 0 Or a8 <= 4

        a0 = a8 * a2 + a3
        mkota(3) = "部員 " & a8.ToString & "人"
        mkota(4) = "画用紙 " & a0.ToString & "枚"
        mkota(1) = "y=" & a2.ToString & "x+" & a3.ToString
        mkota(2) = "y+" & a9.ToString & "=" & a1.ToString & "x"
        mondaist = "　２年生の美術部員に画用紙を配るのに，部員１人に" & a2.ToString & "枚ずつ配ると" & a3.ToString & "枚余り，画用紙を" & a9.ToString & "枚増やすと，部員１人に" & a1.ToString & "枚ずつ配ることができる。部員の人数をx人，最初の画用紙の枚数をy枚とし連立方程式をつくり，２年生の部員数と最初の画用紙の枚数を求めなさい。"
        monst(1) = mondaist
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0
        itist(4) = 300
    End Sub


    ''' <summary>
    ''' Travel-time problem: the driver spends a1 minutes at z1 km/h and a2 minutes at z2 km/h; x
    ''' and y are those times in hours, with x + y = total time and z1x + z2y = distance. Example z1
    ''' = 40, z2 = 60, a1 = 18, a2 = 30: distances 12 and 30 km, a5 = 42, a6 = 48 minutes, so x + y
    ''' = 4/5 and 40x + 60y = 42.
    ''' </summary>
    Sub Monq15()
        Dim mondaist, mondaist2 As String
        Dim z1, z2, a1, a2, a3, a4, a5, a6, a7 As Integer
        Dim a8, a9 As Integer
        syoki()

        monnum = 5
        '時速
        Select Case rnd.Next(0, 3)
            ' The speed pair is one of three, always with the slower speed first.
            Case 0
                z1 = 40
                z2 = 50
            Case 1
                z1 = 40
                z2 = 60
            Case 2
                z1 = 50
                z2 = 60
        End Select
        '3.Pa.3
        '時速40QのトラックにA地点からB地点まで運ぶときと比べて時速50Qの
        'トラックで運ぶと50分早く着く。ある日，A地点からB地点まで時速
        'Q40のトラックで行ったが，運んでいる途中で，運び方を時速50Qに
        'したので，2時間30分かかった。時速40Qとしたときと時速50Qとし
        'たときの，それぞれの時間を求めたい。止まっていた時間は0として求める。

        'x*40+y*50
        a1 = (rnd.Next(1, 11)) * 6
        ' Both times are multiples of 6 from 6 to 60 minutes; a tenth of an hour at 40, 50 or 60
        ' km/h is a whole number of km, so a3 and a4 come out whole.
        a2 = (rnd.Next(1, 11)) * 6
        ' Distance for a1 minutes: a1/6 tenths of an hour times z1/10 km, e.g. 18 minutes at 40
        ' km/h gives 3·4 = 12 km.
        a3 = (a1 / 6) * z1 / 10
        a4 = (a2 / 6) * z2 / 10
        a5 = a3 + a4
        a6 = a1 + a2
        ' a7 is the number of whole hours once the total a6 reaches 60 minutes, and the time text
        ' then reads in hours and minutes, e.g. 78 min as 1時間18分.
        If a6 - 60 >= 0 Then
            a7 = a6 \ 60
        Else
            a7 = 0
        End If
        If a7 = 0 Then
            mondaist = a6.ToString & "分"
        Else
            a8 = a6 - 60 * a7
            If a8 = 0 Then
                mondaist = a7.ToString & "時間"
            Else
                mondaist = a7.ToString & "時間" & a8.ToString & "分"
            End If
        End If
        mkota(3) = "時速" & z1.ToString & "@km@ " & a1.ToString & "分"
        mkota(4) = "時速" & z2.ToString & "@km@ " & a2.ToString & "分"
        ' Reduces a6/60 by the largest i up to 60 dividing both, e.g. 48/60 becomes 4/5 and 120/60
        ' becomes 2.
        a8 = a6 : a9 = 60
        Dim b1 As Integer
        b1 = 1
        For i = 1 To 60
            If a8 Mod i = 0 And a9 Mod i = 0 Then
                b1 = i
            End If
        Next
        a8 = a8 / b1
        a9 = a9 / b1

        ' A whole number of hours prints plainly; otherwise the total time goes out as
        ' #top/bottom# fraction markup.
        If a9 = 1 Then
            mkota(1) = "x+y=" & a8.ToString
        Else
            mkota(1) = "x+y=#" & a8.ToString & "/" & a9.ToString & "#"
        End If

        mkota(2) = z1.ToString & "x" & "+" & z2 & "y=" & a5.ToString
        ' The @km@ runs keep the unit upright when gyou2 lays out the text.
        mondaist2 = "　Ａさんは家から" & a5.ToString & "@km@離れた実家まで自動車で行くのに，はじめは時速" & z1.ToString & "@km@で走り，のちに時速" & z2.ToString & "@km@で走ったところ" & mondaist & "かかった。時速" & z1.ToString & "@km@の時間をx時間，時速" & z2.ToString & "@km@の時間をy時間としたときの連立方程式をつくり，xとyの値を求めなさい。"
        monst(1) = mondaist2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 360
    End Sub

    ''' <summary>
    ''' Same draw as Monq15, but the unknowns are the two distances: x + y = a5 and x/z1 + y/z2 =
    ''' a6/60 in lowest terms, with the answers in km. For the Monq15 example the equations read x +
    ''' y = 42 and #x/40#+#y/60#=#4/5#.
    ''' </summary>
    Sub Monq16()
        Dim mondaist, mondaist2 As String
        Dim z1, z2, a1, a2, a3, a4, a5, a6, a7 As Integer
        Dim a8, a9 As Integer
        syoki()

        monnum = 6
        '時速
        Select Case rnd.Next(0, 3)
            Case 0
                z1 = 40
                z2 = 50
            Case 1
                z1 = 40
                z2 = 60
            Case 2
                z1 = 50
                z2 = 60
        End Select
        '3.Pa.3
        '時速40QのトラックにA地点からB地点まで運ぶときと比べて時速50Qの
        'トラックで運ぶと50分早く着く。ある日，A地点からB地点まで時速
        'Q40のトラックで行ったが，運んでいる途中で，運び方を時速50Qに
        'したので，2時間30分かかった。時速40Qとしたときと時速50Qとし
        'たときの，それぞれの時間を求めたい。止まっていた時間は0として求める。

        'x*40+y*50
        a1 = (rnd.Next(1, 11)) * 6
        a2 = (rnd.Next(1, 11)) * 6
        a3 = (a1 / 6) * z1 / 10
        a4 = (a2 / 6) * z2 / 10
        a5 = a3 + a4
        a6 = a1 + a2
        If a6 - 60 >= 0 Then
            a7 = a6 \ 60
        Else
            a7 = 0
        End If
        If a7 = 0 Then
            mondaist = a6.ToString & "分"
        Else
            a8 = a6 - 60 * a7
            If a8 = 0 Then
                mondaist = a7.ToString & "時間"
            Else
                mondaist = a7.ToString & "時間" & a8.ToString & "分"
            End If
        End If
        mkota(3) = "時速" & z1.ToString & "@km@ " & a3.ToString & "@km@"
        mkota(4) = "時速" & z2.ToString & "@km@ " & a4.ToString & "@km@"
        mkota(1) = "x+y=" & a5.ToString
        a8 = a6 : a9 = 60
        Dim b1 As Integer
        b1 = 1
        For i = 1 To 60
            If a8 Mod i = 0 And a9 Mod i = 0 Then
                b1 = i
            End If
        Next
        a8 = a8 / b1
        a9 = a9 / b1
        ' When the time reduces to whole hours the right side is a plain number, e.g. 120 minutes
        ' gives =2.
        If a9 = 1 Then
            mkota(2) = "#x/" & z1.ToString & "#+#y/" & z2.ToString & "#=" & a8.ToString
        Else
            mkota(2) = "#x/" & z1.ToString & "#+#y/" & z2.ToString & "#=#" & a8.ToString & "/" & a9.ToString & "#"
        End If
        mondaist2 = "　Ａさんは家から" & a5.ToString & "@km@離れた実家まで自動車で行くのに，はじめは時速" & z1.ToString & "@km@で走り，のちに時速" & z2.ToString & "@km@で走ったところ" & mondaist & "かかった。時速" & z1.ToString & "@km@の距離をx@km@，時速" & z2.ToString & "@km@の距離をy@km@としたときの連立方程式をつくり，xとyの値を求めなさい。"
        monst(1) = mondaist2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 360
    End Sub

    ''' <summary>
    ''' Builds set 1: generates six Monq11 problems, storing each into mondai, monkotas and moniti
    ''' at index p + 10·k, then draws the sixth one's text on img with the label １. and shows it in
    ''' PictureBox1. monst and mkota still hold that sixth problem afterwards, which is what Button7
    ''' draws.
    ''' </summary>
    Sub mon1()
        monnum = 1
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g3.FillRectangle(Brushes.White, 0, 0, 150 * 2, 300 * 2)
        PictureBox3.Image = img3
        Dim sum, ii As Integer
        Dim mondaist, monk As String
        Dim kantin As Boolean
        Dim monsu As Integer = 6
        ' Clears the first answer field of problems 1–6 and seeds moniti(1..14) from itist before
        ' the loop overwrites most of those slots.
        For i = 1 To monsu
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next
        sum = 0
        For i = 1 To monsu
            sum = sum + 1
            ' Regenerates until the text differs from every entry in mondai(1) to mondai(5). Those
            ' slots are not cleared between calls, so texts from an earlier set still occupying
            ' them also force a retry; slot 6 is never compared.
            Do
                monk = ""
                mondaist = ""
                kantin = False
                Monq11()
                mondaist = monst(1)
                For ii = 1 To monsu - 1
                    If mondaist = mondai(ii) Then
                        kantin = True
                    End If
                Next
            Loop While kantin = True
            ' Field k of monst goes to mondai(sum + 10(k - 1)), e.g. problem 2's heading monst(2)
            ' lands in mondai(12).
            mondai(sum) = monst(1)
            mondai(sum + 10) = monst(2)
            mondai(sum + 20) = monst(3)
            mondai(sum + 30) = monst(4)
            mondai(sum + 40) = monst(5)
            mondai(sum + 50) = monst(6)
            mondai(sum + 60) = monst(7)
            mondai(sum + 70) = monst(8)

            ' Equations and answers follow the same layout: problem 4's answer mkota(3) goes to
            ' monkotas(24).
            monkotas(sum) = mkota(1)
            monkotas(sum + 10) = mkota(2)
            monkotas(sum + 20) = mkota(3)
            monkotas(sum + 30) = mkota(4)
            monkotas(sum + 40) = mkota(5)
            monkotas(sum + 50) = mkota(6)
            monkotas(sum + 60) = mkota(7)
            monkotas(sum + 70) = mkota(8)

            ' All 14 itist values are stored, reaching moniti(136) for problem 6.
            moniti(sum) = itist(1)
            moniti(sum + 10) = itist(2)
            moniti(sum + 20) = itist(3)
            moniti(sum + 30) = itist(4)
            moniti(sum + 40) = itist(5)
            moniti(sum + 50) = itist(6)
            moniti(sum + 60) = itist(7)
            moniti(sum + 70) = itist(8)
            moniti(sum + 80) = itist(9)
            moniti(sum + 90) = itist(10)
            moniti(sum + 100) = itist(11)
            moniti(sum + 110) = itist(12)
            moniti(sum + 120) = itist(13)
            moniti(sum + 130) = itist(14)
        Next
        ' Whitens the left 600×600 area of img, then prints the number label 13 px below itist(1),
        ' near the first text line, which gyou2 places 12 px below the same y.
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)

        ' Wraps the sixth problem's text at su = 20, starting at x = 20 to the right of the label.
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Same generation, storage and drawing as mon1, using Monq12 and the label ２.
    ''' </summary>
    Sub mon2()
        monnum = 2
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g3.FillRectangle(Brushes.White, 0, 0, 150 * 2, 300 * 2)
        PictureBox3.Image = img3
        Dim sum, ii As Integer
        Dim mondaist, monk As String
        Dim kantin As Boolean
        Dim monsu As Integer = 6
        For i = 1 To monsu
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next
        sum = 0
        For i = 1 To monsu
            sum = sum + 1
            Do
                monk = ""
                mondaist = ""
                kantin = False
                Monq12()
                mondaist = monst(1)
                For ii = 1 To monsu - 1
                    If mondaist = mondai(ii) Then
                        kantin = True
                    End If
                Next
            Loop While kantin = True
            mondai(sum) = monst(1)
            mondai(sum + 10) = monst(2)
            mondai(sum + 20) = monst(3)
            mondai(sum + 30) = monst(4)
            mondai(sum + 40) = monst(5)
            mondai(sum + 50) = monst(6)
            mondai(sum + 60) = monst(7)
            mondai(sum + 70) = monst(8)

            monkotas(sum) = mkota(1)
            monkotas(sum + 10) = mkota(2)
            monkotas(sum + 20) = mkota(3)
            monkotas(sum + 30) = mkota(4)
            monkotas(sum + 40) = mkota(5)
            monkotas(sum + 50) = mkota(6)
            monkotas(sum + 60) = mkota(7)
            monkotas(sum + 70) = mkota(8)
            moniti(sum) = itist(1)
            moniti(sum + 10) = itist(2)
            moniti(sum + 20) = itist(3)
            moniti(sum + 30) = itist(4)
            moniti(sum + 40) = itist(5)
            moniti(sum + 50) = itist(6)
            moniti(sum + 60) = itist(7)
            moniti(sum + 70) = itist(8)
            moniti(sum + 80) = itist(9)
            moniti(sum + 90) = itist(10)
            moniti(sum + 100) = itist(11)
            moniti(sum + 110) = itist(12)
            moniti(sum + 120) = itist(13)
            moniti(sum + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)

        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same flow as mon1 with Monq13 and the label ３.
    ''' </summary>
    Sub mon3()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g3.FillRectangle(Brushes.White, 0, 0, 150 * 2, 300 * 2)
        PictureBox3.Image = img3
        Dim sum, ii As Integer
        Dim mondaist, monk As String
        Dim kantin As Boolean
        Dim monsu As Integer = 6
        For i = 1 To monsu
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next
        sum = 0
        For i = 1 To monsu
            sum = sum + 1
            Do
                monk = ""
                mondaist = ""
                kantin = False
                Monq13()
                mondaist = monst(1)
                For ii = 1 To monsu - 1
                    If mondaist = mondai(ii) Then
                        kantin = True
                    End If
                Next
            Loop While kantin = True
            mondai(sum) = monst(1)
            mondai(sum + 10) = monst(2)
            mondai(sum + 20) = monst(3)
            mondai(sum + 30) = monst(4)
            mondai(sum + 40) = monst(5)
            mondai(sum + 50) = monst(6)
            mondai(sum + 60) = monst(7)
            mondai(sum + 70) = monst(8)

            monkotas(sum) = mkota(1)
            monkotas(sum + 10) = mkota(2)
            monkotas(sum + 20) = mkota(3)
            monkotas(sum + 30) = mkota(4)
            monkotas(sum + 40) = mkota(5)
            monkotas(sum + 50) = mkota(6)
            monkotas(sum + 60) = mkota(7)
            monkotas(sum + 70) = mkota(8)
            moniti(sum) = itist(1)
            moniti(sum + 10) = itist(2)
            moniti(sum + 20) = itist(3)
            moniti(sum + 30) = itist(4)
            moniti(sum + 40) = itist(5)
            moniti(sum + 50) = itist(6)
            moniti(sum + 60) = itist(7)
            moniti(sum + 70) = itist(8)
            moniti(sum + 80) = itist(9)
            moniti(sum + 90) = itist(10)
            moniti(sum + 100) = itist(11)
            moniti(sum + 110) = itist(12)
            moniti(sum + 120) = itist(13)
            moniti(sum + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)

        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub


    ''' <summary>
    ''' Same generation and storage loop as mon1, driven by Monq14 and drawn with the label ４.
    ''' </summary>
    Sub mon4()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g3.FillRectangle(Brushes.White, 0, 0, 150 * 2, 300 * 2)
        PictureBox3.Image = img3
        Dim sum, ii As Integer
        Dim mondaist, monk As String
        Dim kantin As Boolean
        Dim monsu As Integer = 6
        For i = 1 To monsu
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next
        sum = 0
        For i = 1 To monsu
            sum = sum + 1
            Do
                monk = ""
                mondaist = ""
                kantin = False
                Monq14()
                mondaist = monst(1)
                For ii = 1 To monsu - 1
                    If mondaist = mondai(ii) Then
                        kantin = True
                    End If
                Next
            Loop While kantin = True
            mondai(sum) = monst(1)
            mondai(sum + 10) = monst(2)
            mondai(sum + 20) = monst(3)
            mondai(sum + 30) = monst(4)
            mondai(sum + 40) = monst(5)
            mondai(sum + 50) = monst(6)
            mondai(sum + 60) = monst(7)
            mondai(sum + 70) = monst(8)

            monkotas(sum) = mkota(1)
            monkotas(sum + 10) = mkota(2)
            monkotas(sum + 20) = mkota(3)
            monkotas(sum + 30) = mkota(4)
            monkotas(sum + 40) = mkota(5)
            monkotas(sum + 50) = mkota(6)
            monkotas(sum + 60) = mkota(7)
            monkotas(sum + 70) = mkota(8)
            moniti(sum) = itist(1)
            moniti(sum + 10) = itist(2)
            moniti(sum + 20) = itist(3)
            moniti(sum + 30) = itist(4)
            moniti(sum + 40) = itist(5)
            moniti(sum + 50) = itist(6)
            moniti(sum + 60) = itist(7)
            moniti(sum + 70) = itist(8)
            moniti(sum + 80) = itist(9)
            moniti(sum + 90) = itist(10)
            moniti(sum + 100) = itist(11)
            moniti(sum + 110) = itist(12)
            moniti(sum + 120) = itist(13)
            moniti(sum + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)

        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    Sub mon5()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g3.FillRectangle(Brushes.White, 0, 0, 150 * 2, 300 * 2)
        PictureBox3.Image = img3
        Dim sum, ii As Integer
        Dim mondaist, monk As String
        Dim kantin As Boolean
        Dim monsu As Integer = 6
        For i = 1 To monsu
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next
        sum = 0
        For i = 1 To monsu
            sum = sum + 1
            Do
                monk = ""
                mondaist = ""
                kantin = False
                Monq15()
                mondaist = monst(1)
                For ii = 1 To monsu - 1
                    If mondaist = mondai(ii) Then
                        kantin = True
                    End If
                Next
            Loop While kantin = True
            mondai(sum) = monst(1)
            mondai(sum + 10) = monst(2)
            mondai(sum + 20) = monst(3)
            mondai(sum + 30) = monst(4)
            mondai(sum + 40) = monst(5)
            mondai(sum + 50) = monst(6)
            mondai(sum + 60) = monst(7)
            mondai(sum + 70) = monst(8)

            monkotas(sum) = mkota(1)
            monkotas(sum + 10) = mkota(2)
            monkotas(sum + 20) = mkota(3)
            monkotas(sum + 30) = mkota(4)
            monkotas(sum + 40) = mkota(5)
            monkotas(sum + 50) = mkota(6)
            monkotas(sum + 60) = mkota(7)
            monkotas(sum + 70) = mkota(8)
            moniti(sum) = itist(1)
            moniti(sum + 10) = itist(2)
            moniti(sum + 20) = itist(3)
            moniti(sum + 30) = itist(4)
            moniti(sum + 40) = itist(5)
            moniti(sum + 50) = itist(6)
            moniti(sum + 60) = itist(7)
            moniti(sum + 70) = itist(8)
            moniti(sum + 80) = itist(9)
            moniti(sum + 90) = itist(10)
            moniti(sum + 100) = itist(11)
            moniti(sum + 110) = itist(12)
            moniti(sum + 120) = itist(13)
            moniti(sum + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)

        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Same loop driven by Monq16 with the label ６.
    ''' </summary>
    Sub mon6()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g3.FillRectangle(Brushes.White, 0, 0, 150 * 2, 300 * 2)
        PictureBox3.Image = img3
        Dim sum, ii As Integer
        Dim mondaist, monk As String
        Dim kantin As Boolean
        Dim monsu As Integer = 6
        For i = 1 To monsu
            monkotas(i) = ""
        Next
        For i As Integer = 1 To 14
            moniti(i) = itist(i)
        Next
        sum = 0
        For i = 1 To monsu
            sum = sum + 1
            Do
                monk = ""
                mondaist = ""
                kantin = False
                Monq16()
                mondaist = monst(1)
                For ii = 1 To monsu - 1
                    If mondaist = mondai(ii) Then
                        kantin = True
                    End If
                Next
            Loop While kantin = True
            mondai(sum) = monst(1)
            mondai(sum + 10) = monst(2)
            mondai(sum + 20) = monst(3)
            mondai(sum + 30) = monst(4)
            mondai(sum + 40) = monst(5)
            mondai(sum + 50) = monst(6)
            mondai(sum + 60) = monst(7)
            mondai(sum + 70) = monst(8)

            monkotas(sum) = mkota(1)
            monkotas(sum + 10) = mkota(2)
            monkotas(sum + 20) = mkota(3)
            monkotas(sum + 30) = mkota(4)
            monkotas(sum + 40) = mkota(5)
            monkotas(sum + 50) = mkota(6)
            monkotas(sum + 60) = mkota(7)
            monkotas(sum + 70) = mkota(8)
            moniti(sum) = itist(1)
            moniti(sum + 10) = itist(2)
            moniti(sum + 20) = itist(3)
            moniti(sum + 30) = itist(4)
            moniti(sum + 40) = itist(5)
            moniti(sum + 50) = itist(6)
            moniti(sum + 60) = itist(7)
            moniti(sum + 70) = itist(8)
            moniti(sum + 80) = itist(9)
            moniti(sum + 90) = itist(10)
            moniti(sum + 100) = itist(11)
            moniti(sum + 110) = itist(12)
            moniti(sum + 120) = itist(13)
            moniti(sum + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 300 * 2, 300 * 2)
        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)

        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Buttons 1–6 each build one problem set through the matching mon routine.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        mon1()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        mon2()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        mon3()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        mon4()

    End Sub
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        mon5()
    End Sub
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        mon6()
    End Sub

    ''' <summary>
    ''' Rebuilds the set recorded in monnum, then closes and reopens Form22 and Form23 so they are
    ''' shown again once the stored arrays have changed.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' monnum is 0 only before any set has been built in this form.
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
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
        Form22.Close()
        Form22.Show()
        Form23.Close()
        Form23.Show()

    End Sub

    ''' <summary>
    ''' Draws the worked side on img3: the heading at the top, then, when monst(3) is non-empty, a
    ''' brace spanning the two equations at y 60 and 120, and, when monst(4) is non-empty, the
    ''' answers at y 200 and 240, all wrapped at su = 18. The content comes from monst and mkota,
    ''' which still hold the last generated problem.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Whitens the left 230×600 area of img3 before redrawing.
        g3.FillRectangle(Brushes.White, 0, 0, 115 * 2, 300 * 2)
        ' monst(2) stays Nothing until a generator has run, so nothing is drawn before the first
        ' set.
        If monst(2) Is Nothing Then Exit Sub
        gyou23(0, 10, monst(2), 18)
        ' Every generator sets monst(3) and monst(4) to a single space, so both blocks are drawn
        ' for these problem sets.
        If monst(3) <> "" Then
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

    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        ' Asks before copying; on Yes the picture box's current image goes to the clipboard.
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If result = DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    ' Passing True keeps the data on the clipboard after the application exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Same copy prompt for the worked-side picture box.
    ''' </summary>
    Private Sub PictureBox3_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox3.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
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
    ''' Closing this form also closes Form22 and Form23.
    ''' </summary>
    Private Sub Form21_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Form22.Close()
        Form23.Close()
    End Sub
    ''' <summary>
    ''' Close followed by Show reopens Form25 instead of leaving an open window as it is.
    ''' </summary>
    Private Sub Button9_Click(sender As System.Object, e As System.EventArgs) Handles Button9.Click
        Form25.Close()
        Form25.Show()
    End Sub

    ''' <summary>
    ''' Same close-then-show reopening for Form24.
    ''' </summary>
    Private Sub Button11_Click(sender As System.Object, e As System.EventArgs) Handles Button11.Click
        Form24.Close()
        Form24.Show()
    End Sub
End Class
