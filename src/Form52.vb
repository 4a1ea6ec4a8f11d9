''' <summary>
''' Lays out a printable sheet of six math problems, taken from Form51's arrays, on one 1300×1935
''' bitmap (img), then shows a scaled copy, prints it, or copies the preview to the clipboard.
''' Form52_Load picks the fonts and copies the per-problem arrays. For each grid cell it calls gyou2
''' or gyou3, which read a marked-up string one character per loop pass and draw text, small digits,
''' roots, brackets and stacked fractions through the shared Graphics g. Those routines rely on the
''' fonttype fields and pen1b, so Load must set the fonts before any drawing. Button1 prints
''' whatever img holds at that moment, and clicking PictureBox1 copies the 610×908 preview.
''' </summary>
Public Class Form52
    Private memoryImage As Bitmap
    ''' <summary>
    ''' Counts bytes in Shift_JIS, where half-width ASCII takes 1 byte and full-width characters
    ''' take 2. The layout routines compare this with the character count to tell a narrow glyph
    ''' from a wide one.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is longer. For
    ''' example, sRight("abcde", 2) gives "de" and sRight("ab", 5) gives "ab". A negative iLength
    ''' gives Substring a start past the end, so it throws.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' When iLength equals the length, this test fails and Substring(0) still returns the whole
        ' string.
        If iLength > stTarget.Length Then
            Return stTarget
        Else
            Return stTarget.Substring(stTarget.Length - iLength)
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter, so
    ''' sLeft("abcde", 2) is "ab". A negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            Return stTarget
        Else
            Return stTarget.Substring(0, iLength)
        End If
    End Function
    ''' <summary>
    ''' One PrintDocument is shared by both dialogs, so the printer chosen in the print dialog and
    ''' the margins from page setup apply to the same job. Print runs only when both dialogs return
    ''' OK, in that order. Cancelling either one skips printing.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd As New System.Drawing.Printing.PrintDocument()
        ' pd_PrintPage does all the drawing for the job; Print raises it once per page.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        Dim prDialog As New PrintDialog()
        prDialog.Document = pd
        Dim prSetDialog As New PageSetupDialog()
        prSetDialog.Document = pd
        ' Margins are in hundredths of an inch, so 150 gives 1.5-inch margins on all sides. They
        ' are set before the dialog opens, so it shows them as its starting values, and
        ' e.MarginBounds in pd_PrintPage is derived from them.
        prSetDialog.PageSettings.Margins.Top = 150
        prSetDialog.PageSettings.Margins.Bottom = 150
        prSetDialog.PageSettings.Margins.Right = 150
        prSetDialog.PageSettings.Margins.Left = 150
        If prDialog.ShowDialog() = DialogResult.OK Then
            If prSetDialog.ShowDialog() = DialogResult.OK Then
                pd.Print()
            End If
        End If
        ' No return exists between creating the objects and here, so all three are disposed on
        ' every path, cancel included.
        prSetDialog.Dispose()
        prDialog.Dispose()
        pd.Dispose()

    End Sub
    ''' <summary>
    ''' Draws the whole problem sheet into the page's margin rectangle.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim rect As Rectangle
        rect = e.MarginBounds
        ' DrawImage with a rectangle stretches img to fill it exactly, so the 1300×1935 sheet
        ' keeps its proportions only if the margin area has the same aspect ratio.
        e.Graphics.DrawImage(img, rect)
        '印刷するページがまだある場合
        e.HasMorePages = False
        '例として1ページだけ印刷する
    End Sub

    ''' <summary>
    ''' Preview target: 610×908 is img scaled by the same factor both ways (610/1300 ≈ 908/1935 ≈
    ''' 0.469), so the preview keeps the sheet's shape. Form52_Load draws into it through gc and
    ''' assigns it to PictureBox1.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' img is the full page at 1300×1935: two columns 653 px apart and three rows of 645 px (3 ×
    ''' 645 = 1935). All sheet text is drawn here through g.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    ''' <summary>
    ''' g is the surface that gyou2, gyou3, gkakko and Form52_Load draw on. It persists for the
    ''' form's life, and Load clears it with a white fill before drawing.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    ''' <summary>
    ''' gyou2, gyou3 and gyou23 each declare a local g2 that hides this field. Their bracket drawing
    ''' goes to their own scratch tile, not to img2.
    ''' </summary>
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' img3, 300×600, receives everything kakko and gyou23 draw, through g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    ''' <summary>
    ''' Font sets for the layout routines. Form52_Load assigns either fntb/fnttb/fntccb or
    ''' fnt/fntt/fntcc to fonttype1–3. gyou3 always uses fntgb, fntgeb and fnttb, whatever that
    ''' choice. fnt also draws each problem number.
    ''' </summary>
    Private fntcm As New Font("Times New Roman", 23)
    Private fnts As New Font("ＭＳ Ｐ明朝", 16)
    Private fnt As New Font("ＭＳ 明朝", 20)
    Private fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Private fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Private fntc As New Font("Times New Roman", 26)
    Private fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Private fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Private fntgb As New Font("ＭＳ 明朝", 18, FontStyle.Bold)
    Private fntgeb As New Font("Times New Roman", 18, FontStyle.Bold Or FontStyle.Italic)
    Private fnttb As New Font("ＭＳ Ｐゴシック", 9, FontStyle.Bold)
    Private fntg As New Font("ＭＳ 明朝", 16)
    Private fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Private fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Private fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Private fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Private fntt As New Font("ＭＳ Ｐゴシック", 12)
    Private fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws every line in this file: root overlines, fraction bars, the arc over ¢ text, and
    ''' the divider between the columns.
    ''' </summary>
    Private pen1b As New Pen(Color.Black, 1)
    Private pen2b As New Pen(Color.Black, 2)
    Private pen3b As New Pen(Color.Black, 3)
    Private pen4b As New Pen(Color.Black, 4)
    Private hpen As New Pen(Color.Black, 1)
    Private npen As New Pen(Color.Black, 1)
    Private pen1r As New Pen(Color.Red, 1)

    Private rnd As New System.Random()
    ''' <summary>
    ''' Per-problem arrays copied from Form51 and read from index 1; index 0 is never read here.
    ''' Form52_Load shows which offset holds what.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' mondai holds the problem texts. Form52_Load reads offsets 1–6 for the main text, +10, +20
    ''' and +30 for extra lines, and +40 for the brace flag. It copies only entries 1 to 100, so
    ''' 101–121 stay Nothing.
    ''' </summary>
    Public monkotas(100) As String
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' Draws a stretched "{" onto g3. The glyph is rendered into a 30×60 white tile, and the tile
    ''' is scaled to 30 wide and bai tall with its top-left at (xx−10, yy−13), so bai sets the brace
    ''' height directly. With bai 150, the 60-px tile is stretched 2.5 times vertically. The white
    ''' fill also hides whatever lies under the tile.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img1 As Bitmap = New Bitmap(30, 60)
        Dim g1 As Graphics = Graphics.FromImage(img1)
        g1.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g1.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img1, xx - 10, yy - 13, 30, bai)
        g1.Dispose()
        img1.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko but draws onto the main sheet g. Form52_Load calls it with bai 150 when a
    ''' problem's +40 entry is "kakko".
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img1 As Bitmap = New Bitmap(30, 60)
        Dim g1 As Graphics = Graphics.FromImage(img1)
        g1.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g1.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img1, xx - 10, yy - 13, 30, bai)
        g1.Dispose()
        img1.Dispose()
    End Sub
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim w As Integer, m As Integer, b As Integer, i As Integer
        Dim j As Integer, k As Integer, l As Integer, x As Integer
        Dim n As Integer, o As Integer
        Dim idx As Integer, e As Integer, gyoukan As Integer
        Dim X1 As Integer, X2 As Integer
        Dim p As String
        Dim q As String
        Dim r As String
        Dim s As String
        ' imres is a 50×100 scratch tile for bracket glyphs. It is drawn at 50×200, twice its
        ' height, so the bracket spans both rows of a fraction.
        Dim imres As Bitmap = New Bitmap(50, 100)
        Dim g2 As Graphics = Graphics.FromImage(imres)
        ' ryark moves plain denominator characters down 4 px (yy−8 instead of yy−12). Markers Þ
        ' and Ý switch it on and off, and the ß and á denominator roots switch it on for the rest
        ' of the call.
        Dim ryark As Boolean = False

        gyoukan = 40

        ' The 12 px shift puts fraction numerators, drawn at yy−12, on the y passed in, with the
        ' plain text row 12 px below.
        yy = 12 + yy
        b = 0
        i = 0

        ' An empty st runs no passes and draws nothing; a Nothing st would throw when Length is
        ' read.
        For j = 1 To st.Length
            ' Þ and Ý draw nothing and take no width; they only toggle ryark.
            If Strings.Left(st, 1) = "Þ" Then
                ryark = True

            ElseIf Strings.Left(st, 1) = "Ý" Then

                ryark = False

            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, j) < "{" Then

                ' Lowercase letters use the italic fonttype3 and sit 4 px higher than plain text
                ' (yy−4). m and w advance 22 px, other letters 15.
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + b, yy - 6 + 2)

                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then

                    b = b + 22

                Else
                    b = b + 15
                End If
                i = i + 1
                '1つ進む

            ElseIf Strings.Left(st, 1) = "~" Then
                ' ~ and ^ draw a small 3 or 2 in fonttype2 at the text's own y and advance 12 px.
                ' Ò and Ó draw the same digits 12 px higher.
                g.DrawString("3", fonttype2, Brushes.Black, xx + b + 3, yy)
                b = b + 12

                i = i + 1

            ElseIf Strings.Left(st, 1) = "Í" Then '(
                ' Brackets: the glyph is rendered into imres shifted left 7 px (opening) or 4 px
                ' (closing), then drawn at double height starting 12 px above the row. Opening
                ' brackets advance 11 px; closing ones advance 14−5+3 = 12 px.
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(imres, xx + b + 5, yy - 12, 50, 200)
                b = b + 11
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ì" Then ')
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(imres, xx + b + 3, yy - 12, 50, 200)
                b = b + 14 - 5 + 3
                i = i + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(imres, xx + b + 5, yy - 12, 50, 200)
                b = b + 11
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ù" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(imres, xx + b + 3, yy - 12, 50, 200)
                b = b + 14 - 5 + 3
                i = i + 1


            ElseIf Strings.Left(st, 1) = "&" Then '& 根号(double root含む）
                ' Root token &r&. For st = "&3&x", the opening & is dropped and three spaces are
                ' appended, giving "3&x   ", so idx is 1 and r is "3". Removing r and adding
                ' r.Length+2 = 3 spaces leaves "&x      ", and the Remove at the loop end drops
                ' the closing &. Without a closing &, idx is −1 and Strings.Left throws.
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("&")
                r = Strings.Left(st, idx)     '&の間の中味を取り出す
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                ' The √ sign is drawn, r follows 19 px to its right, and b moves past both by
                ' r.Length×16+24. For r = "3", that is 40 px.
                g.DrawString("√", fonttype1, Brushes.Black, xx + b + 3, yy)
                g.DrawString(r, fonttype1, Brushes.Black, xx + b + 3 + 19, yy)
                b = b + (r.Length * 16) + 24
                i = i + r.Length + 1

                ' The overline is measured back from the new b, so it covers the last r.Length×16
                ' px. For r = "3", it runs from 24 to 40 px past the old b, at yy+1.
                g.DrawLine(pen1b, xx + b - r.Length * 16, yy + 1, xx + b, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then '@
                ' @r@ draws r in a single DrawString call, so the run takes the font's own
                ' spacing. b still advances a flat 16 px per character, and i by its length.
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("@")
                r = Strings.Left(st, idx)     '@の間の中味を取り出す
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                g.DrawString(r, fonttype1, Brushes.Black, xx + b + 3, yy)
                b = b + (r.Length * 16)
                i = i + r.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("¢")
                r = Strings.Left(st, idx)
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                g.DrawString(r, fonttype1, Brushes.Black, xx + b + 3, yy)
                b = b + (r.Length * 16)
                i = i + r.Length
                g.DrawArc(pen1b, xx + b - r.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then '+ -
                ' Æ stacks + over −, 10 px apart, to form ±, 17 px wide.
                g.DrawString("+", fonttype1, Brushes.Black, xx + b + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + b + 3, yy + 8)
                b = b + 17
                i = i + 1
            ElseIf Strings.Left(st, 1) = "^" Then '1の上付 2乗
                g.DrawString("2", fonttype2, Brushes.Black, xx + b + 3, yy)
                b = b + 12
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + b + 3, yy - 12)

                b = b + 12
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + b + 3, yy - 12)

                b = b + 12
                i = i + 1

            ElseIf Strings.Left(st, 1) = "#" Then '分数を表示
                ' Fraction token #p/q#. For "#1/12#", the steps give p = "1", then q = "12", and
                ' leave st starting with the closing #, which the loop-end Remove drops. The
                ' padding (including one full-width space) keeps st long enough for the fixed pass
                ' count. A missing / or closing # leaves idx at −1, and Strings.Left throws.
                st = st.Remove(0, 1) + "  "
                idx = st.IndexOf("/")
                p = Strings.Left(st, idx)     '#->/までを取り出す
                st = st.Remove(0, idx + 1) + "                   　  "
                '/以降全てを残し
                idx = st.IndexOf("#")
                q = Strings.Left(st, idx)     '/->#までを取り出す
                st = st.Remove(0, idx) + "                    　 "
                '#以降全てを残し
                b = b + 2
                ' p = "0" draws a single 0, and q = "1" draws only the numerator as plain text at
                ' 15 px per character. Neither case draws a bar.
                If p = "0" Then  '分数で写像がない場合0 
                    g.DrawString("0", fonttype1, Brushes.Black, xx + b, yy)
                    b = b + 15
                    i = i + 1

                ElseIf q = "1" Then  '分母が1の時は分数はない 分子だけ表示
                    g.DrawString(p, fonttype1, Brushes.Black, xx + b, yy)
                    b = b + (p.Length * 15)
                    i = i + p.ToString.Length

                Else
                    ' Shorter numerator: it is shifted right by w = 7 px per character of
                    ' difference to center it over the denominator. The numerator row is yy−12,
                    ' the denominator row yy+11, and the bar yy+13. For p = "1", q = "12": w = 7,
                    ' the bar runs from b+5 to b+44, b advances 43, and i advances 3.
                    If p.ToString.Length < q.ToString.Length Then    '分子＜分母
                        w = (q.ToString.Length - p.ToString.Length) * 7  '分子長→分母長

                        x = xx + b + 5  '開始
                        k = 0  'key
                        l = 0  '開始番地
                        m = 0  '終了番地
                        o = 0
                        n = 0  '終点のpointer
                        ' Numerator pass, with x as the pen position. A √ sets k = 6, stores in X1
                        ' where the radicand starts, and stores in X2 the count of characters from
                        ' the √ to the end of p. These size the overline drawn after the loop.
                        For i1 = 0 To p.Length - 1  'p分子の分析
                            If p.Substring(i1, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, x + w, yy - 12)
                                l = x + 15 + 5
                                x = x + 15 + 2
                                k = 6
                                o = 2
                                X1 = x
                                X2 = p.Length - p.IndexOf("√")

                            ElseIf p.Substring(i1, 1) = "Æ" Then '+ -
                                g.DrawString("+", fonttype1, Brushes.Black, x + w, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, x + w, yy - 4)
                                x = x + 14

                            ElseIf p.Substring(i1, 1) = "^" Then  'べき乗  2の上付き
                                g.DrawString("2", fonttype2, Brushes.Black, x + w + 4, yy - 12)
                                x = x + 10
                            Else
                                If p.Substring(i1, 1) >= "a" And p.Substring(i1, 1) <= "z" Then '変数表示
                                    ' A y in the numerator is drawn 5 px higher than the other
                                    ' letters (yy−20 instead of yy−15).
                                    If p.Substring(i1, 1) = "y" Then
                                        g.DrawString(p.Substring(i1, 1), fonttype3, Brushes.Black, x + w, yy - 12 - 5 - 3)
                                    Else
                                        g.DrawString(p.Substring(i1, 1), fonttype3, Brushes.Black, x + w, yy - 12 - 5 + 2)
                                    End If
                                Else
                                    g.DrawString(p.Substring(i1, 1), fonttype1, Brushes.Black, x + w, yy - 12)
                                End If
                                x = x + 14
                            End If
                            ' Once a √ has been seen, each + or − overwrites n with a position
                            ' taken from that sign's x, so n marks the last such sign.
                            If k = 6 Then
                                If p.Substring(i1, 1) = "+" Or p.Substring(i1, 1) = "-" Then
                                    n = x + 5 - 14 '終わり番地の一つ前
                                End If
                            End If
                        Next i1
                        If p.IndexOf("√") >= 0 Then
                            ' Overline over the radicand: it starts at X1+w and runs 15 px per
                            ' counted character, less 7. For p = "√2" (X2 = 2), it is 23 px long.
                            g.DrawLine(pen1b, X1 + w, yy - 11, X1 + w + 15 * X2 - 7, yy - 11)
                        End If
                        ' Denominator characters sit 15 px apart from b+5, on the row 23 px below
                        ' the numerator's.
                        For i1 = 0 To q.Length - 1 '分母の分析
                            If q.Substring(i1, 1) >= "a" And q.Substring(i1, 1) <= "z" Then
                                g.DrawString(q.Substring(i1, 1), fonttype3, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                            ElseIf q.Substring(i1, 1) = "^" Then  'べき乗  2の上付き
                                g.DrawString("2", fonttype2, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 12 + 2)

                            ElseIf q.Substring(i1, 1) = "ß" Then '分数の上の√     1.5
                                ' ß and á draw a √ in the denominator, with a 10 or 25 px overline
                                ' starting 25 px right of the √. They also set ryark, so later
                                ' plain denominator characters drop 4 px.
                                g.DrawString("√", fonttype1, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + b + 15 + 15 * (i1 + 1) + 10, 25 + yy - 9)
                            ElseIf q.Substring(i1, 1) = "á" Then '分数の上の√    2.5
                                g.DrawString("√", fonttype1, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + b + 15 + 15 * (i1 + 1) + 25, 25 + yy - 9)
                            Else
                                If Not ryark Then
                                    g.DrawString(q.Substring(i1, 1), fonttype1, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 12)
                                    g.DrawString(q.Substring(i1, 1), fonttype1, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 12)
                                Else
                                    g.DrawString(q.Substring(i1, 1), fonttype1, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 8)
                                End If
                            End If


                        Next i1

                        '長さ
                        w = q.ToString.Length * 13 + 5

                        ' w is now the bar length: 13 px per denominator character plus 5. The bar
                        ' ends 13 px beyond that, at yy+13.
                        g.DrawLine(pen1b, xx + b + 5, 25 + yy - 12, xx + b + w + 13, 25 + yy - 12)

                        b = b + w + 7 + 5
                        i = i + q.ToString.Length + 1

                    Else
                        ' Numerator at least as long: here the denominator shifts right by w = 7
                        ' px per character of difference, plus o = 2 when p holds a √. Numerator
                        ' characters and ± advance 14 px; the small 2 advances 10.
                        w = (p.ToString.Length - q.ToString.Length) * 7

                        x = xx + b + 5
                        k = 0
                        l = 0
                        m = 0
                        o = 0
                        n = 0

                        For i1 = 0 To p.Length - 1
                            If p.Substring(i1, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, x, yy - 12)
                                l = x + 15 + 5
                                x = x + 15 + 2
                                k = 6
                                o = 2

                            ElseIf p.Substring(i1, 1) = "Æ" Then '+ -
                                g.DrawString("+", fonttype1, Brushes.Black, x, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, x, yy - 4)
                                x = x + 14

                            ElseIf p.Substring(i1, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, x + 4, yy - 12)
                                x = x + 10
                            Else
                                If p.Substring(i1, 1) >= "a" And p.Substring(i1, 1) <= "z" Then
                                    g.DrawString(p.Substring(i1, 1), fonttype3, Brushes.Black, x, yy - 12 - 5)
                                Else
                                    g.DrawString(p.Substring(i1, 1), fonttype1, Brushes.Black, x, yy - 12)
                                End If
                                x = x + 14
                            End If
                            If k = 6 Then
                                If p.Substring(i1, 1) = "+" Or p.Substring(i1, 1) = "-" Then
                                    n = x + 5 - 14
                                End If
                            End If
                        Next

                        ' With a root, the overline runs from l (just past the √) to n when a + or
                        ' − followed it. Otherwise it runs to m, 5 px past the numerator's end.
                        ' For p = "√3+1", it stops at the +.
                        If k = 6 Then
                            m = x + 5
                            If m > n And n > 0 Then
                                g.DrawLine(pen1b, l, yy - 11, n, yy - 11)
                            Else
                                g.DrawLine(pen1b, l, yy - 11, m, yy - 11)
                            End If
                        End If
                        '分母の分析
                        For i1 = 0 To q.Length - 1

                            If q.Substring(i1, 1) >= "a" And q.Substring(i1, 1) <= "z" Then
                                g.DrawString(q.Substring(i1, 1), fonttype3, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 12 - 5 + 2)

                            ElseIf q.Substring(i1, 1) = "^" Then  'べき乗　2の上付き
                                g.DrawString("2", fonttype2, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 12 + 2)

                            ElseIf q.Substring(i1, 1) = "ß" Then '分数の上の√   1.5
                                g.DrawString("√", fonttype1, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + 15 + w + o + 15 * (i1 + 1), 25 + yy - 9, xx + b + 15 + w + o + 15 * (i1 + 1) + 10, 25 + yy - 9)

                            ElseIf q.Substring(i1, 1) = "á" Then '分数の上の√  2.5
                                g.DrawString("√", fonttype1, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + 15 + w + o + 15 * (i1 + 1), 25 + yy - 9, xx + b + 15 + w + o + 15 * (i1 + 1) + 25, 25 + yy - 9)
                            Else
                                If Not ryark Then
                                    g.DrawString(q.Substring(i1, 1), fonttype1, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 12)
                                Else
                                    g.DrawString(q.Substring(i1, 1), fonttype1, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 8)
                                End If
                            End If
                        Next
                        '分数の線を引用                          分数の長さはp.lengh
                        w = p.ToString.Length * 14 + 5
                        ' Bar length follows the numerator: 14 px per character plus 5, extended
                        ' by k = 6 when there is a root. For p = "2x", q = "3", the denominator
                        ' shifts 7 px, the bar runs from b+5 to b+40, and b advances 40.
                        g.DrawLine(pen1b, xx + b + 5, 25 + yy - 12, xx + b + w + 7 + k, 25 + yy - 12)
                        b = b + w + 7 + 5 + k - 5
                        ' i counts a fraction as numerator length plus one column, not by its
                        ' drawn width; b drives the pixel limit.
                        i = i + p.ToString.Length + 1

                    End If
                End If
            Else '普通のasci文字

                ' Plain characters use fonttype1. If Shift_JIS gives one byte, the glyph is
                ' narrow: 14 px and one column. A two-byte glyph counts as two columns and 28 px,
                ' except ° at 12 px.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + b, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    b = b + 14
                    i = i + 1
                Else

                    If Strings.Left(st, 1) = "°" Then

                        b = b + 12

                    Else
                        b = b + 28
                    End If
                    i = i + 2

                End If

            End If


            ' The wrap test runs after each token: i reaching twice su columns, or b passing 27 px
            ' per su. For the answer line (su 18), that is 36 columns or 486 px. A fraction or
            ' root is drawn whole before this check, so it can run past the limit.
            If i >= su * 2 Or b > 27 * su Then
                ' If the next character is 。，, or ｡, it is drawn at the end of this line instead
                ' of opening the next. Appending a space and removing the current character keeps
                ' the fixed pass count in step, and the Remove after End If then drops the
                ' punctuation.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + b, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                e = b
                i = 0
                yy = yy + gyoukan
                b = 0
            End If
            st = st.Remove(0, 1)
        Next j

        g2.Dispose()
        imres.Dispose()
    End Sub
    Sub gyou3(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim w As Integer, m As Integer, b As Integer, i As Integer
        Dim j As Integer, k As Integer, l As Integer, x As Integer
        Dim n As Integer, o As Integer
        Dim idx As Integer, e As Integer, gyoukan As Integer
        Dim X1 As Integer, X2 As Integer
        Dim p As String
        Dim q As String
        Dim r As String
        Dim s As String
        Dim imres As Bitmap = New Bitmap(50, 100)
        Dim g2 As Graphics = Graphics.FromImage(imres)
        Dim ryark As Boolean
        Dim dx As Integer
        Dim dy As Integer
        Dim dl As Integer
        Dim db As Integer
        Dim dk As Integer
        Dim dm As Integer
        Dim dn As Integer
        Dim dz As Integer
        Dim df As Font = fntgb
        Dim dfe As Font = fntgeb
        Dim dft As Font = fnttb
        ' Spacing constants: dx is the advance for m and w; dy is for other letters and the
        ' denominator pitch; dl is for narrow plain and numerator characters; db is for wide plain
        ' characters; dk is the vertical nudge for italic letters; dm is the @ pitch; dn is the
        ' small-digit advance; dz is the opening-bracket advance.
        dx = 19
        dy = 13
        dl = 11
        db = 24
        dk = 4
        dm = 14
        dn = 8
        dz = 8

        ryark = False
        gyoukan = 35

        yy = 12 + yy
        b = 0
        i = 0

        For j = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                ryark = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                ryark = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, j) < "{" Then

                g.DrawString(Strings.Left(st, 1), dfe, Brushes.Black, xx + b, yy - 6 + dk)

                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then

                    b = b + dx

                Else
                    b = b + dy
                End If
                i = i + 1
                '1つ進む

            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", dft, Brushes.Black, xx + b + 3, yy + 1)
                b = b + dn

                i = i + 1

            ElseIf Strings.Left(st, 1) = "¡" Then
                ' ¡ draws a small 4 the way ~ draws a 3, advancing dn = 8 px.
                g.DrawString("4", dft, Brushes.Black, xx + b + 3, yy + 1)
                b = b + dn

                i = i + 1

            ElseIf Strings.Left(st, 1) = "Í" Then '(
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("(", df, Brushes.Black, -7, 0)
                ' Brackets here are stretched to 210 px instead of 200 and advance 8 px (opening)
                ' or 9 px (closing).
                g.DrawImage(imres, xx + b + 5, yy - 12, 50, 210)
                b = b + dz
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ì" Then ')
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString(")", df, Brushes.Black, -4, 0)
                g.DrawImage(imres, xx + b + 3, yy - 12, 50, 210)
                b = b + dl - 5 + 3
                i = i + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("{", df, Brushes.Black, -7, 0)
                g.DrawImage(imres, xx + b + 5, yy - 12, 50, 210)
                b = b + dz
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ù" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("}", df, Brushes.Black, -4, 0)
                g.DrawImage(imres, xx + b + 3, yy - 12, 50, 210)
                b = b + dl - 5 + 3
                i = i + 1


            ElseIf Strings.Left(st, 1) = "&" Then '& 根号(double root含む）
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("&")
                r = Strings.Left(st, idx)     '&の間の中味を取り出す
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                ' Root: √, then r 12 px to its right. b advances 13 px per character plus 17, and
                ' the overline covers the last 12 px per character. For r = "3", b grows by 30 and
                ' the line runs from 18 to 30 past the old b.
                g.DrawString("√", df, Brushes.Black, xx + b + 3, yy - 1)
                g.DrawString(r, df, Brushes.Black, xx + b + 3 + 12, yy + 1)
                b = b + (r.Length * 13) + 17
                i = i + r.Length + 1

                g.DrawLine(pen1b, xx + b - r.Length * 12, yy + 0, xx + b, yy + 0)

            ElseIf Strings.Left(st, 1) = "@" Then '@
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("@")
                r = Strings.Left(st, idx)     '@の間の中味を取り出す
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                g.DrawString(r, df, Brushes.Black, xx + b + 3, yy)
                b = b + (r.Length * dm)
                i = i + r.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("¢")
                r = Strings.Left(st, idx)
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                g.DrawString(r, df, Brushes.Black, xx + b + 3, yy)
                b = b + (r.Length * 16)
                i = i + r.Length
                ' The arc uses the same 16 px per character and offsets as in gyou2.
                g.DrawArc(pen1b, xx + b - r.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then '+ -
                g.DrawString("+", df, Brushes.Black, xx + b + 3, yy - 2)
                g.DrawString("-", df, Brushes.Black, xx + b + 3, yy + 8)
                b = b + 17
                i = i + 1
            ElseIf Strings.Left(st, 1) = "^" Then '1の上付 2乗

                g.DrawString("2", dft, Brushes.Black, xx + b + 3, yy + 1)
                b = b + dn
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", dft, Brushes.Black, xx + b + 3, yy - 12)

                b = b + 12
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", dft, Brushes.Black, xx + b + 3, yy - 12)

                b = b + 12
                i = i + 1


            ElseIf Strings.Left(st, 1) = "#" Then '分数を表示
                st = st.Remove(0, 1) + "  "
                idx = st.IndexOf("/")
                p = Strings.Left(st, idx)     '#->/までを取り出す
                st = st.Remove(0, idx + 1) + "                   　  "
                '/以降全てを残し
                idx = st.IndexOf("#")
                q = Strings.Left(st, idx)     '/->#までを取り出す
                st = st.Remove(0, idx) + "                    　 "
                '#以降全てを残し
                b = b + 2
                If p = "0" Then  '分数で写像がない場合0 
                    g.DrawString("0", df, Brushes.Black, xx + b, yy)
                    b = b + dy
                    i = i + 1

                ElseIf q = "1" Then  '分母が1の時は分数はない 分子だけ表示
                    g.DrawString(p, df, Brushes.Black, xx + b, yy)
                    b = b + (p.Length * dy)
                    i = i + p.ToString.Length

                Else
                    ' For p = "1", q = "12": the numerator shifts 7 px, the bar length becomes
                    ' 2×9+5 = 23 and runs from b+5 to b+36 at yy+12, and b advances 35.
                    If p.ToString.Length < q.ToString.Length Then    '分子＜分母
                        w = (q.ToString.Length - p.ToString.Length) * 7  '分子長→分母長

                        x = xx + b + 5  '開始
                        k = 0  'key
                        l = 0  '開始番地
                        m = 0  '終了番地
                        o = 0
                        n = 0  '終点のpointer
                        For i1 = 0 To p.Length - 1  'p分子の分析
                            If p.Substring(i1, 1) = "√" Then
                                g.DrawString("√", df, Brushes.Black, x + w, yy - 12)
                                l = x + dy + 5
                                x = x + dy + 2
                                k = 6
                                o = 2
                                X1 = x
                                X2 = p.Length - p.IndexOf("√")

                            ElseIf p.Substring(i1, 1) = "Æ" Then '+ -
                                g.DrawString("+", df, Brushes.Black, x + w, yy - dl)
                                g.DrawString("-", df, Brushes.Black, x + w, yy - 4)
                                x = x + dl

                            ElseIf p.Substring(i1, 1) = "^" Then  'べき乗  2の上付き
                                g.DrawString("2", dft, Brushes.Black, x + w + 4, yy - 12 + 1)
                                x = x + 10
                            Else
                                If p.Substring(i1, 1) >= "a" And p.Substring(i1, 1) <= "z" Then '変数表示
                                    g.DrawString(p.Substring(i1, 1), dfe, Brushes.Black, x + w, yy - 12 - 5 + dk)
                                Else
                                    g.DrawString(p.Substring(i1, 1), df, Brushes.Black, x + w, yy - 12)
                                End If
                                x = x + dl
                            End If
                            If k = 6 Then
                                If p.Substring(i1, 1) = "+" Or p.Substring(i1, 1) = "-" Then
                                    n = x + 5 - dl '終わり番地の一つ前
                                End If
                            End If
                        Next i1
                        If p.IndexOf("√") >= 0 Then
                            ' The overline uses dy = 13 px per counted character and sits at
                            ' yy−13, 2 px higher than in gyou2.
                            g.DrawLine(pen1b, X1 + w, yy - 13, X1 + w + dy * X2 - 7, yy - 13)
                        End If
                        For i1 = 0 To q.Length - 1 '分母の分析
                            If q.Substring(i1, 1) >= "a" And q.Substring(i1, 1) <= "z" Then
                                g.DrawString(q.Substring(i1, 1), dfe, Brushes.Black, xx + b + 5 + dy * i1, 23 + yy - 12 - 5 + dk)
                            ElseIf q.Substring(i1, 1) = "^" Then  'べき乗  2の上付き
                                g.DrawString("2", dft, Brushes.Black, xx + b + 5 + dy * i1, 23 + yy - 12 + 2)

                            ElseIf q.Substring(i1, 1) = "ß" Then '分数の上の√     1.5
                                g.DrawString("√", df, Brushes.Black, xx + b + 5 + dy * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + dy + dy * (i1 + 1), 25 + yy - 9, xx + b + dy + dy * (i1 + 1) + 10, 25 + yy - 9)
                            ElseIf q.Substring(i1, 1) = "á" Then '分数の上の√    2.5
                                g.DrawString("√", df, Brushes.Black, xx + b + 5 + dy * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + dy + dy * (i1 + 1), 25 + yy - 9, xx + b + dy + dy * (i1 + 1) + 25, 25 + yy - 9)
                            Else
                                If Not ryark Then
                                    g.DrawString(q.Substring(i1, 1), df, Brushes.Black, xx + b + 5 + dy * i1, 23 + yy - 10)
                                Else
                                    g.DrawString(q.Substring(i1, 1), df, Brushes.Black, xx + b + 5 + dy * i1, 23 + yy - 8)
                                End If
                            End If


                        Next i1

                        '長さ
                        w = q.ToString.Length * 9 + 5

                        g.DrawLine(pen1b, xx + b + 5, 25 + yy - 13, xx + b + w + 13, 25 + yy - 13)

                        b = b + w + 7 + 5
                        i = i + q.ToString.Length + 1

                    Else
                        ' For p = "2x", q = "3": w is 3 here. The bar then uses w = 2×11+5 = 27
                        ' and runs from b+5 to b+34, and b advances 34.
                        w = (p.ToString.Length - q.ToString.Length) * 3

                        x = xx + b + 5
                        k = 0
                        l = 0
                        m = 0
                        o = 0
                        n = 0

                        For i1 = 0 To p.Length - 1
                            If p.Substring(i1, 1) = "√" Then
                                g.DrawString("√", df, Brushes.Black, x, yy - 12 - 2)
                                l = x + dy + 5
                                x = x + dy + 2
                                k = 6
                                o = 2

                            ElseIf p.Substring(i1, 1) = "Æ" Then '+ -
                                g.DrawString("+", df, Brushes.Black, x, yy - dl)
                                g.DrawString("-", df, Brushes.Black, x, yy - 4)
                                x = x + dl

                            ElseIf p.Substring(i1, 1) = "^" Then
                                g.DrawString("2", dft, Brushes.Black, x + 4, yy - 12)
                                x = x + 10
                            Else
                                If p.Substring(i1, 1) >= "a" And p.Substring(i1, 1) <= "z" Then
                                    g.DrawString(p.Substring(i1, 1), dfe, Brushes.Black, x, yy - 12 - 5 + dk)
                                Else
                                    g.DrawString(p.Substring(i1, 1), df, Brushes.Black, x, yy - 12)
                                End If
                                x = x + dl
                            End If
                            If k = 6 Then
                                If p.Substring(i1, 1) = "+" Or p.Substring(i1, 1) = "-" Then
                                    n = x + 5 - dl
                                End If
                            End If
                        Next

                        ' Same overline rule as in gyou2, drawn at yy−13.
                        If k = 6 Then
                            m = x + 5
                            If m > n And n > 0 Then
                                g.DrawLine(pen1b, l, yy - 13, n, yy - 13)
                            Else
                                g.DrawLine(pen1b, l, yy - 13, m, yy - 13)
                            End If
                        End If
                        '分母の分析
                        For i1 = 0 To q.Length - 1

                            If q.Substring(i1, 1) >= "a" And q.Substring(i1, 1) <= "z" Then
                                g.DrawString(q.Substring(i1, 1), dfe, Brushes.Black, xx + b + 5 + w + o + dy * i1, 23 + yy - 12 - 5 + dk)

                            ElseIf q.Substring(i1, 1) = "^" Then  'べき乗　2の上付き
                                g.DrawString("2", dft, Brushes.Black, xx + b + 5 + w + o + dy * i1, 23 + yy - 12 + 2)

                            ElseIf q.Substring(i1, 1) = "ß" Then '分数の上の√   1.5
                                g.DrawString("√", df, Brushes.Black, xx + b + 5 + w + o + dy * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + dy + w + o + dy * (i1 + 1), 25 + yy - 9, xx + b + dy + w + o + dy * (i1 + 1) + 10, 25 + yy - 9)

                            ElseIf q.Substring(i1, 1) = "á" Then '分数の上の√  2.5
                                g.DrawString("√", df, Brushes.Black, xx + b + 5 + w + o + dy * i1, 23 + yy - 8)
                                ryark = True
                                g.DrawLine(pen1b, xx + b + dy + w + o + dy * (i1 + 1), 25 + yy - 9, xx + b + dy + w + o + dy * (i1 + 1) + 25, 25 + yy - 9)
                            Else
                                If Not ryark Then
                                    g.DrawString(q.Substring(i1, 1), df, Brushes.Black, xx + b + 5 + w + o + dy * i1, 23 + yy - 12)
                                Else
                                    g.DrawString(q.Substring(i1, 1), df, Brushes.Black, xx + b + 5 + w + o + dy * i1, 23 + yy - 8)
                                End If
                            End If
                        Next
                        '分数の線を引用                          分数の長さはp.lengh
                        w = p.ToString.Length * dl + 5
                        g.DrawLine(pen1b, xx + b + 5, 25 + yy - 13, xx + b + w + 7 + k, 25 + yy - 13)
                        b = b + w + 7 + 5 + k - 5
                        i = i + p.ToString.Length + 1

                    End If
                End If
            Else '普通のasci文字

                ' Plain characters in bold df: narrow ones advance 11 px, wide ones 24, ° 12;
                ' columns are counted as in gyou2.
                g.DrawString(Strings.Left(st, 1), df, Brushes.Black, xx + b, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    b = b + dl
                    i = i + 1
                Else

                    If Strings.Left(st, 1) = "°" Then

                        b = b + 12

                    Else
                        b = b + db
                    End If
                    i = i + 2

                End If

            End If


            ' With su = 24 from Form52_Load, lines wrap at 48 columns or 648 px.
            If i >= su * 2 Or b > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), df, Brushes.Black, xx + b, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                e = b
                i = 0
                yy = yy + gyoukan
                b = 0
            End If
            st = st.Remove(0, 1)
        Next j

        g2.Dispose()
        imres.Dispose()
    End Sub

    ''' <summary>
    ''' Variant of gyou2 that draws onto g3 (img3) instead of the sheet, with the same fonts,
    ''' spacing and token rules but fewer markers. It has no Þ/Ý toggle and no ß/á roots, so
    ''' denominator characters always use the standard row. Letters are tested against a to z
    ''' inclusive, and a y gets no extra lift.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim w As Integer, m As Integer, b As Integer, i As Integer
        Dim j As Integer, k As Integer, l As Integer, x As Integer
        Dim n As Integer, o As Integer
        Dim idx As Integer, e As Integer, gyoukan As Integer
        Dim p As String
        Dim q As String
        Dim r As String
        Dim s As String
        Dim imres As Bitmap = New Bitmap(50, 100)
        Dim g2 As Graphics = Graphics.FromImage(imres)

        gyoukan = 40

        yy = 12 + yy
        b = 0
        i = 0

        For j = 1 To st.Length
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then '変数表示
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + b, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then

                    b = b + 22

                Else
                    b = b + 15
                End If
                i = i + 1
                '1つ進む

            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + b + 3, yy)
                b = b + 12

                i = i + 1

            ElseIf Strings.Left(st, 1) = "Í" Then '(
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(imres, xx + b + 5, yy - 12, 50, 200)
                b = b + 11
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ì" Then ')
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(imres, xx + b + 3, yy - 12, 50, 200)
                b = b + 14 - 5 + 3
                i = i + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(imres, xx + b + 5, yy - 12, 50, 200)
                b = b + 11
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ù" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(imres, xx + b + 3, yy - 12, 50, 200)
                b = b + 14 - 5 + 3
                i = i + 1


            ElseIf Strings.Left(st, 1) = "&" Then '& 根号(double root含む）
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("&")
                r = Strings.Left(st, idx)     '&の間の中味を取り出す
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                g3.DrawString("√", fonttype1, Brushes.Black, xx + b + 3, yy)
                g3.DrawString(r, fonttype1, Brushes.Black, xx + b + 3 + 19, yy)
                b = b + (r.Length * 16) + 24
                i = i + r.Length + 1

                g3.DrawLine(pen1b, xx + b - r.Length * 16, yy + 1, xx + b, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then '@
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("@")
                r = Strings.Left(st, idx)     '@の間の中味を取り出す
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                g3.DrawString(r, fonttype1, Brushes.Black, xx + b + 3, yy)
                b = b + (r.Length * 16)
                i = i + r.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                idx = st.IndexOf("¢")
                r = Strings.Left(st, idx)
                s = ""
                For k = 1 To r.Length + 2
                    s = s + " "
                Next
                st = st.Remove(0, idx) + s '残りを入れる
                g3.DrawString(r, fonttype1, Brushes.Black, xx + b + 3, yy)
                b = b + (r.Length * 16)
                i = i + r.Length
                g3.DrawArc(pen1b, xx + b - r.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then '+ -
                g3.DrawString("+", fonttype1, Brushes.Black, xx + b + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + b + 3, yy + 8)
                b = b + 17
                i = i + 1
            ElseIf Strings.Left(st, 1) = "^" Then '1の上付 2乗
                g3.DrawString("2", fonttype2, Brushes.Black, xx + b + 3, yy)
                b = b + 12
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + b + 3, yy - 12)

                b = b + 12
                i = i + 1

            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + b + 3, yy - 12)

                b = b + 12
                i = i + 1

            ElseIf Strings.Left(st, 1) = "#" Then '分数を表示
                st = st.Remove(0, 1) + "  "
                idx = st.IndexOf("/")
                p = Strings.Left(st, idx)     '#->/までを取り出す
                st = st.Remove(0, idx + 1) + "                   　  "
                '/以降全てを残し
                idx = st.IndexOf("#")
                q = Strings.Left(st, idx)     '/->#までを取り出す
                st = st.Remove(0, idx) + "                    　 "
                '#以降全てを残し
                b = b + 2
                If p = "0" Then  '分数で写像がない場合0 
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + b, yy)
                    b = b + 15
                    i = i + 1

                ElseIf q = "1" Then  '分母が1の時は分数はない 分子だけ表示
                    g3.DrawString(p, fonttype1, Brushes.Black, xx + b, yy)
                    b = b + (p.Length * 15)
                    i = i + p.ToString.Length

                Else
                    If p.ToString.Length < q.ToString.Length Then    '分子＜分母
                        w = (q.ToString.Length - p.ToString.Length) * 7  '分子長→分母長

                        x = xx + b + 5  '開始
                        k = 0  'key
                        l = 0  '開始番地
                        m = 0  '終了番地
                        o = 0
                        n = 0  '終点のpointer
                        For i1 = 0 To p.Length - 1  'p分子の分析
                            If p.Substring(i1, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, x + w, yy - 12)
                                l = x + 15 + 5
                                x = x + 15 + 2
                                k = 6
                                o = 2

                            ElseIf p.Substring(i1, 1) = "Æ" Then '+ -
                                g3.DrawString("+", fonttype1, Brushes.Black, x + w, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, x + w, yy - 4)
                                x = x + 14

                            ElseIf p.Substring(i1, 1) = "^" Then  'べき乗  2の上付き
                                g3.DrawString("2", fonttype2, Brushes.Black, x + w + 4, yy - 12)
                                x = x + 10
                            Else
                                If p.Substring(i1, 1) >= "a" And p.Substring(i1, 1) <= "z" Then '変数表示
                                    g3.DrawString(p.Substring(i1, 1), fonttype3, Brushes.Black, x + w, yy - 12 - 5 + 2)

                                Else
                                    g3.DrawString(p.Substring(i1, 1), fonttype1, Brushes.Black, x + w, yy - 12)
                                End If
                                x = x + 14
                            End If
                            If k = 6 Then
                                If p.Substring(i1, 1) = "+" Or p.Substring(i1, 1) = "-" Then
                                    n = x + 5 - 14 '終わり番地の一つ前
                                End If
                            End If
                        Next i1
                        ' Here the overline runs from l+w to n+w or m+w, following the numerator's
                        ' shift by the centering offset. With w = 7, both ends move 7 px right.
                        If k = 6 Then
                            m = x + 5
                            If m > n And n > 0 Then
                                g3.DrawLine(pen1b, l + w, yy - 11, n + w, yy - 11)
                            Else
                                g3.DrawLine(pen1b, l + w, yy - 11, m + w, yy - 11)
                            End If
                        End If

                        For i1 = 0 To q.Length - 1 '分母の分析
                            If q.Substring(i1, 1) >= "a" And q.Substring(i1, 1) <= "z" Then
                                g3.DrawString(q.Substring(i1, 1), fonttype3, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                            ElseIf q.Substring(i1, 1) = "^" Then  'べき乗  2の上付き
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 12 + 2)

                            Else
                                g3.DrawString(q.Substring(i1, 1), fonttype1, Brushes.Black, xx + b + 5 + 15 * i1, 23 + yy - 12)
                            End If


                        Next i1

                        '長さ
                        w = q.ToString.Length * 13 + 5

                        g3.DrawLine(pen1b, xx + b + 5, 25 + yy - 12, xx + b + w + 13, 25 + yy - 12)

                        b = b + w + 7 + 5
                        i = i + q.ToString.Length + 1

                    Else
                        w = (p.ToString.Length - q.ToString.Length) * 7

                        x = xx + b + 5
                        k = 0
                        l = 0
                        m = 0
                        o = 0
                        n = 0

                        For i1 = 0 To p.Length - 1
                            If p.Substring(i1, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, x, yy - 12)
                                l = x + 15 + 5
                                x = x + 15 + 2
                                k = 6
                                o = 2

                            ElseIf p.Substring(i1, 1) = "Æ" Then '+ -
                                g3.DrawString("+", fonttype1, Brushes.Black, x, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, x, yy - 4)
                                x = x + 14

                            ElseIf p.Substring(i1, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, x + 4, yy - 12)
                                x = x + 10
                            Else
                                If p.Substring(i1, 1) >= "a" And p.Substring(i1, 1) <= "z" Then
                                    g3.DrawString(p.Substring(i1, 1), fonttype3, Brushes.Black, x, yy - 12 - 5 + 2)

                                Else
                                    g3.DrawString(p.Substring(i1, 1), fonttype1, Brushes.Black, x, yy - 12)
                                End If
                                x = x + 14
                            End If
                            If k = 6 Then
                                If p.Substring(i1, 1) = "+" Or p.Substring(i1, 1) = "-" Then
                                    n = x + 5 - 14
                                End If
                            End If
                        Next

                        If k = 6 Then
                            m = x + 5
                            If m > n And n > 0 Then
                                g3.DrawLine(pen1b, l, yy - 11, n, yy - 11)
                            Else
                                g3.DrawLine(pen1b, l, yy - 11, m, yy - 11)
                            End If
                        End If
                        '分母の分析
                        For i1 = 0 To q.Length - 1

                            If q.Substring(i1, 1) >= "a" And q.Substring(i1, 1) <= "z" Then
                                g3.DrawString(q.Substring(i1, 1), fonttype3, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 12 - 5 + 2)

                            ElseIf q.Substring(i1, 1) = "^" Then  'べき乗　2の上付き
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 12 + 2)

                            Else
                                g3.DrawString(q.Substring(i1, 1), fonttype1, Brushes.Black, xx + b + 5 + w + o + 15 * i1, 23 + yy - 12)
                            End If
                        Next
                        '分数の線を引用                          分数の長さはp.lengh
                        w = p.ToString.Length * 14 + 5
                        g3.DrawLine(pen1b, xx + b + 5, 25 + yy - 12, xx + b + w + 7 + k, 25 + yy - 12)
                        b = b + w + 7 + 5 + k - 5
                        i = i + p.ToString.Length + 1

                    End If
                End If
            Else '普通のasci文字

                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + b, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    b = b + 14
                    i = i + 1
                Else

                    If Strings.Left(st, 1) = "°" Then

                        b = b + 12

                    Else
                        b = b + 28
                    End If
                    i = i + 2

                End If

            End If


            ' Same wrap and punctuation rules as gyou2, drawn on g3.
            If i >= su * 2 Or b > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + b, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                e = b
                i = 0
                yy = yy + gyoukan
                b = 0
            End If
            st = st.Remove(0, 1)
        Next j

        g2.Dispose()
        imres.Dispose()
    End Sub
    ''' <summary>
    ''' Asks before copying. On Yes, it puts PictureBox1's image on the clipboard, which is the
    ''' 610×908 preview canvas, not the full-size img. Passing True keeps the data on the clipboard
    ''' after the program exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim dr As DialogResult = MessageBox.Show(
"クリックボードにコピーしますか？", _
"", MessageBoxButtons.YesNo, _
MessageBoxIcon.Information)
        If dr = DialogResult.Yes Then
            With PictureBox1
                If Not (.Image Is Nothing) Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' fonttype1 is the main text font, fonttype2 the small digit font, fonttype3 the italic letter
    ''' font. Form52_Load sets them, so gyou2 and gyou23 must run only after that.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    ''' <summary>
    ''' Filled from Form51 for entries 1–100 in Form52_Load.
    ''' </summary>
    Public za(100) As String
    ''' <summary>
    ''' Builds the whole problem sheet at load time: six problems on a 2 × 3 grid, then a scaled copy
    ''' for the preview.
    ''' </summary>
    Private Sub Form52_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Form51's RadioButton1 picks the bold set for gyou2 and gyou23; gyou3 keeps its own bold
        ' fonts either way.
        If Form51.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        Dim n As Integer, m4 As Integer, m5 As Integer
        ' moniti, monkotas and za are copied in one pass over 1–100, their last index; index 0
        ' keeps its default.
        For n = 1 To 100
            moniti(n) = Form51.moniti(n)
            monkotas(n) = Form51.monkotas(n)
            za(n) = Form51.za(n)
        Next n
        ' Only entries 1–100 of mondai are copied; 101–121 stay Nothing.
        For n4 = 1 To 100
            mondai(n4) = Form51.mondai(n4)
        Next n4

        ' Clears the whole sheet to white first, because g draws over whatever img already holds.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        monnum = Form51.monnum
        ' Six cells: problems 1–3 fill the left column at y 0, 645 and 1290; problems 4–6 fill the
        ' right column from x 653 (645 + 8).
        For n5 = 1 To 6


            Select Case n5
                Case 1
                    m4 = 0
                    m5 = 0
                Case 2
                    m4 = 0
                    m5 = 645
                Case 3
                    m4 = 0
                    m5 = 645 * 2
                Case 4
                    m4 = 8 + 645
                    m5 = 0
                Case 5
                    m4 = 8 + 645
                    m5 = 645
                Case 6
                    m4 = 8 + 645
                    m5 = 645 * 2
            End Select
            ' The problem number is a full-width digit plus ".", placed 13 px below the cell's
            ' moniti value. That is near the first text row, which gyou2 and gyou3 put 12 px
            ' below.
            g.DrawString(StrConv(n5.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + m4, moniti(n5) + 13 + m5)
            ' Offset +40 acts as a flag: only the exact text "kakko" draws a brace 150 px tall,
            ' its tile's top-left at x 190 and y −3 within the cell.
            If mondai(n5 + 40) = "kakko" Then
                gkakko(200 + m4, 10 + m5, 150)
            End If
            ' su = 20 wraps text at 40 half-width columns or 540 px.
            Const su As Integer = 20
            ' Extra lines are drawn only when both the text and its y are set. VB treats Nothing
            ' as equal to "", so an unfilled entry is skipped. The third extra line takes its text
            ' from offset +30 but its y from +40.
            If mondai(n5 + 10) <> "" And moniti(n5 + 10) <> 0 Then
                gyou2(20 + m4, moniti(n5 + 10) + m5, mondai(n5 + 10), su)
            End If
            If mondai(n5 + 20) <> "" And moniti(n5 + 20) <> 0 Then
                gyou2(20 + m4, moniti(n5 + 20) + m5, mondai(n5 + 20), su)
            End If
            If mondai(n5 + 30) <> "" And moniti(n5 + 40) <> 0 Then
                gyou2(20 + m4, moniti(n5 + 40) + m5, mondai(n5 + 30), su)
            End If
            ' mondai(n) must not be Nothing, since .Length is read directly. Text under 230
            ' characters uses gyou2; longer text uses the denser gyou3 with su = 24.
            If mondai(n5).Length < 230 Then
                gyou2(20 + m4, moniti(n5) + m5, mondai(n5), su)
            Else
                gyou3(20 + m4, moniti(n5) + m5, mondai(n5), su + 4)
            End If

            ' The answer line sits at a fixed y of 590 in each cell.
            gyou2(100 + m4, 590 + m5, "答え．", su - 2)
        Next n5

        ' Vertical divider between the columns at x 650, from y 50 to 1910. It is drawn after all
        ' the text, so it lies on top.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Scales the finished sheet into canvas (about 0.469 both ways) and shows it. Later
        ' drawing on img appears in the preview only if this step is repeated.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas
    End Sub
End Class
