' Generates randomized word problems on simultaneous equations, draws their text into bitmaps
' shown in picture boxes, and draws the equations and answers on request. Each button runs one of
' mon1 to mon6, which calls its Monq generator six times. Every generator first resets shared
' state through syoki, then fills monst (text), mkota (equations and answers) and itist
' (positions), and the mon routine copies these into the public mondai, monkotas and moniti tables
' at a stride of 10. gyou2 renders text onto img, while Button7 renders mkota onto img3 through
' gyou23 and kakko, and both parse the same inline markup.
Imports System.Drawing.Imaging
Imports System.Math
Public Class Form71
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    Public pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Public g4can1 As New Bitmap(600, 50)
    Dim g4c1 As Graphics = Graphics.FromImage(g4can1)
    ''' <summary>
    ''' Problem-text surface. g draws on it and PictureBox1 shows it, and mon1 to mon6 clear its
    ''' top-left 600 by 600 before each redraw, so text drawn there earlier is wiped when the next
    ''' problem is drawn.
    ''' </summary>
    Dim img As New Bitmap(1300, 600)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Answer surface, drawn on through g3 by gyou23 and kakko and shown in PictureBox3. It is only
    ''' 500 pixels wide, so the 600-wide white fills in Button7 clip at its right edge.
    ''' </summary>
    Dim img3 As New Bitmap(500, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Of these fonts, fnt is the body face for text, fractions and radicals, fntcc the italic face
    ''' for lowercase variables, fntt the small face for exponent digits, and fntc the face that
    ''' kakko and gkakko stretch into braces.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b draws every fraction bar, radical overbar and arc in the two renderers.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)
    ''' <summary>
    ''' A single Random is shared by all generators, so the retry loops in mon1 to mon6 keep drawing
    ''' from one sequence instead of reseeding on each call.
    ''' </summary>
    Dim rnd As New Random()
    ''' <summary>
    ''' Result tables filled by mon1 to mon6. Problem slot i (1 to 6) stores its k-th monst, mkota
    ''' or itist entry at index i + 10 * (k - 1). For example, the fourth equation string of slot 3
    ''' lands in monkotas(33). At that stride the sizes hold 8 strings and 14 positions per slot.
    ''' </summary>
    Public moniti(140) As Integer, monkotas(100) As String, mondai(120) As String, monnum As Integer
    ''' <summary>
    ''' gyou2 and gyou23 declare locals named dai and kota, and Monq12 to Monq16 declare a local
    ''' zan1, so those routines leave these shared fields untouched.
    ''' </summary>
    Public dai, kota, dai1, dai2, zan1, zan2 As String
    ''' <summary>
    ''' Scratch state written by the current Monq generator. monst(1) is the problem text and
    ''' monst(2) a header, while monst(3) and monst(4) act as non-empty flags for Button7.
    ''' mkota(1..8) hold equations and answers, and itist(1) is the vertical offset at which the
    ''' problem text is drawn.
    ''' </summary>
    Public za(100), mkota(10), monst(10) As String, itist(14) As Integer
    ''' <summary>
    ''' Byte length in Shift_JIS. The renderers compare it with the character count to separate
    ''' half-width characters (1 byte, e.g. "5") from full-width ones (2 bytes, e.g. "円"), which get
    ''' double the advance.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function ''' 指定された文字列の先頭から指定された長さの文字列を返す

    ''' <summary>
    ''' Takes characters from the start without overrunning. sLeft("abc", 2) gives "ab", and
    ''' sLeft("abc", 5) returns "abc" instead of throwing. A negative length still reaches Substring
    ''' and throws.
    ''' </summary>
    Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function ''' 指定された文字列の末尾から指定された長さの文字列を返す

    ''' <summary>
    ''' Counterpart that takes characters from the end. sRight("abcd", 2) gives "cd", and a length
    ''' past the end returns the whole string.
    ''' </summary>
    Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function
    Private b10 As Boolean
    ''' <summary>
    ''' Draws a left brace on g3 tall enough to span several answer lines. The glyph goes into a
    ''' white 30 by 60 scratch bitmap, which is then stretched to 30 by bai pixels at (xx - 10, yy -
    ''' 13). kakko(7, 73, 150) in Button7 therefore covers y 60 to 210, spanning the equation lines
    ''' at 60 and 120. The opaque white copy erases whatever lies under it, so the brace has to be
    ''' drawn before the text beside it.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace routine, but it draws onto the problem surface img instead of img3.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Me.g is required here because the local g above shadows the form's field. A plain g
        ' would draw the brace back onto its own scratch bitmap.
        Me.g.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Lays out one string on img with line wrapping and inline math markup. Each pass handles the
    ''' front character of st. w is the pen offset in pixels from xx, and p counts half-width units
    ''' on the current line. Delimited runs (&amp;..&amp;, @..@, ¢..¢, #a/b#) swallow several
    ''' characters in one pass and append spaces to st. The For count was fixed from the original
    ''' length, so later passes still find characters to remove and only draw blanks at the end. su
    ''' is the line length in full-width characters.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim w, p As Integer, imgv As New Bitmap(50, 100), gv As Graphics
        gv = Graphics.FromImage(imgv)
        Dim kumi As Boolean = False
        Dim mj As Integer
        ' Line pitch in pixels; each wrap moves yy down by this amount.
        mj = 40
        ' With this shift, parts drawn at yy - 12, such as raised exponents and fraction
        ' numerators, land on the caller's own y coordinate.
        yy = 12 + yy
        w = 0
        p = 0
        Dim z, x As Integer
        Dim moji, s, dai, kota As String
        Dim haba As Integer

        For z = 1 To st.Length
            ' Þ and Ý turn kumi on and off. kumi only changes where denominator characters sit
            ' inside a fraction (4 px lower when on), and neither marker is drawn or counted
            ' toward the wrap.
            If Strings.Left(st, 1) = "Þ" Then
                kumi = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                kumi = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, z) < "{" Then
                g.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black, xx + w, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    w = w + 22
                Else
                    w = w + 15
                End If
                p = p + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fntt, Brushes.Black, xx + w + 3, yy)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString("(", fnt, Brushes.Black, -7, 0)
                g.DrawImage(imgv, xx + w + 5, yy - 12, 50, 200)
                w = w + 11
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString(")", fnt, Brushes.Black, -4, 0)
                g.DrawImage(imgv, xx + w + 3, yy - 12, 50, 200)
                w = w + 14 - 5 + 3
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString("{", fnt, Brushes.Black, -7, 0)
                g.DrawImage(imgv, xx + w + 5, yy - 12, 50, 200)
                w = w + 11
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString("}", fnt, Brushes.Black, -4, 0)
                g.DrawImage(imgv, xx + w + 3, yy - 12, 50, 200)
                w = w + 14 - 5 + 3
                p = p + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                x = st.IndexOf("&")
                moji = Strings.Left(st, x)
                s = ""
                For i As Integer = 1 To moji.Length + 2
                    s = s & " "
                Next
                ' Removing x characters leaves the closing marker at the front, where the Remove
                ' at the bottom of the loop drops it. The moji.Length + 2 spaces, plus the three
                ' added above, cover the characters this pass consumed beyond one.
                st = st.Remove(0, x) & s
                g.DrawString("√", fnt, Brushes.Black, xx + w + 3, yy)
                g.DrawString(moji, fnt, Brushes.Black, xx + w + 3 + 19, yy)
                w = w + moji.Length * 16 + 24
                p = p + moji.Length + 1
                g.DrawLine(pen1b, xx + w - moji.Length * 16, yy + 1, xx + w, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                x = st.IndexOf("@")
                moji = Strings.Left(st, x)
                s = ""
                For i As Integer = 1 To moji.Length + 2
                    s = s & " "
                Next
                st = st.Remove(0, x) & s
                g.DrawString(moji, fnt, Brushes.Black, xx + w + 3, yy)
                w = w + moji.Length * 16
                p = p + moji.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                x = st.IndexOf("¢")
                moji = Strings.Left(st, x)
                s = ""
                For i As Integer = 1 To moji.Length + 2
                    s = s & " "
                Next
                st = st.Remove(0, x) & s
                g.DrawString(moji, fnt, Brushes.Black, xx + w + 3, yy)
                w = w + moji.Length * 16
                p = p + moji.Length
                g.DrawArc(pen1b, xx + w - moji.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fnt, Brushes.Black, xx + w + 3, yy - 2)
                g.DrawString("-", fnt, Brushes.Black, xx + w + 3, yy + 8)
                w = w + 17
                p = p + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy - 12)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy - 12)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                x = st.IndexOf("/")
                dai = Strings.Left(st, x)
                st = st.Remove(0, x + 1) & "                   　  "
                x = st.IndexOf("#")
                kota = Strings.Left(st, x)
                st = st.Remove(0, x) & "                    　 "
                w = w + 2
                ' A numerator of 0 collapses to a plain 0, and a denominator of 1 draws the
                ' numerator inline at 15 px per character. Neither case draws a bar.
                If dai = "0" Then
                    g.DrawString("0", fnt, Brushes.Black, xx + w, yy)
                    w = w + 15
                    p = p + 1
                ElseIf kota = "1" Then
                    g.DrawString(dai, fnt, Brushes.Black, xx + w, yy)
                    w = w + dai.Length * 15
                    p = p + dai.ToString.Length
                Else
                    ' Short numerator: m2 shifts every numerator character right by 7 px per
                    ' character of length difference, centring it over the wider denominator. For
                    ' dai = "1" and kota = "60", m2 = 7 and haba = 2 * 13 + 5 = 31. The bar then
                    ' runs from xx + w + 5 to xx + w + 44, and w grows by 43.
                    If dai.ToString.Length < kota.ToString.Length Then
                        '小さい方は，大きい方の文字数に合わせる
                        Dim m2 As Integer = (kota.ToString.Length - dai.ToString.Length) * 7
                        ' hr is the running x of the next numerator character. It advances 14 px
                        ' per ordinary character, 17 px past a radical sign and 10 px past a small
                        ' 2.
                        Dim hr As Integer = xx + w + 5
                        Dim hrs As Integer
                        Dim hrn1 As Integer = 0
                        Dim hra As Integer = 0
                        Dim hre As Integer = 0
                        Dim hrm As Integer = 0
                        Dim x1 As Integer = 0
                        For i = 0 To dai.Length - 1
                            ' A radical inside the numerator records where its radicand starts
                            ' (hrs) and how many characters run from the sign to the end of dai
                            ' (hre). The overbar drawn after the loop is 15 px per character of
                            ' that span, minus 7.
                            If dai.Substring(i, 1) = "√" Then
                                g.DrawString("√", fnt, Brushes.Black, hr + m2, yy - 12)
                                hra = hr + 15 + 5
                                hr = hr + 15 + 2
                                hrn1 = 6
                                x1 = 2
                                hrs = hr
                                hre = dai.Length - dai.IndexOf("√")
                            ElseIf dai.Substring(i, 1) = "Æ" Then
                                g.DrawString("+", fnt, Brushes.Black, hr + m2, yy - 14)
                                g.DrawString("-", fnt, Brushes.Black, hr + m2, yy - 4)
                                hr = hr + 14
                            ElseIf dai.Substring(i, 1) = "^" Then
                                g.DrawString("2", fntt, Brushes.Black, hr + m2 + 4, yy - 12)
                                hr = hr + 10
                            Else
                                If dai.Substring(i, 1) >= "a" And dai.Substring(i, 1) <= "z" Then
                                    ' In this branch an italic y is drawn 5 px higher than the
                                    ' other letters (yy - 20 against yy - 15).
                                    If dai.Substring(i, 1) = "y" Then
                                        g.DrawString(dai.Substring(i, 1), fntcc, Brushes.Black, hr + m2, yy - 12 - 5 - 3)
                                    Else
                                        g.DrawString(dai.Substring(i, 1), fntcc, Brushes.Black, hr + m2, yy - 12 - 5 + 2)
                                    End If
                                Else
                                    g.DrawString(dai.Substring(i, 1), fnt, Brushes.Black, hr + m2, yy - 12)
                                End If
                                hr = hr + 14
                            End If
                            If hrn1 = 6 Then
                                If dai.Substring(i, 1) = "+" Or dai.Substring(i, 1) = "-" Then
                                    hrm = hr + 5 - 14
                                End If
                            End If
                        Next
                        If dai.IndexOf("√") >= 0 Then
                            g.DrawLine(pen1b, hrs + m2, yy - 11, hrs + m2 + 15 * hre - 7, yy - 11)
                        End If
                        ' Denominator characters sit at a fixed 15 px pitch, starting 5 px right
                        ' of the pen and 23 px below the numerator line. ß and á draw a radical
                        ' with a 10 or 25 px overbar and set kumi, so later plain characters drop
                        ' 4 px under that bar. kumi then stays on for the rest of the string until
                        ' a Ý marker.
                        For i = 0 To kota.Length - 1
                            If kota.Substring(i, 1) >= "a" And kota.Substring(i, 1) <= "z" Then
                                g.DrawString(kota.Substring(i, 1), fntcc, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 12 - 5 + 2)
                            ElseIf kota.Substring(i, 1) = "^" Then
                                g.DrawString("2", fntt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 12 + 2)
                            ElseIf kota.Substring(i, 1) = "ß" Then
                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 8)
                                kumi = True
                                g.DrawLine(pen1b, xx + w + 15 + 15 * (i + 1), 25 + yy - 9, xx + w + 15 + 15 * (i + 1) + 10, 25 + yy - 9)
                            ElseIf kota.Substring(i, 1) = "á" Then
                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 8)
                                kumi = True
                                g.DrawLine(pen1b, xx + w + 15 + 15 * (i + 1), 25 + yy - 9, xx + w + 15 + 15 * (i + 1) + 25, 25 + yy - 9)
                            Else
                                If kumi = False Then
                                    g.DrawString(kota.Substring(i, 1), fnt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 12)
                                    g.DrawString(kota.Substring(i, 1), fnt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 12)
                                Else
                                    g.DrawString(kota.Substring(i, 1), fnt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar width comes from the denominator at 13 px per character plus 5,
                        ' and w then advances by haba + 12, one pixel short of the bar's right
                        ' end.
                        haba = kota.ToString.Length * 13 + 5
                        g.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + haba + 13, 25 + yy - 12)
                        w = w + haba + 7 + 5
                        p = p + kota.ToString.Length + 1
                    Else
                        '大きい方は，小さい方に左寄せ
                        Dim m2 As Integer = (dai.ToString.Length - kota.ToString.Length) * 7
                        Dim hr As Integer = xx + w + 5
                        Dim hrn1 As Integer = 0
                        Dim hra As Integer = 0
                        Dim hre As Integer = 0
                        Dim hrm As Integer = 0
                        Dim x1 As Integer = 0
                        For i = 0 To dai.Length - 1
                            If dai.Substring(i, 1) = "√" Then
                                g.DrawString("√", fnt, Brushes.Black, hr, yy - 12)
                                hra = hr + 15 + 5
                                hr = hr + 15 + 2
                                hrn1 = 6
                                x1 = 2
                            ElseIf dai.Substring(i, 1) = "Æ" Then
                                g.DrawString("+", fnt, Brushes.Black, hr, yy - 14)
                                g.DrawString("-", fnt, Brushes.Black, hr, yy - 4)
                                hr = hr + 14
                            ElseIf dai.Substring(i, 1) = "^" Then
                                g.DrawString("2", fntt, Brushes.Black, hr + 4, yy - 12)
                                hr = hr + 10
                            Else
                                If dai.Substring(i, 1) >= "a" And dai.Substring(i, 1) <= "z" Then
                                    g.DrawString(dai.Substring(i, 1), fntcc, Brushes.Black, hr, yy - 12 - 5)
                                Else
                                    g.DrawString(dai.Substring(i, 1), fnt, Brushes.Black, hr, yy - 12)
                                End If
                                hr = hr + 14
                            End If
                            ' After a radical, a + or - marks where the radicand ends. hrm is set
                            ' just left of that sign, so the overbar stops there.
                            If hrn1 = 6 Then
                                If dai.Substring(i, 1) = "+" Or dai.Substring(i, 1) = "-" Then
                                    hrm = hr + 5 - 14
                                End If
                            End If
                        Next
                        ' The overbar starts 20 px after the radical sign (hra) and ends at hrm
                        ' when a sign closed the radicand; otherwise it ends 5 px past the last
                        ' character. For "√3+1" starting at H, hra = H + 20, the + sets hrm = H +
                        ' 36, and hre = H + 64, so the bar covers only the 3.
                        If hrn1 = 6 Then
                            hre = hr + 5
                            If hre > hrm And hrm > 0 Then
                                g.DrawLine(pen1b, hra, yy - 11, hrm, yy - 11)
                            Else
                                g.DrawLine(pen1b, hra, yy - 11, hre, yy - 11)
                            End If
                        End If

                        For i = 0 To kota.Length - 1
                            If kota.Substring(i, 1) >= "a" And kota.Substring(i, 1) <= "z" Then
                                g.DrawString(kota.Substring(i, 1), fntcc, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 12 - 5 + 2)
                            ElseIf kota.Substring(i, 1) = "^" Then
                                g.DrawString("2", fntt, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 12 + 2)
                            ElseIf kota.Substring(i, 1) = "ß" Then
                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 8)
                                kumi = True
                                g.DrawLine(pen1b, xx + w + 15 + m2 + x1 + 15 * (i + 1), 25 + yy - 9, xx + w + 15 + m2 + x1 + 15 * (i + 1) + 10, 25 + yy - 9)
                            ElseIf kota.Substring(i, 1) = "á" Then
                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 8)
                                kumi = True
                                g.DrawLine(pen1b, xx + w + 15 + m2 + x1 + 15 * (i + 1), 25 + yy - 9, xx + w + 15 + m2 + x1 + 15 * (i + 1) + 25, 25 + yy - 9)
                            Else
                                If kumi = False Then
                                    g.DrawString(kota.Substring(i, 1), fnt, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 12)
                                Else
                                    g.DrawString(kota.Substring(i, 1), fnt, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar is sized from the numerator at 14 px per character plus 5, and
                        ' is widened by hrn1 = 6 when the numerator holds a radical.
                        haba = dai.ToString.Length * 14 + 5
                        g.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + haba + 7 + hrn1, 25 + yy - 12)
                        w = w + haba + 7 + 5 + hrn1 - 5
                        p = p + dai.ToString.Length + 1
                    End If
                End If
            Else
                g.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + w, yy)
                ' Any other character is drawn as it is. A one-byte Shift_JIS character advances
                ' 14 px and one unit. A two-byte one advances 28 px and two units, except ° which
                ' takes only 12 px.
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    w = w + 14
                    p = p + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        w = w + 12
                    Else
                        w = w + 28
                    End If
                    p = p + 2
                End If
            End If
            ' Wrap test: with su = 20, as the mon routines pass it, a line ends after 40 units (20
            ' full-width characters) or once w passes 540 px. Position 1 of st still holds the
            ' character just drawn, so Mid(st, 2, 1) is the next one. If that is a period or
            ' comma, it is drawn at the end of this line and consumed, so it does not start the
            ' next line.
            If p >= su * 2 Or w > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + w, yy)
                    ' Appending a space before the removal keeps st long enough for the extra
                    ' character taken in this pass. The punctuation, now at the front, is dropped
                    ' by the Remove at the bottom of the loop.
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                x = w
                p = 0
                yy = yy + mj
                w = 0
            End If
            ' Drops the character handled in this pass. Every branch relies on this step to move
            ' forward, including the delimited runs that leave their closing marker in front.
            st = st.Remove(0, 1)
        Next
        gv.Dispose()
        imgv.Dispose()
    End Sub
    ''' <summary>
    ''' Answer-panel twin of gyou2 that draws onto img3 through g3, with the same markup, widths and
    ''' wrap rule. It has no Þ/Ý toggle and no ß/á radicals in denominators, so those characters are
    ''' drawn as ordinary characters. Its short-numerator fractions draw the radical overbar from
    ''' hra, hrm and hre, shifted by m2.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim w, p As Integer, imgv As New Bitmap(50, 100), gv As Graphics
        gv = Graphics.FromImage(imgv)
        Dim mj As Integer
        mj = 40
        yy = 12 + yy
        w = 0
        p = 0
        Dim z, x As Integer
        Dim moji, s, dai, kota As String
        Dim haba As Integer

        For z = 1 To st.Length
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, z) < "{" Then
                g3.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black, xx + w, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    w = w + 22
                Else
                    w = w + 15
                End If
                p = p + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g3.DrawString("4", fntt, Brushes.Black, xx + w + 3, yy)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString("(", fnt, Brushes.Black, -7, 0)
                g3.DrawImage(imgv, xx + w + 5, yy - 12, 50, 200)
                w = w + 11
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString(")", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(imgv, xx + w + 3, yy - 12, 50, 200)
                w = w + 14 - 5 + 3
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString("{", fnt, Brushes.Black, -7, 0)
                g3.DrawImage(imgv, xx + w + 5, yy - 12, 50, 200)
                w = w + 11
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gv.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gv.DrawString("}", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(imgv, xx + w + 3, yy - 12, 50, 200)
                w = w + 14 - 5 + 3
                p = p + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                x = st.IndexOf("&")
                moji = Strings.Left(st, x)
                s = ""
                For i As Integer = 1 To moji.Length + 2
                    s = s & " "
                Next
                st = st.Remove(0, x) & s
                g3.DrawString("√", fnt, Brushes.Black, xx + w + 3, yy)
                g3.DrawString(moji, fnt, Brushes.Black, xx + w + 3 + 19, yy)
                w = w + moji.Length * 16 + 24
                p = p + moji.Length + 1
                g3.DrawLine(pen1b, xx + w - moji.Length * 16, yy + 1, xx + w, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                x = st.IndexOf("@")
                moji = Strings.Left(st, x)
                s = ""
                For i As Integer = 1 To moji.Length + 2
                    s = s & " "
                Next
                st = st.Remove(0, x) & s
                g3.DrawString(moji, fnt, Brushes.Black, xx + w + 3, yy)
                w = w + moji.Length * 16
                p = p + moji.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                x = st.IndexOf("¢")
                moji = Strings.Left(st, x)
                s = ""
                For i As Integer = 1 To moji.Length + 2
                    s = s & " "
                Next
                st = st.Remove(0, x) & s
                g3.DrawString(moji, fnt, Brushes.Black, xx + w + 3, yy)
                w = w + moji.Length * 16
                p = p + moji.Length
                g3.DrawArc(pen1b, xx + w - moji.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fnt, Brushes.Black, xx + w + 3, yy - 2)
                g3.DrawString("-", fnt, Brushes.Black, xx + w + 3, yy + 8)
                w = w + 17
                p = p + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy - 12)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy - 12)
                w = w + 12
                p = p + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                x = st.IndexOf("/")
                dai = Strings.Left(st, x)
                st = st.Remove(0, x + 1) & "                                       　  "
                x = st.IndexOf("#")
                kota = Strings.Left(st, x)
                st = st.Remove(0, x) & "                                    　 "
                w = w + 2
                If dai = "0" Then
                    g3.DrawString("0", fnt, Brushes.Black, xx + w, yy)
                    w = w + 15
                    p = p + 1
                ElseIf kota = "1" Then
                    g3.DrawString(dai, fnt, Brushes.Black, xx + w, yy)
                    w = w + dai.Length * 15
                    p = p + dai.ToString.Length
                Else
                    ' Short-numerator layout with the same 7 px per character centring shift m2 as
                    ' in gyou2.
                    If dai.ToString.Length < kota.ToString.Length Then
                        '小さい方は，大きい方の文字数に合わせる
                        Dim m2 As Integer = (kota.ToString.Length - dai.ToString.Length) * 7
                        Dim hr As Integer = xx + w + 5
                        Dim hrn1 As Integer = 0
                        Dim hra As Integer = 0
                        Dim hre As Integer = 0
                        Dim hrm As Integer = 0
                        Dim x1 As Integer = 0
                        For i = 0 To dai.Length - 1
                            If dai.Substring(i, 1) = "√" Then
                                g3.DrawString("√", fnt, Brushes.Black, hr + m2, yy - 12)
                                hra = hr + 15 + 5
                                hr = hr + 15 + 2
                                hrn1 = 6
                                x1 = 2
                            ElseIf dai.Substring(i, 1) = "Æ" Then
                                g3.DrawString("+", fnt, Brushes.Black, hr + m2, yy - 14)
                                g3.DrawString("-", fnt, Brushes.Black, hr + m2, yy - 4)
                                hr = hr + 14
                            ElseIf dai.Substring(i, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black, hr + m2 + 4, yy - 12 + 2)
                                hr = hr + 10
                            Else
                                If dai.Substring(i, 1) >= "a" And dai.Substring(i, 1) <= "z" Then
                                    If dai.Substring(i, 1) = "y" Then
                                        g3.DrawString(dai.Substring(i, 1), fntcc, Brushes.Black, hr + m2, yy - 12 - 5 - 3)
                                    Else
                                        g3.DrawString(dai.Substring(i, 1), fntcc, Brushes.Black, hr + m2, yy - 12 - 5 + 2)
                                    End If
                                Else
                                    g3.DrawString(dai.Substring(i, 1), fnt, Brushes.Black, hr + m2, yy - 12)
                                End If
                                hr = hr + 14
                            End If
                            If hrn1 = 6 Then
                                If dai.Substring(i, 1) = "+" Or dai.Substring(i, 1) = "-" Then
                                    hrm = hr + 5 - 14
                                End If
                            End If
                        Next
                        ' The overbar here uses hra, hrm and hre, as in the long-numerator branch,
                        ' and both ends are shifted right by m2 to follow the centred numerator.
                        If hrn1 = 6 Then
                            hre = hr + 5
                            If hre > hrm And hrm > 0 Then
                                g3.DrawLine(pen1b, hra + m2, yy - 11, hrm + m2, yy - 11)
                            Else
                                g3.DrawLine(pen1b, hra + m2, yy - 11, hre + m2, yy - 11)
                            End If
                        End If
                        ' Denominators here handle only lowercase letters, ^ and plain characters,
                        ' all at a 15 px pitch from the pen with no centring shift.
                        For i = 0 To kota.Length - 1
                            If kota.Substring(i, 1) >= "a" And kota.Substring(i, 1) <= "z" Then
                                g3.DrawString(kota.Substring(i, 1), fntcc, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 12 - 5 + 2)
                            ElseIf kota.Substring(i, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(kota.Substring(i, 1), fnt, Brushes.Black, xx + w + 5 + 15 * i, 23 + yy - 12)
                            End If
                        Next
                        haba = kota.ToString.Length * 13 + 5
                        g3.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + haba + 13, 25 + yy - 12)
                        w = w + haba + 7 + 5
                        p = p + kota.ToString.Length + 1
                    Else
                        '大きい方は，小さい方に左寄せ
                        Dim m2 As Integer = (dai.ToString.Length - kota.ToString.Length) * 7
                        Dim hr As Integer = xx + w + 5
                        Dim hrn1 As Integer = 0
                        Dim hra As Integer = 0
                        Dim hre As Integer = 0
                        Dim hrm As Integer = 0
                        Dim x1 As Integer = 0
                        ' Long-numerator layout: the denominator is offset by m2 + x1 and the bar
                        ' is widened by hrn1 after a radical, as in gyou2.
                        For i = 0 To dai.Length - 1
                            If dai.Substring(i, 1) = "√" Then
                                g3.DrawString("√", fnt, Brushes.Black, hr, yy - 12)
                                hra = hr + 15 + 5
                                hr = hr + 15 + 2
                                hrn1 = 6
                                x1 = 2
                            ElseIf dai.Substring(i, 1) = "Æ" Then
                                g3.DrawString("+", fnt, Brushes.Black, hr, yy - 14)
                                g3.DrawString("-", fnt, Brushes.Black, hr, yy - 4)
                                hr = hr + 14
                            ElseIf dai.Substring(i, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black, hr + 4, yy - 12)
                                hr = hr + 10
                            Else
                                If dai.Substring(i, 1) >= "a" And dai.Substring(i, 1) <= "z" Then
                                    g3.DrawString(dai.Substring(i, 1), fntcc, Brushes.Black, hr, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(dai.Substring(i, 1), fnt, Brushes.Black, hr, yy - 12)
                                End If
                                hr = hr + 14
                            End If
                            If hrn1 = 6 Then
                                If dai.Substring(i, 1) = "+" Or dai.Substring(i, 1) = "-" Then
                                    hrm = hr + 5 - 14
                                End If
                            End If
                        Next
                        If hrn1 = 6 Then
                            hre = hr + 5
                            If hre > hrm And hrm > 0 Then
                                g3.DrawLine(pen1b, hra, yy - 11, hrm, yy - 11)
                            Else
                                g3.DrawLine(pen1b, hra, yy - 11, hre, yy - 11)
                            End If
                        End If
                        For i = 0 To kota.Length - 1
                            If kota.Substring(i, 1) >= "a" And kota.Substring(i, 1) <= "z" Then
                                g3.DrawString(kota.Substring(i, 1), fntcc, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 12 - 5 + 2)
                            ElseIf kota.Substring(i, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(kota.Substring(i, 1), fnt, Brushes.Black, xx + w + 5 + m2 + x1 + 15 * i, 23 + yy - 12)
                            End If
                        Next
                        haba = dai.ToString.Length * 14 + 5
                        ' Bar from 5 px right of the pen to haba + 7 + hrn1; the pen then moves to
                        ' that right end.
                        g3.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + haba + 7 + hrn1, 25 + yy - 12)
                        w = w + haba + 7 + 5 + hrn1 - 5
                        p = p + dai.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + w, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    w = w + 14
                    p = p + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        w = w + 12
                    Else
                        w = w + 28
                    End If
                    p = p + 2
                End If
            End If
            ' Same wrap and trailing-punctuation rule as gyou2. Button7 passes su = 18, so lines
            ' break at 36 units or past 486 px.
            If p >= su * 2 Or w > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + w, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                x = w
                p = 0
                yy = yy + mj
                w = 0
            End If
            st = st.Remove(0, 1)
        Next
        gv.Dispose()
        imgv.Dispose()
    End Sub
    ''' <summary>
    ''' Resets both panels and the scratch state before a generator runs. Clearing mkota(1..8)
    ''' matters because Button7 chooses its layout from mkota(1), mkota(7) and mkota(8). Without it,
    ''' leftovers from Monq16 would steer the layout for the next problem type.
    ''' </summary>
    Sub syoki()
        g.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = img
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        Dim v1, v2, v3 As Integer
        For v1 = 1 To 4
            monst(v1) = ""
        Next
        For v2 = 1 To 8
            mkota(v2) = ""
        Next
        For v3 = 1 To 14
            itist(v3) = 0
        Next
    End Sub
    ''' <summary>
    ''' Keychain problem with two distinct prices from 100 to 200 in steps of 10; y is 1 to 9 and x
    ''' exceeds y by 2 to 9. With ookin = 150, risi = 120, kariire = 4 and zennkari = 9, amari = 5
    ''' and zen = 9 * 150 + 4 * 120 = 1830. The equations are x-y=5 and 150x+120y=1830, and the
    ''' answers are 150円 9個 and 120円 4個.
    ''' </summary>
    Sub Monq11()
        syoki()
        monnum = 1
        Dim ookin, risi, kariire, amari, zennkari, zen As Integer, kari As String

        ' The upper bound of rnd.Next is exclusive, so Next(10, 21) yields 10 to 20.
        ookin = rnd.Next(10, 21) * 10
        ' Redraws risi until it differs from ookin.
        Do : risi = rnd.Next(10, 21) * 10 : Loop While ookin = risi
        kariire = rnd.Next(1, 10)
        zennkari = kariire + rnd.Next(2, 10)
        amari = zennkari - kariire
        zen = zennkari * ookin + kariire * risi
        mkota(3) = ookin.ToString & "円 " & zennkari.ToString & "個"
        mkota(4) = risi.ToString & "円 " & kariire.ToString & "個"
        mkota(1) = "x-y=" & amari.ToString
        mkota(2) = ookin.ToString & "x+" & risi.ToString & "y=" & zen.ToString
        ' The letters x and y inside the text are drawn in italic by gyou2's lowercase branch.
        kari = "　厚子さんは，" & ookin.ToString & "円と" & risi.ToString & "円のキーホルダーを何個か持っており，" & risi.ToString & "円より" & ookin.ToString & "円の方を" & amari.ToString & "個多く持っていました。また，キーホルダーの金額は，全部で" & zen.ToString & "円でした。持っているキーホルダーの個数を" & ookin.ToString & "円x個，" & risi.ToString & "円y個として連立方程式をつくり，それぞれの個数を求めなさい。"
        monst(1) = kari
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        ' itist(1) = 0 puts the problem text at the top of img; itist(4) is only carried into
        ' moniti.
        itist(1) = 0
        itist(4) = 300
    End Sub
    ''' <summary>
    ''' Coloured-paper problem: A has tugi times B's count, both receive kari2 more sheets, then A
    ''' has kari times B's count. From x = t·y and x + c = k(y + c), y = c(k - 1)/(t - k). Choosing
    ''' kari2 as a multiple of zen = t - k makes y whole. With kari = 3, tugi = 7, zen = 4 and kari2
    ''' = 20, a = 20 * 2 / 4 = 10 and b = 70, and 70 + 20 = 3 * (10 + 20) checks.
    ''' </summary>
    Sub Monq12()
        syoki()
        monnum = 2
        Dim tugi, kari, zen, kari2 As Integer, zan1 As String
        kari = rnd.Next(2, 5)
        tugi = kari + rnd.Next(2, 7)
        zen = tugi - kari
        kari2 = zen * rnd.Next(2, 11)
        Dim a, b As Integer
        ' The / is a floating division assigned to an Integer. It is exact here because kari2 is a
        ' multiple of zen.
        a = kari2 * (kari - 1) / zen
        b = tugi * a
        mkota(3) = "Ａ君 " & b.ToString & "枚"
        mkota(4) = "Ｂ君 " & a.ToString & "枚"
        mkota(1) = "x=" & tugi.ToString & "y"
        mkota(2) = "x+" & kari2.ToString & "=" & kari.ToString & "(y+" & kari2.ToString & ")"
        zan1 = "　Ａ君はＢ君の" & tugi.ToString & "倍の色紙を持っていました。Ａ君とＢ君に同じ" & kari2.ToString & "枚の色紙を配ったところ，Ａ君の色紙の枚数は，Ｂ君の" & kari.ToString & "倍の枚数になりました。最初に持っていた色紙の枚数をＡ君x枚，Ｂ君y枚として連立方程式をつくり，それぞれの枚数を求めなさい。"
        monst(1) = zan1
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 300
    End Sub
    ''' <summary>
    ''' Walk-then-run problem: walk at haya km/h, run at hayatime km/h for b10 minutes, covering bu
    ''' km in total. In minutes, the walking time is (60 * bu - hayatime * b10) / haya, so kari2 is
    ''' that numerator and e holds the walking time times 100. With haya = 5, hayatime = 12, bu = 8
    ''' and b10 = 20, kari2 = 240, e = 4800 (48 minutes), sa = 68, and the text reads 1時間8分.
    ''' </summary>
    Sub Monq13()
        syoki()
        monnum = 3
        Dim zan1 As String = ""
        Dim haya, hayatime, sa, hayasa, kari, kari2, bu, f, e, b10 As Integer
        haya = rnd.Next(4, 7)
        hayatime = rnd.Next(9, 16)
        bu = rnd.Next(6, 11)
        ' kari2 is at least 60 * 6 - 15 * 20 = 60, so kari2 > 0 holds on every draw. The loop
        ' therefore waits only until e is a whole number of hundredths of a minute. For haya 4 or
        ' 5 any draw passes, since 100 is a multiple of both. For haya 6, hayatime * b10 must be a
        ' multiple of 3.
        Do
            b10 = rnd.Next(15, 21)
            kari = hayatime * b10
            kari2 = 60 * bu - kari
        Loop While Not (kari2 * 100 Mod haya = 0 And kari2 > 0)
        e = kari2 * 100 / haya
        ' f is the whole minutes. The remaining hundredths times 60/100 give seconds, so 0.25
        ' minutes becomes 15 seconds.
        f = e \ 100
        hayasa = (e - f * 100) * 60 / 100
        ' sa is the total whole minutes, split into hours mi1 and minutes mi2. A zero part is left
        ' out of the wording, and seconds are appended only when nonzero.
        sa = f + b10
        Dim mi1, mi2 As Integer
        mi1 = sa \ 60
        mi2 = sa - (mi1 * 60)
        If mi1 = 0 Then
            zan1 = ""
        Else
            zan1 = mi1.ToString & "時間"
        End If
        If mi2 = 0 Then
            zan1 = zan1
        Else
            zan1 = zan1 & mi2.ToString & "分"
        End If
        If hayasa <> 0 Then
            zan1 = zan1 & hayasa.ToString & "秒"
        End If
        ' e / 100 is a Double, so 4800 prints as 48 and a fractional time prints with decimals.
        mkota(3) = "歩いた時間 " & (e / 100).ToString & "分"
        mkota(4) = "走った時間" & b10.ToString & "分"
        mkota(1) = "x+y=" & ((e + (b10 * 100)) / 100).ToString
        ' The rate equation uses the renderers' fraction markup. For the example it reads
        ' #5000/60#x+#12000/60#y=8000: metres per minute times minutes, equal to the total metres.
        mkota(2) = "#" & (haya * 1000).ToString & "/60#x+#" & (hayatime * 1000).ToString & "/60#y=" & (bu * 1000).ToString
        ' Wrapping km in @ markers keeps the unit upright when gyou2 renders the text.
        zan1 = "　厚子さんは，家から" & bu.ToString & "@km@離れた森林公園へ行くのに，最初は時速" & haya.ToString & "@km@で歩き，その後時速" & hayatime.ToString & "@km@で走り，" & zan1 & "で森林公園に着きました。歩いた時間をx分，走った時間をy分として連立方程式をつくり，それぞれの時間を求めなさい。"
        monst(1) = zan1
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 300
    End Sub
    ''' <summary>
    ''' Discount problem. Prices are distinct multiples of 1000 up to 15000; wari1 and wari2 are
    ''' distinct discounts of 1 to 3 tenths; rik1 and rik2 are further cuts of 1 to 9 percent. With
    ''' prices 2000 and 3000, wari 1 and 2, and rik 5 and 3, kaba1 = 1800 + 2400 = 4200 and kaba2 =
    ''' 1710 + 2328 = 4038. This gives 0.9x+0.8y=4200 and 0.855x+0.776y=4038.
    ''' </summary>
    Sub Monq14()
        syoki()
        monnum = 4
        Dim rikaba1, rikaba2, wari1, wari2, kaba1, kaba2, rik1, rik2 As Integer, zan1 As String
        rikaba1 = rnd.Next(1, 16) * 1000
        Do : rikaba2 = rnd.Next(1, 16) * 1000 : Loop While rikaba1 = rikaba2
        wari1 = rnd.Next(1, 4)
        Do : wari2 = rnd.Next(1, 4) : Loop While wari1 = wari2
        ' Because the prices are multiples of 1000, every discounted amount is a whole number of
        ' yen, so storing kaba1 and kaba2 as Integer loses nothing.
        kaba1 = rikaba1 * (10 - wari1) / 10 + rikaba2 * (10 - wari2) / 10
        rik1 = rnd.Next(1, 10)
        Do : rik2 = rnd.Next(1, 10) : Loop Until rik1 <> rik2 And wari1 * rik1 <> wari2 * rik2
        kaba2 = (rikaba1 * (10 - wari1) / 10 * (100 - rik1) / 100) + (rikaba2 * (10 - wari2) / 10 * (100 - rik2) / 100)
        mkota(3) = "Ａ " & rikaba1.ToString & "円"
        mkota(4) = "Ｂ " & rikaba2.ToString & "円"
        mkota(1) = ((10 - wari1) / 10).ToString & "x+" & ((10 - wari2) / 10).ToString & "y=" & kaba1.ToString
        mkota(2) = ((10 - wari1) * (100 - rik1) / 1000).ToString & "x+" & ((10 - wari2) * (100 - rik2) / 1000).ToString & "y=" & kaba2.ToString
        ' mkota(5) and mkota(6) show how each combined coefficient factors into its two discounts,
        ' for example 0.855=0.9×0.95.
        mkota(5) = ((10 - wari1) * (100 - rik1) / 1000).ToString & "=" & ((10 - wari1) / 10).ToString & "×" & ((100 - rik1) / 100)
        mkota(6) = ((10 - wari2) * (100 - rik2) / 1000).ToString & "=" & ((10 - wari2) / 10).ToString & "×" & ((100 - rik2) / 100)
        zan1 = "　ＡとＢの品物があり，１ヶ月前は，Ａは定価の" & wari1.ToString & "割引き，Ｂは" & wari2.ToString & "割引きで売っており，両方購入すると" & kaba1.ToString & "円であった。今月は，さらにＡは" & wari1.ToString & "割引きの値段の" & rik1.ToString & "％引き，Ｂは" & wari2.ToString & "割引きの値段の" & rik2.ToString & "％引きで売っており，両方購入すると" & kaba2.ToString & "円であった。１ヶ月前の定価をＡx円，Ｂy円として連立方程式をつくり，それぞれの値を求めなさい。"
        monst(1) = zan1
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 340
        itist(5) = 440
        itist(6) = 480
    End Sub
    ''' <summary>
    ''' Card problem: A gives p cards to B, after which A has bai times B's count. Since m is drawn
    ''' from bai * r1 + 1 upward, r = (1 + bai) * m exceeds p1 = p * bai, and r2 = m - bai * r1 is
    ''' B's starting count (1 to 19). For bai = 2, r1 = 1 and m = 5: p = 3, p1 = 6, r = 15, r2 = 3,
    ''' ryz = 2 * 6 + 3 = 15, total 18. Check: 15 - 3 = 2 * (3 + 3).
    ''' </summary>
    Sub Monq15()
        syoki()
        monnum = 5
        Dim bai, ry1, ryz As Integer, zan1 As String
        bai = rnd.Next(2, 6)
        Dim p, p1, r1, r, r2 As Integer
        r1 = rnd.Next(1, 5)
        p = (1 + bai) * r1
        p1 = p * bai
        Do : r = (1 + bai) * rnd.Next(bai * r1 + 1, bai * r1 + 20) : Loop While r <= p1
        ' Both r and p1 are multiples of 1 + bai, so this division is exact.
        r2 = (r - p1) / (1 + bai)
        ryz = bai * (r2 + p) + p
        ry1 = ryz + r2
        zan1 = "　Ａ君とＢ君はベースボールカードを二人であわせて" & ry1.ToString & "枚持っている。Ａ君からＢ君へ" & p.ToString & "枚あげるとＡ君の持っているカードの枚数はＢ君の" & bai.ToString & "倍になる。最初に持っていた枚数をＡ君x枚，Ｂ君y枚として連立方程式をつくり，それぞれの枚数を求めなさい。"

        mkota(3) = "Ａ君 " & ryz.ToString & "枚"
        mkota(4) = "Ｂ君 " & r2.ToString & "枚"
        mkota(1) = "x+y=" & ry1.ToString
        mkota(2) = "x-" & p.ToString & "=" & bai.ToString & "(y+" & p.ToString & ")"

        monst(1) = zan1
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260
    End Sub
    ''' <summary>
    ''' Three-item price problem with three buyers. Notebooks cost 100 to 200 in tens, pencils 50 to
    ''' 90 in tens, and erasers 55 to 155 ending in 5. The two loops redraw quantities until no
    ''' buyer's row is a multiple of another's and the coefficient determinant is nonzero. The three
    ''' equations then have the single solution x = ng, y = eng, z = sg.
    ''' </summary>
    Sub Monq16()
        syoki()
        monnum = 6
        Dim zan1, a1, a2, a3, a4, a5, a6, a7, a8, a9 As String

        Dim ng, eng, sg As Integer
        ng = rnd.Next(10, 21) * 10
        eng = rnd.Next(5, 10) * 10
        sg = rnd.Next(5, 16) * 10 + 5
        Dim ni1, ni2, ni3, e1, e2, e3, s1, s2, s3 As Integer, ka As Boolean
        Do
            ka = False
            ni1 = rnd.Next(1, 8)
            ni2 = rnd.Next(1, 8)
            e1 = rnd.Next(5, 15)
            e2 = rnd.Next(5, 15)
            s1 = rnd.Next(1, 4)
            s2 = rnd.Next(1, 4)
            ' Every s is at least 1, so this holds exactly when ni1:e1:s1 matches ni2:e2:s2, that
            ' is, when rows 1 and 2 are proportional.
            If ni1 * e2 * s2 = ni2 * e1 * s2 And ni1 * e2 * s2 = ni2 * e2 * s1 Then ka = True

        Loop While ka
        Do
            ka = False
            ni3 = rnd.Next(1, 8)
            e3 = rnd.Next(5, 15)
            s3 = rnd.Next(1, 4)
            If ni1 * e3 * s3 = ni3 * e1 * s3 And ni1 * e3 * s3 = ni3 * e3 * s1 Then ka = True
            If ni2 * e3 * s3 = ni3 * e2 * s3 And ni2 * e3 * s3 = ni3 * e3 * s2 Then ka = True
            ' Cofactor expansion of the 3 by 3 coefficient determinant along the first row. Zero
            ' means the system has no unique solution, so the draw is repeated.
            If ni1 * (e2 * s3 - e3 * s2) - e1 * (ni2 * s3 - ni3 * s2) + s1 * (ni2 * e3 - ni3 * e2) = 0 Then ka = True

        Loop While ka

        ' A coefficient of 1 is written as the bare letter, giving x rather than 1x.
        If ni1 = 1 Then
            a1 = "x"
        Else
            a1 = ni1.ToString & "x"
        End If
        If ni2 = 1 Then
            a2 = "x"
        Else
            a2 = ni2.ToString & "x"
        End If
        If ni3 = 1 Then
            a3 = "x"
        Else
            a3 = ni3.ToString & "x"
        End If
        If e1 = 1 Then
            a4 = "y"
        Else
            a4 = e1.ToString & "y"
        End If
        If e2 = 1 Then
            a5 = "y"
        Else
            a5 = e2.ToString & "y"
        End If
        If e3 = 1 Then
            a6 = "y"
        Else
            a6 = e3.ToString & "y"
        End If
        If s1 = 1 Then
            a7 = "z"
        Else
            a7 = s1.ToString & "z"
        End If
        If s2 = 1 Then
            a8 = "z"
        Else
            a8 = s2.ToString & "z"
        End If
        If s3 = 1 Then
            a9 = "z"
        Else
            a9 = s3.ToString & "z"
        End If

        ' mkota(1) = " " is the marker Button7 tests to choose the three-equation layout. The
        ' equations go in entries 2, 3 and 5 and the answers in 6 to 8, while mkota(4) stays empty
        ' from syoki.
        mkota(1) = " "
        mkota(2) = a1 & "+" & a4 & "+" & a7 & "=" & (ng * ni1 + eng * e1 + sg * s1).ToString
        mkota(3) = a2 & "+" & a5 & "+" & a8 & "=" & (ng * ni2 + eng * e2 + sg * s2).ToString
        mkota(5) = a3 & "+" & a6 & "+" & a9 & "=" & (ng * ni3 + eng * e3 + sg * s3).ToString
        mkota(6) = "x=" & ng.ToString
        mkota(7) = "y=" & eng.ToString
        mkota(8) = "z=" & sg.ToString

        zan1 = "　Ａさんがノートを" & ni1.ToString & "冊，鉛筆を" & e1.ToString & "本，消しゴムを" & s1.ToString & "個買ったら" & (ng * ni1 + eng * e1 + sg * s1).ToString & "円だった。Ｂさんが同じ値段のノートを" & ni2.ToString & "冊，鉛筆を" & e2.ToString & "本，消しゴムを" & s2.ToString & "個買ったら" & (ng * ni2 + eng * e2 + sg * s2).ToString & "円だった。Ｃさんも同じ値段のノートを" & ni3.ToString & "冊，鉛筆を" & e3.ToString & "本，消しゴムを" & s3.ToString & "個買ったら" & (ng * ni3 + eng * e3 + sg * s3).ToString & "円だった。ノートの値段をx円，鉛筆をy円，消しゴムをz円として連立方程式をつくり，値段を求めなさい。"

        monst(1) = zan1
        monst(2) = ""
        monst(3) = " "
        itist(1) = 0
        itist(2) = 40
        itist(3) = 80
        itist(4) = 400
        itist(5) = 120
        itist(6) = 350
    End Sub
    ''' <summary>
    ''' Builds a set of six keychain problems and shows the last one. Each slot retries Monq11 until
    ''' its text differs from mondai(1) to mondai(5), which mix this run's earlier slots with
    ''' whatever the previous run left in the rest. The results are then copied into the public
    ''' tables at a stride of 10. monst and mkota still hold the sixth problem afterwards, so
    ''' Button7 shows that problem's answers.
    ''' </summary>
    Sub mon1()
        monnum = 1
        ' Clears only the top-left 600 by 600 of img and 300 by 600 of img3.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim i, ii As Integer, dai1, za1 As String, kari As Boolean
        Dim su As Integer = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        ' moniti(1..14) start as a copy of itist from the previous generator. The slot loop then
        ' overwrites entries 1 to 6 and 11 to 14, leaving 7 to 10 with the copied values.
        For ii = 1 To 14
            moniti(ii) = itist(ii)
        Next
        i = 0
        For ii = 1 To su
            i = i + 1
            Do
                dai1 = ""
                za1 = ""
                kari = False
                Monq11()
                za1 = monst(1)
                ' The comparison covers the first five stored texts; mondai(6) is not checked.
                For i1 As Integer = 1 To su - 1
                    If za1 = mondai(i1) Then
                        kari = True
                    End If
                Next
            Loop While kari

            ' Slot i, stride 10: monst(k) goes to mondai(i + 10 * (k - 1)), and the same pattern
            ' applies to monkotas and moniti.
            mondai(i) = monst(1)
            mondai(i + 10) = monst(2)
            mondai(i + 20) = monst(3)
            mondai(i + 30) = monst(4)
            mondai(i + 40) = monst(5)
            mondai(i + 50) = monst(6)
            mondai(i + 60) = monst(7)
            mondai(i + 70) = monst(8)
            monkotas(i) = mkota(1)
            monkotas(i + 10) = mkota(2)
            monkotas(i + 20) = mkota(3)
            monkotas(i + 30) = mkota(4)
            monkotas(i + 40) = mkota(5)
            monkotas(i + 50) = mkota(6)
            monkotas(i + 60) = mkota(7)
            monkotas(i + 70) = mkota(8)
            moniti(i) = itist(1)
            moniti(i + 10) = itist(2)
            moniti(i + 20) = itist(3)
            moniti(i + 30) = itist(4)
            moniti(i + 40) = itist(5)
            moniti(i + 50) = itist(6)
            moniti(i + 60) = itist(7)
            moniti(i + 70) = itist(8)
            moniti(i + 80) = itist(9)
            moniti(i + 90) = itist(10)
            moniti(i + 100) = itist(11)
            moniti(i + 110) = itist(12)
            moniti(i + 120) = itist(13)
            moniti(i + 130) = itist(14)


        Next
        ' Only the final problem is drawn, numbered and starting at itist(1), with gyou2 wrapping
        ' at 20 full-width characters.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img

    End Sub
    ''' <summary>
    ''' Same flow as mon1 with Monq12's coloured-paper problems, labelled ２.
    ''' </summary>
    Sub mon2()
        monnum = 2
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim i, ii As Integer, dai1, za1 As String, kari As Boolean
        Dim su As Integer = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For ii = 1 To 14
            moniti(ii) = itist(ii)
        Next
        i = 0
        For ii = 1 To su
            i = i + 1
            ' Monq12 can produce 3 × 5 × 9 = 135 distinct texts, one per combination of kari, the
            ' tugi offset and the kari2 multiplier, so the duplicate retry ends quickly.
            Do
                dai1 = ""
                za1 = ""
                kari = False
                Monq12()
                za1 = monst(1)
                For i1 As Integer = 1 To su - 1
                    If za1 = mondai(i1) Then
                        kari = True
                    End If
                Next
            Loop While kari

            mondai(i) = monst(1)
            mondai(i + 10) = monst(2)
            mondai(i + 20) = monst(3)
            mondai(i + 30) = monst(4)
            mondai(i + 40) = monst(5)
            mondai(i + 50) = monst(6)
            mondai(i + 60) = monst(7)
            mondai(i + 70) = monst(8)
            monkotas(i) = mkota(1)
            monkotas(i + 10) = mkota(2)
            monkotas(i + 20) = mkota(3)
            monkotas(i + 30) = mkota(4)
            monkotas(i + 40) = mkota(5)
            monkotas(i + 50) = mkota(6)
            monkotas(i + 60) = mkota(7)
            monkotas(i + 70) = mkota(8)
            moniti(i) = itist(1)
            moniti(i + 10) = itist(2)
            moniti(i + 20) = itist(3)
            moniti(i + 30) = itist(4)
            moniti(i + 40) = itist(5)
            moniti(i + 50) = itist(6)
            moniti(i + 60) = itist(7)
            moniti(i + 70) = itist(8)
            moniti(i + 80) = itist(9)
            moniti(i + 90) = itist(10)
            moniti(i + 100) = itist(11)
            moniti(i + 110) = itist(12)
            moniti(i + 120) = itist(13)
            moniti(i + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img

    End Sub
    ''' <summary>
    ''' Same flow as mon1 with Monq13's walking-and-running problems, labelled ３.
    ''' </summary>
    Sub mon3()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim i, ii As Integer, dai1, za1 As String, kari As Boolean
        Dim su As Integer = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For ii = 1 To 14
            moniti(ii) = itist(ii)
        Next
        i = 0
        For ii = 1 To su
            i = i + 1
            Do
                dai1 = ""
                za1 = ""
                kari = False
                Monq13()
                za1 = monst(1)
                For i1 As Integer = 1 To su - 1
                    If za1 = mondai(i1) Then
                        kari = True
                    End If
                Next
            Loop While kari

            mondai(i) = monst(1)
            mondai(i + 10) = monst(2)
            mondai(i + 20) = monst(3)
            mondai(i + 30) = monst(4)
            mondai(i + 40) = monst(5)
            mondai(i + 50) = monst(6)
            mondai(i + 60) = monst(7)
            mondai(i + 70) = monst(8)
            monkotas(i) = mkota(1)
            monkotas(i + 10) = mkota(2)
            monkotas(i + 20) = mkota(3)
            monkotas(i + 30) = mkota(4)
            monkotas(i + 40) = mkota(5)
            monkotas(i + 50) = mkota(6)
            monkotas(i + 60) = mkota(7)
            monkotas(i + 70) = mkota(8)
            moniti(i) = itist(1)
            moniti(i + 10) = itist(2)
            moniti(i + 20) = itist(3)
            moniti(i + 30) = itist(4)
            moniti(i + 40) = itist(5)
            moniti(i + 50) = itist(6)
            moniti(i + 60) = itist(7)
            moniti(i + 70) = itist(8)
            moniti(i + 80) = itist(9)
            moniti(i + 90) = itist(10)
            moniti(i + 100) = itist(11)
            moniti(i + 110) = itist(12)
            moniti(i + 120) = itist(13)
            moniti(i + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same flow as mon1 with Monq14's discount problems, labelled ４.
    ''' </summary>
    Sub mon4()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim i, ii As Integer, dai1, za1 As String, kari As Boolean
        Dim su As Integer = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For ii = 1 To 14
            moniti(ii) = itist(ii)
        Next
        i = 0
        For ii = 1 To su
            i = i + 1
            Do
                dai1 = ""
                za1 = ""
                kari = False
                Monq14()
                za1 = monst(1)
                For i1 As Integer = 1 To su - 1
                    If za1 = mondai(i1) Then
                        kari = True
                    End If
                Next
            Loop While kari

            mondai(i) = monst(1)
            mondai(i + 10) = monst(2)
            mondai(i + 20) = monst(3)
            mondai(i + 30) = monst(4)
            mondai(i + 40) = monst(5)
            mondai(i + 50) = monst(6)
            mondai(i + 60) = monst(7)
            mondai(i + 70) = monst(8)
            monkotas(i) = mkota(1)
            monkotas(i + 10) = mkota(2)
            monkotas(i + 20) = mkota(3)
            monkotas(i + 30) = mkota(4)
            monkotas(i + 40) = mkota(5)
            monkotas(i + 50) = mkota(6)
            monkotas(i + 60) = mkota(7)
            monkotas(i + 70) = mkota(8)
            moniti(i) = itist(1)
            moniti(i + 10) = itist(2)
            moniti(i + 20) = itist(3)
            moniti(i + 30) = itist(4)
            moniti(i + 40) = itist(5)
            moniti(i + 50) = itist(6)
            moniti(i + 60) = itist(7)
            moniti(i + 70) = itist(8)
            moniti(i + 80) = itist(9)
            moniti(i + 90) = itist(10)
            moniti(i + 100) = itist(11)
            moniti(i + 110) = itist(12)
            moniti(i + 120) = itist(13)
            moniti(i + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same flow as mon1 with Monq15's card problems, labelled ５.
    ''' </summary>
    Sub mon5()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim i, ii As Integer, dai1, za1 As String, kari As Boolean
        Dim su As Integer = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For ii = 1 To 14
            moniti(ii) = itist(ii)
        Next
        i = 0
        For ii = 1 To su
            i = i + 1
            Do
                dai1 = ""
                za1 = ""
                kari = False
                Monq15()
                za1 = monst(1)
                For i1 As Integer = 1 To su - 1
                    If za1 = mondai(i1) Then
                        kari = True
                    End If
                Next
            Loop While kari

            mondai(i) = monst(1)
            mondai(i + 10) = monst(2)
            mondai(i + 20) = monst(3)
            mondai(i + 30) = monst(4)
            mondai(i + 40) = monst(5)
            mondai(i + 50) = monst(6)
            mondai(i + 60) = monst(7)
            mondai(i + 70) = monst(8)
            monkotas(i) = mkota(1)
            monkotas(i + 10) = mkota(2)
            monkotas(i + 20) = mkota(3)
            monkotas(i + 30) = mkota(4)
            monkotas(i + 40) = mkota(5)
            monkotas(i + 50) = mkota(6)
            monkotas(i + 60) = mkota(7)
            monkotas(i + 70) = mkota(8)
            moniti(i) = itist(1)
            moniti(i + 10) = itist(2)
            moniti(i + 20) = itist(3)
            moniti(i + 30) = itist(4)
            moniti(i + 40) = itist(5)
            moniti(i + 50) = itist(6)
            moniti(i + 60) = itist(7)
            moniti(i + 70) = itist(8)
            moniti(i + 80) = itist(9)
            moniti(i + 90) = itist(10)
            moniti(i + 100) = itist(11)
            moniti(i + 110) = itist(12)
            moniti(i + 120) = itist(13)
            moniti(i + 130) = itist(14)


        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same flow as mon1 with Monq16's three-unknown price problems, labelled ６. Because mkota(1)
    ''' is " ", Button7 then takes its three-equation branch.
    ''' </summary>
    Sub mon6()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim i, ii As Integer, dai1, za1 As String, kari As Boolean
        Dim su As Integer = 6
        For i = 1 To su
            monkotas(i) = ""
        Next
        For ii = 1 To 14
            moniti(ii) = itist(ii)
        Next
        i = 0
        For ii = 1 To su
            i = i + 1
            Do
                dai1 = ""
                za1 = ""
                kari = False
                Monq16()
                za1 = monst(1)
                For i1 As Integer = 1 To su - 1
                    If za1 = mondai(i1) Then
                        kari = True
                    End If
                Next
            Loop While kari

            mondai(i) = monst(1)
            mondai(i + 10) = monst(2)
            mondai(i + 20) = monst(3)
            mondai(i + 30) = monst(4)
            mondai(i + 40) = monst(5)
            mondai(i + 50) = monst(6)
            mondai(i + 60) = monst(7)
            mondai(i + 70) = monst(8)
            monkotas(i) = mkota(1)
            monkotas(i + 10) = mkota(2)
            monkotas(i + 20) = mkota(3)
            monkotas(i + 30) = mkota(4)
            monkotas(i + 40) = mkota(5)
            monkotas(i + 50) = mkota(6)
            monkotas(i + 60) = mkota(7)
            monkotas(i + 70) = mkota(8)
            moniti(i) = itist(1)
            moniti(i + 10) = itist(2)
            moniti(i + 20) = itist(3)
            moniti(i + 30) = itist(4)
            moniti(i + 40) = itist(5)
            moniti(i + 50) = itist(6)
            moniti(i + 60) = itist(7)
            moniti(i + 70) = itist(8)
            moniti(i + 80) = itist(9)
            moniti(i + 90) = itist(10)
            moniti(i + 100) = itist(11)
            moniti(i + 110) = itist(12)
            moniti(i + 120) = itist(13)
            moniti(i + 130) = itist(14)

        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img

    End Sub
    ''' <summary>
    ''' Buttons 1 to 6 each build a fresh six-problem set of one type and draw its last problem.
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
    ''' Regenerates the current problem type, then closes and reopens Form72 and Form73. With
    ''' default form instances, Close disposes the open one and Show creates a new one, so they open
    ''' after this form's public tables already hold the new set. monnum starts at 0, so before any
    ''' problem button is pressed only the error box appears.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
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
            Form72.Close()
            Form72.Show()
            Form73.Close()
            Form73.Show()
        End If
    End Sub

    ''' <summary>
    ''' Draws the answer panel for the problem generated last. When mkota(1) is not " ", it draws
    ''' the header, a brace over the two equations at y 60 and 120, and the two answers at 200 and
    ''' 240. Otherwise, when mkota(7) and mkota(8) are set, a taller brace spans the three equations
    ''' at 20, 60 and 100, and the answers follow from 160 to 240.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        g3.FillRectangle(Brushes.White, 0, 0, 600, 600)
        ' monst(2) is Nothing until a generator has run, so nothing is drawn before the first
        ' problem.
        If monst(2) Is Nothing Then Exit Sub
        If mkota(1) <> " " Then
            gyou23(0, 10, monst(2), 18)
            ' The generators set monst(3) and monst(4) to a single space, which passes these
            ' non-empty tests.
            If monst(3) <> "" Then
                kakko(7, 73, 150)
                gyou23(20, 60, mkota(1), 18)
                gyou23(20, 120, mkota(2), 18)
            End If
            If monst(4) <> "" Then
                gyou23(20, 200, mkota(3), 18)
                gyou23(20, 240, mkota(4), 18)
            End If
        Else
            If mkota(8) <> "" And mkota(7) <> "" Then
                kakko(10, 22, 200)
                gyou23(20, 20, mkota(2), 18)
                gyou23(20, 60, mkota(3), 18)
                gyou23(20, 100, mkota(5), 18)
                gyou23(20, 160, mkota(6), 18)
                gyou23(20, 200, mkota(7), 18)
                gyou23(20, 240, mkota(8), 18)
            Else
                gyou23(20, 60, mkota(2), 18)
                gyou23(20, 100, mkota(5), 18)
                gyou23(20, 140, mkota(6), 18)
                gyou23(20, 240, mkota(4), 18)
            End If
        End If
        PictureBox3.Image = img3
    End Sub

    ''' <summary>
    ''' Offers to copy the problem image. Passing True to SetDataObject keeps the data on the
    ''' clipboard after the application exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim ret As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If ret = Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    ''' <summary>
    ''' Same copy prompt for the answer image in PictureBox3.
    ''' </summary>
    Private Sub PictureBox3_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseClick
        Dim ret As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If ret = Windows.Forms.DialogResult.Yes Then
            With PictureBox3
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Closing this form also closes Form72 and Form73.
    ''' </summary>
    Private Sub Form71_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Form72.Close()
        Form73.Close()
    End Sub

    ''' <summary>
    ''' Close followed by Show reopens Form75 as a fresh default instance.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Form75.Close()
        Form75.Show()
    End Sub

    ''' <summary>
    ''' Close followed by Show reopens Form74 as a fresh default instance.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Form74.Close()
        Form74.Show()
    End Sub
End Class
