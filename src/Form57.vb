' Builds a six-problem answer sheet as one large bitmap, shows a reduced copy in PictureBox1, and
' lets the user print it or copy it to the clipboard. On load the form picks three fonts from
' Form55.RadioButton1, copies problem texts, answers and y positions from Form55's arrays, then
' places each problem in a two-column, three-row grid. gyou2, gyou3 and gyou23 act as a small
' typesetter: they walk a string one character at a time, turn marker characters into fractions,
' roots, superscripts and stretched brackets, and wrap lines. gyou2 and gyou23 read fonttype1 to
' fonttype3, so the Load handler must set those first.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Text
''' <summary>
''' Each Graphics field below is created together with its bitmap when the form is constructed and
''' keeps drawing into that bitmap for the form's lifetime, so every routine that writes through g
''' adds to the same page.
''' </summary>
Public Class Form57
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Reduced on-screen copy of the page: Form57_Load scales all of img into this 610x908 bitmap
    ''' and assigns it to PictureBox1, so the clipboard copy gets this size.
    ''' </summary>
    Public canvas As New Bitmap(610, 908) : Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-resolution page (1300x1935) that gyou2, gyou3 and gkakko draw on through g; printing
    ''' draws img rather than canvas, so the printout keeps this resolution.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935) : Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600) : Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' img3 is the surface kakko and gyou23 draw on through g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600) : Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600) : Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600) : Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Fixed font set; Form57_Load copies references to three of these into fonttype1 to fonttype3,
    ''' while gyou3 and the slot numbers use specific ones directly.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    ''' <summary>
    ''' fntgb, fntgeb and fnttb are the bold trio gyou3 always uses for long problems, whatever the
    ''' font choice on Form55.
    ''' </summary>
    Dim fntgb As New Font("ＭＳ 明朝", 18, FontStyle.Bold)
    Dim fntgeb As New Font("Times New Roman", 18, FontStyle.Bold Or FontStyle.Italic)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 9, FontStyle.Bold)

    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws every fraction bar, root overline, arc and the column divider.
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
    ''' Arrays run 0 to 100, but Form57_Load fills only 1 to 100 from Form55. moniti holds y
    ''' positions that Load reads at offsets i, i+10, i+20, i+30, i+40 and i+50 for problem slot i.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    ''' <summary>
    ''' mondai has slots 0 to 121, yet Load copies only 1 to 100; slot i is problem text, i+10 to
    ''' i+30 extra lines, and i+40 may hold the word "kakko" to request a brace.
    ''' </summary>
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' fonttype1 is the main text font, fonttype2 the small superscript font and fonttype3 the
    ''' italic font for letters; they stay Nothing until Form57_Load assigns them.
    ''' </summary>
    Dim fonttype1, fonttype2, fonttype3 As Font
    Public za(100) As String

    ''' <summary>
    ''' Counts Shift_JIS bytes: single-byte characters such as "a" or "7" give 1, full-width kana
    ''' and kanji give 2. The layout routines compare this with String.Length to decide whether a
    ''' character is half or full width.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength exceeds its length;
    ''' for example sRight("abcde", 2) gives "de" and sRight("ab", 5) gives "ab". A negative iLength
    ''' makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter; sLeft("abcde",
    ''' 2) gives "ab". A negative iLength passes the check and makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Prints the page: shows the printer dialog, then the page setup dialog, and prints only when
    ''' both return OK.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd As New Printing.PrintDocument : AddHandler pd.PrintPage, AddressOf Me.pd_PrintPage
        Dim prnDlg As New PrintDialog() : prnDlg.Document = pd
        ' Margins are in hundredths of an inch, so 150 gives 1.5 inches on each side; they are set
        ' before the page setup dialog opens, so the dialog shows them as its starting values.
        Dim pageSetup As New PageSetupDialog : pageSetup.Document = pd : pageSetup.PageSettings.Margins.Top = 150 : pageSetup.PageSettings.Margins.Bottom = 150 : pageSetup.PageSettings.Margins.Right = 150 : pageSetup.PageSettings.Margins.Left = 150
        ' The nested If means page setup is shown only after the printer dialog is accepted, and
        ' cancelling either skips printing.
        If prnDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then If pageSetup.ShowDialog() = System.Windows.Forms.DialogResult.OK Then pd.Print()
        ' pd.Print raises PrintPage before it returns, so these objects are released only after
        ' the page has been produced, or straight away when the user cancelled.
        pageSetup.Dispose() : prnDlg.Dispose() : pd.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the whole full-resolution page into the margin rectangle chosen in page setup.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim pageRect As Rectangle = e.MarginBounds
        ' DrawImage with a target rectangle stretches img to fill MarginBounds exactly, so width
        ' and height are scaled independently.
        e.Graphics.DrawImage(img, pageRect)
        ' The sheet always fits on one page, so the print job ends after this call.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws a tall "{" on g3: the glyph is rendered into a 30x60 tile and stretched to height bai,
    ''' so bai = 150 makes it 2.5 times as tall. The -10 and -13 shift aligns the glyph's inked part
    ''' with xx, yy.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img11 As New Bitmap(30, 60) : Dim g11 As Graphics = Graphics.FromImage(img11)
        ' The tile is filled white first, so the stretched image is an opaque white rectangle with
        ' a black brace.
        g11.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g11.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img11, xx - 10, yy - 13, 30, bai)
        g11.Dispose() : img11.Dispose()
    End Sub

    ''' <summary>
    ''' Same tall brace as kakko, but drawn on the main page through g; Form57_Load calls it with
    ''' bai = 150 beside each answer block.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img11 As New Bitmap(30, 60) : Dim g11 As Graphics = Graphics.FromImage(img11)
        g11.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g11.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img11, xx - 10, yy - 13, 30, bai)
        g11.Dispose() : img11.Dispose()
    End Sub

    ''' <summary>
    ''' Typesets markup string st on the main page starting at xx, yy. a is the x advance in pixels
    ''' within the current line, b the line's width in half-width units, and su the line length in
    ''' full-width characters; the marker characters select fractions, roots, superscripts and
    ''' brackets.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim img11 As New Bitmap(50, 100) : Dim g11 As Graphics = Graphics.FromImage(img11)
        ' e, j, l, ss and s3 are declared alongside the working variables; k, i, m, n, kaku and
        ' kaku2 are reset inside each fraction before use.
        Dim a, b, d, c, e, f, i, j, k, l, m, n, kaku As Integer
        Dim s, ss, s2, s3 As String
        Dim xx2, kaku2, xx3, su2 As Integer
        ' d = 40 is the line pitch; yy is moved down 12 px so the text baseline sits below the
        ' given position. cut starts False and changes how denominator digits are placed.
        Dim cut As Boolean = False : d = 40 : yy += 12 : a = 0 : b = 0
        ' VB evaluates st.Length once, so the loop runs once per original character even though st
        ' shrinks and grows inside; each pass handles the character at the front and then removes
        ' it.
        For bun As Integer = 1 To st.Length
            ' "Þ" and "Ý" only switch cut on or off; they draw nothing and take no width, but are
            ' still consumed at the end of the pass.
            If Strings.Left(st, 1) = "Þ" Then
                cut = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                cut = False
            Else
                ' Characters that sort from "a" upward and before "{" are drawn as italic letters
                ' with fonttype3, 2 px lower than the nominal baseline offset.
                If Strings.Left(st, 1) >= "a" And Strings.Left(st, bun) < "{" Then
                    g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + a, yy - 6 + 2)
                    ' m and w are wider glyphs, so they advance 22 px instead of 15; each letter
                    ' counts one half-width unit.
                    If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                        a += 22
                    Else
                        a += 15
                    End If
                    b += 1
                Else
                    If Strings.Left(st, 1) = "~" Then
                        ' "~" draws a small "3" as an exponent and advances 12 px.
                        g.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy) : a += 12 : b += 1
                    ElseIf Strings.Left(st, 1) = "Í" Then
                        ' "Í" draws "(" into the 50x100 tile and stretches it to 50x200 on the
                        ' page, giving a bracket twice the text height; the tile is refilled white
                        ' each time so the previous glyph does not carry over.
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("(", fonttype1, Brushes.Black, -7, 0) : g.DrawImage(img11, xx + a + 5, yy - 12, 50, 200) : a += 11 : b += 1
                    ElseIf Strings.Left(st, 1) = "Ì" Then
                        ' "Ì" is the matching ")" drawn the same way; its advance 14 - 5 + 3 is 12
                        ' px.
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString(")", fonttype1, Brushes.Black, -4, 0) : g.DrawImage(img11, xx + a + 3, yy - 12, 50, 200) : a += 14 - 5 + 3 : b += 1
                    ElseIf Strings.Left(st, 1) = "Ú" Then
                        ' "Ú" and "Ù" draw stretched "{" and "}" the same way as the round
                        ' brackets.
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("{", fonttype1, Brushes.Black, -7, 0) : g.DrawImage(img11, xx + a + 5, yy - 12, 50, 200) : a += 11 : b += 1
                    ElseIf Strings.Left(st, 1) = "Ù" Then
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("}", fonttype1, Brushes.Black, -4, 0) : g.DrawImage(img11, xx + a + 3, yy - 12, 50, 200) : a += 14 - 5 + 3 : b += 1
                    ElseIf Strings.Left(st, 1) = "&" Then
                        ' "&...&" is a square root. The opening marker is dropped, the text up to
                        ' the closing "&" becomes s, and that text is removed so the closing "&"
                        ' is consumed by the normal removal at the end of the pass. The closing
                        ' marker must exist: with none, IndexOf returns -1 and Strings.Left
                        ' throws. Because the loop count is fixed, later passes run out of
                        ' original characters; the appended spaces supply them, and each such pass
                        ' draws one padding space.
                        st = st.Remove(0, 1) + "   " : f = st.IndexOf("&") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                        ' Example: for s = "12" the √ sits at a + 3, the digits 19 px further
                        ' right, a grows by 2 * 16 + 24 = 56, and the overline runs from 32 px
                        ' before the new a to the new a, one pixel below yy.
                        g.DrawString("√", fonttype1, Brushes.Black, xx + a + 3, yy) : g.DrawString(s, fonttype1, Brushes.Black, xx + a + 3 + 19, yy) : a += s.Length * 16 + 24 : b += s.Length + 1 : g.DrawLine(pen1b, xx + a - s.Length * 16, yy + 1, xx + a, yy + 1)
                    ElseIf Strings.Left(st, 1) = "@" Then
                        ' "@...@" draws the enclosed text as one string instead of character by
                        ' character, advancing 16 px and one unit per character; parsing and
                        ' padding work as for the root.
                        st = st.Remove(0, 1) + "   " : f = st.IndexOf("@") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                        g.DrawString(s, fonttype1, Brushes.Black, xx + a + 3, yy) : a += s.Length * 16 : b += s.Length
                    ElseIf Strings.Left(st, 1) = "¢" Then
                        ' "¢...¢" draws the enclosed text and a small arc over it, parsed and
                        ' padded like the root.
                        st = st.Remove(0, 1) + "   " : f = st.IndexOf("¢") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                        ' The arc box is 24x10 and starts 8 px left of the text's middle (end
                        ' minus half of len * 16); angles 185 to 355 give the upper half of the
                        ' ellipse.
                        g.DrawString(s, fonttype1, Brushes.Black, xx + a + 3, yy) : a += s.Length * 16 : b += s.Length : g.DrawArc(pen1b, xx + a - s.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                    ElseIf Strings.Left(st, 1) = "Æ" Then
                        ' "Æ" stacks "+" above "-" 10 px apart as a plus-minus sign and advances
                        ' 17 px.
                        g.DrawString("+", fonttype1, Brushes.Black, xx + a + 3, yy - 2) : g.DrawString("-", fonttype1, Brushes.Black, xx + a + 3, yy + 8) : a += 17 : b += 1
                    ElseIf Strings.Left(st, 1) = "^" Then
                        ' "^" draws a small "2" on the baseline offset as a square exponent; "Ò"
                        ' and "Ó" draw "2" and "3" raised 12 px.
                        g.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy) : a += 12 : b += 1
                    ElseIf Strings.Left(st, 1) = "Ò" Then
                        g.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy - 12) : a += 12 : b += 1
                    ElseIf Strings.Left(st, 1) = "Ó" Then
                        g.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy - 12) : a += 12 : b += 1
                    ElseIf Strings.Left(st, 1) = "#" Then
                        ' "#num/den#" is a fraction. The numerator s is the text before "/", the
                        ' denominator s2 the text up to the closing "#", which stays at the front
                        ' for the end-of-pass removal. Both "/" and the closing "#" must be
                        ' present, or IndexOf gives -1 and Strings.Left throws; the appended
                        ' spaces, including a full-width one, feed the extra loop passes.
                        st = st.Remove(0, 1) + "  " : f = st.IndexOf("/") : s = Strings.Left(st, f) : st = st.Remove(0, f + 1) + "                   　  " : f = st.IndexOf("#") : s2 = Strings.Left(st, f) : st = st.Remove(0, f) + "                    　 "
                        ' Every fraction form starts 2 px right of the previous content.
                        a += 2
                        ' A numerator of "0" is drawn as a single 0 with no bar or denominator.
                        If s = "0" Then
                            g.DrawString("0", fonttype1, Brushes.Black, xx + a, yy) : a += 15 : b += 1
                        ElseIf s2 = "1" Then
                            g.DrawString(s, fonttype1, Brushes.Black, xx + a, yy) : a += s.Length * 15 : b += s.ToString.Length
                        ElseIf s.ToString.Length < s2.ToString.Length Then
                            k = (s2.ToString.Length - s.ToString.Length) * 7 : xx2 = xx + a + 5 : i = 0 : kaku = 0 : m = 0 : n = 0 : kaku2 = 0
                            For pp As Integer = 0 To s.Length - 1
                                If s.Substring(pp, 1) = "√" Then
                                    ' A √ in the numerator sets kaku = 6 (extra bar width), kaku2
                                    ' = 2 and remembers where the overline should start.
                                    g.DrawString("√", fonttype1, Brushes.Black, xx2 + k, yy - 12) : i = xx2 + 15 + 5 : xx2 += 15 + 2 : kaku = 6 : kaku2 = 2                               '分子が
                                    ' su2 counts the characters from the √ to the end of the
                                    ' numerator, which sets the overline length below.
                                    xx3 = xx2 : su2 = s.Length - s.IndexOf("√")
                                ElseIf s.Substring(pp, 1) = "Æ" Then
                                    g.DrawString("+", fonttype1, Brushes.Black, xx2 + k, yy - 14) : g.DrawString("-", fonttype1, Brushes.Black, xx2 + k, yy - 4) : xx2 += 14 '符号
                                ElseIf s.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, xx2 + k + 4, yy - 12) : xx2 += 10 '指数
                                Else
                                    ' Numerator letters use the italic font; "y" is placed 8 px
                                    ' higher than other letters, numerator text sits 12 px above
                                    ' the baseline.
                                    If s.Substring(pp, 1) >= "a" And s.Substring(pp, 1) <= "z" Then
                                        If s.Substring(pp, 1) = "y" Then
                                            g.DrawString(s.Substring(pp, 1), fonttype3, Brushes.Black, xx2 + k, yy - 12 - 5 - 3) : '分子の数
                                        Else
                                            g.DrawString(s.Substring(pp, 1), fonttype3, Brushes.Black, xx2 + k, yy - 12 - 5 + 2) : '分子の数
                                        End If
                                    Else
                                        g.DrawString(s.Substring(pp, 1), fonttype1, Brushes.Black, xx2 + k, yy - 12) : '分子の数
                                    End If
                                    xx2 += 14
                                End If
                                ' After a root, a "+" or "-" records in n where the sign starts so
                                ' an overline can stop before it.
                                If kaku = 6 Then                                                                                                                                                '符号の幅をとる
                                    If s.Substring(pp, 1) = "+" Or s.Substring(pp, 1) = "-" Then
                                        n = xx2 + 5 - 14
                                    End If
                                End If
                            Next
                            ' Overline length is 15 * su2 - 7 px from the root's right edge; for
                            ' "√3" su2 = 2, so the bar is 23 px long.
                            If s.IndexOf("√") >= 0 Then
                                g.DrawLine(pen1b, xx3 + k, yy - 11, xx3 + k + 15 * su2 - 7, yy - 11) '分子の√とる
                            End If

                            ' Denominator characters are placed on a fixed 15 px grid from the
                            ' fraction's left edge, 23 px below the numerator line.
                            For pp As Integer = 0 To s2.Length - 1
                                If s2.Substring(pp, 1) >= "a" And s2.Substring(pp, 1) <= "z" Then
                                    g.DrawString(s2.Substring(pp, 1), fonttype3, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 12 - 5 + 2) : '分母の数
                                ElseIf s2.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 12 + 2) '指数
                                ElseIf s2.Substring(pp, 1) = "ß" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + 15 + 15 * (pp + 1), 25 + yy - 9, xx + a + 15 + 15 * (pp + 1) + 10, 25 + yy - 9) '分母の√とる
                                ElseIf s2.Substring(pp, 1) = "á" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + 15 + 15 * (pp + 1), 25 + yy - 9, xx + a + 15 + 15 * (pp + 1) + 25, 25 + yy - 9) '分母の√とる
                                Else
                                    ' Without cut, denominator digits sit at the normal 23 px
                                    ' drop.
                                    If cut = False Then
                                        g.DrawString(s2.Substring(pp, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 12) : '分母の数
                                        g.DrawString(s2.Substring(pp, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 12) : '分母の数
                                    Else
                                        g.DrawString(s2.Substring(pp, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 8) : '分母の数
                                    End If
                                End If
                            Next
                            ' Bar length comes from the denominator: for "12", c = 2 * 13 + 5 =
                            ' 31, the bar spans 5 to 44 px from a, a grows by 43 and b by 3.
                            c = s2.ToString.Length * 13 + 5 : g.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + c + 13, 25 + yy - 12) : a += c + 7 + 5 : b += s2.ToString.Length + 1

                        Else
                            ' Numerator at least as long: the numerator starts at the left edge
                            ' and the denominator is shifted right by k = 7 px per character of
                            ' difference.
                            k = (s.ToString.Length - s2.ToString.Length) * 7 : xx2 = xx + a + 5 : i = 0 : kaku = 0 : m = 0 : n = 0 : kaku2 = 0
                            For pp As Integer = 0 To s.Length - 1
                                ' Same root handling as above, but i keeps the overline start so
                                ' it can be ended at a sign.
                                If s.Substring(pp, 1) = "√" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx2, yy - 12) : i = xx2 + 15 + 5 : xx2 += 15 + 2 : kaku = 6 : kaku2 = 2                               '分子が
                                ElseIf s.Substring(pp, 1) = "Æ" Then
                                    g.DrawString("+", fonttype1, Brushes.Black, xx2, yy - 14) : g.DrawString("-", fonttype1, Brushes.Black, xx2, yy - 4) : xx2 += 14 '符号
                                ElseIf s.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, xx2 + 4, yy - 12) : xx2 += 10 '指数
                                Else
                                    If s.Substring(pp, 1) >= "a" And s.Substring(pp, 1) <= "z" Then
                                        g.DrawString(s.Substring(pp, 1), fonttype3, Brushes.Black, xx2, yy - 12 - 5) : '分子の数
                                    Else
                                        g.DrawString(s.Substring(pp, 1), fonttype1, Brushes.Black, xx2, yy - 12) : '分子の数
                                    End If
                                    xx2 += 14
                                End If
                                If kaku = 6 Then                                                                                                                                                '符号の幅をとる
                                    If s.Substring(pp, 1) = "+" Or s.Substring(pp, 1) = "-" Then
                                        n = xx2 + 5 - 14
                                    End If
                                End If
                            Next
                            ' The overline ends at the first sign after the root when there is
                            ' one, else just past the numerator. For "√3+1" with start X: i =
                            ' X+20, the "+" makes n = X+36 and m = X+64, so the bar covers only
                            ' the 3.
                            If kaku = 6 Then
                                m = xx2 + 5
                                If m > n And n > 0 Then
                                    g.DrawLine(pen1b, i, yy - 11, n, yy - 11) '分子の√とる
                                Else
                                    g.DrawLine(pen1b, i, yy - 11, m, yy - 11) '分子の√とる
                                End If
                            End If
                            ' The denominator is shifted by k plus kaku2, so a root in the
                            ' numerator also nudges it 2 px.
                            For pp As Integer = 0 To s2.Length - 1
                                If s2.Substring(pp, 1) >= "a" And s2.Substring(pp, 1) <= "z" Then
                                    g.DrawString(s2.Substring(pp, 1), fonttype3, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 12 - 5 + 2) : '分母の数
                                ElseIf s2.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 12 + 2) '指数
                                ElseIf s2.Substring(pp, 1) = "ß" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + 15 + k + kaku2 + 15 * (pp + 1), 25 + yy - 9, xx + a + 15 + k + kaku2 + 15 * (pp + 1) + 10, 25 + yy - 9) '分母の√とる
                                ElseIf s2.Substring(pp, 1) = "á" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + 15 + k + kaku2 + 15 * (pp + 1), 25 + yy - 9, xx + a + 15 + k + kaku2 + 15 * (pp + 1) + 25, 25 + yy - 9) '分母の√とる
                                Else
                                    If cut = False Then
                                        g.DrawString(s2.Substring(pp, 1), fonttype1, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 12) '分母の数 
                                    Else
                                        g.DrawString(s2.Substring(pp, 1), fonttype1, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 8) : '分母の数 
                                    End If
                                End If
                            Next
                            ' Bar length comes from the numerator: for "√3", c = 2 * 14 + 5 = 33
                            ' and kaku = 6, so the bar spans 5 to 46 px and a grows by 46.
                            c = s.ToString.Length * 14 + 5 : g.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + c + 7 + kaku, 25 + yy - 12) : a += c + 7 + 5 + kaku - 5 : b += s.ToString.Length + 1
                        End If

                    Else
                        ' Any other character is drawn with the main font; its width depends on
                        ' its Shift_JIS byte count.
                        g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + a, yy)
                        ' Single-byte characters (including the padding spaces) advance 14 px and
                        ' count 1 unit; double-byte ones advance 28 px and count 2, except "°",
                        ' which is double-byte but advances only 12 px.
                        If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                            a += 14 : b += 1
                        Else
                            If Strings.Left(st, 1) = "°" Then
                                a += 12
                            Else
                                a += 28
                            End If
                            b += 2
                        End If
                    End If
                End If
            End If
            ' Wraps when the line reaches su full-width characters or passes 27 px per character;
            ' with su = 20 that is 40 half-width units or more than 540 px.
            If b >= su * 2 Or a > 27 * su Then
                ' If the next character is a Japanese or Latin comma or full stop, it is drawn at
                ' the end of this line instead of starting the next. The current character is
                ' removed here so the mark moves to the front and is consumed by the end-of-pass
                ' removal; the appended space keeps the character count in step.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + a, yy) : st += " " : st = st.Remove(0, 1) '行末に句読点がきてる時の対処
                End If
                ' Starts a new line d pixels lower at the left edge with an empty unit count.
                e = a : b = 0 : yy += d : a = 0
            End If
            ' Consumes the character handled in this pass; markers that read ahead have left their
            ' closing character here.
            st = st.Remove(0, 1)
        Next
        ' The tile bitmap is local to each call and released here.
        g11.Dispose() : img11.Dispose()
    End Sub

    ''' <summary>
    ''' Same typesetter as gyou2 tuned for long problems: bold fonts fixed to fntgb, fntgeb and
    ''' fnttb, 35 px line pitch, and the narrower widths held in ha to hh.
    ''' </summary>
    Sub gyou3(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim img11 As New Bitmap(50, 100) : Dim g11 As Graphics = Graphics.FromImage(img11)
        Dim a, b, d, c, e, f, i, j, k, l, m, n, kaku As Integer
        Dim s, ss, s2, s3 As String
        Dim xx2, kaku2, xx3, su2 As Integer
        Dim cut As Boolean = False : d = 35 : yy += 12 : a = 0 : b = 0
        Dim fontgb2 As Font = fntgb : Dim fntgeb2 As Font = fntgeb : Dim fnttb2 As Font = fnttb
        ' ha is the advance for m and w, hb for other letters and the denominator grid, hc for
        ' single-byte characters and numerator steps, hd for double-byte characters, he the letter
        ' drop, hf the "@" width per character, hg the superscript advance, hh the opening bracket
        ' advance.
        Dim ha As Integer = 19 : Dim hb As Integer = 13 : Dim hc As Integer = 11 : Dim hd As Integer = 24 : Dim he As Integer = 4 : Dim hf As Integer = 14 : Dim hg As Integer = 8 : Dim hh As Integer = 8
        For bun As Integer = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                cut = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                cut = False
            Else
                ' Letters here use the bold italic font with he = 4 px drop instead of the
                ' fonttype3 setting.
                If Strings.Left(st, 1) >= "a" And Strings.Left(st, bun) < "{" Then
                    g.DrawString(Strings.Left(st, 1), fntgeb2, Brushes.Black, xx + a, yy - 6 + he)
                    If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                        a += ha
                    Else
                        a += hb
                    End If
                    b += 1
                Else
                    If Strings.Left(st, 1) = "~" Then
                        ' This routine also accepts "¡", which draws a small "4" exponent.
                        g.DrawString("3", fnttb2, Brushes.Black, xx + a + 3, yy + 1) : a += hg : b += 1
                    ElseIf Strings.Left(st, 1) = "¡" Then
                        g.DrawString("4", fnttb2, Brushes.Black, xx + a + 3, yy + 1) : a += hg : b += 1
                    ElseIf Strings.Left(st, 1) = "Í" Then
                        ' The bracket tile is stretched to 210 px high here rather than 200.
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("(", fontgb2, Brushes.Black, -7, 0) : g.DrawImage(img11, xx + a + 5, yy - 12, 50, 210) : a += hh : b += 1
                    ElseIf Strings.Left(st, 1) = "Ì" Then
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString(")", fontgb2, Brushes.Black, -4, 0) : g.DrawImage(img11, xx + a + 3, yy - 12, 50, 210) : a += hc - 5 + 3 : b += 1
                    ElseIf Strings.Left(st, 1) = "Ú" Then
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("{", fontgb2, Brushes.Black, -7, 0) : g.DrawImage(img11, xx + a + 5, yy - 12, 50, 210) : a += hh : b += 1
                    ElseIf Strings.Left(st, 1) = "Ù" Then
                        g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("}", fontgb2, Brushes.Black, -4, 0) : g.DrawImage(img11, xx + a + 3, yy - 12, 50, 210) : a += hc - 5 + 3 : b += 1
                    ElseIf Strings.Left(st, 1) = "&" Then
                        st = st.Remove(0, 1) + "   " : f = st.IndexOf("&") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                        ' Root widths use the bold font: √ then text 12 px right, a grows by 13
                        ' per character plus 17, and the overline spans 12 px per character ending
                        ' at the new a.
                        g.DrawString("√", fontgb2, Brushes.Black, xx + a + 3, yy - 1) : g.DrawString(s, fontgb2, Brushes.Black, xx + a + 3 + 12, yy + 1) : a += s.Length * 13 + 17 : b += s.Length + 1 : g.DrawLine(pen1b, xx + a - s.Length * 12, yy + 0, xx + a, yy + 0)
                    ElseIf Strings.Left(st, 1) = "@" Then
                        st = st.Remove(0, 1) + "   " : f = st.IndexOf("@") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                        g.DrawString(s, fontgb2, Brushes.Black, xx + a + 3, yy) : a += s.Length * hf : b += s.Length
                    ElseIf Strings.Left(st, 1) = "¢" Then
                        st = st.Remove(0, 1) + "   " : f = st.IndexOf("¢") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                        g.DrawString(s, fontgb2, Brushes.Black, xx + a + 3, yy) : a += s.Length * 16 : b += s.Length : g.DrawArc(pen1b, xx + a - s.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                    ElseIf Strings.Left(st, 1) = "Æ" Then
                        g.DrawString("+", fontgb2, Brushes.Black, xx + a + 3, yy - 2) : g.DrawString("-", fontgb2, Brushes.Black, xx + a + 3, yy + 8) : a += 17 : b += 1
                    ElseIf Strings.Left(st, 1) = "^" Then
                        g.DrawString("2", fnttb2, Brushes.Black, xx + a + 3, yy + 1) : a += hg : b += 1
                    ElseIf Strings.Left(st, 1) = "Ò" Then
                        g.DrawString("2", fnttb2, Brushes.Black, xx + a + 3, yy - 12) : a += 12 : b += 1
                    ElseIf Strings.Left(st, 1) = "Ó" Then
                        g.DrawString("3", fnttb2, Brushes.Black, xx + a + 3, yy - 12) : a += 12 : b += 1
                    ElseIf Strings.Left(st, 1) = "#" Then
                        ' Fraction parsing is identical to gyou2, with the same requirement that
                        ' "/" and the closing "#" are present.
                        st = st.Remove(0, 1) + "  " : f = st.IndexOf("/") : s = Strings.Left(st, f) : st = st.Remove(0, f + 1) + "                   　  " : f = st.IndexOf("#") : s2 = Strings.Left(st, f) : st = st.Remove(0, f) + "                    　 "
                        a += 2
                        If s = "0" Then
                            g.DrawString("0", fontgb2, Brushes.Black, xx + a, yy) : a += hb : b += 1
                        ElseIf s2 = "1" Then
                            g.DrawString(s, fontgb2, Brushes.Black, xx + a, yy) : a += s.Length * hb : b += s.ToString.Length
                        ElseIf s.ToString.Length < s2.ToString.Length Then
                            ' Numerator centring still uses 7 px per character of difference, even
                            ' though the character step here is hc = 11.
                            k = (s2.ToString.Length - s.ToString.Length) * 7 : xx2 = xx + a + 5 : i = 0 : kaku = 0 : m = 0 : n = 0 : kaku2 = 0
                            For pp As Integer = 0 To s.Length - 1
                                If s.Substring(pp, 1) = "√" Then
                                    g.DrawString("√", fontgb2, Brushes.Black, xx2 + k, yy - 12) : i = xx2 + hb + 5 : xx2 += hb + 2 : kaku = 6 : kaku2 = 2                               '分子が
                                    xx3 = xx2 : su2 = s.Length - s.IndexOf("√")
                                ElseIf s.Substring(pp, 1) = "Æ" Then
                                    g.DrawString("+", fontgb2, Brushes.Black, xx2 + k, yy - hc) : g.DrawString("-", fontgb2, Brushes.Black, xx2 + k, yy - 4) : xx2 += hc '符号
                                ElseIf s.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fnttb2, Brushes.Black, xx2 + k + 4, yy - 12 + 1) : xx2 += 10 '指数
                                Else
                                    If s.Substring(pp, 1) >= "a" And s.Substring(pp, 1) <= "z" Then
                                        g.DrawString(s.Substring(pp, 1), fntgeb2, Brushes.Black, xx2 + k, yy - 12 - 5 + he) '分子の数
                                    Else
                                        g.DrawString(s.Substring(pp, 1), fontgb2, Brushes.Black, xx2 + k, yy - 12) : '分子の数
                                    End If
                                    xx2 += hc
                                End If
                                If kaku = 6 Then                                                                                                                                                '符号の幅をとる
                                    If s.Substring(pp, 1) = "+" Or s.Substring(pp, 1) = "-" Then
                                        n = xx2 + 5 - hc
                                    End If
                                End If
                            Next
                            If s.IndexOf("√") >= 0 Then
                                g.DrawLine(pen1b, xx3 + k, yy - 13, xx3 + k + hb * su2 - 7, yy - 13) '分子の√とる
                            End If

                            For pp As Integer = 0 To s2.Length - 1
                                If s2.Substring(pp, 1) >= "a" And s2.Substring(pp, 1) <= "z" Then
                                    g.DrawString(s2.Substring(pp, 1), fntgeb2, Brushes.Black, xx + a + 5 + hb * pp, 23 + yy - 12 - 5 + he) '分母の数
                                ElseIf s2.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fnttb2, Brushes.Black, xx + a + 5 + hb * pp, 23 + yy - 12 + 2) '指数
                                ElseIf s2.Substring(pp, 1) = "ß" Then
                                    g.DrawString("√", fontgb2, Brushes.Black, xx + a + 5 + hb * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + hb + hb * (pp + 1), 25 + yy - 9, xx + a + hb + hb * (pp + 1) + 10, 25 + yy - 9) '分母の√とる
                                ElseIf s2.Substring(pp, 1) = "á" Then
                                    g.DrawString("√", fontgb2, Brushes.Black, xx + a + 5 + hb * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + hb + hb * (pp + 1), 25 + yy - 9, xx + a + hb + hb * (pp + 1) + 25, 25 + yy - 9) '分母の√とる
                                Else
                                    If cut = False Then
                                        g.DrawString(s2.Substring(pp, 1), fontgb2, Brushes.Black, xx + a + 5 + hb * pp, 23 + yy - 10) : '分母の数
                                    Else
                                        g.DrawString(s2.Substring(pp, 1), fontgb2, Brushes.Black, xx + a + 5 + hb * pp, 23 + yy - 8) : '分母の数
                                    End If
                                End If
                            Next
                            ' Bar length here is 9 px per denominator character plus 5; "12" gives
                            ' c = 23 and a grows by 35.
                            c = s2.ToString.Length * 9 + 5 : g.DrawLine(pen1b, xx + a + 5, 25 + yy - 13, xx + a + c + 13, 25 + yy - 13) : a += c + 7 + 5 : b += s2.ToString.Length + 1

                        Else
                            ' In the numerator-wider case the denominator shift is only 3 px per
                            ' character of difference; "123" over "4" gives k = 6.
                            k = (s.ToString.Length - s2.ToString.Length) * 3 : xx2 = xx + a + 5 : i = 0 : kaku = 0 : m = 0 : n = 0 : kaku2 = 0
                            For pp As Integer = 0 To s.Length - 1
                                If s.Substring(pp, 1) = "√" Then
                                    g.DrawString("√", fontgb2, Brushes.Black, xx2, yy - 14) : i = xx2 + hb + 5 : xx2 += hb + 2 : kaku = 6 : kaku2 = 2                               '分子が
                                ElseIf s.Substring(pp, 1) = "Æ" Then
                                    g.DrawString("+", fontgb2, Brushes.Black, xx2, yy - hc) : g.DrawString("-", fontgb2, Brushes.Black, xx2, yy - 4) : xx2 += hc '符号
                                ElseIf s.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fnttb2, Brushes.Black, xx2 + 4, yy - 12) : xx2 += 10 '指数
                                Else
                                    If s.Substring(pp, 1) >= "a" And s.Substring(pp, 1) <= "z" Then
                                        g.DrawString(s.Substring(pp, 1), fntgeb2, Brushes.Black, xx2, yy - 12 - 5 + he) : '分子の数
                                    Else
                                        g.DrawString(s.Substring(pp, 1), fontgb2, Brushes.Black, xx2, yy - 12) : '分子の数
                                    End If
                                    xx2 += hc
                                End If
                                If kaku = 6 Then                                                                                                                                                '符号の幅をとる
                                    If s.Substring(pp, 1) = "+" Or s.Substring(pp, 1) = "-" Then
                                        n = xx2 + 5 - hc
                                    End If
                                End If
                            Next
                            If kaku = 6 Then
                                m = xx2 + 5
                                If m > n And n > 0 Then
                                    g.DrawLine(pen1b, i, yy - 13, n, yy - 13) '分子の√とる
                                Else
                                    g.DrawLine(pen1b, i, yy - 13, m, yy - 13) '分子の√とる
                                End If
                            End If
                            For pp As Integer = 0 To s2.Length - 1
                                If s2.Substring(pp, 1) >= "a" And s2.Substring(pp, 1) <= "z" Then
                                    g.DrawString(s2.Substring(pp, 1), fntgeb2, Brushes.Black, xx + a + 5 + k + kaku2 + hb * pp, 23 + yy - 12 - 5 + he) : '分母の数
                                ElseIf s2.Substring(pp, 1) = "^" Then
                                    g.DrawString("2", fnttb2, Brushes.Black, xx + a + 5 + k + kaku2 + hb * pp, 23 + yy - 12 + 2) '指数
                                ElseIf s2.Substring(pp, 1) = "ß" Then
                                    g.DrawString("√", fontgb2, Brushes.Black, xx + a + 5 + k + kaku2 + hb * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + hb + k + kaku2 + hb * (pp + 1), 25 + yy - 9, xx + a + hb + k + kaku2 + hb * (pp + 1) + 10, 25 + yy - 9) '分母の√とる
                                ElseIf s2.Substring(pp, 1) = "á" Then
                                    g.DrawString("√", fontgb2, Brushes.Black, xx + a + 5 + k + kaku2 + hb * pp, 23 + yy - 8) '分母の√
                                    cut = True : g.DrawLine(pen1b, xx + a + hb + k + kaku2 + hb * (pp + 1), 25 + yy - 9, xx + a + hb + k + kaku2 + hb * (pp + 1) + 25, 25 + yy - 9) '分母の√とる
                                Else
                                    If cut = False Then
                                        g.DrawString(s2.Substring(pp, 1), fontgb2, Brushes.Black, xx + a + 5 + k + kaku2 + hb * pp, 23 + yy - 12) : '分母の数 
                                    Else
                                        g.DrawString(s2.Substring(pp, 1), fontgb2, Brushes.Black, xx + a + 5 + k + kaku2 + hb * pp, 23 + yy - 8) : '分母の数 
                                    End If
                                End If
                            Next
                            ' Bar length uses hc: for "√3", c = 2 * 11 + 5 = 27 and with kaku = 6
                            ' a grows by 40.
                            c = s.ToString.Length * hc + 5 : g.DrawLine(pen1b, xx + a + 5, 25 + yy - 13, xx + a + c + 7 + kaku, 25 + yy - 13) : a += c + 7 + 5 + kaku - 5 : b += s.ToString.Length + 1
                        End If
                    Else
                        g.DrawString(Strings.Left(st, 1), fontgb2, Brushes.Black, xx + a, yy)
                        If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                            a += hc : b += 1
                        Else
                            If Strings.Left(st, 1) = "°" Then
                                a += 12
                            Else
                                a += hd
                            End If
                            b += 2
                        End If
                    End If
                End If
            End If
            ' Same wrap rule as gyou2; Load passes su = 24, so a line ends at 48 half-width units
            ' or beyond 648 px.
            If b >= su * 2 Or a > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fontgb2, Brushes.Black, xx + a, yy) : st += " " : st = st.Remove(0, 1) '行末に句読点がきてる時の対処
                End If
                e = a : b = 0 : yy += d : a = 0
            End If
            st = st.Remove(0, 1)
        Next
        g11.Dispose() : img11.Dispose()
    End Sub

    ''' <summary>
    ''' Variant of gyou2 that draws on g3 instead of the main page; it has no "Þ"/"Ý" switching and
    ''' no root markers in denominators.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim img11 As New Bitmap(50, 100) : Dim g11 As Graphics = Graphics.FromImage(img11)
        Dim a, b, d, c, e, f, i, j, k, l, m, n, kaku As Integer
        Dim s, ss, s2, s3 As String
        Dim xx2, kaku2 As Integer
        d = 40 : yy += 12 : a = 0 : b = 0
        For bun As Integer = 1 To st.Length
            ' The letter test here is a plain range from "a" to "z".
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + a, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    a += 22
                Else
                    a += 15
                End If
                b += 1
            Else
                If Strings.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy) : a += 12 : b += 1
                ElseIf Strings.Left(st, 1) = "Í" Then
                    g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("(", fonttype1, Brushes.Black, -7, 0) : g3.DrawImage(img11, xx + a + 5, yy - 12, 50, 200) : a += 11 : b += 1
                ElseIf Strings.Left(st, 1) = "Ì" Then
                    g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString(")", fonttype1, Brushes.Black, -4, 0) : g3.DrawImage(img11, xx + a + 3, yy - 12, 50, 200) : a += 14 - 5 + 3 : b += 1
                ElseIf Strings.Left(st, 1) = "Ú" Then
                    g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("{", fonttype1, Brushes.Black, -7, 0) : g3.DrawImage(img11, xx + a + 5, yy - 12, 50, 200) : a += 11 : b += 1
                ElseIf Strings.Left(st, 1) = "Ù" Then
                    g11.FillRectangle(Brushes.White, 0, 0, 50, 100) : g11.DrawString("}", fonttype1, Brushes.Black, -4, 0) : g3.DrawImage(img11, xx + a + 3, yy - 12, 50, 200) : a += 14 - 5 + 3 : b += 1
                ElseIf Strings.Left(st, 1) = "&" Then
                    st = st.Remove(0, 1) + "   " : f = st.IndexOf("&") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                    g3.DrawString("√", fonttype1, Brushes.Black, xx + a + 3, yy) : g3.DrawString(s, fonttype1, Brushes.Black, xx + a + 3 + 19, yy) : a += s.Length * 16 + 24 : b += s.Length + 1 : g3.DrawLine(pen1b, xx + a - s.Length * 16, yy + 1, xx + a, yy + 1)
                ElseIf Strings.Left(st, 1) = "@" Then
                    st = st.Remove(0, 1) + "   " : f = st.IndexOf("@") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                    g3.DrawString(s, fonttype1, Brushes.Black, xx + a + 3, yy) : a += s.Length * 16 : b += s.Length
                ElseIf Strings.Left(st, 1) = "¢" Then
                    st = st.Remove(0, 1) + "   " : f = st.IndexOf("¢") : s = Strings.Left(st, f) : s2 = "" : For pp As Integer = 1 To s.Length + 2 : s2 += " " : Next : st = st.Remove(0, f) + s2
                    g3.DrawString(s, fonttype1, Brushes.Black, xx + a + 3, yy) : a += s.Length * 16 : b += s.Length : g3.DrawArc(pen1b, xx + a - s.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                ElseIf Strings.Left(st, 1) = "Æ" Then
                    g3.DrawString("+", fonttype1, Brushes.Black, xx + a + 3, yy - 2) : g3.DrawString("-", fonttype1, Brushes.Black, xx + a + 3, yy + 8) : a += 17 : b += 1
                ElseIf Strings.Left(st, 1) = "^" Then
                    g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy) : a += 12 : b += 1
                ElseIf Strings.Left(st, 1) = "Ò" Then
                    g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 3, yy - 12) : a += 12 : b += 1
                ElseIf Strings.Left(st, 1) = "Ó" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + a + 3, yy - 12) : a += 12 : b += 1
                ElseIf Strings.Left(st, 1) = "#" Then
                    st = st.Remove(0, 1) + "  " : f = st.IndexOf("/") : s = Strings.Left(st, f) : st = st.Remove(0, f + 1) + "                   　  " : f = st.IndexOf("#") : s2 = Strings.Left(st, f) : st = st.Remove(0, f) + "                    　 "
                    a += 2
                    If s = "0" Then
                        g3.DrawString("0", fonttype1, Brushes.Black, xx + a, yy) : a += 15 : b += 1
                    ElseIf s2 = "1" Then
                        g3.DrawString(s, fonttype1, Brushes.Black, xx + a, yy) : a += s.Length * 15 : b += s.ToString.Length
                    ElseIf s.ToString.Length < s2.ToString.Length Then
                        k = (s2.ToString.Length - s.ToString.Length) * 7 : xx2 = xx + a + 5 : i = 0 : kaku = 0 : m = 0 : n = 0 : kaku2 = 0
                        For pp As Integer = 0 To s.Length - 1
                            If s.Substring(pp, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, xx2 + k, yy - 12) : i = xx2 + 15 + 5 : xx2 += 15 + 2 : kaku = 6 : kaku2 = 2                               '分子が
                            ElseIf s.Substring(pp, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, xx2 + k, yy - 14) : g3.DrawString("-", fonttype1, Brushes.Black, xx2 + k, yy - 4) : xx2 += 14 '符号
                            ElseIf s.Substring(pp, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx2 + k + 4, yy - 12) : xx2 += 10 '指数
                            Else
                                If s.Substring(pp, 1) >= "a" And s.Substring(pp, 1) <= "z" Then
                                    g3.DrawString(s.Substring(pp, 1), fonttype3, Brushes.Black, xx2 + k, yy - 12 - 5 + 2) : '分子の数
                                Else
                                    g3.DrawString(s.Substring(pp, 1), fonttype1, Brushes.Black, xx2 + k, yy - 12) : '分子の数
                                End If
                                xx2 += 14
                            End If
                            If kaku = 6 Then                                                                                                                                                '符号の幅をとる
                                If s.Substring(pp, 1) = "+" Or s.Substring(pp, 1) = "-" Then
                                    n = xx2 + 5 - 14
                                End If
                            End If
                        Next
                        ' In this branch the numerator root overline is computed from i, n and m
                        ' like the wider-numerator case, then shifted by k so it follows the
                        ' centred numerator.
                        If kaku = 6 Then
                            m = xx2 + 5
                            If m > n And n > 0 Then
                                g3.DrawLine(pen1b, i + k, yy - 11, n + k, yy - 11) '分子の√とる
                            Else
                                g3.DrawLine(pen1b, i + k, yy - 11, m + k, yy - 11) '分子の√とる
                            End If
                        End If
                        ' Denominator characters are drawn on the 15 px grid without any cut
                        ' handling.
                        For pp As Integer = 0 To s2.Length - 1
                            If s2.Substring(pp, 1) >= "a" And s2.Substring(pp, 1) <= "z" Then
                                g3.DrawString(s2.Substring(pp, 1), fonttype3, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 12 - 5 + 2) : '分母の数
                            ElseIf s2.Substring(pp, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 12 + 2) '指数
                            Else
                                g3.DrawString(s2.Substring(pp, 1), fonttype1, Brushes.Black, xx + a + 5 + 15 * pp, 23 + yy - 12) : '分母の数
                            End If
                        Next
                        c = s2.ToString.Length * 13 + 5 : g3.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + c + 13, 25 + yy - 12) : a += c + 7 + 5 : b += s2.ToString.Length + 1

                    Else
                        k = (s.ToString.Length - s2.ToString.Length) * 7 : xx2 = xx + a + 5 : i = 0 : kaku = 0 : m = 0 : n = 0 : kaku2 = 0
                        For pp As Integer = 0 To s.Length - 1
                            If s.Substring(pp, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, xx2, yy - 12) : i = xx2 + 15 + 5 : xx2 += 15 + 2 : kaku = 6 : kaku2 = 2                               '分子が
                            ElseIf s.Substring(pp, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, xx2, yy - 14) : g3.DrawString("-", fonttype1, Brushes.Black, xx2, yy - 4) : xx2 += 14 '符号
                            ElseIf s.Substring(pp, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx2 + 4, yy - 12) : xx2 += 10 '指数
                            Else
                                If s.Substring(pp, 1) >= "a" And s.Substring(pp, 1) <= "z" Then
                                    g3.DrawString(s.Substring(pp, 1), fonttype3, Brushes.Black, xx2, yy - 12 - 5 + 2) : '分子の数
                                Else
                                    g3.DrawString(s.Substring(pp, 1), fonttype1, Brushes.Black, xx2, yy - 12) : '分子の数
                                End If
                                xx2 += 14
                            End If
                            If kaku = 6 Then                                                                                                                                                '符号の幅をとる
                                If s.Substring(pp, 1) = "+" Or s.Substring(pp, 1) = "-" Then
                                    n = xx2 + 5 - 14
                                End If
                            End If
                        Next
                        If kaku = 6 Then
                            m = xx2 + 5
                            If m > n And n > 0 Then
                                g3.DrawLine(pen1b, i, yy - 11, n, yy - 11) '分子の√とる
                            Else
                                g3.DrawLine(pen1b, i, yy - 11, m, yy - 11) '分子の√とる
                            End If
                        End If
                        For pp As Integer = 0 To s2.Length - 1
                            If s2.Substring(pp, 1) >= "a" And s2.Substring(pp, 1) <= "z" Then
                                g3.DrawString(s2.Substring(pp, 1), fonttype3, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 12 - 5 + 2) : '分母の数
                            ElseIf s2.Substring(pp, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 12 + 2) '指数
                            Else
                                g3.DrawString(s2.Substring(pp, 1), fonttype1, Brushes.Black, xx + a + 5 + k + kaku2 + 15 * pp, 23 + yy - 12) : '分母の数
                            End If
                        Next
                        c = s.ToString.Length * 14 + 5 : g3.DrawLine(pen1b, xx + a + 5, 25 + yy - 12, xx + a + c + 7 + kaku, 25 + yy - 12) : a += c + 7 + 5 + kaku - 5 : b += s.ToString.Length + 1
                    End If
                Else
                    g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + a, yy)
                    If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                        a += 14 : b += 1
                    Else
                        If Strings.Left(st, 1) = "°" Then
                            a += 12
                        Else
                            a += 28
                        End If
                        b += 2
                    End If
                End If
            End If
            If b >= su * 2 Or a > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + a, yy) : st += " " : st = st.Remove(0, 1) '行末に句読点がきてる時の対処
                End If
                e = a : b = 0 : yy += d : a = 0
            End If
            st = st.Remove(0, 1)
        Next
        g11.Dispose() : img11.Dispose()
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then puts the picture box image (the reduced canvas) on the
    ''' clipboard.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If result = System.Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    ' The True argument keeps the image on the clipboard after the application
                    ' exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Builds the whole sheet once when the form loads: chooses fonts, copies data from Form55,
    ''' lays out six problems, then shows the result.
    ''' </summary>
    Private Sub Form57_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The checked radio button selects the bold font trio; otherwise the regular main font, 12
        ' pt sans superscripts and plain italic letters are used.
        If Form55.RadioButton1.Checked = True Then
            fonttype1 = fntb : fonttype2 = fnttb : fonttype3 = fntccb
        Else
            fonttype1 = fnt : fonttype2 = fntt : fonttype3 = fntcc
        End If

        Dim t, bai2 As Integer
        ' Index 0 of each array is skipped, so data at index 0 on Form55 is not copied.
        For pn As Integer = 1 To 100
            moniti(pn) = Form55.moniti(pn) : monkotas(pn) = Form55.monkotas(pn) : za(pn) = Form55.za(pn)
        Next
        For pn As Integer = 1 To 100
            mondai(pn) = Form55.mondai(pn)
        Next
        ' Clears the page to white, since a new bitmap starts transparent and transparent areas
        ' would not print or copy as white.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        ' Slots 1 to 3 fill the left column and 4 to 6 the right one (t = 653 px); bai2 moves each
        ' slot down by a third of the page.
        For i As Integer = 1 To 6
            Select Case i
                Case 1 : t = 0 : bai2 = 0
                ' 1 * 1290 / 2 is a floating division giving 645, stored in the Integer bai2;
                ' slots 3 and 6 get 1290.
                Case 2 : t = 0 : bai2 = 1 * 1290 / 2
                Case 3 : t = 0 : bai2 = 2 * 1290 / 2
                Case 4 : t = 653 : bai2 = 0
                Case 5 : t = 653 : bai2 = 1 * 1290 / 2
                Case 6 : t = 653 : bai2 = 2 * 1290 / 2
            End Select
            ' Writes the slot number as a full-width digit followed by "." 13 px below the
            ' problem's y position.
            g.DrawString(StrConv(i.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + t, moniti(i) + 13 + bai2) '分野目次番号
            ' A "kakko" entry at i+40 adds a brace at a fixed point, 200 px from the column edge.
            If mondai(i + 40) = "kakko" Then gkakko(200 + t, 10 + bai2, 150) '案件が大の時の対応
            ' The <> "" tests also skip entries that are Nothing, because VB string comparison
            ' treats Nothing as ""; a zero y position also skips the line. mondai(i+30) is drawn
            ' at moniti(i+40).
            If mondai(i + 10) <> "" And moniti(i + 10) <> 0 Then gyou2(20 + t, moniti(i + 10) + bai2, mondai(i + 10), 20) ' 項目を書く 
            If mondai(i + 20) <> "" And moniti(i + 20) <> 0 Then gyou2(20 + t, moniti(i + 20) + bai2, mondai(i + 20), 20) ' 項目を書く 
            If mondai(i + 30) <> "" And moniti(i + 40) <> 0 Then gyou2(20 + t, moniti(i + 40) + bai2, mondai(i + 30), 20) ' 項目を書く 
            ' Texts under 230 characters use gyou2 and place answers at moniti(i+30); longer ones
            ' use the smaller gyou3 with 24-character lines and put answers at a fixed 400 px.
            ' mondai(i) must not be Nothing here, since reading Length on Nothing throws.
            If mondai(i).Length < 230 Then
                gyou2(20 + t, moniti(i) + bai2, mondai(i), 20) ' 項目を書く 
                ' The brace sits 50 px right of the column edge and the two answer lines sit
                ' beside it, 60 px apart; monkotas(i) and monkotas(i+10) must be strings, because
                ' gyou2 reads st.Length.
                gkakko(7 + t + 50, moniti(i + 30) + bai2 + 13, 150) : gyou2(20 + t + 50, moniti(i + 30) + bai2, monkotas(i), 18) ' 答えを書く
                gyou2(20 + t + 50, moniti(i + 30) + bai2 + 60, monkotas(i + 10), 18) ' 答えを書く
            Else
                gyou3(20 + t, moniti(i) + bai2, mondai(i), 24) ' 項目を書く 
                ' For long problems the brace and answers are placed at y = 400 regardless of
                ' moniti(i+30).
                gkakko(7 + t + 50, 400 + bai2 + 13, 150) : gyou2(20 + t + 50, 400 + bai2, monkotas(i), 18) ' 答えを書く
                gyou2(20 + t + 50, 400 + bai2 + 60, monkotas(i + 10), 18) ' 答えを書く
            End If
            ' An optional alternative answer at i+50 gets an "または " prefix and its own y position.
            If monkotas(i + 50) <> "" And moniti(i + 50) <> 0 Then gyou2(20 + t + 50, moniti(i + 50) + bai2, "または " + monkotas(i + 50), 18) ' 答えを書く
            gyou2(100 + t, 590 + bai2, "答え．", 18) ' 答えを書く
            If mondai(i + 20) <> "" Then gyou2(170 + t, 590 + bai2, monkotas(i + 20) + "," + monkotas(i + 30), 18) ' 答えを書く
        Next

        ' Vertical divider between the two columns, just left of the right column's 653 px offset.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Scales the 1300x1935 page by about 0.47 into the 610x908 canvas, keeping the
        ' proportions, because 1300 / 610 and 1935 / 908 both come to roughly 2.13.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas
    End Sub

End Class
