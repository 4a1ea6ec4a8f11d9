' Renders the six chosen problems onto one large page bitmap, shows a scaled copy, and lets the
' user print the page or copy the preview. Form37_Load copies the problem arrays from Form35,
' picks a font set, and for each cell calls gkakko and gyou2. Those two methods parse marked-up
' strings and draw into img through g. gyou3 uses the same parser with smaller bold fonts, and
' gyou23 draws into img3 through g3, as kakko does. The fonttype fields must be assigned before
' any gyou2 or gyou23 call. Printing sends img at full size, not the preview.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Text
Public Class Form37

    ''' <summary>
    ''' Counts the bytes the string needs in Shift_JIS. The layout routines compare this with the
    ''' character count: a single character giving 2 is a full-width glyph, which gets double width
    ''' and two columns.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is larger than its
    ''' length. A negative iLength makes Substring throw, and a null stTarget throws on .Length.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If ((iLength <= stTarget.Length)) Then
            Return stTarget.Substring(stTarget.Length - iLength)
        End If

        Return stTarget

    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength is larger than its
    ''' length. The same negative-length and null rules as sRight apply.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If ((iLength <= stTarget.Length)) Then
            Return stTarget.Substring(0, iLength)
        End If
        Return stTarget
    End Function

    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Preview bitmap shown in PictureBox1. Its 610 x 908 size keeps the page's 1300 x 1935
    ''' proportions at about 0.47 scale.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-size answer page. Cells start at x 0 and x 653, with rows 645 px apart. Every gyou2,
    ''' gyou3 and gkakko call draws here through g, and pd_PrintPage prints this bitmap.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Half-width scratch page that kakko and gyou23 draw into through g3, separate from the page
    ''' image.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)

    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Font pool. Form37_Load points fonttype1–3 at either the bold trio (fntb, fnttb, fntccb) or
    ''' the regular trio (fnt, fntt, fntcc), and gyou3 uses fntgb, fntgeb and fnttb directly.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntgb As New Font("ＭＳ 明朝", 16, FontStyle.Bold)

    Dim fntgeb As New Font("Times New Roman", 16, FontStyle.Bold Or FontStyle.Italic)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 9, FontStyle.Bold)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)

    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b draws every root overline, fraction bar, arc and the column divider.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)

    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)

    Dim rnd As New Random()


    ''' <summary>
    ''' Per problem k: index k holds the first text line's y inside its cell, k + 10 and k + 20 the
    ''' next lines, k + 30 the sub-item block and k + 40 the fourth line, as Form37_Load reads them.
    ''' </summary>
    Public moniti(100) As Integer  '問題文の位置
    ''' <summary>
    ''' Per problem k: entries k and k + 10 are the two sub-item lines, and k + 20 and k + 30 are
    ''' the two answer parts, joined with a comma in Form37_Load.
    ''' </summary>
    Public monkotas(100) As String '子の文章
    ''' <summary>
    ''' Only indices 1–100 are copied from Form35. For problem k, entries k, k + 10, k + 20 and k +
    ''' 30 are text lines, and k + 40 holds the brace flag.
    ''' </summary>
    Public mondai(121) As String '大問の文字列
    Public monnum As Integer
    ''' <summary>
    ''' fonttype1 is the main text font, fonttype2 the small digit font for exponents, and fonttype3
    ''' the italic letter font. All three stay Nothing until Form37_Load assigns them.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font

    ''' <summary>
    ''' Copied from Form35 for indexes 1–100 in Form37_Load.
    ''' </summary>
    Public za(100) As String


    ''' <summary>
    ''' Prints the page image. The print dialog picks the printer, then the page setup dialog edits
    ''' the same PrintDocument's settings. Printing starts only if both dialogs return OK, and the
    ''' dialogs and document are disposed on every path.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click


        Dim pds As New System.Drawing.Printing.PrintDocument()
        ' pd_PrintPage runs once per page during pds.Print(), on this same document.
        AddHandler pds.PrintPage, AddressOf pd_PrintPage

        Dim prd As New PrintDialog()
        prd.Document = pds

        Dim psd As New PageSetupDialog()
        psd.Document = pds
        'プリンタの余白値を追加する
        psd.PageSettings.Margins.Top = 150
        psd.PageSettings.Margins.Bottom = 150
        psd.PageSettings.Margins.Right = 150
        psd.PageSettings.Margins.Left = 150
        'ダイアログを表示する
        If prd.ShowDialog() = DialogResult.OK Then
            ' The setup dialog appears only after the printer is confirmed; cancelling either
            ' dialog skips printing.
            If psd.ShowDialog() = DialogResult.OK Then
                '印刷の開始
                pds.Print()
            End If
        End If
        psd.Dispose()
        prd.Dispose()
        pds.Dispose()


    End Sub
    ''' <summary>
    ''' Stretches the whole 1300 x 1935 page image into the margin rectangle, so the printed
    ''' proportions follow the paper's printable area, not img's. HasMorePages False ends the job
    ''' after this single page.
    ''' </summary>
    Private Sub pd_PrintPage(sender As Object,
    e As System.Drawing.Printing.PrintPageEventArgs)
        Dim rect As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(img, rect)
        e.HasMorePages = False

    End Sub

    ''' <summary>
    ''' Draws a tall opening brace into g3. The glyph is rendered into a 30 x 60 white scratch
    ''' bitmap, then stretched to 30 px wide and bai px tall, with its corner 10 px left of and 13
    ''' px above (xx, yy). Example: bai = 150 stretches the 60 px glyph by 2.5.
    ''' </summary>
    Public Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim ppp As New Bitmap(30, 60)
        Dim ggg As Graphics = Graphics.FromImage(ppp)

        ' The white background is drawn too, so the stretched patch blanks whatever lies under its
        ' 30 x bai rectangle.
        ggg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        ggg.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(ppp, xx - 10, yy - 13, 30, bai)
        ggg.Dispose()
        ppp.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace as kakko, drawn into the page image through g instead. Form37_Load calls it with
    ''' bai = 150 for a problem's brace flag and for the sub-item block.
    ''' </summary>
    Public Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim ppp As New Bitmap(30, 60)
        Dim ggg As Graphics = Graphics.FromImage(ppp)

        ggg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        ggg.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(ppp, xx - 10, yy - 13, 30, bai)
        ggg.Dispose()
        ppp.Dispose()
    End Sub
    ''' <summary>
    ''' Lays out one marked-up string on the page image from (xx, yy), wrapping by su. Single
    ''' markers draw exponents, brackets and ±; paired markers enclose roots, plain runs, arcs and
    ''' fractions. Form37_Load must set fonttype1–3 first, since DrawString rejects a null font.
    ''' </summary>
    Public Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        ' a is the pen's x offset within the current line in pixels, b the width used so far in
        ' half-width columns, and d the 40 px line pitch. e receives a at each wrap.
        Dim a, b, d, e As Integer
        d = 40
        ' Moves the block 12 px down, so numerators drawn at yy - 12 start at the caller's y.
        yy = 12 + yy

        ' Scratch bitmap for brackets. Each bracket glyph is drawn here at font size and then
        ' stretched from 100 to 200 px tall, so it can enclose a two-row fraction.
        Dim bkakko As New Bitmap(50, 100)
        Dim gkakko As Graphics = Graphics.FromImage(bkakko)
        ' Set by Þ and by the denominator roots ß and á, cleared by Ý. While set, plain
        ' denominator characters sit 4 px lower. Nothing resets it after a fraction, so it carries
        ' into later fractions of the same string.
        Dim flgrt As Boolean = False

        a = 0 : b = 0
        ' Runs once per character of the string as passed. Each pass removes the first character
        ' at its end. Markers that consume a whole run append spaces, so st never empties before
        ' the loop ends; Remove(0, 1) on an empty string would throw. Those spaces are later drawn
        ' as invisible plain characters.
        For i As Integer = 1 To st.Length

            ' Þ and Ý draw nothing and take no width or column; they only switch flgrt.
            If Strings.Left(st, 1) = "Þ" Then
                flgrt = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                flgrt = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + a, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then a += 22 Else a += 15
                b += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                ' Drawn from 12 px above the line and stretched to 200 px, so the bracket reaches
                ' down past a fraction's denominator row.
                g.DrawImage(bkakko, xx + a + 5, yy - 12, 50, 200)
                a += 11
                b += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(bkakko, xx + a + 3, yy - 12, 50, 200)
                a += 14 - 5 + 3
                b += 1

            ElseIf Strings.Left(st, 1) = "Ú" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(bkakko, xx + a + 5, yy - 12, 50, 200)
                a += 11
                b += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(bkakko, xx + a + 3, yy - 12, 50, 200)
                a += 14 - 5 + 3
                b += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                ' Root run &text&. After the opening & is removed, the text up to the next &
                ' becomes kill, and st is cut so the closing & comes first; the Remove at the end
                ' of the pass drops it. The closing & must be present: otherwise IndexOf gives -1
                ' and Strings.Left rejects the negative length.
                st = st.Remove(0, 1)
                st += "   "
                Dim n As Integer = 0
                Dim kill As String
                Dim suaa As String = ""
                n = st.IndexOf("&")
                kill = Strings.Left(st, n)
                ' kill.Length + 2 spaces, on top of the 3 added above, cover the characters this
                ' pass consumed beyond its own.
                For j As Integer = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g.DrawString("√", fonttype1, Brushes.Black, xx + a + 3, yy)
                g.DrawString(kill, fonttype1, Brushes.Black, xx + a + 3 + 19, yy)
                ' The root sign and gap take 24 px, then 16 px per character, and the overline
                ' covers only the radicand. Example: kill = "15" at a = 0 gives a = 56 and an
                ' overline from 24 to 56, 1 px below the line's top.
                a += kill.Length * 16 + 24
                b += kill.Length + 1
                g.DrawLine(pen1b, xx + a - kill.Length * 16, yy + 1, xx + a, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1)
                st += "   "

                Dim n As Integer = 0
                Dim kill As String = ""
                Dim suaa As String = ""
                n = st.IndexOf("@")
                kill = Strings.Left(st, n)
                For j As Integer = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g.DrawString(kill, fonttype1, Brushes.Black, xx + a + 3, yy)
                a += kill.Length * 16
                b += kill.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1)
                st += "   "
                Dim n As Integer = 0
                Dim kill As String = ""
                Dim suaa As String = ""
                n = st.IndexOf("¢")
                kill = Strings.Left(st, n)
                For j As Integer = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g.DrawString(kill, fonttype1, Brushes.Black, xx + a + 3, yy)
                a += kill.Length * 16
                b += kill.Length
                g.DrawArc(pen1b, xx + a - (kill.Length * 8) - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, xx + a + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + a + 3, yy + 8)
                a += 17
                b += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy - 12)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy - 12)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1)
                st += "  "
                Dim n As Integer
                Dim atama, shitya As String

                n = st.IndexOf("/")
                atama = Strings.Left(st, n)

                ' Drops the numerator and the slash, leaving the denominator at the front of st.
                st = st.Remove(0, n + 1)
                st += "                   　  "
                n = st.IndexOf("#")
                shitya = Strings.Left(st, n)
                ' Leaves the closing # first, for the end-of-pass Remove to drop.
                st = st.Remove(0, n)
                st += "                    　 "

                ' Every fraction gets a 2 px lead. A numerator of 0 prints as a lone 0, and a
                ' denominator of 1 drops the bar and prints only the numerator at 15 px per
                ' character.
                a += 2
                If atama = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + a, yy)
                    a += 15
                    b += 1
                ElseIf shitya = "1" Then
                    g.DrawString(atama, fonttype1, Brushes.Black, xx + a, yy)
                    a += atama.Length * 15
                    b += atama.ToString().Length
                Else
                    ' Denominator longer: the numerator is shifted right by ue, 7 px per character
                    ' of difference, and the bar follows the denominator. Example: 1 over 12 gives
                    ' ue = 7 and len = 31, a bar from a + 5 to a + 44, then a += 43 and b += 3.
                    If atama.ToString().Length < shitya.ToString().Length Then
                        Dim ue, jj, wri, c2, kai, juus, wesi As Integer
                        ue = (shitya.ToString().Length - atama.ToString().Length) * 7
                        jj = xx + a + 5
                        wri = 0 : c2 = 0 : kai = 0 : juus = 0 : wesi = 0
                        Dim hsa, hx As Integer

                        ' Numerator glyphs sit 12 px above the line, with jj as the running x. A √
                        ' records hsa, the x just after the sign, and hx, the character count from
                        ' the root to the end, for the overline drawn after the loop.
                        For j As Integer = 0 To atama.Length - 1
                            If atama.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, jj + ue, yy - 12)
                                c2 = jj + 15 + 5
                                jj += 15 + 2
                                wri = 6
                                juus = 2
                                hsa = jj
                                hx = atama.Length - atama.IndexOf("√")

                            ElseIf atama.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, jj + ue, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, jj + ue, yy - 4)
                                jj += 14

                            ElseIf atama.Substring(j, 1) = "^" Then
                                ' A ^ in the numerator draws a small 2, 4 px right, and advances
                                ' only 10 px. Letters sit 3 px higher than digits.
                                g.DrawString("2", fonttype2, Brushes.Black, jj + ue + 4, yy - 12)
                                jj += 10

                            ElseIf atama.Substring(j, 1) >= "a" And atama.Substring(j, 1) <= "z" Then
                                g.DrawString(atama.Substring(j, 1), fonttype3, Brushes.Black, jj + ue, yy - 12 - 5 + 2)
                                jj += 14
                            Else
                                g.DrawString(atama.Substring(j, 1), fonttype1, Brushes.Black, jj + ue, yy - 12)
                                jj += 14

                            End If
                            If wri = 6 Then
                                If atama.Substring(j, 1) = "+" Or atama.Substring(j, 1) = "-" Then
                                    wesi = jj + 5 - 14
                                End If
                            End If
                        Next

                        ' The overline starts just after the root sign and spans hx characters,
                        ' counted from the root to the end, at 15 px each less 7. It is drawn only
                        ' when the numerator holds a root.
                        If atama.IndexOf("√") >= 0 Then g.DrawLine(pen1b, hsa + ue, yy - 11, hsa + ue + 15 * hx - 7, yy - 11)


                        ' Denominator: one 15 px cell per character from a + 5, 23 px below the
                        ' numerator. ß and á draw a root whose overline, 10 or 25 px long, starts
                        ' 10 px into the next cell, and set flgrt so the following characters drop
                        ' 4 px.
                        For j As Integer = 0 To shitya.Length - 1
                            If shitya.Substring(j, 1) >= "a" And shitya.Substring(j, 1) <= "z" Then
                                g.DrawString(shitya.Substring(j, 1), fonttype3, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf shitya.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 12 + 2)
                            ElseIf shitya.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + 15 + 15 * (j + 1), 25 + yy - 9, xx + a + 15 + 15 * (j + 1) + 10, 25 + yy - 9)
                            ElseIf shitya.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + 15 + 15 * (j + 1), 25 + yy - 9, xx + a + 15 + 15 * (j + 1) + 25, 25 + yy - 9)
                            Else
                                If flgrt = False Then
                                    g.DrawString(shitya.Substring(j, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 12)
                                    g.DrawString(shitya.Substring(j, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(shitya.Substring(j, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next

                        Dim len As Integer = (shitya.ToString().Length * 13) + 5
                        ' The bar is 2 px below the numerator row and spans len + 8 px. b counts
                        ' the denominator plus one column.
                        g.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + len + 13, 25 + yy - 12)
                        a += len + 7 + 5
                        b += shitya.ToString().Length + 1

                    Else
                        ' Numerator as long or longer: the denominator is centered instead. It is
                        ' shifted by ue plus juus, the 2 px added when the numerator holds a root.
                        Dim ue, jj, wri, c2, kai, juus, wesi As Integer
                        ue = (atama.ToString().Length - shitya.ToString().Length) * 7
                        jj = xx + a + 5
                        wri = 0 : c2 = 0 : kai = 0 : juus = 0 : wesi = 0

                        For j As Integer = 0 To atama.Length - 1
                            If atama.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, jj, yy - 12)
                                c2 = jj + 15 + 5
                                jj += 15 + 2
                                wri = 6
                                juus = 2
                            ElseIf atama.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, jj, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, jj, yy - 4)
                                jj += 14
                            ElseIf atama.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, jj + 4, yy - 12)
                                jj += 10
                            ElseIf atama.Substring(j, 1) >= "a" And atama.Substring(j, 1) <= "z" Then
                                g.DrawString(atama.Substring(j, 1), fonttype3, Brushes.Black, jj, yy - 12 - 5)
                                jj += 14
                            Else
                                g.DrawString(atama.Substring(j, 1), fonttype1, Brushes.Black, jj, yy - 12)
                                jj += 14
                            End If
                            ' wesi follows each + or - after the root, so the last such sign wins.
                            If wri = 6 Then
                                If atama.Substring(j, 1) = "+" Or atama.Substring(j, 1) = "-" Then
                                    wesi = jj + 5 - 14
                                End If
                            End If
                        Next
                        ' The root overline runs from c2, just past the sign, to wesi when a sign
                        ' followed the root, or to kai, 5 px past the numerator. Example: √5+1
                        ' from jj = J gives c2 = J + 20, wesi = J + 36 and kai = J + 64, so the
                        ' line stops at J + 36, just into the +.
                        If wri = 6 Then
                            kai = jj + 5
                            If kai > wesi And wesi > 0 Then
                                g.DrawLine(pen1b, c2, yy - 11, wesi, yy - 11)
                            Else
                                g.DrawLine(pen1b, c2, yy - 11, kai, yy - 11)
                            End If
                        End If

                        For j As Integer = 0 To shitya.Length - 1
                            If shitya.Substring(j, 1) >= "a" And shitya.Substring(j, 1) <= "z" Then
                                g.DrawString(shitya.Substring(j, 1), fonttype3, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf shitya.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 12 + 2)
                            ElseIf shitya.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + 15 + ue + juus + 15 * (j + 1), 25 + yy - 9, xx + a + 15 + ue + juus + 15 * (j + 1) + 10, 25 + yy - 9)
                            ElseIf shitya.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + 15 + ue + juus + 15 * (j + 1), 25 + yy - 9, xx + a + 15 + ue + juus + 15 * (j + 1) + 25, 25 + yy - 9)
                            Else
                                If flgrt = False Then
                                    g.DrawString(shitya.Substring(j, 1), fonttype1, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(shitya.Substring(j, 1), fonttype1, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next

                        ' The bar follows the numerator at 14 px per character plus 5, lengthened
                        ' by wri, 6, when there is a root. Example: 12 over 5 gives len = 33, ue =
                        ' 7, a bar from a + 5 to a + 40, a += 40 and b += 3.
                        Dim len As Integer = (atama.ToString().Length * 14) + 5
                        g.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + len + 7 + wri, 25 + yy - 12)
                        a += len + 7 + 5 + wri - 5
                        b += atama.ToString().Length + 1
                    End If
                End If

            Else
                ' Any other character: a single Shift_JIS byte takes 14 px and one column, and a
                ' double byte takes 28 px and two columns, except ° at 12 px.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + a, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    a += 14
                    b += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        a += 12
                    Else
                        a += 28
                    End If
                    b += 2
                End If

            End If
            ' Wraps when the columns reach twice su or the width passes 27 px per su, with su
            ' counting full-width characters per line. Example: su = 20 wraps at 40 columns or
            ' beyond 540 px.
            If b >= su * 2 Or a > (27 * su) Then
                ' A comma or period due to open the next line is drawn at the end of this one
                ' instead. Appending a space and removing the current character lets the pass's
                ' final Remove drop the punctuation while st keeps its usual length.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + a, yy)
                    st += " "
                    st = st.Remove(0, 1)
                End If
                e = a
                b = 0
                ' The next line starts 40 px lower, with a and b back at the left edge xx.
                yy += d
                a = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' Only the scratch bracket bitmap is disposed; g and img stay alive for the preview and
        ' printing.
        gkakko.Dispose()
        bkakko.Dispose()
    End Sub


    ''' <summary>
    ''' Same parser as gyou2, drawn into the page image, but on a 30 px line pitch with the bold
    ''' fonts fntgb, fntgeb and fnttb and the narrower spacings set below. It also draws ¡ as a
    ''' small 4, and brackets stretch to 210 px.
    ''' </summary>
    Public Sub gyou3(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim a, b, d, e As Integer
        d = 30
        yy = 12 + yy
        Dim bkakko As New Bitmap(50, 100)
        Dim gkakko As Graphics = Graphics.FromImage(bkakko)
        Dim flgrt As Boolean = False
        Dim fonta As Font = fntgb
        Dim fonte As Font = fntgeb
        Dim fontt As Font = fnttb
        Dim racha, raceh, rachc, rachki As Integer
        ' racha and raceh are letter widths (m or w, and others), rachc the single-byte character
        ' width and closing-bracket step, and rachki the double-byte width.
        racha = 16 : raceh = 12 : rachc = 10 : rachki = 20
        Dim ugt, jst As Integer
        ' ugt lowers letters 6 px, and jst is the per-character width of @ runs.
        ugt = 6 : jst = 12
        Dim bik, rki As Integer
        ' bik is the advance after a small exponent digit, and rki the advance after an opening
        ' bracket.
        bik = 8 : rki = 7
        a = 0 : b = 0
        For i As Integer = 1 To st.Length

            If Strings.Left(st, 1) = "Þ" Then
                flgrt = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                flgrt = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then

                g.DrawString(Strings.Left(st, 1), fonte, Brushes.Black, xx + a, yy - 6 + ugt)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then a += racha Else a += raceh
                b += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fontt, Brushes.Black, xx + a + 3, yy)
                a += bik
                b += 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fontt, Brushes.Black, xx + a + 3, yy)
                a += bik
                b += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("(", fonta, Brushes.Black, -7, 0)
                g.DrawImage(bkakko, xx + a + 5, yy - 12, 50, 210)
                a += rki
                b += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString(")", fonta, Brushes.Black, -4, 0)
                g.DrawImage(bkakko, xx + a + 3, yy - 12, 50, 210)
                a += rachc - 5 + 3
                b += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("{", fonta, Brushes.Black, -7, 0)
                g.DrawImage(bkakko, xx + a + 5, yy - 12, 50, 210)
                a += rki
                b += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("}", fonta, Brushes.Black, -4, 0)
                g.DrawImage(bkakko, xx + a + 3, yy - 12, 50, 210)
                a += rachc - 5 + 3
                b += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1)
                st += "   "
                Dim n As Integer = 0
                Dim kill As String
                Dim suaa As String = ""
                n = st.IndexOf("&")
                kill = Strings.Left(st, n)
                For j = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g.DrawString("√", fonta, Brushes.Black, xx + a + 3, yy - 1)
                g.DrawString(kill, fonta, Brushes.Black, xx + a + 3 + 12, yy + 1)
                ' Root run with a 12 px sign gap and 13 px per character. Example: kill = "15" at
                ' a = 0 gives a = 43 and an overline from 17 to 43, level with the line top.
                a += kill.Length * 13 + 17
                b += kill.Length + 1
                g.DrawLine(pen1b, xx + a - kill.Length * 13 - 0, yy + 0, xx + a, yy + 0)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1)
                st += "   "
                Dim n As Integer = 0
                Dim kill As String = ""
                Dim suaa As String = ""
                n = st.IndexOf("@")
                kill = Strings.Left(st, n)
                For j = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g.DrawString(kill, fonta, Brushes.Black, xx + a + 3, yy)
                a += kill.Length * jst
                b += kill.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1)
                st += "   "
                Dim n As Integer = 0
                Dim kill As String = ""
                Dim suaa As String = ""
                n = st.IndexOf("¢")
                kill = Strings.Left(st, n)
                For j = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g.DrawString(kill, fonta, Brushes.Black, xx + a + 3, yy)
                ' Arc runs still use 16 px per character, not jst, so the arc's position matches
                ' gyou2.
                a += kill.Length * 16
                b += kill.Length
                g.DrawArc(pen1b, xx + a - (kill.Length * 8) - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonta, Brushes.Black, xx + a + 3, yy - 2)
                g.DrawString("-", fonta, Brushes.Black, xx + a + 3, yy + 8)
                a += 17
                b += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fontt, Brushes.Black, xx + a + 3, yy)
                a += bik
                b += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fontt, Brushes.Black, xx + a + 3, yy - 12)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fontt, Brushes.Black, xx + a + 3, yy - 12)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1)
                st += "  "
                Dim n As Integer
                Dim atama, shitya As String

                n = st.IndexOf("/")
                atama = Strings.Left(st, n)

                st = st.Remove(0, n + 1)
                st += "                   　  "
                n = st.IndexOf("#")
                shitya = Strings.Left(st, n)
                st = st.Remove(0, n)
                st += "                    　 "

                a += 2
                If atama = "0" Then
                    g.DrawString("0", fonta, Brushes.Black, xx + a, yy)
                    a += raceh
                    b += 1
                ElseIf shitya = "1" Then
                    g.DrawString(atama, fonta, Brushes.Black, xx + a, yy)
                    a += atama.Length * raceh
                    b += atama.ToString().Length
                Else
                    ' Denominator longer: ue still uses 7 px per character of difference, while
                    ' cells are raceh, 12 px, wide. The bar grows 9 px per denominator character
                    ' plus 5 and sits at yy + 9.
                    If atama.ToString().Length < shitya.ToString().Length Then
                        Dim ue, jj, wri, c2, kai, juus, wesi As Integer
                        ue = (shitya.ToString().Length - atama.ToString().Length) * 7
                        jj = xx + a + 5
                        wri = 0 : c2 = 0 : kai = 0 : juus = 0 : wesi = 0
                        Dim hsa, hx As Integer


                        For j As Integer = 0 To atama.Length - 1
                            If atama.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonta, Brushes.Black, jj + ue, yy - 12)
                                c2 = jj + raceh + 5
                                jj += raceh + 2
                                wri = 6
                                juus = 2
                                hsa = jj
                                hx = atama.Length - atama.IndexOf("√")

                            ElseIf atama.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonta, Brushes.Black, jj + ue, yy - rachc)
                                g.DrawString("-", fonta, Brushes.Black, jj + ue, yy - 4)
                                jj += rachc

                            ElseIf atama.Substring(j, 1) = "^" Then
                                g.DrawString("2", fontt, Brushes.Black, jj + ue + 4, yy - 12)
                                jj += 10

                            ElseIf atama.Substring(j, 1) >= "a" And atama.Substring(j, 1) <= "z" Then
                                g.DrawString(atama.Substring(j, 1), fonte, Brushes.Black, jj + ue, yy - 12 - 5 + ugt)
                                jj += rachc
                            Else
                                g.DrawString(atama.Substring(j, 1), fonta, Brushes.Black, jj + ue, yy - 12)
                                jj += rachc
                            End If
                            If wri = 6 Then
                                If atama.Substring(j, 1) = "+" Or atama.Substring(j, 1) = "-" Then
                                    wesi = jj + 5 - rachc
                                End If
                            End If
                        Next

                        ' The overline spans hx cells of raceh px less 7, 2 px higher than in
                        ' gyou2.
                        If atama.IndexOf("√") >= 0 Then g.DrawLine(pen1b, hsa + ue, yy - 13, hsa + ue + raceh * hx - 7, yy - 13)

                        For j As Integer = 0 To shitya.Length - 1
                            If shitya.Substring(j, 1) >= "a" And shitya.Substring(j, 1) <= "z" Then
                                g.DrawString(shitya.Substring(j, 1), fonte, Brushes.Black, xx + a + 5 + raceh * j, 23 + yy - 12 - 5 + ugt)
                            ElseIf shitya.Substring(j, 1) = "^" Then
                                g.DrawString("2", fontt, Brushes.Black, xx + a + 5 + raceh * j, 23 + yy - 12 + 2)
                            ElseIf shitya.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonta, Brushes.Black, xx + a + 5 + raceh * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + raceh + raceh * (j + 1), 25 + yy - 9, xx + a + raceh + raceh * (j + 1) + 10, 25 + yy - 9)
                            ElseIf shitya.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonta, Brushes.Black, xx + a + 5 + raceh * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + raceh + raceh * (j + 1), 25 + yy - 9, xx + a + raceh + raceh * (j + 1) + 25, 25 + yy - 9)
                            Else
                                If flgrt = False Then
                                    g.DrawString(shitya.Substring(j, 1), fonta, Brushes.Black, xx + a + 5 + raceh * j, 23 + yy - 10)
                                Else
                                    g.DrawString(shitya.Substring(j, 1), fonta, Brushes.Black, xx + a + 5 + raceh * j, 23 + yy - 8)
                                End If

                            End If
                        Next

                        Dim len As Integer = (shitya.ToString().Length * (raceh - 3)) + 5
                        g.DrawLine(pen1b, xx + a + 5, 25 + yy - 16, xx + a + len + 13, 25 + yy - 16)
                        a += len + 7 + 5
                        b += shitya.ToString().Length + 1

                    Else
                        Dim ue, jj, wri, c2, kai, juus, wesi As Integer
                        ' Numerator longer: the denominator shift uses 3 px per character of
                        ' difference, not 7.
                        ue = (atama.ToString().Length - shitya.ToString().Length) * 3
                        jj = xx + a + 5
                        wri = 0 : c2 = 0 : kai = 0 : juus = 0 : wesi = 0

                        For j As Integer = 0 To atama.Length - 1
                            If atama.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonta, Brushes.Black, jj, yy - 14)
                                c2 = jj + raceh + 5
                                jj += raceh + 2
                                wri = 6
                                juus = 2
                            ElseIf atama.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonta, Brushes.Black, jj, yy - rachc)
                                g.DrawString("-", fonta, Brushes.Black, jj, yy - 4)
                                jj += rachc
                            ElseIf atama.Substring(j, 1) = "^" Then
                                g.DrawString("2", fontt, Brushes.Black, jj + 4, yy - 12)
                                jj += 10
                            ElseIf atama.Substring(j, 1) >= "a" And atama.Substring(j, 1) <= "z" Then
                                g.DrawString(atama.Substring(j, 1), fonte, Brushes.Black, jj, yy - 12 - 5 + ugt)
                                jj += rachc
                            Else
                                g.DrawString(atama.Substring(j, 1), fonta, Brushes.Black, jj, yy - 12)
                                jj += rachc
                            End If
                            If wri = 6 Then
                                If atama.Substring(j, 1) = "+" Or atama.Substring(j, 1) = "-" Then
                                    wesi = jj + 5 - rachc
                                End If
                            End If
                        Next
                        If wri = 6 Then
                            kai = jj + 5
                            If kai > wesi And wesi > 0 Then
                                g.DrawLine(pen1b, c2, yy - 13, wesi, yy - 13)
                            Else
                                g.DrawLine(pen1b, c2, yy - 13, kai, yy - 13)
                            End If
                        End If

                        For j As Integer = 0 To shitya.Length - 1
                            If shitya.Substring(j, 1) >= "a" And shitya.Substring(j, 1) <= "z" Then
                                g.DrawString(shitya.Substring(j, 1), fonte, Brushes.Black, xx + a + 5 + ue + juus + raceh * j, 23 + yy - 12 - 5 + ugt)
                            ElseIf shitya.Substring(j, 1) = "^" Then
                                g.DrawString("2", fontt, Brushes.Black, xx + a + 5 + ue + juus + raceh * j, 23 + yy - 12 + 2)
                            ElseIf shitya.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonta, Brushes.Black, xx + a + 5 + ue + juus + raceh * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + raceh + ue + juus + raceh * (j + 1), 25 + yy - 9, xx + a + raceh + ue + juus + raceh * (j + 1) + 10, 25 + yy - 9)
                            ElseIf shitya.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonta, Brushes.Black, xx + a + 5 + ue + juus + raceh * j, 23 + yy - 8)
                                flgrt = True
                                g.DrawLine(pen1b, xx + a + raceh + ue + juus + raceh * (j + 1), 25 + yy - 9, xx + a + raceh + ue + juus + raceh * (j + 1) + 25, 25 + yy - 9)
                            Else
                                If flgrt = False Then
                                    g.DrawString(shitya.Substring(j, 1), fonta, Brushes.Black, xx + a + 5 + ue + juus + raceh * j, 23 + yy - 12)
                                Else
                                    g.DrawString(shitya.Substring(j, 1), fonta, Brushes.Black, xx + a + 5 + ue + juus + raceh * j, 23 + yy - 8)
                                End If
                            End If
                        Next

                        ' The bar follows the numerator at rachc, 10 px per character, plus 5, and
                        ' lengthens by 6 for a root.
                        Dim len As Integer = (atama.ToString().Length * rachc) + 5
                        g.DrawLine(pen1b, xx + a + 5, 25 + yy - 16, xx + a + len + 7 + wri, 25 + yy - 16)
                        a += len + 7 + 5 + wri - 5
                        b += atama.ToString().Length + 1
                    End If
                End If

            Else
                g.DrawString(Strings.Left(st, 1), fonta, Brushes.Black, xx + a, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    a += rachc
                    b += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        a += 12
                    Else
                        a += rachki
                    End If
                    b += 2
                End If

            End If

            If b >= su * 2 Or a > (27 * su) Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonta, Brushes.Black, xx + a, yy)
                    st += " "
                    st = st.Remove(0, 1)
                End If
                e = a
                b = 0
                yy += d
                a = 0
            End If
            st = st.Remove(0, 1)
        Next
        gkakko.Dispose()
        bkakko.Dispose()

    End Sub

    ''' <summary>
    ''' Same layout as gyou2 at a 40 px pitch, drawn into img3 through g3. It has no Þ, Ý, ß or á
    ''' handling, so those characters fall to the plain-character branch, and letters are tested as
    ''' a to z.
    ''' </summary>
    Public Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim a, b, d, e As Integer
        d = 40
        yy = 12 + yy
        Dim bkakko As New Bitmap(50, 100)
        Dim gkakko As Graphics = Graphics.FromImage(bkakko)
        a = 0 : b = 0
        For i As Integer = 1 To st.Length
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + a, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then a += 22 Else a += 15
                b += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(bkakko, xx + a + 5, yy - 12, 50, 200)
                a += 11
                b += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(bkakko, xx + a + 3, yy - 12, 50, 200)
                a += 14 - 5 + 3
                b += 1

            ElseIf Strings.Left(st, 1) = "Ú" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(bkakko, xx + a + 5, yy - 12, 50, 200)
                a += 11
                b += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gkakko.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkakko.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(bkakko, xx + a + 3, yy - 12, 50, 200)
                a += 14 - 5 + 3
                b += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1)
                st += "   "
                Dim n As Integer = 0
                Dim kill As String
                Dim suaa As String = ""
                n = st.IndexOf("&")
                ' As in gyou2, the closing & must be present, or Strings.Left rejects IndexOf's
                ' -1.
                kill = Strings.Left(st, n)
                For j = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g3.DrawString("√", fonttype1, Brushes.Black, xx + a + 3, yy)
                g3.DrawString(kill, fonttype1, Brushes.Black, xx + a + 3 + 19, yy)
                a += kill.Length * 16 + 24
                b += kill.Length + 1
                g3.DrawLine(pen1b, xx + a - kill.Length * 16, yy + 1, xx + a, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1)
                st += "   "

                Dim n As Integer = 0
                Dim kill As String = ""
                Dim suaa As String = ""
                n = st.IndexOf("@")
                kill = Strings.Left(st, n)
                For j = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g3.DrawString(kill, fonttype1, Brushes.Black, xx + a + 3, yy)
                a += kill.Length * 16
                b += kill.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1)
                st += "   "
                Dim n As Integer = 0
                Dim kill As String = ""
                Dim suaa As String = ""
                n = st.IndexOf("¢")
                kill = Strings.Left(st, n)
                For j = 1 To kill.Length + 2
                    suaa += " "
                Next
                st = st.Remove(0, n)
                st += suaa
                g3.DrawString(kill, fonttype1, Brushes.Black, xx + a + 3, yy)
                a += kill.Length * 16
                b += kill.Length
                g3.DrawArc(pen1b, xx + a - (kill.Length * 8) - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + a + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + a + 3, yy + 8)
                a += 17
                b += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy - 12)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy - 12)
                a += 12
                b += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1)
                st += "  "
                Dim n As Integer
                Dim atama, shitya As String

                n = st.IndexOf("/")
                atama = Strings.Left(st, n)

                st = st.Remove(0, n + 1)
                st += "                   　  "
                n = st.IndexOf("#")
                shitya = Strings.Left(st, n)
                st = st.Remove(0, n)
                st += "                    　 "

                a += 2
                If atama = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + a, yy)
                    a += 15
                    b += 1
                ElseIf shitya = "1" Then
                    g3.DrawString(atama, fonttype1, Brushes.Black, xx + a, yy)
                    a += atama.Length * 15
                    b += atama.ToString().Length
                Else
                    If atama.ToString().Length < shitya.ToString().Length Then
                        Dim ue, jj, wri, c2, kai, juus, wesi As Integer
                        ue = (shitya.ToString().Length - atama.ToString().Length) * 7
                        jj = xx + a + 5
                        wri = 0 : c2 = 0 : kai = 0 : juus = 0 : wesi = 0


                        For j As Integer = 0 To atama.Length - 1
                            If atama.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, jj + ue, yy - 12)
                                c2 = jj + 15 + 5
                                jj += 15 + 2
                                wri = 6
                                juus = 2
                            ElseIf atama.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, jj + ue, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, jj + ue, yy - 4)
                                jj += 14

                            ElseIf atama.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, jj + ue + 4, yy - 12)
                                jj += 10

                            ElseIf atama.Substring(j, 1) >= "a" And atama.Substring(j, 1) <= "z" Then
                                g3.DrawString(atama.Substring(j, 1), fonttype3, Brushes.Black, jj + ue, yy - 12 - 5 + 2)
                                jj += 14
                            Else
                                g3.DrawString(atama.Substring(j, 1), fonttype1, Brushes.Black, jj + ue, yy - 12)
                                jj += 14

                            End If
                            If wri = 6 Then
                                If atama.Substring(j, 1) = "+" Or atama.Substring(j, 1) = "-" Then
                                    wesi = jj + 5 - 14
                                End If
                            End If
                        Next
                        ' In this branch the overline runs from c2 to wesi or kai, shifted by ue
                        ' to follow the centered numerator.
                        If wri = 6 Then
                            kai = jj + 5
                            If kai > wesi And wesi > 0 Then
                                g3.DrawLine(pen1b, c2 + ue, yy - 11, wesi + ue, yy - 11)
                            Else
                                g3.DrawLine(pen1b, c2 + ue, yy - 11, kai + ue, yy - 11)
                            End If
                        End If

                        For j As Integer = 0 To shitya.Length - 1
                            If shitya.Substring(j, 1) >= "a" And shitya.Substring(j, 1) <= "z" Then
                                g3.DrawString(shitya.Substring(j, 1), fonttype3, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf shitya.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(shitya.Substring(j, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * j, 23 + yy - 12)
                            End If
                        Next

                        Dim len As Integer = (shitya.ToString().Length * 13) + 5
                        g3.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + len + 13, 25 + yy - 12)
                        a += len + 7 + 5
                        b += shitya.ToString().Length + 1

                    Else
                        Dim ue, jj, wri, c2, kai, juus, wesi As Integer
                        ue = (atama.ToString().Length - shitya.ToString().Length) * 7
                        jj = xx + a + 5
                        wri = 0 : c2 = 0 : kai = 0 : juus = 0 : wesi = 0

                        For j As Integer = 0 To atama.Length - 1
                            If atama.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, jj, yy - 12)
                                c2 = jj + 15 + 5
                                jj += 15 + 2
                                wri = 6
                                juus = 2
                            ElseIf atama.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, jj, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, jj, yy - 4)
                                jj += 14
                            ElseIf atama.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, jj + 4, yy - 12)
                                jj += 10
                            ElseIf atama.Substring(j, 1) >= "a" And atama.Substring(j, 1) <= "z" Then
                                g3.DrawString(atama.Substring(j, 1), fonttype3, Brushes.Black, jj, yy - 12 - 5 + 2)
                                jj += 14
                            Else
                                g3.DrawString(atama.Substring(j, 1), fonttype1, Brushes.Black, jj, yy - 12)
                                jj += 14
                            End If
                            If wri = 6 Then
                                If atama.Substring(j, 1) = "+" Or atama.Substring(j, 1) = "-" Then
                                    wesi = jj + 5 - 14
                                End If
                            End If
                        Next
                        If wri = 6 Then
                            kai = jj + 5
                            If kai > wesi And wesi > 0 Then
                                g3.DrawLine(pen1b, c2, yy - 11, wesi, yy - 11)
                            Else
                                g3.DrawLine(pen1b, c2, yy - 11, kai, yy - 11)
                            End If
                        End If

                        For j As Integer = 0 To shitya.Length - 1
                            If shitya.Substring(j, 1) >= "a" And shitya.Substring(j, 1) <= "z" Then
                                g3.DrawString(shitya.Substring(j, 1), fonttype3, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf shitya.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(shitya.Substring(j, 1), fonttype1, Brushes.Black, xx + a + 5 + ue + juus + 15 * j, 23 + yy - 12)
                            End If
                        Next

                        Dim len As Integer = (atama.ToString().Length * 14) + 5
                        g3.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + len + 7 + wri, 25 + yy - 12)
                        a += len + 7 + 5 + wri - 5
                        b += atama.ToString().Length + 1
                    End If
                End If

            Else
                ' Plain characters use the same Shift_JIS width rule as gyou2: 14 px for one byte,
                ' 28 for two, 12 for °.
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + a, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    a += 14
                    b += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        a += 12
                    Else
                        a += 28
                    End If
                    b += 2
                End If

            End If
            If b >= su * 2 Or a > (27 * su) Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + a, yy)
                    st += " "
                    st = st.Remove(0, 1)
                End If
                e = a
                b = 0
                yy += d
                a = 0
            End If
            st = st.Remove(0, 1)
        Next
        gkakko.Dispose()
        bkakko.Dispose()
    End Sub

    ''' <summary>
    ''' Asks first, then puts PictureBox1's image on the clipboard. After Form37_Load that image is
    ''' the scaled preview canvas, not the full-size page.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim ret As System.Windows.Forms.DialogResult
        ret = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        If ret = System.Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If .Image IsNot Nothing Then

                    ' Passing True keeps the image on the clipboard after the program exits.
                    Clipboard.SetDataObject(.Image, True)

                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Builds the whole page each time the form loads. It reads Form35's default instance, so
    ''' Form35's arrays must be filled before this form is shown.
    ''' </summary>
    Private Sub Form37_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' RadioButton1 on Form35 selects the bold font set. These fields must be set before any
        ' gyou2 call.
        If Form35.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        Dim xx, yy As Integer

        ' Copies indexes 1–100 only. Form35's moniti and mondai run past 100, so their higher
        ' entries are not carried over.
        For i As Integer = 1 To 100
            moniti(i) = Form35.moniti(i)
            monkotas(i) = Form35.monkotas(i)
            za(i) = Form35.za(i)
        Next
        For i As Integer = 1 To 100
            mondai(i) = Form35.mondai(i)
        Next


        ' The page is cleared to white first: a new Bitmap starts transparent, and printing sends
        ' img as it is.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        monnum = Form35.monnum
        ' Cell origins: k = 1–3 go down the left column at x 0, and 4–6 down the right at x 653,
        ' each 645 px tall.
        For k As Integer = 1 To 6
            Select Case k
                Case 1 : xx = 0 : yy = 0
                Case 2 : xx = 0 : yy = 645
                Case 3 : xx = 0 : yy = 1290
                Case 4 : xx = 653 : yy = 0
                Case 5 : xx = 653 : yy = 645
                Case 6 : xx = 653 : yy = 1290
            End Select

            ' The problem number is drawn in full-width digits from StrConv, 13 px below the first
            ' line's y.
            g.DrawString(StrConv(k.ToString(), VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + xx, moniti(k) + 13 + yy)


            ' The text "kakko" in mondai(k + 40) asks for a 150 px brace at x 200 of the cell.
            If mondai(k + 40) = "kakko" Then gkakko(200 + xx, 10 + yy, 150)
            gyou2(20 + xx, moniti(k) + yy, mondai(k), 20)
            If mondai(k + 10) <> "" And moniti(k + 10) <> 0 Then gyou2(20 + xx, moniti(k + 10) + yy, mondai(k + 10), 20)
            If mondai(k + 20) <> "" And moniti(k + 20) <> 0 Then gyou2(20 + xx, moniti(k + 20) + yy, mondai(k + 20), 20)
            If mondai(k + 30) <> "" And moniti(k + 40) <> 0 Then gyou2(20 + xx, moniti(k + 40) + yy, mondai(k + 30), 20)
            If mondai(k).Length < 230 Then
                gkakko(7 + xx + 50, moniti(k + 30) + yy + 13, 150)
                gyou2(20 + xx + 50, moniti(k + 30) + yy, monkotas(k), 18)
                gyou2(20 + xx + 50, moniti(k + 30) + yy + 60, monkotas(k + 10), 18)
            Else

            End If
            ' Every cell has its answer label at y 590. The answer text, the two parts joined by a
            ' comma, appears only when mondai(k + 20) is non-empty.
            gyou2(100 + xx, 590 + yy, "答え．", 18)
            If mondai(k + 20) <> "" Then
                gyou2(170 + xx, 590 + yy, monkotas(k + 20) + "," + monkotas(k + 30), 18)
            End If

        Next

        '区切り線
        g.DrawLine(pen1b, 650, 50, 650, 910 + 1000)
        ' Scales the page by about 0.47 on both axes (610/1300 and 908/1935) into the preview, so
        ' the on-screen sheet keeps the page's proportions.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas

    End Sub

End Class
