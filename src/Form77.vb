' Renders six math problems onto one large page bitmap, two columns of three cells, using text and
' positions copied from Form75's arrays. The page is then shown scaled down in PictureBox1, and it
' can also be printed at full size or copied to the clipboard. Text goes through gyou2, or its
' bolder and tighter twin gyou3. Each walks a string one character at a time and treats marker
' characters as commands for superscripts, tall brackets, roots and stacked fractions, wrapping
' lines by a width budget. Form77_Load must run first: it picks the fonts gyou2 relies on and
' fills img, which the print handler and the picture box both read. The drawing helpers share the
' form-level Graphics objects instead of receiving them as parameters.
Imports System.Drawing.Printing

Public Class Form77
    Dim memoryImage As Bitmap

    ''' <summary>
    ''' canvas is the 610×908 display copy: Form77_Load scales img into it through gc and gives it
    ''' to PictureBox1, so it is also the image the clipboard receives.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' img is the full-resolution 1300×1935 page that every problem is drawn onto through g;
    ''' pd_PrintPage stretches this bitmap rather than canvas, so prints keep the full detail.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' kakko and gyou23 draw through g3 into img3, a 300×600 surface separate from the page held in
    ''' img.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    ''' <summary>
    ''' Fonts are created once per form instance. Form77_Load copies one of two trios
    ''' (fntb/fnttb/fntccb or fnt/fntt/fntcc) into fonttype1–3, while gyou3 uses the bold fntgb,
    ''' fntgeb and fnttb directly.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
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
    ''' pen1b draws every fraction bar, root overline and arc in the drawing routines, as well as
    ''' the column divider in Form77_Load.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)

    Dim rnd As New Random

    ''' <summary>
    ''' Parallel arrays filled from Form75 in Form77_Load, using slots 1 to 100 only, so slot 0
    ''' keeps its default. moniti holds y positions inside a cell; offsets of 10, 20, 30 and so on
    ''' from a problem's number select that problem's extra lines, choices and answers.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(121) As String
    Public monnum As Integer

    ''' <summary>
    ''' fonttype1 is the body font, fonttype2 the small superscript font and fonttype3 the italic
    ''' font for lowercase Latin letters. gyou2 and gyou23 read them, and they stay Nothing until
    ''' Form77_Load assigns them, so DrawString would reject them if those routines ran earlier.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String

    ''' <summary>
    ''' Counts the bytes the string takes in Shift_JIS: a half-width letter gives 1 and a full-width
    ''' kana or kanji gives 2. The gyou routines compare this count with Length to tell half-width
    ''' characters from full-width ones.
    ''' </summary>
    Public Overloads Shared Function LenB(stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter; e.g.
    ''' sRight("abcde", 2) gives "de" and sRight("ab", 5) gives "ab".
    ''' </summary>
    Public Shared Function sRight(stTarget As String, iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter; e.g.
    ''' sLeft("abcde", 2) gives "ab" and sLeft("ab", 5) gives "ab".
    ''' </summary>
    Public Shared Function sLeft(stTarget As String, iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Both dialogs share this one PrintDocument, so the page settings chosen in the setup
        ' dialog are the ones pd.Print uses and pd_PrintPage sees.
        Dim pd As New PrintDocument()
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        ' プリントダイアログのインスタンスを作成
        Dim pdlg As New PrintDialog()
        pdlg.Document = pd

        ' ページ設定ダイアログのインスタンスを作成
        Dim psdlg As New PageSetupDialog()
        psdlg.Document = pd
        ' PageSettings margins are in hundredths of an inch, so 150 sets 1.5-inch margins on every
        ' side before the setup dialog opens. pd_PrintPage picks up the final values through
        ' MarginBounds.
        psdlg.PageSettings.Margins.Top = 150
        psdlg.PageSettings.Margins.Bottom = 150
        psdlg.PageSettings.Margins.Right = 150
        psdlg.PageSettings.Margins.Left = 150

        ' ダイアログを表示
        If (pdlg.ShowDialog() = DialogResult.OK) Then
            ' The print dialog comes first and the setup dialog second; cancelling either one
            ' means nothing is printed.
            If (psdlg.ShowDialog() = DialogResult.OK) Then
                ' 印刷する
                pd.Print()
            End If
        End If
        ' Disposal runs on every path, including the paths where a dialog was cancelled.
        psdlg.Dispose()
        pdlg.Dispose()
        pd.Dispose()
    End Sub

    ' 印刷時に発生するイベント
    Private Sub pd_PrintPage(sender As Object, e As PrintPageEventArgs)

        ' 印刷する領域の設定
        Dim rect As Rectangle = e.MarginBounds

        ' DrawImage stretches the 1300×1935 img to fill MarginBounds exactly. The printed
        ' proportions therefore follow the printable area, not the bitmap.
        e.Graphics.DrawImage(img, rect)

        '印刷するのは一枚だけ
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws a tall opening brace on g3. The glyph is rendered in fntc into a white 30×60 scratch
    ''' bitmap, then stretched to 30×bai at 10 px left and 13 px above (xx, yy); bai = 150 makes it
    ''' 2.5 times the scratch height. The scratch image is opaque, so it paints white over anything
    ''' already under that 30×bai box.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim imgkara As New Bitmap(30, 60)
        Dim gkara As Graphics = Graphics.FromImage(imgkara)
        gkara.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gkara.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(imgkara, xx - 10, yy - 13, 30, bai)
        gkara.Dispose()
        imgkara.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace as kakko but drawn onto g, the main page in img. Form77_Load calls it with bai
    ''' 150 or 200 to bracket answer choices.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim imgkara As New Bitmap(30, 60)
        Dim gkara As Graphics = Graphics.FromImage(imgkara)
        gkara.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gkara.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(imgkara, xx - 10, yy - 13, 30, bai)
        gkara.Dispose()
        imgkara.Dispose()
    End Sub

    ''' <summary>
    ''' Draws st on g starting at (xx, yy), handling one leading character per pass. count is the
    ''' pen's x advance on the current line, and gyoucount is the line's width in half-width units.
    ''' su sets the line length, and each wrap moves yy down 40 px. The pass count is fixed at st's
    ''' starting length. Branches that consume several characters therefore pad st with spaces, so
    ''' the Remove at the bottom of each pass still has a character to take; any surplus spaces
    ''' print as blanks.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim imgkara As New Bitmap(50, 100)
        Dim gkara As Graphics = Graphics.FromImage(imgkara)
        Dim count, len1, n, gyoucount, num1, hanten, kaigyou, kaihen5 As Integer
        Dim str1, str2, kr, space As String

        ' model lowers denominator characters from yy+11 to yy+15 once it is set. "Þ" and a ß or á
        ' root inside a denominator set it, and "Ý" clears it. It is not reset per fraction, so it
        ' carries over to later fractions in the same call.
        Dim model As Boolean = False
        Dim xx1, xx2, xxx As Integer
        Dim yyy, mozisize, hmozi As Integer
        Dim kugiri As Integer
        Dim sai As Integer

        ' yy starts 12 px below the requested top, so items raised to yy-12 (numerators and
        ' stretched brackets) still begin at the caller's y.
        hanten = 40
        yy = 12 + yy
        count = 0
        gyoucount = 0

        For n = 1 To st.Length
            ' Only the first character of st is tested on each pass; the Remove at the bottom of
            ' the loop then drops it, so st is consumed from the front.
            If Strings.Left(st, 1) = "Þ" Then
                model = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                model = False

            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, n) < "{" Then
                ' Lowercase letters use the italic fonttype3, drawn 4 px above the body text's y.
                ' They advance 15 px, or 22 px for the wider m and w.
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + count, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    count = count + 22
                Else
                    count = count + 15
                End If
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                ' "~" draws a superscript 3 in the small fonttype2 at the body's y and advances 12
                ' px.
                g.DrawString("3", fonttype2, Brushes.Black, xx + count + 3, yy)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' "Í", "Ì", "Ú" and "Ù" draw (, ), { and } in fonttype1 into the 50×100 scratch,
                ' which is then stretched to 50×200: a double-height bracket starting 12 px above
                ' the line. The scratch is refilled white each time so the previous glyph cannot
                ' show through. Because the stretched block is opaque white, it hides whatever was
                ' already drawn in that area, and characters drawn afterwards land on top of it.
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(imgkara, xx + count + 5, yy - 12, 50, 200)
                count = count + 11
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(imgkara, xx + count + 3, yy - 12, 50, 200)
                ' Opening brackets advance 11 px and closing ones 14 - 5 + 3 = 12 px, even though
                ' each white block is 50 px wide.
                count = count + 14 - 5 + 3
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(imgkara, xx + count + 5, yy - 12, 50, 200)
                count = count + 11
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(imgkara, xx + count + 3, yy - 12, 50, 200)
                count = count + 14 - 5 + 3
                gyoucount = gyoucount + 1

            ElseIf Strings.Left(st, 1) = "&" Then
                ' &text& draws a root sign followed by the text with an overline. The opening & is
                ' dropped, the span up to the next & becomes kr, and that span is removed so the
                ' closing & is what the loop-bottom Remove deletes. The closing & must exist;
                ' otherwise IndexOf gives -1 and Strings.Left throws. The padding (3 spaces, then
                ' kr.Length + 2) makes up for the extra characters consumed in this one pass.
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("&")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g.DrawString("√", fonttype1, Brushes.Black, xx + count + 3, yy)
                g.DrawString(kr, fonttype1, Brushes.Black, xx + count + 3 + 19, yy)
                ' Example: kr = "3" advances count by 1·16 + 24 = 40. The overline then runs from
                ' 16 px left of the new count up to count, which lies above the text drawn 22 px
                ' after the old count.
                count = count + kr.Length * 16 + 24
                gyoucount = gyoucount + kr.Length + 1
                g.DrawLine(pen1b, xx + count - kr.Length * 16, yy + 1, xx + count, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                ' @text@ draws the whole span as plain fonttype1 text in one call, advancing 16 px
                ' per character. Markers inside the span are therefore printed literally, not
                ' interpreted.
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("@")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g.DrawString(kr, fonttype1, Brushes.Black, xx + count + 3, yy)
                count = count + kr.Length * 16
                gyoucount = gyoucount + kr.Length

            ElseIf Strings.Left(st, 1) = "¢" Then
                ' ¢text¢ draws the span the way @ does, then a 24×10 arc from 185° sweeping 170°,
                ' the upper edge of that ellipse. Example: a two-character span advances 32 px,
                ' and the arc's box runs from 8 to 32 px past the old count, centred over the
                ' text.
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("¢")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g.DrawString(kr, fonttype1, Brushes.Black, xx + count + 3, yy)
                count = count + kr.Length * 16
                gyoucount = gyoucount + kr.Length
                g.DrawArc(pen1b, xx + count - kr.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                ' "Æ" stacks "+" over "-" 10 px apart as a plus-minus sign and advances 17 px.
                g.DrawString("+", fonttype1, Brushes.Black, xx + count + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + count + 3, yy + 8)
                count = count + 17
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                ' "^" is a superscript 2 at the body's y; "Ò" and "Ó" draw 2 and 3 in the same
                ' small font 12 px higher.
                g.DrawString("2", fonttype2, Brushes.Black, xx + count + 3, yy)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + count + 3, yy - 12)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + count + 3, yy - 12)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' #numerator/denominator# draws a stacked fraction. str1 is the text before "/"
                ' and str2 the text up to the next "#"; st is left starting with the closing "#",
                ' which the loop-bottom Remove takes. Both "/" and the closing "#" must be
                ' present, or Strings.Left receives -1 and throws. The runs of half- and
                ' full-width spaces make up for the characters consumed.
                st = st.Remove(0, 1) & "  "
                kaigyou = st.IndexOf("/")
                str1 = Strings.Left(st, kaigyou)
                st = st.Remove(0, kaigyou + 1) & "                   　  "
                kaigyou = st.IndexOf("#")
                str2 = Strings.Left(st, kaigyou)
                st = st.Remove(0, kaigyou) & "                    　 "
                ' A numerator of "0" prints a lone 0, and a denominator of "1" prints the
                ' numerator inline, so n/1 shows as n. Otherwise the longer of the two parts sets
                ' the bar width.
                count = count + 2
                If str1 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + count, yy)
                    count = count + 15
                    gyoucount = gyoucount + 1
                Else

                    If str2 = "1" Then
                        g.DrawString(str1, fonttype1, Brushes.Black, xx + count, yy)
                        count = count + str1.Length * 15
                        gyoucount = gyoucount + str1.ToString.Length
                    Else
                        If str1.ToString.Length < str2.ToString.Length Then
                            ' Here the denominator is longer. hmozi centres the numerator by
                            ' shifting it 7 px right per extra denominator character; e.g. "1"
                            ' over "abc" moves the 1 right by 14 px.
                            hmozi = (str2.ToString.Length - str1.ToString.Length) * 7
                            ' xxx walks across the numerator, which sits 12 px above the line. In
                            ' this branch the root overline is placed from yyy and mozisize: it
                            ' starts where the text after √ begins and spans 15 px per character
                            ' from √ to the end of the numerator, minus 7.
                            xxx = xx + count + 5
                            sai = 0 : xx1 = 0 : xx2 = 0 : num1 = 0 : kugiri = 0
                            For len1 = 0 To str1.Length - 1
                                If str1.Substring(len1, 1) = "√" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xxx + hmozi, yy - 12)
                                    xx1 = xxx + 15 + 5
                                    xxx = xxx + 15 + 2
                                    sai = 6
                                    kugiri = 2
                                    yyy = xxx
                                    ' Example: str1 "2√3" gives mozisize 3 - 1 = 2, so the
                                    ' overline is 15·2 - 7 = 23 px long.
                                    mozisize = str1.Length - str1.IndexOf("√")

                                ElseIf str1.Substring(len1, 1) = "Æ" Then   '±
                                    g.DrawString("+", fonttype1, Brushes.Black, xxx + hmozi, yy - 14)
                                    g.DrawString("-", fonttype1, Brushes.Black, xxx + hmozi, yy - 4)
                                    xxx = xxx + 14
                                ElseIf str1.Substring(len1, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, xxx + hmozi + 4, yy - 12)
                                    xxx = xxx + 10
                                Else
                                    If str1.Substring(len1, 1) >= "a" And str1.Substring(len1, 1) <= "z" Then
                                        ' A lowercase y in the numerator is drawn 5 px higher than
                                        ' other lowercase letters (yy-20 against yy-15).
                                        If str1.Substring(len1, 1) = "y" Then
                                            g.DrawString(str1.Substring(len1, 1), fonttype3, Brushes.Black, xxx + hmozi, yy - 12 - 5 - 3)
                                        Else
                                            g.DrawString(str1.Substring(len1, 1), fonttype3, Brushes.Black, xxx + hmozi, yy - 12 - 5 + 2)
                                        End If
                                    Else
                                        g.DrawString(str1.Substring(len1, 1), fonttype1, Brushes.Black, xxx + hmozi, yy - 12)
                                    End If
                                    xxx = xxx + 14
                                End If
                                If sai = 6 Then
                                    If str1.Substring(len1, 1) = "+" Or str1.Substring(len1, 1) = "-" Then
                                        xx2 = xxx + 5 - 14
                                    End If
                                End If
                            Next

                            ' The overline is drawn here only when the numerator has a root sign.
                            If str1.IndexOf("√") >= 0 Then
                                g.DrawLine(pen1b, yyy + hmozi, yy - 11, yyy + hmozi + 15 * mozisize - 7, yy - 11)
                            End If

                            ' Denominator characters are spaced 15 px apart from xx+count+5, 23 px
                            ' below the numerator row. Lowercase letters use fonttype3, "^"
                            ' becomes a small 2, and ß and á draw a root with a 10 or 25 px
                            ' overline and set model. Any other character is drawn at yy+11, or at
                            ' yy+15 once model is set.
                            For count2 = 0 To str2.Length - 1
                                If str2.Substring(count2, 1) >= "a" And str2.Substring(count2, 1) <= "z" Then
                                    g.DrawString(str2.Substring(count2, 1), fonttype3, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 12 - 5 + 2)
                                Else
                                    If str2.Substring(count2, 1) = "^" Then
                                        g.DrawString("2", fonttype2, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 12 + 2)
                                    Else
                                        If str2.Substring(count2, 1) = "ß" Then
                                            g.DrawString("√", fonttype1, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 8)
                                            model = True
                                            g.DrawLine(pen1b, xx + count + 15 + 15 * (count2 + 1), 25 + yy - 9, xx + count + 15 + 15 * (count2 + 1) + 10, 25 + yy - 9)
                                        Else
                                            If str2.Substring(count2, 1) = "á" Then
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 8)
                                                model = True
                                                g.DrawLine(pen1b, xx + count + 15 + 15 * (count2 + 1), 25 + yy - 9, xx + count + 15 + 15 * (count2 + 1) + 25, 25 + yy - 9)
                                            Else
                                                If model = False Then
                                                    g.DrawString(str2.Substring(count2, 1), fonttype1, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 12)
                                                    g.DrawString(str2.Substring(count2, 1), fonttype1, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 12)
                                                Else
                                                    g.DrawString(str2.Substring(count2, 1), fonttype1, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 8)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ' The bar length comes from the denominator: 13 px per character plus
                            ' 5. The bar is drawn at yy+13 from +5 to len1+13, then count moves
                            ' len1+12. Example: a three-character denominator gives len1 = 44, a
                            ' bar from +5 to +57 and an advance of 56.
                            len1 = str2.ToString.Length * 13 + 5
                            g.DrawLine(pen1b, xx + count + 5, 25 + yy - 12, xx + count + len1 + 13, 25 + yy - 12)
                            count = count + len1 + 7 + 5
                            ' The fraction counts as its denominator length plus one toward the
                            ' line's half-width budget.
                            gyoucount = gyoucount + str2.ToString.Length + 1

                        Else

                            ' Here the numerator is at least as long. Now the denominator is
                            ' centred instead, shifted 7 px per extra numerator character, plus
                            ' kugiri.
                            hmozi = (str1.ToString.Length - str2.ToString.Length) * 7
                            xxx = xx + count + 5
                            sai = 0 : xx1 = 0 : xx2 = 0 : num1 = 0 : kugiri = 0
                            ' In this branch numerator characters are drawn without hmozi. A √
                            ' sets xx1 to 20 px past its own position, where the overline starts;
                            ' adds sai = 6 px to the bar; and sets kugiri = 2 px of extra
                            ' denominator shift.
                            For len1 = 0 To str1.Length - 1
                                If str1.Substring(len1, 1) = "√" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xxx, yy - 12)
                                    xx1 = xxx + 15 + 5
                                    xxx = xxx + 15 + 2
                                    sai = 6
                                    kugiri = 2

                                ElseIf str1.Substring(len1, 1) = "Æ" Then   '±
                                    g.DrawString("+", fonttype1, Brushes.Black, xxx, yy - 14)
                                    g.DrawString("-", fonttype1, Brushes.Black, xxx, yy - 4)
                                    xxx = xxx + 14
                                ElseIf str1.Substring(len1, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, xxx + 4, yy - 12)
                                    xxx = xxx + 10
                                Else
                                    If str1.Substring(len1, 1) >= "a" And str1.Substring(len1, 1) <= "z" Then
                                        g.DrawString(str1.Substring(len1, 1), fonttype3, Brushes.Black, xxx, yy - 12 - 5)
                                    Else
                                        g.DrawString(str1.Substring(len1, 1), fonttype1, Brushes.Black, xxx, yy - 12)
                                    End If
                                    xxx = xxx + 14
                                End If
                                ' Each "+" or "-" after the root moves xx2 to 5 px past that
                                ' sign's left edge, so xx2 ends at the last such sign.
                                If sai = 6 Then
                                    If str1.Substring(len1, 1) = "+" Or str1.Substring(len1, 1) = "-" Then
                                        xx2 = xxx + 5 - 14
                                    End If
                                End If
                            Next

                            ' The root overline runs from xx1 to xx2 when a sign follows the root,
                            ' and otherwise to num1, 5 px past the numerator's end. Example "√2+1"
                            ' starting at x0: xx1 = x0+20, "+" sets xx2 = x0+36 and the text ends
                            ' at x0+59, so num1 = x0+64 and the line covers x0+20 to x0+36, only
                            ' over the 2.
                            If sai = 6 Then
                                num1 = xxx + 5
                                If num1 > xx2 And xx2 > 0 Then
                                    g.DrawLine(pen1b, xx1, yy - 11, xx2, yy - 11)
                                Else
                                    g.DrawLine(pen1b, xx1, yy - 11, num1, yy - 11)
                                End If
                            End If

                            ' The denominator is drawn as in the other branch, except that every x
                            ' also adds hmozi + kugiri to centre it under the numerator.
                            For count2 = 0 To str2.Length - 1
                                If str2.Substring(count2, 1) >= "a" And str2.Substring(count2, 1) <= "z" Then
                                    g.DrawString(str2.Substring(count2, 1), fonttype3, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 12 - 5 + 2)
                                Else
                                    If str2.Substring(count2, 1) = "^" Then
                                        g.DrawString("2", fonttype2, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 12 + 2)
                                    Else
                                        If str2.Substring(count2, 1) = "ß" Then
                                            g.DrawString("√", fonttype1, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 8)
                                            model = True
                                            g.DrawLine(pen1b, xx + count + 15 + hmozi + kugiri + 15 * (count2 + 1), 25 + yy - 9, xx + count + 15 + hmozi + kugiri + 15 * (count2 + 1) + 10, 25 + yy - 9)
                                        Else
                                            If str2.Substring(count2, 1) = "á" Then
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 8)
                                                model = True
                                                g.DrawLine(pen1b, xx + count + 15 + hmozi + kugiri + 15 * (count2 + 1), 25 + yy - 9, xx + count + 15 + hmozi + kugiri + 15 * (count2 + 1) + 25, 25 + yy - 9)
                                            Else
                                                If model = False Then
                                                    g.DrawString(str2.Substring(count2, 1), fonttype1, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 12)
                                                Else
                                                    g.DrawString(str2.Substring(count2, 1), fonttype1, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 8)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ' The bar width here comes from the numerator at 14 px per character
                            ' plus 5, widened by sai when a root is present. Example: "√2+1" gives
                            ' len1 = 61, a bar from +5 to +74 and an advance of 74.
                            len1 = str1.ToString.Length * 14 + 5
                            g.DrawLine(pen1b, xx + count + 5, 25 + yy - 12, xx + count + len1 + 7 + sai, 25 + yy - 12)
                            count = count + len1 + 7 + 5 + sai - 5
                            gyoucount = gyoucount + str1.ToString.Length + 1
                        End If


                    End If

                End If

            Else
                ' Any other character is drawn in fonttype1. When LenB equals Length, the
                ' character is one Shift_JIS byte, so it advances 14 px and counts 1. A full-width
                ' character advances 28 px and counts 2, except "°", which advances only 12 px but
                ' still counts 2.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + count, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    count = count + 14
                    gyoucount = gyoucount + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        count = count + 12
                    Else
                        count = count + 28

                    End If

                    gyoucount = gyoucount + 2
                End If
            End If

            ' A line breaks on either limit. Example with su = 20: after 40 half-width units (20
            ' full-width characters), or once count exceeds 540 px, whichever comes first.
            If gyoucount >= su * 2 Or count > 27 * su Then

                ' Mid(st, 2, 1) is the character after the one just handled. If it is a Japanese
                ' or ASCII period or comma, it is drawn at the end of this line and the current
                ' character is removed early, so the loop-bottom Remove takes the punctuation and
                ' the next line never starts with it. The appended space keeps the pass count
                ' balanced.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + count, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If

                len1 = count
                gyoucount = 0
                yy = yy + hanten
                count = 0

            End If
            ' Every pass ends by removing exactly one character here, after any multi-character
            ' branch has already trimmed its extra characters.
            st = st.Remove(0, 1)
        Next

        ' The scratch bitmap and its Graphics are local to each call, so they are released here
        ' and are never shared between calls.
        gkara.Dispose()
        imgkara.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same marker grammar and wrapping as gyou2, drawn on g, but with the bold fntgb,
    ''' bold-italic fntgeb and bold fnttb in place of the fonttype fields, so Form77_Load's font
    ''' choice does not affect it. Advances are tighter (11 or 13 px where gyou2 uses 14 or 15) and
    ''' lines are 35 px apart. It adds "¡" for a superscript 4 and stretches brackets to 210 px
    ''' instead of 200.
    ''' </summary>
    Sub gyou3(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim imgkara As New Bitmap(50, 100)
        Dim gkara As Graphics = Graphics.FromImage(imgkara)
        Dim count, len1, n, gyoucount, num1, hanten, kaigyou, kaihen5 As Integer
        Dim str1, str2, kr, space As String

        Dim model As Boolean = False
        Dim xx1, xx2, xxx As Integer
        Dim yyy, mozisize, hmozi As Integer
        Dim kugiri As Integer
        Dim sai As Integer

        Dim fontb As Font = fntgb
        Dim fonte As Font = fntgeb
        Dim fontt As Font = fnttb
        ' Named metrics: topgyo is the advance for m and w, mozik for other lowercase letters and
        ' denominator spacing, hanmozik for half-width characters and numerator steps, and topgyo2
        ' for full-width characters. mozie is the lowercase y offset, heiwan the per-character
        ' advance of an @ span, heiwane the superscript advance and heihankaku the opening-bracket
        ' advance.
        Dim topgyo As Integer = 19
        Dim mozik As Integer = 13
        Dim hanmozik As Integer = 11
        Dim topgyo2 As Integer = 24
        Dim mozie As Integer = 4
        Dim heiwan As Integer = 14
        Dim heiwane As Integer = 8
        Dim heihankaku As Integer = 8

        model = False
        hanten = 35
        yy = 12 + yy
        count = 0
        gyoucount = 0

        For n = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                model = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                model = False

            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, n) < "{" Then
                ' Lowercase letters sit 2 px above the body text's y (yy - 6 + mozie), 2 px lower
                ' than in gyou2.
                g.DrawString(Strings.Left(st, 1), fonte, Brushes.Black, xx + count, yy - 6 + mozie)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    count = count + topgyo
                Else
                    count = count + mozik
                End If
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fontt, Brushes.Black, xx + count + 3, yy + 1)
                count = count + heiwane
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                ' "¡" is a superscript 4, drawn like "~" and "^" in the small bold font with the
                ' heiwane advance.
                g.DrawString("4", fontt, Brushes.Black, xx + count + 3, yy + 1)
                count = count + heiwane
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("(", fontb, Brushes.Black, -7, 0)
                g.DrawImage(imgkara, xx + count + 5, yy - 12, 50, 210)
                count = count + heihankaku
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString(")", fontb, Brushes.Black, -4, 0)
                g.DrawImage(imgkara, xx + count + 3, yy - 12, 50, 210)
                count = count + hanmozik - 5 + 3
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("{", fontb, Brushes.Black, -7, 0)
                g.DrawImage(imgkara, xx + count + 5, yy - 12, 50, 210)
                count = count + heihankaku
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("}", fontb, Brushes.Black, -4, 0)
                g.DrawImage(imgkara, xx + count + 3, yy - 12, 50, 210)
                count = count + hanmozik - 5 + 3
                gyoucount = gyoucount + 1

            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("&")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                ' The root uses the bold font with a 12 px gap before the text. Example: kr = "5"
                ' advances 13 + 17 = 30 px, and the overline covers the last 12 px, 1 px higher
                ' than gyou2's.
                g.DrawString("√", fontb, Brushes.Black, xx + count + 3, yy - 1)
                g.DrawString(kr, fontb, Brushes.Black, xx + count + 3 + 12, yy + 1)
                count = count + kr.Length * 13 + 17
                gyoucount = gyoucount + kr.Length + 1
                g.DrawLine(pen1b, xx + count - kr.Length * 12, yy + 0, xx + count, yy + 0)

            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("@")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g.DrawString(kr, fontb, Brushes.Black, xx + count + 3, yy)
                ' An @ span advances heiwan = 14 px per character, where gyou2 advances 16.
                count = count + kr.Length * heiwan
                gyoucount = gyoucount + kr.Length

            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("¢")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g.DrawString(kr, fontb, Brushes.Black, xx + count + 3, yy)
                ' ¢ spans keep gyou2's 16 px step and arc geometry, so the arc stays centred the
                ' same way even with the bold font.
                count = count + kr.Length * 16
                gyoucount = gyoucount + kr.Length
                g.DrawArc(pen1b, xx + count - kr.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fontb, Brushes.Black, xx + count + 3, yy - 2)
                g.DrawString("-", fontb, Brushes.Black, xx + count + 3, yy + 8)
                count = count + 17
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fontt, Brushes.Black, xx + count + 3, yy + 1)
                count = count + heiwane
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fontt, Brushes.Black, xx + count + 3, yy - 12)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fontt, Brushes.Black, xx + count + 3, yy - 12)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                kaigyou = st.IndexOf("/")
                str1 = Strings.Left(st, kaigyou)
                st = st.Remove(0, kaigyou + 1) & "                   　  "
                kaigyou = st.IndexOf("#")
                str2 = Strings.Left(st, kaigyou)
                st = st.Remove(0, kaigyou) & "                    　 "
                count = count + 2
                If str1 = "0" Then
                    g.DrawString("0", fontb, Brushes.Black, xx + count, yy)
                    count = count + mozik
                    gyoucount = gyoucount + 1
                Else

                    If str2 = "1" Then
                        g.DrawString(str1, fontb, Brushes.Black, xx + count, yy)
                        count = count + str1.Length * mozik
                        gyoucount = gyoucount + str1.ToString.Length
                    Else
                        If str1.ToString.Length < str2.ToString.Length Then
                            ' Denominator-longer centring keeps 7 px per extra character. The
                            ' numerator-longer branch below uses only 3 px per extra character.
                            hmozi = (str2.ToString.Length - str1.ToString.Length) * 7
                            xxx = xx + count + 5
                            sai = 0 : xx1 = 0 : xx2 = 0 : num1 = 0 : kugiri = 0
                            For len1 = 0 To str1.Length - 1
                                If str1.Substring(len1, 1) = "√" Then
                                    g.DrawString("√", fontb, Brushes.Black, xxx + hmozi, yy - 12)
                                    xx1 = xxx + mozik + 5
                                    xxx = xxx + mozik + 2
                                    sai = 6
                                    kugiri = 2
                                    yyy = xxx
                                    ' As in gyou2, mozisize counts the characters from √ to the
                                    ' end, but here each one adds mozik = 13 px to the overline
                                    ' drawn at yy-13.
                                    mozisize = str1.Length - str1.IndexOf("√")

                                ElseIf str1.Substring(len1, 1) = "Æ" Then   '±
                                    g.DrawString("+", fontb, Brushes.Black, xxx + hmozi, yy - hanmozik)
                                    g.DrawString("-", fontb, Brushes.Black, xxx + hmozi, yy - 4)
                                    xxx = xxx + hanmozik
                                ElseIf str1.Substring(len1, 1) = "^" Then
                                    g.DrawString("2", fontt, Brushes.Black, xxx + hmozi + 4, yy - 12 + 1)
                                    xxx = xxx + 10
                                Else
                                    If str1.Substring(len1, 1) >= "a" And str1.Substring(len1, 1) <= "z" Then
                                        g.DrawString(str1.Substring(len1, 1), fonte, Brushes.Black, xxx + hmozi, yy - 12 - 5 + mozie)
                                    Else
                                        g.DrawString(str1.Substring(len1, 1), fontb, Brushes.Black, xxx + hmozi, yy - 12)
                                    End If
                                    xxx = xxx + hanmozik
                                End If
                                If sai = 6 Then
                                    If str1.Substring(len1, 1) = "+" Or str1.Substring(len1, 1) = "-" Then
                                        xx2 = xxx + 5 - hanmozik
                                    End If
                                End If
                            Next

                            If str1.IndexOf("√") >= 0 Then
                                g.DrawLine(pen1b, yyy + hmozi, yy - 13, yyy + hmozi + mozik * mozisize - 7, yy - 13)
                            End If

                            For count2 = 0 To str2.Length - 1
                                If str2.Substring(count2, 1) >= "a" And str2.Substring(count2, 1) <= "z" Then
                                    g.DrawString(str2.Substring(count2, 1), fonte, Brushes.Black, xx + count + 5 + mozik * (count2), 23 + yy - 12 - 5 + mozie)
                                Else
                                    If str2.Substring(count2, 1) = "^" Then
                                        g.DrawString("2", fontt, Brushes.Black, xx + count + 5 + mozik * (count2), 23 + yy - 12 + 2)
                                    Else
                                        If str2.Substring(count2, 1) = "ß" Then
                                            g.DrawString("√", fontb, Brushes.Black, xx + count + 5 + mozik * (count2), 23 + yy - 8)
                                            model = True
                                            g.DrawLine(pen1b, xx + count + mozik + mozik * (count2 + 1), 25 + yy - 9, xx + count + mozik + mozik * (count2 + 1) + 10, 25 + yy - 9)
                                        Else
                                            If str2.Substring(count2, 1) = "á" Then
                                                g.DrawString("√", fontb, Brushes.Black, xx + count + 5 + mozik * (count2), 23 + yy - 8)
                                                model = True
                                                g.DrawLine(pen1b, xx + count + mozik + mozik * (count2 + 1), 25 + yy - 9, xx + count + mozik + mozik * (count2 + 1) + 25, 25 + yy - 9)
                                            Else
                                                If model = False Then
                                                    g.DrawString(str2.Substring(count2, 1), fontb, Brushes.Black, xx + count + 5 + mozik * (count2), 23 + yy - 12 + 2)
                                                Else
                                                    g.DrawString(str2.Substring(count2, 1), fontb, Brushes.Black, xx + count + 5 + mozik * (count2), 23 + yy - 8)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ' The bar is 9 px per denominator character plus 5, drawn at yy+12.
                            ' Example: a three-character denominator gives len1 = 32, a bar from
                            ' +5 to +45 and an advance of 44.
                            len1 = str2.ToString.Length * 9 + 5
                            g.DrawLine(pen1b, xx + count + 5, 25 + yy - 12 - 1, xx + count + len1 + 13, 25 + yy - 12 - 1)
                            count = count + len1 + 7 + 5
                            gyoucount = gyoucount + str2.ToString.Length + 1

                        Else

                            ' The denominator is centred by 3 px per extra numerator character
                            ' here, against 7 px in gyou2.
                            hmozi = (str1.ToString.Length - str2.ToString.Length) * 3
                            xxx = xx + count + 5
                            sai = 0 : xx1 = 0 : xx2 = 0 : num1 = 0 : kugiri = 0
                            For len1 = 0 To str1.Length - 1
                                If str1.Substring(len1, 1) = "√" Then
                                    g.DrawString("√", fontb, Brushes.Black, xxx, yy - 14)
                                    xx1 = xxx + mozik + 5
                                    xxx = xxx + mozik + 2
                                    sai = 6
                                    kugiri = 2

                                ElseIf str1.Substring(len1, 1) = "Æ" Then   '±
                                    g.DrawString("+", fontb, Brushes.Black, xxx, yy - hanmozik)
                                    g.DrawString("-", fontb, Brushes.Black, xxx, yy - 4)
                                    xxx = xxx + hanmozik
                                ElseIf str1.Substring(len1, 1) = "^" Then
                                    g.DrawString("2", fontt, Brushes.Black, xxx + 4, yy - 12)
                                    xxx = xxx + 10
                                Else
                                    If str1.Substring(len1, 1) >= "a" And str1.Substring(len1, 1) <= "z" Then
                                        g.DrawString(str1.Substring(len1, 1), fonte, Brushes.Black, xxx, yy - 12 - 5 + mozie)
                                    Else
                                        g.DrawString(str1.Substring(len1, 1), fontb, Brushes.Black, xxx, yy - 12)
                                    End If
                                    xxx = xxx + hanmozik
                                End If
                                If sai = 6 Then
                                    If str1.Substring(len1, 1) = "+" Or str1.Substring(len1, 1) = "-" Then
                                        xx2 = xxx + 5 - hanmozik
                                    End If
                                End If
                            Next

                            ' The overline rule is the same as gyou2's (end at the last sign after
                            ' the root, or 5 px past the numerator), but drawn 2 px higher at
                            ' yy-13.
                            If sai = 6 Then
                                num1 = xxx + 5
                                If num1 > xx2 And xx2 > 0 Then
                                    g.DrawLine(pen1b, xx1, yy - 11 - 2, xx2, yy - 11 - 2)
                                Else
                                    g.DrawLine(pen1b, xx1, yy - 11 - 2, num1, yy - 11 - 2)
                                End If
                            End If

                            For count2 = 0 To str2.Length - 1
                                If str2.Substring(count2, 1) >= "a" And str2.Substring(count2, 1) <= "z" Then
                                    g.DrawString(str2.Substring(count2, 1), fonte, Brushes.Black, xx + count + 5 + hmozi + kugiri + mozik * (count2), 23 + yy - 12 - 5 + mozie)
                                Else
                                    If str2.Substring(count2, 1) = "^" Then
                                        g.DrawString("2", fontt, Brushes.Black, xx + count + 5 + hmozi + kugiri + mozik * (count2), 23 + yy - 12 + 2)
                                    Else
                                        If str2.Substring(count2, 1) = "ß" Then
                                            g.DrawString("√", fontb, Brushes.Black, xx + count + 5 + hmozi + kugiri + mozik * (count2), 23 + yy - 8)
                                            model = True
                                            g.DrawLine(pen1b, xx + count + mozik + hmozi + kugiri + mozik * (count2 + 1), 25 + yy - 9, xx + count + mozik + hmozi + kugiri + mozik * (count2 + 1) + 10, 25 + yy - 9)
                                        Else
                                            If str2.Substring(count2, 1) = "á" Then
                                                g.DrawString("√", fontb, Brushes.Black, xx + count + 5 + hmozi + kugiri + mozik * (count2), 23 + yy - 8)
                                                model = True
                                                g.DrawLine(pen1b, xx + count + mozik + hmozi + kugiri + mozik * (count2 + 1), 25 + yy - 9, xx + count + mozik + hmozi + kugiri + mozik * (count2 + 1) + 25, 25 + yy - 9)
                                            Else
                                                If model = False Then
                                                    g.DrawString(str2.Substring(count2, 1), fontb, Brushes.Black, xx + count + 5 + hmozi + kugiri + mozik * (count2), 23 + yy - 12)
                                                Else
                                                    g.DrawString(str2.Substring(count2, 1), fontb, Brushes.Black, xx + count + 5 + hmozi + kugiri + mozik * (count2), 23 + yy - 8)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ' The numerator-driven bar uses hanmozik = 11 px per character plus 5;
                            ' e.g. four characters with a root give len1 = 49, a bar from +5 to
                            ' +62 and an advance of 62.
                            len1 = str1.ToString.Length * hanmozik + 5
                            g.DrawLine(pen1b, xx + count + 5, 25 + yy - 12 - 1, xx + count + len1 + 7 + sai, 25 + yy - 12 - 1)
                            count = count + len1 + 7 + 5 + sai - 5
                            gyoucount = gyoucount + str1.ToString.Length + 1
                        End If


                    End If

                End If

            Else
                ' The fallback advance is hanmozik (11 px) for one-byte characters and topgyo2 (24
                ' px) for full-width ones, with "°" still at 12.
                g.DrawString(Strings.Left(st, 1), fontb, Brushes.Black, xx + count, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    count = count + hanmozik
                    gyoucount = gyoucount + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        count = count + 12
                    Else
                        count = count + topgyo2

                    End If

                    gyoucount = gyoucount + 2
                End If
            End If

            ' The break thresholds are the same formulas as gyou2's; with su = 24 a line holds 48
            ' half-width units or up to 648 px, and the smaller advances fit more characters
            ' before the pixel limit.
            If gyoucount >= su * 2 Or count > 27 * su Then

                ' Trailing punctuation is pulled onto the current line exactly as in gyou2, in the
                ' bold font.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fontb, Brushes.Black, xx + count, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If

                len1 = count
                gyoucount = 0
                yy = yy + hanten
                count = 0

            End If
            st = st.Remove(0, 1)
        Next

        gkara.Dispose()
        imgkara.Dispose()
    End Sub
    ''' <summary>
    ''' A variant of gyou2 that draws on g3 instead of g. It has no Þ/Ý switch and no ß/á
    ''' denominator roots, and it draws the numerator root overline in both fraction layouts from
    ''' xx1 to xx2 or num1. When the numerator is centred, that overline is shifted by hmozi.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim imgkara As New Bitmap(50, 100)
        Dim gkara As Graphics = Graphics.FromImage(imgkara)
        Dim count, len1, n, gyoucount, num1, hanten, kaigyou, kaihen5 As Integer
        Dim str1, str2, kr, space As String

        Dim xx1, xx2, xxx As Integer
        Dim hmozi As Integer
        Dim kugiri As Integer
        Dim sai As Integer

        hanten = 40
        yy = 12 + yy
        count = 0
        gyoucount = 0

        For n = 1 To st.Length
            ' Lowercase letters are recognised with a full a-to-z range test on the first
            ' character; they advance 15 px, or 22 px for m and w.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + count, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    count = count + 22
                Else
                    count = count + 15
                End If
                gyoucount = gyoucount + 1

            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + count + 3, yy)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(imgkara, xx + count + 5, yy - 12, 50, 200)
                count = count + 11
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(imgkara, xx + count + 3, yy - 12, 50, 200)
                count = count + 14 - 5 + 3
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(imgkara, xx + count + 5, yy - 12, 50, 200)
                count = count + 11
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gkara.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gkara.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(imgkara, xx + count + 3, yy - 12, 50, 200)
                count = count + 14 - 5 + 3
                gyoucount = gyoucount + 1

            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("&")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g3.DrawString("√", fonttype1, Brushes.Black, xx + count + 3, yy)
                g3.DrawString(kr, fonttype1, Brushes.Black, xx + count + 3 + 19, yy)
                count = count + kr.Length * 16 + 24
                gyoucount = gyoucount + kr.Length + 1
                g3.DrawLine(pen1b, xx + count - kr.Length * 16, yy + 1, xx + count, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("@")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g3.DrawString(kr, fonttype1, Brushes.Black, xx + count + 3, yy)
                count = count + kr.Length * 16
                gyoucount = gyoucount + kr.Length

            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                kaigyou = st.IndexOf("¢")
                kr = Strings.Left(st, kaigyou)
                space = ""
                For kaihen5 = 1 To kr.Length + 2
                    space = space & " "
                Next
                st = st.Remove(0, kaigyou) & space
                g3.DrawString(kr, fonttype1, Brushes.Black, xx + count + 3, yy)
                count = count + kr.Length * 16
                gyoucount = gyoucount + kr.Length
                g3.DrawArc(pen1b, xx + count - kr.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + count + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + count + 3, yy + 8)
                count = count + 17
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + count + 3, yy)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + count + 3, yy - 12)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + count + 3, yy - 12)
                count = count + 12
                gyoucount = gyoucount + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                kaigyou = st.IndexOf("/")
                str1 = Strings.Left(st, kaigyou)
                st = st.Remove(0, kaigyou + 1) & "                   　  "
                kaigyou = st.IndexOf("#")
                str2 = Strings.Left(st, kaigyou)
                st = st.Remove(0, kaigyou) & "                    　 "
                count = count + 2
                If str1 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + count, yy)
                    count = count + 15
                    gyoucount = gyoucount + 1
                Else

                    If str2 = "1" Then
                        g3.DrawString(str1, fonttype1, Brushes.Black, xx + count, yy)
                        count = count + str1.Length * 15
                        gyoucount = gyoucount + str1.ToString.Length
                    Else
                        If str1.ToString.Length < str2.ToString.Length Then
                            hmozi = (str2.ToString.Length - str1.ToString.Length) * 7
                            xxx = xx + count + 5
                            sai = 0 : xx1 = 0 : xx2 = 0 : num1 = 0 : kugiri = 0
                            For len1 = 0 To str1.Length - 1
                                If str1.Substring(len1, 1) = "√" Then
                                    g3.DrawString("√", fonttype1, Brushes.Black, xxx + hmozi, yy - 12)
                                    xx1 = xxx + 15 + 5
                                    xxx = xxx + 15 + 2
                                    sai = 6
                                    kugiri = 2

                                ElseIf str1.Substring(len1, 1) = "Æ" Then   '±
                                    g3.DrawString("+", fonttype1, Brushes.Black, xxx + hmozi, yy - 14)
                                    g3.DrawString("-", fonttype1, Brushes.Black, xxx + hmozi, yy - 4)
                                    xxx = xxx + 14
                                ElseIf str1.Substring(len1, 1) = "^" Then
                                    g3.DrawString("2", fonttype2, Brushes.Black, xxx + hmozi + 4, yy - 12)
                                    xxx = xxx + 10
                                Else
                                    If str1.Substring(len1, 1) >= "a" And str1.Substring(len1, 1) <= "z" Then
                                        g3.DrawString(str1.Substring(len1, 1), fonttype3, Brushes.Black, xxx + hmozi, yy - 12 - 5 + 2)
                                    Else
                                        g3.DrawString(str1.Substring(len1, 1), fonttype1, Brushes.Black, xxx + hmozi, yy - 12)
                                    End If
                                    xxx = xxx + 14
                                End If
                                If sai = 6 Then
                                    If str1.Substring(len1, 1) = "+" Or str1.Substring(len1, 1) = "-" Then
                                        xx2 = xxx + 5 - 14
                                    End If
                                End If
                            Next
                            ' Because the numerator is shifted right by hmozi in this branch, both
                            ' ends of the root overline get the same shift to stay over the text.
                            If sai = 6 Then
                                num1 = xxx + 5
                                If num1 > xx2 And xx2 > 0 Then
                                    g3.DrawLine(pen1b, xx1 + hmozi, yy - 11, xx2 + hmozi, yy - 11)
                                Else
                                    g3.DrawLine(pen1b, xx1 + hmozi, yy - 11, num1 + hmozi, yy - 11)
                                End If
                            End If

                            ' Denominator characters are lowercase in fonttype3, "^" as a small 2,
                            ' and everything else in fonttype1 at yy+11; no root markers or model
                            ' offset apply here.
                            For count2 = 0 To str2.Length - 1
                                If str2.Substring(count2, 1) >= "a" And str2.Substring(count2, 1) <= "z" Then
                                    g3.DrawString(str2.Substring(count2, 1), fonttype3, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 12 - 5 + 2)
                                Else
                                    If str2.Substring(count2, 1) = "^" Then
                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 12 + 2)
                                    Else
                                        g3.DrawString(str2.Substring(count2, 1), fonttype1, Brushes.Black, xx + count + 5 + 15 * (count2), 23 + yy - 12)
                                    End If
                                End If
                            Next

                            ' Same bar rule as gyou2: 13 px per denominator character plus 5, and
                            ' an advance of len1 + 12.
                            len1 = str2.ToString.Length * 13 + 5
                            g3.DrawLine(pen1b, xx + count + 5, 25 + yy - 12, xx + count + len1 + 13, 25 + yy - 12)
                            count = count + len1 + 7 + 5
                            gyoucount = gyoucount + str2.ToString.Length + 1

                        Else

                            hmozi = (str1.ToString.Length - str2.ToString.Length) * 7
                            xxx = xx + count + 5
                            sai = 0 : xx1 = 0 : xx2 = 0 : num1 = 0 : kugiri = 0
                            For len1 = 0 To str1.Length - 1
                                If str1.Substring(len1, 1) = "√" Then
                                    g3.DrawString("√", fonttype1, Brushes.Black, xxx, yy - 12)
                                    xx1 = xxx + 15 + 5
                                    xxx = xxx + 15 + 2
                                    sai = 6
                                    kugiri = 2

                                ElseIf str1.Substring(len1, 1) = "Æ" Then   '±
                                    g3.DrawString("+", fonttype1, Brushes.Black, xxx, yy - 14)
                                    g3.DrawString("-", fonttype1, Brushes.Black, xxx, yy - 4)
                                    xxx = xxx + 14
                                ElseIf str1.Substring(len1, 1) = "^" Then
                                    g3.DrawString("2", fonttype2, Brushes.Black, xxx + 4, yy - 12)
                                    xxx = xxx + 10
                                Else
                                    If str1.Substring(len1, 1) >= "a" And str1.Substring(len1, 1) <= "z" Then
                                        g3.DrawString(str1.Substring(len1, 1), fonttype3, Brushes.Black, xxx, yy - 12 - 5 + 2)
                                    Else
                                        g3.DrawString(str1.Substring(len1, 1), fonttype1, Brushes.Black, xxx, yy - 12)
                                    End If
                                    xxx = xxx + 14
                                End If
                                If sai = 6 Then
                                    If str1.Substring(len1, 1) = "+" Or str1.Substring(len1, 1) = "-" Then
                                        xx2 = xxx + 5 - 14
                                    End If
                                End If
                            Next

                            ' The overline ends at the last "+" or "-" after the root, else 5 px
                            ' past the numerator, with no hmozi because the numerator is not
                            ' shifted here.
                            If sai = 6 Then
                                num1 = xxx + 5
                                If num1 > xx2 And xx2 > 0 Then
                                    g3.DrawLine(pen1b, xx1, yy - 11, xx2, yy - 11)
                                Else
                                    g3.DrawLine(pen1b, xx1, yy - 11, num1, yy - 11)
                                End If
                            End If

                            For count2 = 0 To str2.Length - 1
                                If str2.Substring(count2, 1) >= "a" And str2.Substring(count2, 1) <= "z" Then
                                    g3.DrawString(str2.Substring(count2, 1), fonttype3, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 12 - 5 + 2)
                                Else
                                    If str2.Substring(count2, 1) = "^" Then
                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 12 + 2)
                                    Else
                                        g3.DrawString(str2.Substring(count2, 1), fonttype1, Brushes.Black, xx + count + 5 + hmozi + kugiri + 15 * (count2), 23 + yy - 12)
                                    End If
                                End If
                            Next

                            ' The bar follows the numerator at 14 px per character plus 5, widened
                            ' by sai when a root is present, as in gyou2.
                            len1 = str1.ToString.Length * 14 + 5
                            g3.DrawLine(pen1b, xx + count + 5, 25 + yy - 12, xx + count + len1 + 7 + sai, 25 + yy - 12)
                            count = count + len1 + 7 + 5 + sai - 5
                            gyoucount = gyoucount + str1.ToString.Length + 1
                        End If


                    End If

                End If

            Else
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + count, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    count = count + 14
                    gyoucount = gyoucount + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        count = count + 12
                    Else
                        count = count + 28

                    End If

                    gyoucount = gyoucount + 2
                End If
            End If

            ' The line breaks at 2·su half-width units or past 27·su px, moving down 40 px; a
            ' following period or comma is kept on this line.
            If gyoucount >= su * 2 Or count > 27 * su Then

                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + count, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If

                len1 = count
                gyoucount = 0
                yy = yy + hanten
                count = 0

            End If
            st = st.Remove(0, 1)
        Next

        gkara.Dispose()
        imgkara.Dispose()
    End Sub
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' Asks for confirmation and then puts PictureBox1's image on the clipboard. That image is
        ' the reduced canvas, not the full-size img. Passing True to SetDataObject keeps the data
        ' available after the program exits. The closing message is shown whenever the user
        ' answered Yes, even when there was no image to copy.
        Dim ret As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        If ret = DialogResult.Yes Then 'クリックボードに画像を転送
            With PictureBox1
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With

            MessageBox.Show("クリックボードにコピーしました。") 'クリックボードにコピー

        End If
    End Sub

    Private Sub Form77_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Form75's RadioButton1 selects the bold trio, and the regular trio is used otherwise.
        ' Only gyou2 and gyou23 read these fields; gyou3 keeps its own bold fonts.
        If Form75.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        Dim xx As Integer
        Dim yy As Integer
        Dim kaihen1 As Integer
        ' Copies slots 1 to 100 of each array from Form75. Slot 0 and mondai's slots above 100
        ' keep their defaults.
        For kaihen1 = 1 To 100
            moniti(kaihen1) = Form75.moniti(kaihen1)
            monkotas(kaihen1) = Form75.monkotas(kaihen1)
            za(kaihen1) = Form75.za(kaihen1)

        Next
        For kaihen1 = 1 To 100
            mondai(kaihen1) = Form75.mondai(kaihen1)
        Next

        ' A new Bitmap starts fully transparent, so the page is painted white before anything is
        ' drawn. The brace and bracket helpers also paint white blocks that blend with this
        ' background.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' Six cells: x is 0 or 653 and y is 0, 645 or 1290. Problems 1–3 fill the left column top
        ' to bottom and 4–6 the right column.
        For kaihen1 = 1 To 6
            Select Case kaihen1
                Case 1
                    xx = 0
                    yy = 0
                Case 2
                    xx = 0
                    yy = 645
                Case 3
                    xx = 0
                    yy = 1290
                Case 4
                    xx = 653
                    yy = 0
                Case 5
                    xx = 653
                    yy = 645
                Case 6
                    xx = 653
                    yy = 1290
            End Select

            ' StrConv to Wide turns the number into a full-width digit, e.g. "１.", drawn 13 px
            ' below that problem's first text row.
            g.DrawString(StrConv(kaihen1.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + xx, moniti(kaihen1) + 13 + yy)
            ' When mondai(n+40) is "kakko", a 150-px brace is drawn at (200, 10) inside the cell.
            If mondai(kaihen1 + 40) = "kakko" Then gkakko(200 + xx, 10 + yy, 150)

            ' Problem text shorter than 230 characters goes through gyou2 with su 20, while longer
            ' text is drawn further down by gyou3 with su 24. mondai(n) must not be Nothing,
            ' because its Length is read here.
            If mondai(kaihen1).Length < 230 Then
                gyou2(20 + xx, moniti(kaihen1) + yy, mondai(kaihen1), 20)
            End If

            ' Extra lines: mondai(n+10) and mondai(n+20) are placed at the moniti slot with the
            ' same offset, and mondai(n+30) at moniti(n+40). A zero y or an empty text skips the
            ' line; VB's string <> treats Nothing as "", so unset slots count as empty.
            If mondai(kaihen1 + 10) <> "" And moniti(kaihen1 + 10) <> 0 Then
                gyou2(20 + xx, moniti(kaihen1 + 10) + yy, mondai(kaihen1 + 10), 20)
            End If

            If mondai(kaihen1 + 20) <> "" And moniti(kaihen1 + 20) <> 0 Then
                gyou2(20 + xx, moniti(kaihen1 + 20) + yy, mondai(kaihen1 + 20), 20)
            End If


            If mondai(kaihen1 + 30) <> "" And moniti(kaihen1 + 40) <> 0 Then
                gyou2(20 + xx, moniti(kaihen1 + 40) + yy, mondai(kaihen1 + 30), 20)
            End If

            ' A single space in monkotas(n) selects the second layout. Any other value, including
            ' empty, selects the bracketed layout: choices monkotas(n) and monkotas(n+10) stacked
            ' 60 px apart beside a 150-px brace. They sit at moniti(n+30), or at y 400 in the cell
            ' when the problem text is long.
            If monkotas(kaihen1) <> " " Then
                If mondai(kaihen1).Length < 230 Then
                    gyou2(20 + xx, moniti(kaihen1) + yy, mondai(kaihen1), 20)
                    gkakko(7 + xx + 50, moniti(kaihen1 + 30) + yy + 13, 150)
                    gyou2(20 + xx + 50, moniti(kaihen1 + 30) + yy, monkotas(kaihen1), 18)
                    gyou2(20 + xx + 50, moniti(kaihen1 + 30) + yy + 60, monkotas(kaihen1 + 10), 18)
                Else
                    gyou3(20 + xx, moniti(kaihen1) + yy, mondai(kaihen1), 24)
                    gkakko(7 + xx + 50, 400 + yy + 13, 150)
                    gyou2(20 + xx + 50, 400 + yy, monkotas(kaihen1), 18)
                    gyou2(20 + xx + 50, 400 + yy + 60, monkotas(kaihen1 + 10), 18)

                End If

                ' When choices n+50 and n+40 both have text and a y, each is drawn at its own
                ' moniti row. With only n+50 present, it is drawn prefixed with "または ".
                If monkotas(kaihen1 + 50) <> "" And moniti(kaihen1 + 50) <> 0 Then
                    If monkotas(kaihen1 + 40) <> "" And moniti(kaihen1 + 40) <> 0 Then

                        gyou2(20 + xx + 50, moniti(kaihen1 + 40) + yy, monkotas(kaihen1 + 40), 18)
                        gyou2(20 + xx + 50, moniti(kaihen1 + 50) + yy, monkotas(kaihen1 + 50), 18)
                    Else
                        gyou2(20 + xx + 50, moniti(kaihen1 + 50) + yy, "または " & monkotas(kaihen1 + 50), 18)
                    End If
                End If
            Else
                ' In this layout only long problem text is drawn here, because short text was
                ' already drawn before the monkotas test.
                If mondai(kaihen1).Length >= 230 Then
                    gyou3(20 + xx, moniti(kaihen1) + yy, mondai(kaihen1), 24)
                End If
                ' When choices n+60 and n+70 both have text, choices n+10, n+20 and n+40 are
                ' stacked 40 px apart at moniti(n+50) beside a 200-px brace. Otherwise n+10, n+40
                ' and n+50 are stacked at moniti(n+30) without a brace, all with su 10.
                If monkotas(kaihen1 + 70) <> "" And monkotas(kaihen1 + 60) <> "" Then
                    gkakko(7 + xx + 50, moniti(kaihen1 + 50) + yy, 200)
                    gyou2(20 + xx + 50, moniti(kaihen1 + 50) + yy, monkotas(kaihen1 + 10), 10)
                    gyou2(20 + xx + 50, moniti(kaihen1 + 50) + yy + 40, monkotas(kaihen1 + 20), 10)
                    gyou2(20 + xx + 50, moniti(kaihen1 + 50) + yy + 80, monkotas(kaihen1 + 40), 10)
                Else
                    gyou2(20 + xx + 50, moniti(kaihen1 + 30) + yy, monkotas(kaihen1 + 10), 10)
                    gyou2(20 + xx + 50, moniti(kaihen1 + 30) + yy + 40, monkotas(kaihen1 + 40), 10)
                    gyou2(20 + xx + 50, moniti(kaihen1 + 30) + yy + 80, monkotas(kaihen1 + 50), 10)
                End If
            End If
            ' Every cell ends with the "答え．" label 590 px below the cell top, and the answer text,
            ' if any, starts 70 px to its right.
            gyou2(100 + xx, 590 + yy, "答え．", 18)

            ' Answers are written only when mondai(n+20) has text. If monkotas(n+20) is empty,
            ' monkotas(n+30) is drawn alone. Otherwise the n+50/60/70 triple is joined by commas
            ' when all three exist, and n+20 and n+30 are joined by a comma when they do not.
            If mondai(kaihen1 + 20) <> "" Then
                If monkotas(kaihen1 + 20) = "" Then
                    gyou2(170 + xx, 590 + yy, monkotas(kaihen1 + 30), 18)
                Else
                    If monkotas(kaihen1 + 50) <> "" And monkotas(kaihen1 + 60) <> "" And monkotas(kaihen1 + 70) <> "" Then
                        gyou2(170 + xx, 590 + yy, monkotas(kaihen1 + 50) & "," & monkotas(kaihen1 + 60) & "," & monkotas(kaihen1 + 70), 18)
                    Else
                        gyou2(170 + xx, 590 + yy, monkotas(kaihen1 + 20) & "," & monkotas(kaihen1 + 30), 18)
                    End If
                End If
            End If
        Next
        ' The divider between the columns is at x 650, just left of the right column's 653 offset,
        ' and spans nearly the full page height.
        g.DrawLine(pen1b, 650, 50, 650, 1910)

        ' The scale factors 610/1300 and 908/1935 are both about 0.469, so the preview keeps the
        ' page's proportions.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas

    End Sub

End Class
