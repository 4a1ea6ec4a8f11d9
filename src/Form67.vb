''' <summary>
''' Builds one image page of six problems, shows a scaled copy in PictureBox1, and can print that
''' page or copy the preview to the clipboard. Form67_Load picks a font set from Form65's radio
''' button and copies Form65's position and text arrays. For each cell of a two-column, three-row
''' grid it calls gyou2, gyou3 and gkakko, which draw into the full-size img bitmap through g. The
''' layout routines consume a marked-up string one leading character per pass; marker characters
''' produce small superscripts, stretched brackets, radicals, arcs and stacked fractions, and lines
''' wrap by a width-unit count or a pixel limit. img is drawn once, during Load, and both the
''' on-screen canvas and the printed page are scaled from it; kakko and gyou23 draw onto the smaller
''' img3 instead.
''' </summary>
Public Class Form67

    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Display surface of 610x908; Load scales the 1300x1935 img into it at about 0.469 on both
    ''' axes, and it becomes PictureBox1's image.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-resolution page that gyou2, gyou3 and gkakko draw on through g; pd_PrintPage prints
    ''' this bitmap, not the smaller canvas.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Target of kakko and gyou23 through g3, separate from the page bitmap img.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc is the face rendered into the brace tiles of kakko and gkakko.
    ''' </summary>
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New System.Drawing.Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New System.Drawing.Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    ''' <summary>
    ''' fntgb, fntgeb and fnttb are the fixed fonts of gyou3, which uses them whatever font set Load
    ''' chose.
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
    ''' pen1b draws every rule, overline, arc and fraction bar in this class.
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
    ''' Vertical offsets by slot, copied from Form65 in Load: slot j is the y of problem j's text,
    ''' j+10 and j+20 extra lines, j+30 the choice block, j+40 the line for mondai(j+30), j+50 the
    ''' alternative line; a zero skips the optional slots.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Texts by slot; a single space in monkotas(j) selects the plain layout in Load, and
    ''' monkotas(j+20) and monkotas(j+30) are drawn after the answer label.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Problem texts by slot; Load copies indexes 1 to 100 from Form65, and mondai(j+40) equal to
    ''' "kakko" asks for a large brace in cell j.
    ''' </summary>
    Public mondai(121) As String
    ''' <summary>
    ''' Public alongside the arrays.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' Set once in Load: fonttype1 for body text, fonttype2 for small superscript digits, fonttype3
    ''' for the italic letter branch; gyou2 and gyou23 read them, so Load must set them before
    ''' either runs.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    ''' <summary>
    ''' Copied from Form65 in Load with the other arrays.
    ''' </summary>
    Public za(100) As String

    ''' <summary>
    ''' Counts the bytes of stTarget in Shift_JIS; the layout routines compare this with a
    ''' one-character string's length to tell single-byte characters (1 byte) from double-byte ones
    ''' (2 bytes).
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter: sRight("abc",
    ''' 5) gives "abc" and sRight("abcdef", 2) gives "ef".
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        'イラーを無視
        If stTarget.Length < iLength Then
            sRight = stTarget
        Else
            sRight = stTarget.Substring(stTarget.Length - iLength)
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter: sLeft("ab", 5)
    ''' gives "ab" and sLeft("abcdef", 2) gives "ab".
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        'イラーを無視
        If stTarget.Length < iLength Then
            sLeft = stTarget
        Else
            sLeft = stTarget.Substring(0, iLength)
        End If
    End Function

    ''' <summary>
    ''' Prints the page: the print dialog and then the page setup dialog both share one
    ''' PrintDocument whose PrintPage event runs pd_PrintPage.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd As New System.Drawing.Printing.PrintDocument()

        AddHandler pd.PrintPage,
            New System.Drawing.Printing.PrintPageEventHandler(
                AddressOf pd_PrintPage)
        Dim printDialog1 As New PrintDialog()
        printDialog1.Document = pd
        Dim pageSetupdialog1 As New PageSetupDialog()
        pageSetupdialog1.Document = pd
        ' PageSettings margins are in hundredths of an inch, so 150 sets 1.5-inch margins on each
        ' side; they become e.MarginBounds in pd_PrintPage.
        pageSetupdialog1.PageSettings.Margins.Top = 150
        pageSetupdialog1.PageSettings.Margins.Bottom = 150
        pageSetupdialog1.PageSettings.Margins.Right = 150
        pageSetupdialog1.PageSettings.Margins.Left = 150

        ' Printing happens only if both dialogs return OK; cancelling either one skips Print, and
        ' all three objects are disposed in every case.
        If printDialog1.ShowDialog() = DialogResult.OK Then
            'ページ設定ダイアログボックスを表示する
            If pageSetupdialog1.ShowDialog() = DialogResult.OK Then
                ' Print runs the page event before it returns, so the Dispose calls below come
                ' after the page is drawn.
                pd.Print()
            End If
        End If
        pageSetupdialog1.Dispose()
        printDialog1.Dispose()
        pd.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the whole img stretched to the margin rectangle as a single page, so the printed
    ''' proportions follow the margin box rather than the bitmap's 1300x1935.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object,
        ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' MarginBounds is the page area inside the margins set in Button1_Click.
        Dim rectangle = e.MarginBounds()

        'イメージを描く
        e.Graphics.DrawImage(img, rectangle)
        '改ページ
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws a tall "{" onto g3 at (xx - 10, yy - 13) with height bai.
    ''' </summary>
    Public Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim memoryImage As New Bitmap(30, 60)
        Dim memoryGraphics As System.Drawing.Graphics =
 System.Drawing.Graphics.FromImage(memoryImage)
        ' The white fill makes the tile opaque, so it also covers whatever lay under that
        ' rectangle on the target.
        memoryGraphics.FillRectangle(Brushes.White, 0, 0, 30, 60)
        memoryGraphics.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The 30x60 tile is stretched to 30 wide by bai tall; with bai = 150 the glyph is scaled
        ' 2.5 times vertically.
        g3.DrawImage(memoryImage, xx - 10, yy - 13, 30, bai)
        memoryGraphics.Dispose()
        memoryImage.Dispose()
    End Sub

    ''' <summary>
    ''' Same brace as kakko but drawn onto the page bitmap img through g; Load always passes bai =
    ''' 150.
    ''' </summary>
    Public Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim memoryImage As New Bitmap(30, 60)
        Dim memoryGraphics As System.Drawing.Graphics =
 System.Drawing.Graphics.FromImage(memoryImage)
        memoryGraphics.FillRectangle(Brushes.White, 0, 0, 30, 60)
        memoryGraphics.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(memoryImage, xx - 10, yy - 13, 30, bai)
        memoryGraphics.Dispose()
        memoryImage.Dispose()
    End Sub

    ''' <summary>
    ''' Lays out the marked-up string st on img from (xx, yy + 12). Each pass handles the leading
    ''' character, moves the x offset trace right and adds to su1, a count of width units in which
    ''' double-byte characters count two. A line wraps 40 pixels lower when su1 reaches su * 2 or
    ''' trace passes 27 * su; for su = 20 that is 40 units or 540 pixels.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim memoryImage As New Bitmap(50, 100)
        Dim memoryGraphics As System.Drawing.Graphics =
 System.Drawing.Graphics.FromImage(memoryImage)
        ' Set by "Þ", "ß" or "á" and cleared by "Ý"; while set, ordinary fraction-denominator
        ' characters are drawn 4 pixels lower, and the state lasts across later tokens of the same
        ' string.
        Dim henko As Boolean = False
        Dim dan As Integer
        ' Line step: each wrap moves yy down by dan pixels.
        dan = 40
        ' Callers pass the top of the text area; every draw below is measured from this shifted
        ' baseline.
        yy = 12 + yy
        Dim trace As Integer
        ' trace is the x offset of the next character from xx, and su1 counts the units on the
        ' current line; both return to zero on a wrap.
        trace = 0
        Dim su1 As Integer = 0
        Dim hosei0 As Integer
        ' The pass count is fixed at the starting length, and every pass removes the leading
        ' character at the bottom. Multi-character tokens are consumed in a single pass, so they
        ' append spaces to keep st from running empty; the spare passes only draw spaces and
        ' advance.
        For i = 1 To st.Length
            ' "Þ" and "Ý" draw nothing and do not advance; they only switch henko.
            If Strings.Left(st, 1) = "Þ" Then
                henko = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                henko = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + trace, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    trace = trace + 22
                Else
                    trace = trace + 15
                End If
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + trace + 3, yy)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(memoryImage, xx + trace + 5, yy - 12, 50, 200)
                trace = trace + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(memoryImage, xx + trace + 3, yy - 12, 50, 200)
                trace = trace + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(memoryImage, xx + trace + 5, yy - 12, 50, 200)
                trace = trace + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(memoryImage, xx + trace + 3, yy - 12, 50, 200)
                trace = trace + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("&")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                ' The closing "&" stays at the front so the shared Remove at the bottom of the
                ' loop discards it.
                st = st.Remove(0, tate) + y2
                ' For text "2" the √ is drawn, then "2" 19 pixels to its right; trace grows by 1 *
                ' 16 + 24 = 40 and the overline covers the last 16 pixels of that advance.
                g.DrawString("√", fonttype1, Brushes.Black, xx + trace + 3, yy)
                g.DrawString(y1, fonttype1, Brushes.Black, xx + trace + 3 + 19, yy)
                trace = trace + y1.Length * 16 + 24
                su1 = su1 + y1.Length + 1
                g.DrawLine(pen1b, xx + trace - y1.Length * 16, yy + 1, xx + trace, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("@")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g.DrawString(y1, fonttype1, Brushes.Black, xx + trace + 3, yy)
                trace = trace + y1.Length * 16
                su1 = su1 + y1.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("¢")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g.DrawString(y1, fonttype1, Brushes.Black, xx + trace + 3, yy)
                trace = trace + y1.Length * 16
                su1 = su1 + y1.Length
                g.DrawArc(pen1b, xx + trace - y1.Length * 8 - 8,
         yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, xx + trace + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + trace + 3, yy + 8)
                trace = trace + 17
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + trace + 3, yy)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + trace + 3, yy - 12)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + trace + 3, yy - 12)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1)
                st = st + "  "
                Dim tate As Integer
                tate = st.IndexOf("/")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                ' The long space padding keeps st long enough for the remaining fixed passes after
                ' the whole fraction is consumed at once.
                st = st.Remove(0, tate + 1) + "                   　  "
                tate = st.IndexOf("#")
                y2 = Strings.Left(st, tate)
                st = st.Remove(0, tate) + "                    　 "
                trace = trace + 2
                ' A numerator of "0" prints only "0", and a denominator of "1" prints the
                ' numerator inline; otherwise the shorter part is centred against the longer one.
                If y1 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + trace, yy)
                    trace = trace + 15
                    su1 = su1 + 1
                ElseIf y2 = "1" Then
                    g.DrawString(y1, fonttype1, Brushes.Black, xx + trace, yy)
                    trace = trace + y1.Length * 15
                    su1 = su1 + y1.ToString.Length
                ElseIf y1.ToString.Length < y2.ToString.Length Then
                    Dim j As Integer
                    Dim hosei As Integer
                    j = 0
                    Dim xxx As Integer
                    xxx = xx + trace + 5
                    Dim kouho As Integer
                    Dim kouho1 As Integer
                    kouho = 0
                    kouho1 = 0
                    Dim katati As Integer
                    Dim hosei1 As Integer
                    Dim xxsi As Integer
                    Dim xxsa As Integer
                    Dim ene As Integer
                    hosei1 = 0
                    katati = 0
                    ene = 0
                    ' The numerator is shifted right 7 pixels per missing character; in "#1/12#"
                    ' the "1" moves 7 pixels.
                    hosei = (y2.ToString.Length - y1.ToString.Length) * 7
                    For j = 0 To y1.Length - 1
                        If y1.Substring(j, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xxx + hosei, yy - 12)
                            katati = xxx + 15 + 5
                            xxx = xxx + 15 + 2
                            kouho = 6
                            hosei1 = 2
                            ' xxsi marks the x just after the √, and xxsa counts characters from
                            ' the √ to the numerator's end; together they size the overline drawn
                            ' after this loop.
                            xxsi = xxx
                            xxsa = y1.Length - y1.IndexOf("√")
                        ElseIf y1.Substring(j, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, xxx + hosei, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, xxx + hosei, yy - 4)
                            xxx = xxx + 14
                        ElseIf y1.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xxx + hosei + 4, yy - 12)
                            xxx = xxx + 10
                        Else
                            If y1.Substring(j, 1) >= "a" And y1.Substring(j, 1) <= "z" Then
                                ' A "y" in the numerator is drawn 5 pixels higher than other
                                ' letters.
                                If y1.Substring(j, 1) = "y" Then
                                    g.DrawString(y1.Substring(j, 1), fonttype3, Brushes.Black, xxx + hosei, yy - 12 - 5 - 3)
                                Else
                                    g.DrawString(y1.Substring(j, 1), fonttype3, Brushes.Black, xxx + hosei, yy - 12 - 5 + 2)
                                End If
                            Else
                                g.DrawString(y1.Substring(j, 1), fonttype1, Brushes.Black, xxx + hosei, yy - 12)
                            End If
                            xxx = xxx + 14
                        End If
                        If kouho = 6 Then
                            If y1.Substring(j, 1) = "+" Or y1.Substring(j, 1) = "-" Then
                                ene = xxx + 5 - 14
                            End If
                        End If
                    Next
                    If y1.IndexOf("√") >= 0 Then
                        ' The overline is 15 pixels per character from the √ onward, minus 7; in
                        ' "#√3/123#" that is 15 * 2 - 7 = 23 pixels, shifted by hosei like the
                        ' numerator.
                        g.DrawLine(pen1b, xxsi + hosei, yy - 11,
             xxsi + hosei + 15 * xxsa - 7, yy - 11)
                    End If
                    ' Denominator characters sit one line below at a 15-pixel pitch from trace +
                    ' 5, with no shift in this branch.
                    For j = 0 To y2.Length - 1
                        If y2.Substring(j, 1) >= "a" And y2.Substring(j, 1) <= "z" Then
                            g.DrawString(y2.Substring(j, 1), fonttype3,
              Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                        ElseIf y2.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 12 + 2)
                        ElseIf y2.Substring(j, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + 15 + 15 * (j + 1), 25 + yy - 9,
   xx + trace + 15 + 15 * (j + 1) + 10, 25 + yy - 9)
                        ElseIf y2.Substring(j, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + 15 + 15 * (j + 1), 25 + yy - 9,
   xx + trace + 15 + 15 * (j + 1) + 25, 25 + yy - 9)
                        Else
                            If Not henko Then
                                g.DrawString(y2.Substring(j, 1), fonttype1, Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 12)
                                g.DrawString(y2.Substring(j, 1), fonttype1, Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 12)
                            Else
                                g.DrawString(y2.Substring(j, 1), fonttype1, Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' The bar width comes from the denominator: for "#1/12#" hosei = 2 * 13 + 5 =
                    ' 31, the bar runs from trace + 5 to trace + 44, trace advances 43 and su1
                    ' gains 3.
                    hosei = y2.ToString.Length * 13 + 5

                    g.DrawLine(pen1b, xx + trace + 5, 25 + yy - 12, xx + trace + hosei + 13, 25 + yy - 12)
                    trace = trace + hosei + 7 + 5
                    su1 = su1 + y2.ToString.Length + 1
                Else
                    Dim j As Integer
                    Dim hosei As Integer
                    j = 0
                    Dim xxx As Integer
                    xxx = xx + trace + 5
                    Dim kouho As Integer
                    Dim kouho1 As Integer
                    kouho = 0
                    kouho1 = 0
                    Dim katati As Integer
                    Dim hosei1 As Integer
                    Dim ene As Integer
                    hosei1 = 0
                    katati = 0
                    ene = 0
                    ' The denominator is shifted right 7 pixels per extra numerator character,
                    ' plus hosei1, which is 2 when the numerator holds a √.
                    hosei = (y1.ToString.Length - y2.ToString.Length) * 7

                    For j = 0 To y1.Length - 1
                        If y1.Substring(j, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xxx, yy - 12)
                            katati = xxx + 15 + 5
                            xxx = xxx + 15 + 2
                            ' kouho = 6 records that a √ was seen; it later widens both the bar
                            ' and the advance by 6 pixels.
                            kouho = 6
                            hosei1 = 2
                        ElseIf y1.Substring(j, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, xxx, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, xxx, yy - 4)
                            xxx = xxx + 14
                        ElseIf y1.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xxx + 4, yy - 12)
                            xxx = xxx + 10
                        Else
                            If y1.Substring(j, 1) >= "a" And y1.Substring(j, 1) <= "z" Then
                                g.DrawString(y1.Substring(j, 1), fonttype3, Brushes.Black, xxx, yy - 12 - 5)
                            Else
                                g.DrawString(y1.Substring(j, 1), fonttype1, Brushes.Black, xxx, yy - 12)
                            End If
                            xxx = xxx + 14
                        End If
                        ' After a √, each later "+" or "-" sets ene to 5 pixels past the sign's
                        ' left edge, so the value left at the end marks the last such sign.
                        If kouho = 6 Then
                            If y1.Substring(j, 1) = "+" Or y1.Substring(j, 1) = "-" Then
                                ene = xxx + 5 - 14
                            End If
                        End If
                    Next
                    ' The overline starts at katati, 20 pixels right of where the √ was drawn, and
                    ' ends at ene when one was recorded; otherwise it ends 5 pixels past the
                    ' numerator.
                    If kouho = 6 Then
                        kouho1 = xxx + 5
                        If kouho1 > ene And ene > 0 Then
                            g.DrawLine(pen1b, katati, yy - 11, ene, yy - 11)
                        Else
                            g.DrawLine(pen1b, katati, yy - 11, kouho1, yy - 11)
                        End If
                    End If
                    For j = 0 To y2.Length - 1
                        If y2.Substring(j, 1) >= "a" And y2.Substring(j, 1) <= "z" Then
                            g.DrawString(y2.Substring(j, 1), fonttype3,
              Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j, 23 + yy -
            12 - 5 + 2)
                        ElseIf y2.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j, 23 + yy - 12 + 2)
                        ElseIf y2.Substring(j, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + 15 + hosei + hosei1 + 15 * (j + 1), 25 + yy - 9,
   xx + trace + 15 + hosei + hosei1 + 15 * (j + 1) + 10, 25 + yy - 9)
                        ElseIf y2.Substring(j, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + 15 + hosei + hosei1 + 15 * (j + 1), 25 + yy - 9,
   xx + trace + 15 + hosei + hosei1 + 15 * (j + 1) + 25, 25 + yy - 9)
                        Else
                            If Not henko Then
                                g.DrawString(y2.Substring(j, 1), fonttype1, Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j, 23 + yy - 12)
                            Else
                                g.DrawString(y2.Substring(j, 1), fonttype1, Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' The bar and advance come from the numerator: for "#2/3#" hosei = 19, the bar
                    ' spans trace + 5 to trace + 26 and trace grows by 26; a √ adds 6 to both.
                    hosei = y1.ToString.Length * 14 + 5

                    g.DrawLine(pen1b, xx + trace + 5, 25 + yy - 12, xx + trace + hosei + 7 + kouho, 25 + yy - 12)
                    trace = trace + hosei + 7 + 5 + kouho - 5
                    su1 = su1 + y1.ToString.Length + 1

                End If
            Else
                ' Any other character is drawn in fonttype1.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + trace, yy)
                ' A single-byte character advances 14 and counts one unit, a double-byte one
                ' advances 28 and counts two, and "°" on that double-byte path advances only 12.
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    trace = trace + 14
                    su1 = su1 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        trace = trace + 12
                    Else
                        trace = trace + 28
                    End If
                    su1 = su1 + 2
                End If
            End If
            ' With su = 18 this wraps at 36 units or 486 pixels, whichever comes first.
            If su1 >= su * 2 Or trace > 27 * su Then
                ' If the next character is a full-stop or comma form, it is drawn at the end of
                ' this line and removed here, so it never starts the next line; the appended space
                ' keeps the pass count covered.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + trace, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                hosei0 = trace
                su1 = 0
                yy = yy + dan
                trace = 0
            End If
            st = st.Remove(0, 1)
        Next
        memoryGraphics.Dispose()
        memoryImage.Dispose()
    End Sub

    ''' <summary>
    ''' Same markup engine as gyou2, drawn on img with the fixed bold fonts fntgb, fntgeb and fnttb
    ''' instead of Load's choice, with narrower advances held in sa to sa8 and a 35-pixel line step.
    ''' Load uses it for problem texts of 230 characters or more with su = 24, which wraps at 48
    ''' units or 648 pixels. It also handles "¡".
    ''' </summary>
    Sub gyou3(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim memoryImage As New Bitmap(50, 100)
        Dim memoryGraphics As System.Drawing.Graphics =
 System.Drawing.Graphics.FromImage(memoryImage)

        Dim henko As Boolean = False
        Dim dan As Integer
        dan = 35
        yy = 12 + yy
        Dim trace As Integer
        trace = 0
        Dim su1 As Integer = 0
        Dim hosei0 As Integer

        ' sa and sa2 are the letter advances (19 for "m" or "w", 13 otherwise), and sa2 is also
        ' the denominator pitch; sa3 is the single-byte advance and numerator pitch, sa4 the
        ' double-byte advance, sa5 the letter lift, sa6 the "@" pitch, sa7 the superscript advance
        ' and sa8 the opening-bracket advance.
        Dim sa As Integer = 19
        Dim sa2 As Integer = 13
        Dim sa3 As Integer = 11
        Dim sa4 As Integer = 24
        Dim sa5 As Integer = 4
        Dim sa6 As Integer = 14
        Dim sa7 As Integer = 8
        Dim sa8 As Integer = 8

        Dim fonttype4 As Font
        Dim fonttype5 As Font
        Dim fonttype6 As Font
        fonttype4 = fntgb
        fonttype5 = fntgeb
        fonttype6 = fnttb

        For i = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                henko = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                henko = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                g.DrawString(Strings.Left(st, 1), fonttype5, Brushes.Black, xx + trace, yy - 6 + sa5)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    trace = trace + sa
                Else
                    trace = trace + sa2
                End If
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype6, Brushes.Black, xx + trace + 3, yy + 1)
                trace = trace + sa7
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype6, Brushes.Black, xx + trace + 3, yy + 1)
                trace = trace + sa7
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("(", fonttype4, Brushes.Black, -7, 0)
                ' Brackets here are stretched to 50x210, slightly taller than gyou2's 200.
                g.DrawImage(memoryImage, xx + trace + 5, yy - 12, 50, 210)
                trace = trace + sa8
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString(")", fonttype4, Brushes.Black, -4, 0)
                g.DrawImage(memoryImage, xx + trace + 3, yy - 12, 50, 210)
                trace = trace + sa3 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("{", fonttype4, Brushes.Black, -7, 0)
                g.DrawImage(memoryImage, xx + trace + 5, yy - 12, 50, 210)
                trace = trace + sa8
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("}", fonttype4, Brushes.Black, -4, 0)
                g.DrawImage(memoryImage, xx + trace + 3, yy - 12, 50, 210)
                trace = trace + sa3 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("&")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g.DrawString("√", fonttype4, Brushes.Black, xx + trace + 3, yy - 1)
                g.DrawString(y1, fonttype4, Brushes.Black, xx + trace + 3 + 12, yy + 1)
                trace = trace + y1.Length * 13 + 17
                su1 = su1 + y1.Length + 1
                g.DrawLine(pen1b, xx + trace - y1.Length * 12, yy + 0, xx + trace, yy + 0)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("@")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g.DrawString(y1, fonttype4, Brushes.Black, xx + trace + 3, yy)
                trace = trace + y1.Length * sa6
                su1 = su1 + y1.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("¢")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g.DrawString(y1, fonttype4, Brushes.Black, xx + trace + 3, yy)
                ' "¢" keeps gyou2's 16-pixel pitch rather than sa6.
                trace = trace + y1.Length * 16
                su1 = su1 + y1.Length
                g.DrawArc(pen1b, xx + trace - y1.Length * 8 - 8,
         yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonttype4, Brushes.Black, xx + trace + 3, yy - 2)
                g.DrawString("-", fonttype4, Brushes.Black, xx + trace + 3, yy + 8)
                trace = trace + 17
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype6, Brushes.Black, xx + trace + 3, yy + 1)
                trace = trace + sa7
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype6, Brushes.Black, xx + trace + 3, yy - 12)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype6, Brushes.Black, xx + trace + 3, yy - 12)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1)
                st = st + "  "
                Dim tate As Integer
                tate = st.IndexOf("/")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                st = st.Remove(0, tate + 1) + "                   　  "
                tate = st.IndexOf("#")
                y2 = Strings.Left(st, tate)
                st = st.Remove(0, tate) + "                    　 "
                trace = trace + 2
                If y1 = "0" Then
                    g.DrawString("0", fonttype4, Brushes.Black, xx + trace, yy)
                    trace = trace + sa2
                    su1 = su1 + 1
                ElseIf y2 = "1" Then
                    g.DrawString(y1, fonttype4, Brushes.Black, xx + trace, yy)
                    trace = trace + y1.Length * sa2
                    su1 = su1 + y1.ToString.Length
                ElseIf y1.ToString.Length < y2.ToString.Length Then
                    Dim j As Integer
                    Dim hosei As Integer
                    j = 0
                    Dim xxx As Integer
                    xxx = xx + trace + 5
                    Dim kouho As Integer
                    Dim kouho1 As Integer
                    kouho = 0
                    kouho1 = 0
                    Dim katati As Integer
                    Dim hosei1 As Integer
                    Dim xxsi As Integer
                    Dim xxsa As Integer
                    Dim ene As Integer
                    hosei1 = 0
                    katati = 0
                    ene = 0
                    ' As in gyou2, a shorter numerator is shifted 7 pixels per missing character.
                    hosei = (y2.ToString.Length - y1.ToString.Length) * 7
                    For j = 0 To y1.Length - 1
                        If y1.Substring(j, 1) = "√" Then
                            g.DrawString("√", fonttype4, Brushes.Black, xxx + hosei, yy - 12)
                            katati = xxx + sa2 + 5
                            xxx = xxx + sa2 + 2
                            kouho = 6
                            hosei1 = 2
                            xxsi = xxx
                            xxsa = y1.Length - y1.IndexOf("√")
                        ElseIf y1.Substring(j, 1) = "Æ" Then
                            g.DrawString("+", fonttype4, Brushes.Black, xxx + hosei, yy - sa3)
                            g.DrawString("-", fonttype4, Brushes.Black, xxx + hosei, yy - 4)
                            xxx = xxx + sa3
                        ElseIf y1.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype6, Brushes.Black, xxx + hosei + 4, yy - 12 + 1)
                            xxx = xxx + 10
                        Else
                            If y1.Substring(j, 1) >= "a" And y1.Substring(j, 1) <= "z" Then
                                g.DrawString(y1.Substring(j, 1), fonttype5, Brushes.Black, xxx + hosei, yy - 12 - 5 + sa5)
                            Else
                                g.DrawString(y1.Substring(j, 1), fonttype4, Brushes.Black, xxx + hosei, yy - 12)
                            End If
                            xxx = xxx + sa3
                        End If
                        If kouho = 6 Then
                            If y1.Substring(j, 1) = "+" Or y1.Substring(j, 1) = "-" Then
                                ene = xxx + 5 - sa3
                            End If
                        End If
                    Next
                    If y1.IndexOf("√") >= 0 Then
                        ' The overline uses the sa2 pitch: for "√3" it is 13 * 2 - 7 = 19 pixels,
                        ' at yy - 13.
                        g.DrawLine(pen1b, xxsi + hosei, yy - 13,
             xxsi + hosei + sa2 * xxsa - 7, yy - 13)
                    End If
                    For j = 0 To y2.Length - 1
                        If y2.Substring(j, 1) >= "a" And y2.Substring(j, 1) <= "z" Then
                            g.DrawString(y2.Substring(j, 1), fonttype5,
              Brushes.Black, xx + trace + 5 + sa2 * j, 23 + yy - 12 - 5 + sa5)
                        ElseIf y2.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype6, Brushes.Black, xx + trace + 5 + sa2 * j, 23 + yy - 12 + 2)
                        ElseIf y2.Substring(j, 1) = "ß" Then
                            g.DrawString("√", fonttype4, Brushes.Black, xx + trace + 5 + sa2 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + sa2 + sa2 * (j + 1), 25 + yy - 9,
   xx + trace + sa2 + sa2 * (j + 1) + 10, 25 + yy - 9)
                        ElseIf y2.Substring(j, 1) = "á" Then
                            g.DrawString("√", fonttype4, Brushes.Black, xx + trace + 5 + sa2 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + sa2 + sa2 * (j + 1), 25 + yy - 9,
   xx + trace + sa2 + sa2 * (j + 1) + 25, 25 + yy - 9)
                        Else
                            If Not henko Then
                                g.DrawString(y2.Substring(j, 1), fonttype4, Brushes.Black, xx + trace + 5 + sa2 * j, 23 + yy - 10)
                            Else
                                g.DrawString(y2.Substring(j, 1), fonttype4, Brushes.Black, xx + trace + 5 + sa2 * j, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' The bar is 9 pixels per denominator character plus 5; for a 3-character
                    ' denominator hosei = 32 and trace advances 44.
                    hosei = y2.ToString.Length * 9 + 5

                    g.DrawLine(pen1b, xx + trace + 5, 25 + yy - 13, xx + trace + hosei + 13, 25 + yy - 13)
                    trace = trace + hosei + 7 + 5
                    su1 = su1 + y2.ToString.Length + 1
                Else
                    Dim j As Integer
                    Dim hosei As Integer
                    j = 0
                    Dim xxx As Integer
                    xxx = xx + trace + 5
                    Dim kouho As Integer
                    Dim kouho1 As Integer
                    kouho = 0
                    kouho1 = 0
                    Dim katati As Integer
                    Dim hosei1 As Integer
                    Dim ene As Integer
                    hosei1 = 0
                    katati = 0
                    ene = 0
                    ' In this layout the denominator is shifted 3 pixels per extra numerator
                    ' character, not 7 as in gyou2.
                    hosei = (y1.ToString.Length - y2.ToString.Length) * 3

                    For j = 0 To y1.Length - 1
                        If y1.Substring(j, 1) = "√" Then
                            g.DrawString("√", fonttype4, Brushes.Black, xxx, yy - 14)
                            katati = xxx + sa2 + 5
                            xxx = xxx + sa2 + 2
                            kouho = 6
                            hosei1 = 2
                        ElseIf y1.Substring(j, 1) = "Æ" Then
                            g.DrawString("+", fonttype4, Brushes.Black, xxx, yy - sa3)
                            g.DrawString("-", fonttype4, Brushes.Black, xxx, yy - 4)
                            xxx = xxx + sa3
                        ElseIf y1.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype6, Brushes.Black, xxx + 4, yy - 12)
                            xxx = xxx + 10
                        Else
                            If y1.Substring(j, 1) >= "a" And y1.Substring(j, 1) <= "z" Then
                                g.DrawString(y1.Substring(j, 1), fonttype5, Brushes.Black, xxx, yy - 12 - 5 + sa5)
                            Else
                                g.DrawString(y1.Substring(j, 1), fonttype4, Brushes.Black, xxx, yy - 12)
                            End If
                            xxx = xxx + sa3
                        End If
                        If kouho = 6 Then
                            If y1.Substring(j, 1) = "+" Or y1.Substring(j, 1) = "-" Then
                                ene = xxx + 5 - sa3
                            End If
                        End If
                    Next
                    If kouho = 6 Then
                        kouho1 = xxx + 5
                        If kouho1 > ene And ene > 0 Then
                            g.DrawLine(pen1b, katati, yy - 13, ene, yy - 13)
                        Else
                            g.DrawLine(pen1b, katati, yy - 13, kouho1, yy - 13)
                        End If
                    End If
                    For j = 0 To y2.Length - 1
                        If y2.Substring(j, 1) >= "a" And y2.Substring(j, 1) <= "z" Then
                            g.DrawString(y2.Substring(j, 1), fonttype5,
              Brushes.Black, xx + trace + 5 + hosei + hosei1 + sa2 * j, 23 + yy -
            12 - 5 + sa5)
                        ElseIf y2.Substring(j, 1) = "^" Then
                            g.DrawString("2", fonttype6, Brushes.Black, xx + trace + 5 + hosei + hosei1 + sa2 * j, 23 + yy - 12 + 2)
                        ElseIf y2.Substring(j, 1) = "ß" Then
                            g.DrawString("√", fonttype4, Brushes.Black, xx + trace + 5 + hosei + hosei1 + sa2 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + sa2 + hosei + hosei1 + sa2 * (j + 1), 25 + yy - 9,
   xx + trace + sa2 + hosei + hosei1 + sa2 * (j + 1) + 10, 25 + yy - 9)
                        ElseIf y2.Substring(j, 1) = "á" Then
                            g.DrawString("√", fonttype4, Brushes.Black, xx + trace + 5 + hosei + hosei1 + sa2 * j, 23 + yy - 8)
                            henko = True
                            g.DrawLine(pen1b, xx + trace + sa2 + hosei + hosei1 + sa2 * (j + 1), 25 + yy - 9,
   xx + trace + sa2 + hosei + hosei1 + sa2 * (j + 1) + 25, 25 + yy - 9)
                        Else
                            If Not henko Then
                                g.DrawString(y2.Substring(j, 1), fonttype4, Brushes.Black, xx + trace + 5 + hosei + hosei1 + sa2 * j, 23 + yy - 12)
                            Else
                                g.DrawString(y2.Substring(j, 1), fonttype4, Brushes.Black, xx + trace + 5 + hosei + hosei1 + sa2 * j, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' For "#12/5#": the denominator shifts (2 - 1) * 3 = 3, then hosei = 2 * 11 +
                    ' 5 = 27, the bar spans trace + 5 to trace + 34 and trace advances 34.
                    hosei = y1.ToString.Length * sa3 + 5

                    g.DrawLine(pen1b, xx + trace + 5, 25 + yy - 13, xx + trace + hosei + 7 + kouho, 25 + yy - 13)
                    trace = trace + hosei + 7 + 5 + kouho - 5
                    su1 = su1 + y1.ToString.Length + 1

                End If
            Else
                ' Plain characters use sa3 (11) when single-byte and sa4 (24) when double-byte,
                ' with "°" still at 12.
                g.DrawString(Strings.Left(st, 1), fonttype4, Brushes.Black, xx + trace, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    trace = trace + sa3
                    su1 = su1 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        trace = trace + 12
                    Else
                        trace = trace + sa4
                    End If
                    su1 = su1 + 2
                End If
            End If
            ' Same wrap rule as gyou2, but the new line is 35 pixels lower.
            If su1 >= su * 2 Or trace > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype4, Brushes.Black, xx + trace, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                hosei0 = trace
                su1 = 0
                yy = yy + dan
                trace = 0
            End If
            st = st.Remove(0, 1)
        Next
        memoryGraphics.Dispose()
        memoryImage.Dispose()
    End Sub

    ''' <summary>
    ''' Variant of gyou2 that draws onto img3 through g3 with the fonts Load chose. It keeps no
    ''' henko state, so "Þ", "Ý", "ß" and "á" fall through to the plain-character branch. Its letter
    ''' test is the plain "a" to "z" range, and its short-numerator fractions use the katati/ene
    ''' overline rule with the numerator shift added.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim memoryImage As New Bitmap(50, 100)
        Dim memoryGraphics As System.Drawing.Graphics =
 System.Drawing.Graphics.FromImage(memoryImage)

        Dim dan As Integer
        dan = 40
        yy = 12 + yy
        Dim trace As Integer
        trace = 0
        Dim su1 As Integer = 0
        Dim hosei0 As Integer
        For i = 1 To st.Length
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + trace, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    trace = trace + 22
                Else
                    trace = trace + 15
                End If
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + trace + 3, yy)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(memoryImage, xx + trace + 5, yy - 12, 50, 200)
                trace = trace + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(memoryImage, xx + trace + 3, yy - 12, 50, 200)
                trace = trace + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(memoryImage, xx + trace + 5, yy - 12, 50, 200)
                trace = trace + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                memoryGraphics.FillRectangle(Brushes.White, 0, 0, 50, 100)
                memoryGraphics.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(memoryImage, xx + trace + 3, yy - 12, 50, 200)
                trace = trace + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("&")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g3.DrawString("√", fonttype1, Brushes.Black, xx + trace + 3, yy)
                g3.DrawString(y1, fonttype1, Brushes.Black, xx + trace + 3 + 19, yy)
                trace = trace + y1.Length * 16 + 24
                su1 = su1 + y1.Length + 1
                g3.DrawLine(pen1b, xx + trace - y1.Length * 16, yy + 1, xx + trace, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("@")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g3.DrawString(y1, fonttype1, Brushes.Black, xx + trace + 3, yy)
                trace = trace + y1.Length * 16
                su1 = su1 + y1.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1)
                st = st + "   "
                Dim tate As Integer
                tate = st.IndexOf("¢")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                y2 = ""
                For j = 1 To y1.Length + 2
                    y2 = y2 + " "
                Next
                st = st.Remove(0, tate) + y2
                g3.DrawString(y1, fonttype1, Brushes.Black, xx + trace + 3, yy)
                trace = trace + y1.Length * 16
                su1 = su1 + y1.Length
                g3.DrawArc(pen1b, xx + trace - y1.Length * 8 - 8,
   yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + trace + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + trace + 3, yy + 8)
                trace = trace + 17
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + trace + 3, yy)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + trace + 3, yy - 12)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + trace + 3, yy - 12)
                trace = trace + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1)
                st = st + "  "
                Dim tate As Integer
                tate = st.IndexOf("/")
                Dim y1 As String
                Dim y2 As String
                y1 = Strings.Left(st, tate)
                st = st.Remove(0, tate + 1) + "                   　  "
                tate = st.IndexOf("#")
                y2 = Strings.Left(st, tate)
                st = st.Remove(0, tate) + "                    　 "
                trace = trace + 2
                If y1 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + trace, yy)
                    trace = trace + 15
                    su1 = su1 + 1
                ElseIf y2 = "1" Then
                    g3.DrawString(y1, fonttype1, Brushes.Black, xx + trace, yy)
                    trace = trace + y1.Length * 15
                    su1 = su1 + y1.ToString.Length
                ElseIf y1.ToString.Length < y2.ToString.Length Then
                    Dim j As Integer
                    Dim hosei As Integer
                    j = 0
                    Dim xxx As Integer
                    xxx = xx + trace + 5
                    Dim kouho As Integer
                    Dim kouho1 As Integer
                    kouho = 0
                    kouho1 = 0
                    Dim katati As Integer
                    Dim hosei1 As Integer
                    Dim ene As Integer
                    hosei1 = 0
                    katati = 0
                    ene = 0
                    hosei = (y2.ToString.Length - y1.ToString.Length) * 7
                    For j = 0 To y1.Length - 1
                        If y1.Substring(j, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, xxx + hosei, yy - 12)
                            katati = xxx + 15 + 5
                            xxx = xxx + 15 + 2
                            kouho = 6
                            hosei1 = 2
                        ElseIf y1.Substring(j, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, xxx + hosei, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, xxx + hosei, yy - 4)
                            xxx = xxx + 14
                        ElseIf y1.Substring(j, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xxx + hosei + 4, yy - 12)
                            xxx = xxx + 10
                        Else
                            If y1.Substring(j, 1) >= "a" And y1.Substring(j, 1) <= "z" Then
                                g3.DrawString(y1.Substring(j, 1),
                                 fonttype3,
              Brushes.Black, xxx + hosei,
             yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(y1.Substring(j, 1), fonttype1,
              Brushes.Black, xxx + hosei,
              yy - 12)
                            End If
                            xxx = xxx + 14
                        End If
                        If kouho = 6 Then
                            If y1.Substring(j, 1) = "+" Or y1.Substring(j, 1) = "-" Then
                                ene = xxx + 5 - 14
                            End If
                        End If
                    Next
                    ' Both overline ends are moved by hosei because the numerator itself was drawn
                    ' hosei pixels to the right.
                    If kouho = 6 Then
                        kouho1 = xxx + 5
                        If kouho1 > ene And ene > 0 Then
                            g3.DrawLine(pen1b, katati + hosei, yy - 11, ene + hosei, yy - 11)
                        Else
                            g3.DrawLine(pen1b, katati + hosei, yy - 11, kouho1 + hosei, yy - 11)
                        End If
                    End If
                    ' Denominators here handle only letters, "^" and plain characters, always at
                    ' the same height.
                    For j = 0 To y2.Length - 1
                        If y2.Substring(j, 1) >= "a" And y2.Substring(j, 1) <= "z" Then
                            g3.DrawString(y2.Substring(j, 1), fonttype3,
              Brushes.Black, xx + trace + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                        ElseIf y2.Substring(j, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx + trace + 5 + 15 * j,
           23 + yy - 12 + 2)
                        Else
                            g3.DrawString(y2.Substring(j, 1), fonttype1,
         Brushes.Black, xx + trace + 5 + 15 * j,
         23 + yy - 12)
                        End If
                    Next
                    hosei = y2.ToString.Length * 13 + 5

                    g3.DrawLine(pen1b, xx + trace + 5, 25 + yy - 12, xx + trace + hosei + 13, 25 + yy - 12)
                    trace = trace + hosei + 7 + 5
                    su1 = su1 + y2.ToString.Length + 1
                Else
                    Dim j As Integer
                    Dim hosei As Integer
                    j = 0
                    Dim xxx As Integer
                    xxx = xx + trace + 5
                    Dim kouho As Integer
                    Dim kouho1 As Integer
                    kouho = 0
                    kouho1 = 0
                    Dim katati As Integer
                    Dim hosei1 As Integer
                    Dim ene As Integer
                    hosei1 = 0
                    katati = 0
                    ene = 0
                    hosei = (y1.ToString.Length - y2.ToString.Length) * 7

                    For j = 0 To y1.Length - 1
                        If y1.Substring(j, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, xxx, yy - 12)
                            katati = xxx + 15 + 5
                            xxx = xxx + 15 + 2
                            kouho = 6
                            hosei1 = 2
                        ElseIf y1.Substring(j, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, xxx, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, xxx, yy - 4)
                            xxx = xxx + 14
                        ElseIf y1.Substring(j, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xxx + 4, yy - 12)
                            xxx = xxx + 10
                        Else
                            If y1.Substring(j, 1) >= "a" And y1.Substring(j, 1) <= "z" Then
                                g3.DrawString(y1.Substring(j, 1), fonttype3, Brushes.Black, xxx, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(y1.Substring(j, 1), fonttype1, Brushes.Black, xxx, yy - 12)
                            End If
                            xxx = xxx + 14
                        End If
                        If kouho = 6 Then
                            If y1.Substring(j, 1) = "+" Or y1.Substring(j, 1) = "-" Then
                                ene = xxx + 5 - 14
                            End If
                        End If
                    Next
                    If kouho = 6 Then
                        kouho1 = xxx + 5
                        If kouho1 > ene And ene > 0 Then
                            g3.DrawLine(pen1b, katati, yy - 11, ene, yy - 11)
                        Else
                            g3.DrawLine(pen1b, katati, yy - 11, kouho1, yy - 11)
                        End If
                    End If
                    For j = 0 To y2.Length - 1
                        If y2.Substring(j, 1) >= "a" And y2.Substring(j, 1) <= "z" Then
                            g3.DrawString(y2.Substring(j, 1), fonttype3,
              Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j, 23 + yy -
            12 - 5 + 2)
                        ElseIf y2.Substring(j, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j,
          23 + yy - 12 + 2)
                        Else
                            g3.DrawString(y2.Substring(j, 1), fonttype1,
         Brushes.Black, xx + trace + 5 + hosei + hosei1 + 15 * j,
         23 + yy - 12)
                        End If
                    Next
                    hosei = y1.ToString.Length * 14 + 5

                    g3.DrawLine(pen1b, xx + trace + 5, 25 + yy - 12, xx + trace + hosei + 7 + kouho, 25 + yy - 12)
                    trace = trace + hosei + 7 + 5 + kouho - 5
                    su1 = su1 + y1.ToString.Length + 1

                End If
            Else
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + trace, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    trace = trace + 14
                    su1 = su1 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        trace = trace + 12
                    Else
                        trace = trace + 28
                    End If
                    su1 = su1 + 2
                End If
            End If
            ' Same wrap rule as gyou2, with a 40-pixel step on g3.
            If su1 >= su * 2 Or trace > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + trace, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                hosei0 = trace
                su1 = 0
                yy = yy + dan
                trace = 0
            End If
            st = st.Remove(0, 1)
        Next
        memoryGraphics.Dispose()
        memoryImage.Dispose()
    End Sub

    ''' <summary>
    ''' After a Yes answer, puts PictureBox1's image, the scaled canvas, on the clipboard.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick

        '確認メッセージを表示する
        Dim result As DialogResult =
            MessageBox.Show("クリックボードにコピーしますか？",
                "",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Information)

        'ボタンがクリックされたとき、どのボタンがクリックされたか調べる
        If result = DialogResult.Yes Then
            'はい（Yes）が選択された
            'クリップボードにコピーする
            With Me.PictureBox1
                If .Image IsNot Nothing Then
                    ' Passing True asks for the data to stay on the clipboard after the
                    ' application exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub


    ''' <summary>
    ''' Builds the whole page once: chooses the fonts, copies Form65's arrays, paints img white,
    ''' draws six problems in the grid and scales the result into canvas. It reads the fields of
    ''' Form65's default instance, so that form's arrays must already be filled.
    ''' </summary>
    Private Sub Form67_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When the radio button is checked, the bold set is used: bold body text, bold small
        ' superscripts and bold italic letters; otherwise the regular set.
        If Form65.RadioButton1.Checked Then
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
        ' Indexes 1 to 100 are copied; index 0 and mondai 101 to 121 keep their defaults.
        For i = 1 To 100
            moniti(i) = Form65.moniti(i)
            monkotas(i) = Form65.monkotas(i)
            za(i) = Form65.za(i)
        Next
        For i = 1 To 100
            mondai(i) = Form65.mondai(i)
        Next
        ' The white page matches the white-filled bracket and brace tiles pasted by gkakko and
        ' gyou2.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' Each j is one cell: columns at x 0 and 653, rows at y 0, 645 and 1290, three rows per
        ' column on the 1300x1935 page.
        For j = 1 To 6
            Select Case j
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
            ' StrConv with Wide turns the number into full-width digits before the period, drawn
            ' 13 pixels below moniti(j).
            g.DrawString(StrConv(j.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + xx, moniti(j) + 13 + yy)
            If mondai(j + 40) = "kakko" Then
                ' Brace at a fixed offset of (200, 10) in the cell, 150 pixels tall.
                gkakko(200 + xx, 10 + yy, 150)
            End If
            ' Only text shorter than 230 characters is drawn with gyou2. Longer text is drawn with
            ' gyou3 further down.
            If mondai(j).Length < 230 Then
                gyou2(20 + xx, moniti(j) + yy, mondai(j), 20)
            End If
            ' Extra lines are drawn only when both the text and its y are set; the mondai(j + 30)
            ' line takes its y from moniti(j + 40).
            If mondai(j + 10) <> "" And moniti(j + 10) <> 0 Then
                gyou2(20 + xx, moniti(j + 10) + yy, mondai(j + 10), 20)
            End If
            If mondai(j + 20) <> "" And moniti(j + 20) <> 0 Then
                gyou2(20 + xx, moniti(j + 20) + yy, mondai(j + 20), 20)
            End If
            If mondai(j + 30) <> "" And moniti(j + 40) <> 0 Then
                gyou2(20 + xx, moniti(j + 40) + yy, mondai(j + 30), 20)
            End If
            If monkotas(j) <> " " Then
                If mondai(j).Length < 230 Then
                    gyou2(20 + xx, moniti(j) + yy, mondai(j), 20)
                    gkakko(7 + xx + 50, moniti(j + 30) + yy + 13, 150)
                    gyou2(20 + xx + 50, moniti(j + 30) + yy, monkotas(j), 18)
                    gyou2(20 + xx + 50, moniti(j + 30) + yy + 60, monkotas(j + 10), 18)

                Else
                    ' Long text goes through gyou3, so the choice block moves to y 400 of the cell
                    ' instead of moniti(j + 30).
                    gyou3(20 + xx, moniti(j) + yy, mondai(j), 24)
                    gkakko(7 + xx + 50, 400 + yy + 13, 150)
                    gyou2(20 + xx + 50, 400 + yy, monkotas(j), 18)
                    gyou2(20 + xx + 50, 400 + yy + 60, monkotas(j + 10), 18)
                End If
                ' The optional alternative is drawn with the "または " prefix at moniti(j + 50).
                If monkotas(j + 50) <> "" And moniti(j + 50) <> 0 Then
                    gyou2(20 + xx + 50, moniti(j + 50) + yy, "または " + monkotas(j + 50), 18)
                End If


            Else
                ' Plain layout: long text is drawn by gyou3 here, and monkotas(j + 10), (j + 40)
                ' and (j + 50) are stacked 40 pixels apart with su = 10, which allows 20 units or
                ' 270 pixels per line.
                If mondai(j).Length >= 230 Then
                    gyou3(20 + xx, moniti(j) + yy, mondai(j), 24)
                End If
                gyou2(20 + xx + 50, moniti(j + 30) + yy, monkotas(j + 10), 10)
                gyou2(20 + xx + 50, moniti(j + 30) + yy + 40, monkotas(j + 40), 10)
                gyou2(20 + xx + 50, moniti(j + 30) + yy + 80, monkotas(j + 50), 10)

            End If
            ' The answer label sits at (100, 590) in every cell; text follows it only when
            ' mondai(j + 20) is non-empty, and then joins monkotas(j + 20) and monkotas(j + 30)
            ' with a comma when the first is present.
            gyou2(100 + xx, 590 + yy, "答え．", 18)
            If mondai(j + 20) <> "" Then
                If monkotas(j + 20) = "" Then
                    gyou2(170 + xx, 590 + yy, monkotas(j + 30), 18)
                Else
                    gyou2(170 + xx, 590 + yy, monkotas(j + 20) + "," + monkotas(j + 30), 18)
                End If
            End If

        Next

        '黒い線を描く
        g.DrawLine(pen1b, 650, 50, 650, 1910)

        ' Scales 1300x1935 into 610x908, about 0.469 on both axes, so the preview keeps the page's
        ' proportions while printing still uses the full-resolution img.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas
    End Sub
End Class
