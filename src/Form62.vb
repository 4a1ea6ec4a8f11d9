Imports System
Imports System.Drawing

''' <summary>
''' Lays out six math problems copied from Form61 in a 2 × 3 grid on a 1300 × 1935 bitmap, shows a
''' scaled preview of it, and can print the full sheet or copy the preview to the clipboard.
''' Form62_Load drives the work: it copies the problem arrays, picks the fonttype1–3 set, clears the
''' sheet, and for each cell draws the number, any tall brace, the text lines and the answer label
''' through the shared Graphics g. gyou2, gyou3 and gyou23 all read the same character markup, in
''' which marker characters stand for roots, fractions, tall brackets, small exponents and ±, and
''' each wraps lines using both a unit count and a pixel width. gyou2 and gyou23 read fonttype1–3,
''' so Form62_Load must set those before drawing. Button1_Click and pd_PrintPage print img stretched
''' to the page margins, while kakko and gyou23 draw onto the separate 300 × 600 bitmap img3 instead
''' of the sheet.
''' </summary>
Public Class Form62
    ''' <summary>
    ''' Returns the number of bytes the text takes in Shift_JIS. The gyou routines call it on single
    ''' characters: 1 means half width, 2 full width. Example: "x" gives 1 and "答" gives 2.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        ' GetByteCount only counts the encoded bytes and does not build them. The gyou routines
        ' compare this count with String.Length for one character to choose between the half-width
        ' and full-width advance, so a result equal to the length selects the narrow step and
        ' anything larger selects the wide one.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is longer. A negative
    ''' iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' The test uses <= so a request for the exact length still goes through Substring, which
        ' then starts at index 0 and returns the whole text. Example: sRight("abcde", 2) starts at
        ' 5 − 2 = 3 and returns "de". sRight("ab", 5) takes the Else path and returns "ab"
        ' unchanged, because Substring with a negative start would throw.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength is longer. A negative
    ''' iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' Example: sLeft("abcde", 2) returns "ab". sLeft("ab", 5) returns "ab" through the Else
        ' branch, because Substring(0, 5) on a two-character string would run past its end. With
        ' iLength 0 the result is an empty string.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Prints the problem sheet. A new PrintDocument is made on each click and both dialogs are
    ''' given it. Nothing prints unless both dialogs return OK.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' A new document per click means the printer, paper and margins chosen in the dialogs
        ' belong to this one print job and are gone on the next click, which starts again from the
        ' 150 margins set below.
        Dim pd As New System.Drawing.Printing.PrintDocument()
        ' pd_PrintPage is the only drawing step of the print job. pd.Print raises it, and it
        ' paints the whole of img, the sheet Form62_Load drew, so the printout matches what the
        ' preview shows at full resolution.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        Dim dlg As New PrintDialog()
        ' Linking the document means the printer and copies chosen in this dialog are applied to
        ' pd, and pd.Print then uses them.
        dlg.Document = pd
        Dim psDlg As New PageSetupDialog()
        ' The page setup dialog is tied to the same document, so the paper size and margins it
        ' ends with are what e.MarginBounds reports when the page event fires.
        psDlg.Document = pd
        'デフォルトの余白を決定してください
        '（単位は1インチ(2.54センチ)＝100とします。）
        psDlg.PageSettings.Margins.Top = 150
        ' Margins are in hundredths of an inch, so 150 is 1.5 inches (3.81 cm) on each side. These
        ' are the values the page setup dialog opens with.
        psDlg.PageSettings.Margins.Bottom = 150
        psDlg.PageSettings.Margins.Right = 150
        psDlg.PageSettings.Margins.Left = 150
        ' The print dialog opens first and the page setup dialog second. Cancelling either one
        ' skips pd.Print, and control falls through to the Dispose calls below either way.
        If dlg.ShowDialog() = DialogResult.OK Then
            'ページ設定ダイアログを表示する
            If psDlg.ShowDialog() = DialogResult.OK Then
                '印刷する
                pd.Print()
            End If
        End If
        ' All three objects are disposed on every path through this method, whether the sheet was
        ' printed or either dialog was cancelled.
        psDlg.Dispose()
        dlg.Dispose()
        pd.Dispose()
    End Sub
    ''' <summary>
    ''' 描画イベントハンドラ
    ''' </summary>
    Private Sub pd_PrintPage(sender As Object, e As _
        System.Drawing.Printing.PrintPageEventArgs)

        ' The whole 1300×1935 sheet is stretched to fill the margin rectangle. DrawImage with a
        ' rectangle does not keep the aspect ratio, so margins whose shape differs from 1300:1935
        ' distort the sheet.
        Dim margin As Rectangle = e.MarginBounds
        ' MarginBounds is the page less its margins, in hundredths of an inch. Example: an A4 page
        ' is 827 × 1169, so the default 150 margins leave 527 × 869; the 1300 × 1935 sheet is then
        ' scaled by about 0.405 across and 0.449 down, making it slightly narrower than its true
        ' shape. A Letter page, 850 × 1100, leaves 550 × 800 and scales by about 0.423 and 0.413.
        e.Graphics.DrawImage(img, margin)
        ' The sheet always fits on one page.
        e.HasMorePages = False
    End Sub
    ''　描画オブジェクト
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' canvas matches the PictureBox size, 610×908; Form62_Load scales img into it.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    ''' <summary>
    ''' Each Graphics is created once with the form and draws into its bitmap for the form's whole
    ''' life.
    ''' </summary>
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' The sheet holds six cells in two columns 653 px apart and three rows 645 px apart; 3 × 645 =
    ''' 1935 gives its height.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    ''' <summary>
    ''' g is the drawing surface for the whole sheet. gyou2, gyou3, gkakko and Form62_Load all paint
    ''' through it, and both the preview in Form62_Load and pd_PrintPage copy img only after that
    ''' drawing is done.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)

    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)

    ''' <summary>
    ''' img3 is where kakko and gyou23 draw, through g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    ''' <summary>
    ''' Nothing in this form clears img3, so successive kakko or gyou23 calls draw over whatever
    ''' earlier calls left on it.
    ''' </summary>
    Dim g3 As Graphics = Graphics.FromImage(img3)

    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' 描画に使用するフォント、ペン
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23) : Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    ''' <summary>
    ''' fnt is the main text font of the regular set (fonttype1). Form62_Load also uses it for the
    ''' full-width problem numbers, whichever set Form61 selects.
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20) : Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc draws the brace glyph that kakko and gkakko copy into a buffer and stretch.
    ''' </summary>
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic) : Dim fntc As New Font("Times New Roman", 26)
    ''' <summary>
    ''' fntcc is the lowercase-letter font of the regular set (fonttype3), used for inline letters
    ''' and for letters inside fractions.
    ''' </summary>
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    ''' <summary>
    ''' fntccb is the lowercase-letter font of the bold set, chosen in place of fntcc when Form61's
    ''' RadioButton1 is checked.
    ''' </summary>
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    ''' <summary>
    ''' fntgb, fntgeb and fnttb are the three fonts gyou3 copies into its locals for text, letters
    ''' and small digits. fnttb is also the bold set's small-digit font (fonttype2).
    ''' </summary>
    Dim fntgb As New Font("ＭＳ 明朝", 18, FontStyle.Bold)
    Dim fntgeb As New Font("Times New Roman", 18, FontStyle.Bold Or FontStyle.Italic)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 9, FontStyle.Bold)
    Dim fntg As New Font("ＭＳ 明朝", 16) : Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    ''' <summary>
    ''' fntb is the main text font of the bold set (fonttype1).
    ''' </summary>
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    ''' <summary>
    ''' fntt is the small-digit font of the regular set (fonttype2), used for the exponent digits
    ''' drawn by ~, ^, Ò and Ó.
    ''' </summary>
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws every fraction bar, root overline, ¢ arc and the column divider in this form,
    ''' all one pixel wide.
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
    ''' 変数
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Slots 1 to 100 are filled from Form61. Problem i uses slots i, i + 10, i + 20 and so on.
    ''' moniti holds y offsets within a cell, monkotas the equations and answer parts, and mondai
    ''' the problem lines and flags.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Form62_Load copies indexes 1 to 100 from Form61; index 0 and the slots above 100 stay
    ''' Nothing.
    ''' </summary>
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' Set in Form62_Load before any gyou2 or gyou23 call; until then they are Nothing.
    ''' </summary>
    Dim fonttype1 As Font
    ''' <summary>
    ''' fonttype2 draws the small exponent digits for ~, ^, Ò and Ó, and the ^ inside fractions.
    ''' </summary>
    Dim fonttype2 As Font
    ''' <summary>
    ''' fonttype3 draws lowercase letters, both inline and in fraction numerators and denominators.
    ''' </summary>
    Dim fonttype3 As Font
    Public za(100) As String
    ''' <summary>
    ''' Draws a { into a 30×60 buffer and stretches it onto g3 to height bai at (xx − 10, yy − 13),
    ''' keeping the width at 30. The local img and g hide the form's fields of the same names, so
    ''' only g3 is drawn on.
    ''' </summary>
    Public Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        ' A new 30×60 bitmap and Graphics are made on every call and disposed at the end, so no
        ' buffer is shared between braces or kept after the call.
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        ' The white fill makes the buffer opaque, so the stretched brace paints a whole white 30 ×
        ' bai box onto g3, covering whatever that area held before.
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The destination size sets the stretch: the width stays 30 while the height becomes bai,
        ' so the vertical scale is bai / 60. Example: bai = 120 doubles the brace's height, and
        ' with xx = 50 and yy = 40 the box covers x 40 to 70 and y 27 to 147.
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace, drawn onto the problem sheet g. With bai = 150 the 60 px glyph is stretched 2.5
    ''' times.
    ''' </summary>
    Public Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        ' Local names kimg and kg are used here, so the form's g stays visible and the DrawImage
        ' below reaches the problem sheet.
        Dim kimg As New Bitmap(30, 60)
        Dim kg As Graphics = Graphics.FromImage(kimg)
        ' The buffer is filled white first, so the brace's box hides any earlier drawing on the
        ' sheet beneath it.
        kg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        kg.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Form62_Load calls this with (200 + picx, 10 + picy, 150). For cell 4 at (653, 0) the box
        ' lands at x 843 to 873 and y −3 to 147; for cell 2 at (0, 645) it covers x 190 to 220 and
        ' y 642 to 792.
        g.DrawImage(kimg, xx - 10, yy - 13, 30, bai)
        kg.Dispose()
        kimg.Dispose()
    End Sub

    ''' <summary>
    ''' Draws one marked-up text onto the problem sheet (g), starting at (xx, yy + 12) and wrapping
    ''' as it goes; su sets the line length. Lowercase letters use fonttype3, small digits fonttype2
    ''' and everything else fonttype1, so Form62_Load must set these before the first call. st must
    ''' not be Nothing.
    ''' </summary>
    Public Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ''　スロープ（ルート）などの演算処理
        Dim r1 As Integer, r2 As Integer, r3 As Integer, r4 As Integer, r5 As Integer, r6 As Integer, r7 As Integer
        Dim r8 As Integer, r9 As Integer, r10 As Integer, r11 As Integer, r12 As Integer, r13 As Integer
        ' rstr1 and rstr2 hold the pieces cut out of a marker: the root, @ or ¢ contents and the
        ' padding built to replace them, or a fraction's numerator and denominator.
        Dim rstr1 As String, rstr2 As String, rstr3 As String, rstr4 As String
        ' One buffer per call is cleared and reused for every bracket in the text.
        Dim kakkoimg As New Bitmap(50, 100)
        ' kakkog draws only into kakkoimg. Each bracket reaches the sheet through g.DrawImage,
        ' which also sets its stretched size.
        Dim kakkog As Graphics = Graphics.FromImage(kakkoimg)
        ' m is local and starts False on every call, so a Þ or a root in one text never lowers the
        ' denominators of the next call.
        Dim m As Boolean = False
        ' Line pitch: each wrap moves the line down 40 px.
        Dim yoko = 40
        ' Numerators are drawn 12 px above the line, so this shift makes them start at the y
        ' passed in.
        yy = 12 + yy
        ' r13asai counts width units for the wrap test: 1 per half-width and 2 per full-width
        ' character. r is the pixel offset from xx.
        Dim r13asai As Integer = 0
        ' r restarts at 0 whenever a line wraps, so every line begins exactly at xx.
        Dim r = 0
        ''　r操作
        Dim SUT As Integer
        ' The bound st.Length is read once, when the loop starts, and each pass removes exactly
        ' one character at the bottom. The loop therefore runs once per character of the original
        ' text. The markers that swallow several characters (&, @, ¢, #) append spaces to make up
        ' for what they take, because st.Remove(0, 1) on an empty string would throw before the
        ' loop ends.
        For SUT = 1 To st.Length
            ' Þ and Ý only switch m on and off. They draw nothing and take no width. m matters
            ' only inside fraction denominators.
            If Strings.Left(st, 1) = "Þ" Then
                m = True
            Else

                If Strings.Left(st, 1) = "Ý" Then
                    m = False
                Else
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, SUT) < "{" Then
                        ' Letters go 4 px above the y used by the other characters (yy − 6 + 2),
                        ' in fonttype3.
                        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + r, yy - 6 + 2)

                        ' m and w advance 22 px and other letters 15. Every letter counts one
                        ' unit.
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            r = r + 22
                        Else
                            r = r + 15
                        End If
                        r13asai = r13asai + 1
                    Else
                        ' ~ draws a small 3 and ^ a small 2 in fonttype2 at the top of the line. Ò
                        ' and Ó draw the same digits 12 px higher.
                        If Strings.Left(st, 1) = "~" Then
                            ' The small 3 shares the line's top y, but its smaller font leaves it
                            ' high beside the full-size text. Example: "x~" draws the x, then a
                            ' small 3 starting 3 px after it, and advances 12 px.
                            g.DrawString("3", fonttype2, Brushes.Black, xx + r + 3, yy)
                            r = r + 12
                            r13asai = r13asai + 1
                        Else
                            ' Í, Ì, Ú and Ù stand for ( ) { }. The glyph is drawn into a 50×100
                            ' buffer and stretched to 50×200, twice its height, so the bracket
                            ' spans both rows of a fraction. The buffer is cleared to white and
                            ' drawn opaque, so the whole 50×200 box covers anything already drawn
                            ' beneath it.
                            If Strings.Left(st, 1) = "Í" Then
                                '(  ( ) { }分数対応
                                kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                ' The glyph is drawn 7 px left of the buffer's edge; the closing
                                ' brackets use −4 instead.
                                kakkog.DrawString("(", fonttype1, Brushes.Black, -7, 0)

                                ' The box covers x from xx + r + 5 to xx + r + 55 and y from yy −
                                ' 12 to yy + 188, yet r advances only 11. The characters that
                                ' follow are drawn later, so they appear on top of the box's right
                                ' part.
                                g.DrawImage(kakkoimg, xx + r + 5, yy - 12, 50, 200)
                                r = r + 11
                                r13asai = r13asai + 1
                            Else
                                If Strings.Left(st, 1) = "Ì" Then
                                    '(  ( ) { }分数対応
                                    kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    kakkog.DrawString(")", fonttype1, Brushes.Black, -4, 0)

                                    g.DrawImage(kakkoimg, xx + r + 3, yy - 12, 50, 200)
                                    ' Closing brackets advance 14 − 5 + 3 = 12 px, against 11 for
                                    ' opening ones.
                                    r = r + 14 - 5 + 3
                                    r13asai = r13asai + 1
                                Else
                                    If Strings.Left(st, 1) = "Ú" Then
                                        '(  ( ) { }分数対応
                                        kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        ' { uses the same buffer offsets, 50×200 box and 11 px
                                        ' advance as (.
                                        kakkog.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                        g.DrawImage(kakkoimg, xx + r + 5, yy - 12, 50, 200)
                                        r = r + 11
                                        r13asai = r13asai + 1
                                    Else
                                        If Strings.Left(st, 1) = "Ù" Then
                                            '(  ( ) { }分数対応
                                            kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            ' } uses the same buffer offsets, box and 12 px
                                            ' advance as ).
                                            kakkog.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                            g.DrawImage(kakkoimg, xx + r + 3, yy - 12, 50, 200)
                                            r = r + 14 - 5 + 3
                                            r13asai = r13asai + 1
                                        Else
                                            If Strings.Left(st, 1) = "&" Then
                                                ' A root is written as &contents&. The opening & is
                                                ' dropped here and three spaces are appended so the
                                                ' string cannot run short. If the closing & is
                                                ' missing, IndexOf returns -1 and Left fails on the
                                                ' negative length.
                                                st = st.Remove(0, 1) + "   "

                                                ' Because the opening & was already removed, r2, the
                                                ' index of the closing &, is also the length of the
                                                ' contents. Example: "&13&x" becomes "13&x   " here,
                                                ' r2 = 2 and rstr1 = "13". After the next Remove st
                                                ' is "&x" plus seven spaces, the Remove at the
                                                ' bottom drops that &, and the four passes still to
                                                ' run handle the x and three spaces.
                                                r2 = st.IndexOf("&") '閉じ括弧までの長さ大な
                                                ' rstr1 is drawn as one string, so markers inside a
                                                ' root are not read and appear as they are.
                                                rstr1 = Strings.Left(st, r2)


                                                rstr2 = ""
                                                ' rstr2 is the contents' length plus 2 spaces: one
                                                ' for each character of the contents and one for
                                                ' each of the two & signs.
                                                For r4 = 1 To rstr1.Length + 2
                                                    rstr2 = rstr2 + " "
                                                Next

                                                ' This removes the contents but leaves the closing &
                                                ' at the front, where the Remove at the bottom of
                                                ' the loop drops it. The length + 2 spaces added
                                                ' back cover the contents and both & signs, so the
                                                ' string never gets shorter than the remaining loop
                                                ' count.
                                                st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける

                                                ' The √ goes 3 px in from r and the contents 19 px
                                                ' after it, both at the line top.
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + r + 3, yy)
                                                g.DrawString(rstr1, fonttype1, Brushes.Black, xx + r + 3 + 19, yy)
                                                ' The advance is 16 px per character inside the root
                                                ' plus 24 for the √ sign. Example: &13& gives rstr1
                                                ' "13", r grows by 56 and the overline covers the
                                                ' last 32 px.
                                                r = r + (rstr1.Length * 16) + 24
                                                r13asai = r13asai + rstr1.Length + 1
                                                ' The overline is measured back from the new right
                                                ' edge, so it spans the contents and not the √ sign.
                                                g.DrawLine(pen1b, xx + r - (rstr1.Length * 16), yy + 1, xx + r, yy + 1)
                                            Else
                                                ' @...@ draws the enclosed run as one string,
                                                ' without reading markers inside it, at 16 px and
                                                ' one unit per character.
                                                If Strings.Left(st, 1) = "@" Then
                                                    ' @ runs use the same extraction and padding steps
                                                    ' as the & branch above, with @ as the closing mark.
                                                    st = st.Remove(0, 1) + "   "

                                                    r2 = st.IndexOf("@") '閉じ括弧までの長さ大な
                                                    rstr1 = Strings.Left(st, r2)


                                                    rstr2 = ""
                                                    For r4 = 1 To rstr1.Length + 2
                                                        rstr2 = rstr2 + " "
                                                    Next

                                                    st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける
                                                    g.DrawString(rstr1, fonttype1, Brushes.Black, xx + r + 3, yy)
                                                    ' Example: "@AB@" draws AB in one call, advances 32
                                                    ' px and adds 2 units to the wrap count.
                                                    r = r + (rstr1.Length * 16)
                                                    r13asai = r13asai + rstr1.Length
                                                Else
                                                    ' ¢...¢ draws the run like @ and adds an arc 24×10
                                                    ' px sweeping 170° from 185°, the upper half.
                                                    If Strings.Left(st, 1) = "¢" Then
                                                        ' ¢ runs use the same extraction and padding,
                                                        ' closing at the next ¢.
                                                        st = st.Remove(0, 1) + "   "

                                                        r2 = st.IndexOf("¢") '閉じ括弧までの長さ大な
                                                        rstr1 = Strings.Left(st, r2)

                                                        rstr2 = ""
                                                        For r4 = 1 To rstr1.Length + 2
                                                            rstr2 = rstr2 + " "
                                                        Next

                                                        st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける

                                                        g.DrawString(rstr1, fonttype1, Brushes.Black, xx + r + 3, yy)
                                                        r = r + (rstr1.Length * 16)
                                                        r13asai = r13asai + rstr1.Length
                                                        ' The arc is placed back from the run's new right
                                                        ' edge. Example: with rstr1 "AB", r grows 32 and the
                                                        ' arc's box starts at xx + r − 24 and ends exactly
                                                        ' at xx + r; with one character, it extends 8 px
                                                        ' past the run's end.
                                                        g.DrawArc(pen1b, xx + r - (rstr1.Length * 8) - 8, yy - 2, 24, 10, 185, 170)
                                                    Else
                                                        ' Æ is drawn as ± by stacking + over a - placed 10
                                                        ' px lower, and it advances 17 px.
                                                        If Strings.Left(st, 1) = "Æ" Then
                                                            g.DrawString("+", fonttype1, Brushes.Black, xx + r + 3, yy - 2)
                                                            g.DrawString("-", fonttype1, Brushes.Black, xx + r + 3, yy + 8)
                                                            r = r + 17
                                                            r13asai = r13asai + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "^" Then
                                                                g.DrawString("2", fonttype2, Brushes.Black, xx + r + 3, yy)
                                                                r = r + 12
                                                                r13asai = r13asai + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "Ò" Then
                                                                    ' Ò and Ó put the digit at yy − 12, the same height
                                                                    ' as a fraction's numerator row.
                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + r + 3, yy - 12)
                                                                    r = r + 12
                                                                    r13asai = r13asai + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ó" Then
                                                                        g.DrawString("3", fonttype2, Brushes.Black, xx + r + 3, yy - 12)
                                                                        r = r + 12
                                                                        r13asai = r13asai + 1
                                                                    Else
                                                                        ''分数 一時的作成
                                                                        If Strings.Left(st, 1) = "#" Then
                                                                            ''2/3の分数を作る
                                                                            st = st.Remove(0, 1) + "  "
                                                                            ' A fraction is written as #numerator/denominator#,
                                                                            ' for example #2/3#. The / is searched for in the
                                                                            ' whole remaining text, so the numerator must not
                                                                            ' contain one. A missing / or a missing closing #
                                                                            ' makes Left fail on -1.
                                                                            r2 = st.IndexOf("/")
                                                                            rstr1 = Strings.Left(st, r2)    ''分子
                                                                            ' This drops the numerator and the /, keeping the
                                                                            ' denominator and the closing # at the front. The
                                                                            ' long padding keeps the string longer than the
                                                                            ' passes still to run.
                                                                            st = st.Remove(0, r2 + 1) + "                   　  " ''分数が作る後ろに(スラブを消す。
                                                                            ' After the Remove, st begins with the denominator,
                                                                            ' so r2 is its length. Example: "#2/3#" leaves "3#"
                                                                            ' plus padding here, giving r2 = 1 and rstr2 = "3".
                                                                            r2 = st.IndexOf("#")
                                                                            rstr2 = Strings.Left(st, r2)    '分母  と決める
                                                                            ' The closing # stays at the front for the Remove at
                                                                            ' the loop's end. For "#2/3#" this one pass consumes
                                                                            ' all five characters, and the padding keeps more
                                                                            ' characters in st than passes remain.
                                                                            st = st.Remove(0, r2) + "                    　 "

                                                                            ' Every fraction starts with this 2 px gap. Example:
                                                                            ' "#2/3#" takes the second layout (equal lengths):
                                                                            ' the 2 goes at xx + r + 5 on the row yy − 12, the 3
                                                                            ' at the same x on the row yy + 11, the bar runs 21
                                                                            ' px from xx + r + 5 to xx + r + 26, and r grows by
                                                                            ' 2 + 26 = 28 in all.
                                                                            r = r + 2
                                                                            ' A numerator of exactly "0" draws a lone 0 and
                                                                            ' ignores the denominator. A denominator of exactly
                                                                            ' "1" draws only the numerator inline. Both tests
                                                                            ' compare text, so "00" or "01" take the full
                                                                            ' fraction path.
                                                                            If rstr1 = "0" Then
                                                                                g.DrawString("0", fonttype1, Brushes.Black, xx + r, yy)
                                                                                r = r + 15
                                                                                r13asai = r13asai + 1
                                                                            Else
                                                                                If rstr2 = "1" Then   '分母=1のとき、分子だけ書く。分子が分数NOのとき【√】【-】【だけを作る】
                                                                                    ' Example: "#5/1#" draws a plain 5, and "#12/1#"
                                                                                    ' draws 12 on the line, advancing 30 px and 2 units.
                                                                                    g.DrawString(rstr1, fonttype1, Brushes.Black, xx + r, yy)
                                                                                    r = r + rstr1.Length * 15
                                                                                    r13asai = r13asai + rstr1.ToString.Length
                                                                                Else    '条件は分子》分母
                                                                                    ' There are two layouts. When the numerator is
                                                                                    ' shorter, the bar is sized from the denominator and
                                                                                    ' the numerator is shifted right to centre it.
                                                                                    ' Otherwise the bar is sized from the numerator and
                                                                                    ' the denominator is shifted.
                                                                                    If rstr1.ToString.Length < rstr2.ToString.Length Then    ''分子》分母
                                                                                        ' r5 is 7 px, about half a character, for each
                                                                                        ' character of difference. For example, "1" over
                                                                                        ' "12" gives r5 = 7, so the 1 sits 7 px right of
                                                                                        ' where the bar starts.
                                                                                        r5 = ((rstr2.ToString.Length) - (rstr1.ToString.Length)) * 7
                                                                                        ' r6 starts where the bar starts. r5 is added only
                                                                                        ' at each draw, so r6 itself tracks the numerator's
                                                                                        ' unshifted width.
                                                                                        r6 = xx + r + 5
                                                                                        ' These reset for every fraction, so a root flag or
                                                                                        ' a stop point from an earlier fraction does not
                                                                                        ' carry in. r12 and r13 are not reset; they are read
                                                                                        ' only when this numerator contains √, which sets
                                                                                        ' them first.
                                                                                        r7 = 0 : r8 = 0 : r9 = 0 : r11 = 0 : r10 = 0
                                                                                        For SUt1 = 0 To rstr1.Length - 1

                                                                                            If rstr1.Substring(SUt1, 1) = "√" Then
                                                                                                ' The √ sits on the numerator row. The cursor then
                                                                                                ' moves 17 px, and r12 records where the root's
                                                                                                ' contents begin.
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, r6 + r5, yy - 12)
                                                                                                r8 = r6 + 15 + 5
                                                                                                r6 = r6 + 15 + 2
                                                                                                r7 = 6
                                                                                                r11 = 2
                                                                                                r12 = r6
                                                                                                ' r13 counts characters from the √ to the end of the
                                                                                                ' numerator. The overline above spans 15 px per
                                                                                                ' character, minus 7.
                                                                                                r13 = rstr1.Length - rstr1.IndexOf("√")
                                                                                            Else
                                                                                                If rstr1.Substring(SUt1, 1) = "Æ" Then
                                                                                                    ' ± in a numerator is a + at yy − 14 over a − at yy
                                                                                                    ' − 4, advancing the cursor 14 px.
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, r6 + r5, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, r6 + r5, yy - 4)
                                                                                                    r6 = r6 + 14
                                                                                                Else
                                                                                                    If rstr1.Substring(SUt1, 1) = "^" Then
                                                                                                        ' A small 2 goes 4 px right of the cursor on the
                                                                                                        ' numerator row and moves the cursor 10 px.
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, r6 + r5 + 4, yy - 12)
                                                                                                        r6 = r6 + 10
                                                                                                    Else
                                                                                                        ' Only a to z take the letter font here; any other
                                                                                                        ' character is drawn in fonttype1 at yy − 12. Either
                                                                                                        ' way the cursor moves 14 px.
                                                                                                        If rstr1.Substring(SUt1, 1) >= "a" And rstr1.Substring(SUt1, 1) <= "z" Then
                                                                                                            ' In this layout a y is placed 5 px higher than
                                                                                                            ' other letters.
                                                                                                            If rstr1.Substring(SUt1, 1) = "y" Then
                                                                                                                g.DrawString(rstr1.Substring(SUt1, 1), fonttype3, Brushes.Black, r6 + r5, yy - 12 - 5 - 3)
                                                                                                            Else
                                                                                                                g.DrawString(rstr1.Substring(SUt1, 1), fonttype3, Brushes.Black, r6 + r5, yy - 12 - 5 + 2)
                                                                                                            End If
                                                                                                        Else
                                                                                                            g.DrawString(rstr1.Substring(SUt1, 1), fonttype1, Brushes.Black, r6 + r5, yy - 12)
                                                                                                        End If
                                                                                                        r6 = r6 + 14
                                                                                                    End If
                                                                                                End If
                                                                                                ' Once a √ has been seen (r7 = 6), each later + or −
                                                                                                ' moves r10 to 5 px past that sign's left edge.
                                                                                                If r7 = 6 Then
                                                                                                    If (rstr1.Substring(SUt1, 1) = "+" Or rstr1.Substring(SUt1, 1) = "-") Then
                                                                                                        r10 = r6 + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' This overline is drawn only when the numerator has
                                                                                        ' a root sign.
                                                                                        If rstr1.IndexOf("√") >= 0 Then
                                                                                            ' Example: "√3" over "123", with X = xx + r + 5,
                                                                                            ' gives r5 = 7, r12 = X + 17 and r13 = 2. The √ is
                                                                                            ' drawn at X + 7, the 3 at X + 24, and the overline
                                                                                            ' runs from X + 24 to X + 47 at yy − 11.
                                                                                            g.DrawLine(pen1b, r12 + r5, yy - 11, r12 + r5 + (15 * r13) - 7, yy - 11)
                                                                                        End If
                                                                                        ' Denominator characters take fixed 15 px columns
                                                                                        ' from xx + r + 5 on the row yy + 11. There is no r5
                                                                                        ' shift in this layout, because here the shorter
                                                                                        ' numerator is the part that moves.
                                                                                        For SUt1 = 0 To rstr2.Length - 1

                                                                                            If rstr2.Substring(SUt1, 1) >= "a" And rstr2.Substring(SUt1, 1) <= "z" Then
                                                                                                ' Letters go 3 px above the plain row, at yy + 8.
                                                                                                g.DrawString(rstr2.Substring(SUt1, 1), fonttype3, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If rstr2.Substring(SUt1, 1) = "^" Then
                                                                                                    ' A ^ puts the small 2 2 px below the row, at yy +
                                                                                                    ' 13.
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    ' ß and á in a denominator draw a √ with an overline
                                                                                                    ' 10 or 25 px long, and they set m. m lowers the
                                                                                                    ' following plain denominator characters by 4 px. m
                                                                                                    ' is not reset when the fraction ends, so it carries
                                                                                                    ' into later fractions in the same call until a Ý
                                                                                                    ' clears it.
                                                                                                    If rstr2.Substring(SUt1, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 8)
                                                                                                        m = True
                                                                                                        ' Example: a ß in column 0 draws the √ at xx + r + 5
                                                                                                        ' and its 10 px overline from xx + r + 30 to xx + r
                                                                                                        ' + 40 at yy + 16, above the next column.
                                                                                                        g.DrawLine(pen1b, xx + r + 15 + (15 * (SUt1 + 1)), 25 + yy - 9, xx + r + 15 + (15 * (SUt1 + 1)) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If rstr2.Substring(SUt1, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 8)
                                                                                                            m = True
                                                                                                            ' Example: an á in column 0 draws the √ at xx + r +
                                                                                                            ' 5 and its 25 px overline from xx + r + 30 to xx +
                                                                                                            ' r + 55, spanning about two columns.
                                                                                                            g.DrawLine(pen1b, xx + r + 15 + (15 * (SUt1 + 1)), 25 + yy - 9, xx + r + 15 + (15 * (SUt1 + 1)) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If m = False Then
                                                                                                                g.DrawString(rstr2.Substring(SUt1, 1), fonttype1, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 12)
                                                                                                                g.DrawString(rstr2.Substring(SUt1, 1), fonttype1, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(rstr2.Substring(SUt1, 1), fonttype1, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Bar width is 13 px per denominator character plus
                                                                                        ' 5, drawn from xx + r + 5 to xx + r + r1 + 13.
                                                                                        ' Example: a two-character denominator gives r1 =
                                                                                        ' 31, a 39 px bar and an advance of 43.
                                                                                        r1 = rstr2.ToString.Length * 13 + 5
                                                                                        ' The bar is at yy + 13, between the numerator row
                                                                                        ' at yy − 12 and the denominator row at yy + 11.
                                                                                        g.DrawLine(pen1b, xx + r + 5, 25 + yy - 12, xx + r + r1 + 13, 25 + yy - 12)

                                                                                        r = r + r1 + 7 + 5
                                                                                        ' For the wrap test the fraction counts one unit per
                                                                                        ' character of the longer part plus one.
                                                                                        r13asai = r13asai + rstr2.ToString.Length + 1
                                                                                    Else
                                                                                        '分子《分母/条件を書く
                                                                                        r5 = ((rstr1.ToString.Length) - (rstr2.ToString.Length)) * 7

                                                                                        ' Here the numerator is at least as long as the
                                                                                        ' denominator. r5 = (numerator length − denominator
                                                                                        ' length) × 7 shifts the denominator instead, and
                                                                                        ' the numerator starts at the bar's left edge.
                                                                                        r6 = xx + r + 5
                                                                                        r7 = 0 : r8 = 0 : r9 = 0 : r11 = 0 : r10 = 0
                                                                                        For SUt1 = 0 To rstr1.Length - 1
                                                                                            If rstr1.Substring(SUt1, 1) = "√" Then
                                                                                                ' In this layout the √ and every numerator character
                                                                                                ' are drawn at r6 without a shift; the denominator
                                                                                                ' is the part that moves.
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, r6, yy - 12)
                                                                                                ' r8 is 3 px past where the root's contents begin,
                                                                                                ' and it is where the overline starts.
                                                                                                r8 = r6 + 15 + 5
                                                                                                r6 = r6 + 15 + 2
                                                                                                r7 = 6
                                                                                                r11 = 2
                                                                                            Else
                                                                                                If rstr1.Substring(SUt1, 1) = "Æ" Then
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, r6, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, r6, yy - 4)
                                                                                                    r6 = r6 + 14
                                                                                                Else
                                                                                                    If rstr1.Substring(SUt1, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, r6 + 4, yy - 12)
                                                                                                        r6 = r6 + 10
                                                                                                    Else
                                                                                                        If rstr1.Substring(SUt1, 1) >= "a" And rstr1.Substring(SUt1, 1) <= "z" Then
                                                                                                            ' Letters sit at yy − 17 in this layout, 2 px above
                                                                                                            ' the yy − 15 of the other layout.
                                                                                                            g.DrawString(rstr1.Substring(SUt1, 1), fonttype3, Brushes.Black, r6, yy - 12 - 5)
                                                                                                        Else
                                                                                                            g.DrawString(rstr1.Substring(SUt1, 1), fonttype1, Brushes.Black, r6, yy - 12)
                                                                                                        End If

                                                                                                        r6 = r6 + 14
                                                                                                    End If
                                                                                                End If
                                                                                                ' Only signs after a √ are recorded. In "1+√2" the +
                                                                                                ' comes while r7 is still 0, so r10 stays 0 and the
                                                                                                ' overline runs to the end of the numerator.
                                                                                                If r7 = 6 Then
                                                                                                    If (rstr1.Substring(SUt1, 1) = "+" Or rstr1.Substring(SUt1, 1) = "-") Then
                                                                                                        r10 = r6 + 5 - 14

                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' With a root in the numerator, the overline runs
                                                                                        ' from just after the √ (r8) to the end (r9). It
                                                                                        ' stops at the last + or - recorded in r10 when that
                                                                                        ' lies inside. Example: "√3+1" sets r8 = X+20, r10 =
                                                                                        ' X+36 and r9 = X+64, so the bar covers only the 3.
                                                                                        If r7 = 6 Then
                                                                                            r9 = r6 + 5
                                                                                            ' r10 > 0 means a sign followed the root. r6 only
                                                                                            ' grows after r10 is set, so r9 always lies past
                                                                                            ' r10, and this branch runs whenever such a sign was
                                                                                            ' seen.
                                                                                            If r9 > r10 And r10 > 0 Then
                                                                                                g.DrawLine(pen1b, r8, yy - 11, r10, yy - 11)
                                                                                            Else
                                                                                                g.DrawLine(pen1b, r8, yy - 11, r9, yy - 11)
                                                                                            End If
                                                                                        End If

                                                                                        ' Example: "12" over "5" gives r5 = 7, so the 5 goes
                                                                                        ' at xx + r + 12 on the row yy + 11; a root in the
                                                                                        ' numerator would add r11 = 2 more.
                                                                                        For SUt1 = 0 To rstr2.Length - 1

                                                                                            If rstr2.Substring(SUt1, 1) >= "a" And rstr2.Substring(SUt1, 1) <= "z" Then
                                                                                                ' r11 moves the denominator 2 px right when the
                                                                                                ' numerator holds a root.
                                                                                                g.DrawString(rstr2.Substring(SUt1, 1), fonttype3, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If rstr2.Substring(SUt1, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    If rstr2.Substring(SUt1, 1) = "ß" Then
                                                                                                        ' ß and á behave as in the other layout, but their √
                                                                                                        ' and overlines shift by r5 + r11 along with the
                                                                                                        ' characters.
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 8)
                                                                                                        m = True
                                                                                                        g.DrawLine(pen1b, xx + r + 15 + r5 + r11 + (15 * (SUt1 + 1)), 25 + yy - 9, xx + r + 15 + r5 + r11 + (15 * (SUt1 + 1)) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If rstr2.Substring(SUt1, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 8)
                                                                                                            m = True
                                                                                                            g.DrawLine(pen1b, xx + r + 15 + r5 + r11 + (15 * (SUt1 + 1)), 25 + yy - 9, xx + r + 15 + r5 + r11 + (15 * (SUt1 + 1)) + 25, 25 + yy - 9)

                                                                                                        Else
                                                                                                            If m = False Then
                                                                                                                ' Plain characters use the row yy + 11, or yy + 15
                                                                                                                ' while m is set.
                                                                                                                g.DrawString(rstr2.Substring(SUt1, 1), fonttype1, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(rstr2.Substring(SUt1, 1), fonttype1, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 8)
                                                                                                            End If

                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Bar width is 14 px per numerator character plus 5,
                                                                                        ' and r7 adds 6 more when the numerator holds a
                                                                                        ' root. Example: "√3+1" gives r1 = 61, the bar ends
                                                                                        ' at xx + r + 74 and r advances 74. "12" over "5"
                                                                                        ' gives r1 = 33 and an advance of 40.
                                                                                        r1 = rstr1.ToString.Length * 14 + 5
                                                                                        ' The bar stays at yy + 13 and starts at xx + r + 5,
                                                                                        ' as in the other layout; only its right end depends
                                                                                        ' on the numerator.
                                                                                        g.DrawLine(pen1b, xx + r + 5, 25 + yy - 12, xx + r + r1 + 7 + r7, 25 + yy - 12)
                                                                                        r = r + r1 + 7 + 5 + r7 - 5
                                                                                        ' Here the numerator is the longer part, so its
                                                                                        ' length plus one is counted. Example: "12" over "5"
                                                                                        ' adds 3 units.
                                                                                        r13asai = r13asai + rstr1.ToString.Length + 1
                                                                                    End If    ''分子》or《分母/条件を書く
                                                                                End If    '分母=1そうでないとき終わり
                                                                            End If

                                                                        Else
                                                                            ''分数の終わり
                                                                            ''分数以外   終わり
                                                                            g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + r, yy)
                                                                            ' Width comes from the Shift_JIS byte count. One
                                                                            ' byte means half width: 14 px and one unit. Two
                                                                            ' bytes means full width: 28 px and two units. ° is
                                                                            ' two bytes but advances only 12 px, while still
                                                                            ' counting two units.
                                                                            If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                ''半分文字ルーチン
                                                                                r = r + 14
                                                                                r13asai = r13asai + 1
                                                                            Else
                                                                                ''全文字ルーチン
                                                                                If Strings.Left(st, 1) = "°" Then
                                                                                    r = r + 12
                                                                                Else
                                                                                    r = r + 28
                                                                                End If
                                                                                r13asai = r13asai + 2
                                                                            End If
                                                                        End If    '分数の終わり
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
            ' Wrap rule: a line ends once the unit count reaches su × 2 or the pixel offset passes
            ' 27 × su. For example, su = 20 ends a line at 40 units (20 full-width characters) or
            ' beyond 540 px, and the next line starts 40 px lower at xx. The test runs after every
            ' character, including Þ and Ý.
            If (r13asai >= su * 2) Or r > 27 * su Then
                ' A comma or full stop that would open the next line is hung on the end of this
                ' line instead. One space is appended and one character removed here. Together
                ' with the Remove at the bottom, that consumes both the current character and the
                ' mark in this pass while the length stays the same.
                If (Mid(st, 2, 1) = "。") Or (Mid(st, 2, 1) = "，") Or (Mid(st, 2, 1) = ",") Or (Mid(st, 2, 1) = "｡") Then
                    ' The mark goes at xx + r, just after the current character, on the line that
                    ' is ending.
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + r, yy)
                    st = st + " "

                    st = st.Remove(0, 1)
                End If

                r3 = r
                r13asai = 0
                ' Only y moves. The next line starts again at xx with a zero unit count.
                yy = yy + yoko
                r = 0
            End If
            ' This drops the current character. The padding spaces added by markers are handled by
            ' the remaining passes as ordinary half-width characters: they draw blanks but still
            ' add 14 px and one unit each, so they can trigger one more wrap after the text has
            ' ended, which only moves yy.
            st = st.Remove(0, 1)
        Next
        ' The bracket buffer lives only for this call and is released here.
        kakkog.Dispose()
        kakkoimg.Dispose()
    End Sub
    ''' <summary>
    ''' Uses the same markup as gyou2, but with its own smaller fonts (18 pt bold Mincho, 18 pt bold
    ''' italic Times, 9 pt bold Gothic), tighter spacing and a 35 px line pitch. This lets long
    ''' problem texts fit their cell. It ignores fonttype1–3 and adds ¡ for a small 4.
    ''' </summary>
    Public Sub gyou3(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ''　スロープ（ルート）などの演算処理
        Dim r1 As Integer, r2 As Integer, r3 As Integer, r4 As Integer, r5 As Integer, r6 As Integer, r7 As Integer
        Dim r8 As Integer, r9 As Integer, r10 As Integer, r11 As Integer, r12 As Integer, r13 As Integer
        Dim rstr1 As String, rstr2 As String, rstr3 As String, rstr4 As String
        Dim kakkoimg As New Bitmap(50, 100)
        Dim kakkog As Graphics = Graphics.FromImage(kakkoimg)
        Dim m As Boolean
        ' kurikosita draws the main text, kurikositaeisu the letters and kurikositasu the small
        ' digits.
        Dim kurikosita As Font = fntgb
        Dim kurikositaeisu As Font = fntgeb
        Dim kurikositasu As Font = fnttb

        ' Pixel steps for the smaller fonts: 19 for m and w, 13 for other letters and for
        ' denominator columns, 11 for half-width characters and numerator columns, 24 for
        ' full-width characters, 14 per character in @ runs, and 8 for small digits and opening
        ' brackets. memoriueue lowers letters by 4 px.
        Dim memoriue = 19
        Dim memoriueeisu = 13
        Dim memoriueloman = 11
        Dim memoriueizon = 24
        Dim memoriueue = 4
        Dim memoriuesu = 14
        Dim memoricakko = 8
        Dim memoricakkoloman = 8
        ' m is local and reset on each call, as in gyou2.
        m = False
        Dim yoko = 35
        yy = 12 + yy
        Dim r13asai As Integer = 0
        Dim r = 0
        ''　r操作
        Dim SUT As Integer
        ' Same loop rule as gyou2: the bound is fixed at the original length and one character
        ' goes per pass.
        For SUT = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                m = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    m = False
                Else
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, SUT) < "{" Then
                        ' Letters go at yy − 2, 2 px lower than gyou2 puts them, and advance 13
                        ' px, or 19 for m and w.
                        g.DrawString(Strings.Left(st, 1), kurikositaeisu, Brushes.Black, xx + r, yy - 6 + memoriueue)
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            r = r + memoriue
                        Else
                            r = r + memoriueeisu
                        End If
                        r13asai = r13asai + 1
                    Else
                        If Strings.Left(st, 1) = "~" Then
                            ' Small digits go 1 px below the line top here, while Ò and Ó still
                            ' use yy − 12.
                            g.DrawString("3", kurikositasu, Brushes.Black, xx + r + 3, yy + 1)
                            r = r + memoricakko
                            r13asai = r13asai + 1
                        Else
                            ' ¡ works like ~ but draws a 4; it advances 8 px and one unit.
                            If Strings.Left(st, 1) = "¡" Then
                                g.DrawString("4", kurikositasu, Brushes.Black, xx + r + 3, yy + 1)
                                r = r + memoricakko
                                r13asai = r13asai + 1
                            Else
                                If Strings.Left(st, 1) = "Í" Then
                                    '(  ( ) { }分数対応
                                    kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    ' Bracket glyphs use the main gyou3 font with the same −7 and
                                    ' −4 offsets as gyou2.
                                    kakkog.DrawString("(", kurikosita, Brushes.Black, -7, 0)

                                    ' Brackets are stretched to 210 px here, 2.1 times the buffer
                                    ' height.
                                    g.DrawImage(kakkoimg, xx + r + 5, yy - 12, 50, 210)
                                    ' Opening brackets advance 8 px here, against 11 in gyou2.
                                    r = r + memoricakkoloman
                                    r13asai = r13asai + 1
                                Else
                                    If Strings.Left(st, 1) = "Ì" Then
                                        '(  ( ) { }分数対応
                                        kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        kakkog.DrawString(")", kurikosita, Brushes.Black, -4, 0)

                                        g.DrawImage(kakkoimg, xx + r + 3, yy - 12, 50, 210)
                                        ' Closing brackets advance 11 − 5 + 3 = 9 px.
                                        r = r + memoriueloman - 5 + 3
                                        r13asai = r13asai + 1
                                    Else
                                        If Strings.Left(st, 1) = "Ú" Then
                                            '(  ( ) { }分数対応
                                            kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            kakkog.DrawString("{", kurikosita, Brushes.Black, -7, 0)
                                            g.DrawImage(kakkoimg, xx + r + 5, yy - 12, 50, 210)
                                            r = r + memoricakkoloman
                                            r13asai = r13asai + 1
                                        Else
                                            If Strings.Left(st, 1) = "Ù" Then
                                                '(  ( ) { }分数対応
                                                kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                                kakkog.DrawString("}", kurikosita, Brushes.Black, -4, 0)
                                                g.DrawImage(kakkoimg, xx + r + 3, yy - 12, 50, 210)
                                                r = r + memoriueloman - 5 + 3
                                                r13asai = r13asai + 1
                                            Else
                                                If Strings.Left(st, 1) = "&" Then
                                                    ' Follows the same &contents& rule as gyou2, but the
                                                    ' advance is 13 px per character plus 17. Example:
                                                    ' &13& advances 43 px and the overline covers the
                                                    ' last 24 px.
                                                    st = st.Remove(0, 1) + "   "

                                                    r2 = st.IndexOf("&") '閉じ括弧までの長さ大な
                                                    rstr1 = Strings.Left(st, r2)


                                                    rstr2 = ""
                                                    For r4 = 1 To rstr1.Length + 2
                                                        rstr2 = rstr2 + " "
                                                    Next

                                                    st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける
                                                    ' The √ goes 1 px above the line top and the
                                                    ' contents 1 px below it, starting 12 px after the
                                                    ' √.
                                                    g.DrawString("√", kurikosita, Brushes.Black, xx + r + 3, yy - 1)
                                                    g.DrawString(rstr1, kurikosita, Brushes.Black, xx + r + 3 + 12, yy + 1)
                                                    r = r + (rstr1.Length * 13) + 17
                                                    r13asai = r13asai + rstr1.Length + 1
                                                    ' The overline sits at the line top and reaches back
                                                    ' 12 px per character from the new right edge, 1 px
                                                    ' per character less than the advance.
                                                    g.DrawLine(pen1b, xx + r - (rstr1.Length * 12), yy + 0, xx + r, yy + 0)
                                                Else
                                                    If Strings.Left(st, 1) = "@" Then
                                                        st = st.Remove(0, 1) + "   "

                                                        r2 = st.IndexOf("@") '閉じ括弧までの長さ大な
                                                        rstr1 = Strings.Left(st, r2)


                                                        rstr2 = ""
                                                        For r4 = 1 To rstr1.Length + 2
                                                            rstr2 = rstr2 + " "
                                                        Next

                                                        st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける
                                                        ' @ runs advance memoriuesu, 14 px per character, 2
                                                        ' px narrower per character than in gyou2.
                                                        g.DrawString(rstr1, kurikosita, Brushes.Black, xx + r + 3, yy)
                                                        r = r + (rstr1.Length * memoriuesu)
                                                        r13asai = r13asai + rstr1.Length
                                                    Else
                                                        If Strings.Left(st, 1) = "¢" Then
                                                            st = st.Remove(0, 1) + "   "

                                                            r2 = st.IndexOf("¢") '閉じ括弧までの長さ大な
                                                            rstr1 = Strings.Left(st, r2)

                                                            rstr2 = ""
                                                            For r4 = 1 To rstr1.Length + 2
                                                                rstr2 = rstr2 + " "
                                                            Next

                                                            st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける

                                                            g.DrawString(rstr1, kurikosita, Brushes.Black, xx + r + 3, yy)
                                                            ' ¢ runs keep the 16 px step rather than memoriuesu.
                                                            r = r + (rstr1.Length * 16)
                                                            r13asai = r13asai + rstr1.Length
                                                            ' The arc keeps gyou2's offsets and size, measured
                                                            ' from the 16 px step above.
                                                            g.DrawArc(pen1b, xx + r - (rstr1.Length * 8) - 8, yy - 2, 24, 10, 185, 170)
                                                        Else
                                                            If Strings.Left(st, 1) = "Æ" Then
                                                                ' ± keeps gyou2's offsets and 17 px advance, drawn
                                                                ' in the smaller main font.
                                                                g.DrawString("+", kurikosita, Brushes.Black, xx + r + 3, yy - 2)
                                                                g.DrawString("-", kurikosita, Brushes.Black, xx + r + 3, yy + 8)
                                                                r = r + 17
                                                                r13asai = r13asai + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "^" Then
                                                                    ' ^ is a small 2 set 1 px below the line top,
                                                                    ' advancing 8 px.
                                                                    g.DrawString("2", kurikositasu, Brushes.Black, xx + r + 3, yy + 1)
                                                                    r = r + memoricakko
                                                                    r13asai = r13asai + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ò" Then
                                                                        ' Ò and Ó keep gyou2's 12 px advance and the yy − 12
                                                                        ' height.
                                                                        g.DrawString("2", kurikositasu, Brushes.Black, xx + r + 3, yy - 12)
                                                                        r = r + 12
                                                                        r13asai = r13asai + 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "Ó" Then
                                                                            g.DrawString("3", kurikositasu, Brushes.Black, xx + r + 3, yy - 12)
                                                                            r = r + 12
                                                                            r13asai = r13asai + 1
                                                                        Else
                                                                            ''分数 一時的作成
                                                                            If Strings.Left(st, 1) = "#" Then
                                                                                ''2/3の分数を作る
                                                                                st = st.Remove(0, 1) + "  "
                                                                                ' Follows the same #numerator/denominator# rule and
                                                                                ' padding as gyou2.
                                                                                r2 = st.IndexOf("/")
                                                                                rstr1 = Strings.Left(st, r2)    ''分子
                                                                                st = st.Remove(0, r2 + 1) + "                   　  " ''分数が作る後ろに(スラブを消す。
                                                                                r2 = st.IndexOf("#")
                                                                                rstr2 = Strings.Left(st, r2)    '分母  と決める
                                                                                st = st.Remove(0, r2) + "                    　 "

                                                                                r = r + 2
                                                                                ' A lone 0 advances 13 px here.
                                                                                If rstr1 = "0" Then
                                                                                    g.DrawString("0", kurikosita, Brushes.Black, xx + r, yy)
                                                                                    r = r + memoriueeisu
                                                                                    r13asai = r13asai + 1
                                                                                Else
                                                                                    If rstr2 = "1" Then   '分母=1のとき、分子だけ書く。分子が分数NOのとき【√】【-】【だけを作る】
                                                                                        g.DrawString(rstr1, kurikosita, Brushes.Black, xx + r, yy)
                                                                                        ' Example: "#12/1#" draws 12 on the line and
                                                                                        ' advances 26 px and 2 units.
                                                                                        r = r + rstr1.Length * memoriueeisu
                                                                                        r13asai = r13asai + rstr1.ToString.Length
                                                                                    Else    '条件は分子》分母
                                                                                        If rstr1.ToString.Length < rstr2.ToString.Length Then    ''分子》分母
                                                                                            ' The shorter-numerator layout keeps gyou2's shift
                                                                                            ' of 7 px per character of difference.
                                                                                            r5 = ((rstr2.ToString.Length) - (rstr1.ToString.Length)) * 7
                                                                                            r6 = xx + r + 5
                                                                                            r7 = 0 : r8 = 0 : r9 = 0 : r11 = 0 : r10 = 0
                                                                                            For SUt1 = 0 To rstr1.Length - 1
                                                                                                If rstr1.Substring(SUt1, 1) = "√" Then
                                                                                                    g.DrawString("√", kurikosita, Brushes.Black, r6 + r5, yy - 12)
                                                                                                    ' The √ moves the cursor 15 px, and r8 is set 18 px
                                                                                                    ' past its left edge.
                                                                                                    r8 = r6 + memoriueeisu + 5
                                                                                                    r6 = r6 + memoriueeisu + 2
                                                                                                    r7 = 6
                                                                                                    r11 = 2
                                                                                                    r12 = r6
                                                                                                    ' Example: "√3" over "123", with X = xx + r + 5,
                                                                                                    ' gives r5 = 7, r12 = X + 15 and r13 = 2, so the
                                                                                                    ' overline runs from X + 22 to X + 41 at yy − 13.
                                                                                                    r13 = rstr1.Length - rstr1.IndexOf("√")
                                                                                                Else
                                                                                                    If rstr1.Substring(SUt1, 1) = "Æ" Then
                                                                                                        ' ± here is a + at yy − 11 over a − at yy − 4,
                                                                                                        ' advancing the cursor 11 px.
                                                                                                        g.DrawString("+", kurikosita, Brushes.Black, r6 + r5, yy - memoriueloman)
                                                                                                        g.DrawString("-", kurikosita, Brushes.Black, r6 + r5, yy - 4)
                                                                                                        r6 = r6 + memoriueloman
                                                                                                    Else
                                                                                                        If rstr1.Substring(SUt1, 1) = "^" Then
                                                                                                            ' A small 2 goes at yy − 11, 4 px right of the
                                                                                                            ' cursor, which then moves 10 px.
                                                                                                            g.DrawString("2", kurikositasu, Brushes.Black, r6 + r5 + 4, yy - 12 + 1)
                                                                                                            r6 = r6 + 10
                                                                                                        Else
                                                                                                            If rstr1.Substring(SUt1, 1) >= "a" And rstr1.Substring(SUt1, 1) <= "z" Then
                                                                                                                ' Letters go at yy − 13 and other characters at yy −
                                                                                                                ' 12; each moves the cursor 11 px.
                                                                                                                g.DrawString(rstr1.Substring(SUt1, 1), kurikositaeisu, Brushes.Black, r6 + r5, yy - 12 - 5 + memoriueue)
                                                                                                            Else
                                                                                                                g.DrawString(rstr1.Substring(SUt1, 1), kurikosita, Brushes.Black, r6 + r5, yy - 12)
                                                                                                            End If
                                                                                                            r6 = r6 + memoriueloman
                                                                                                        End If
                                                                                                    End If
                                                                                                    If r7 = 6 Then
                                                                                                        If (rstr1.Substring(SUt1, 1) = "+" Or rstr1.Substring(SUt1, 1) = "-") Then
                                                                                                            ' r10 lands 5 px past the sign's left edge, using
                                                                                                            ' the 11 px step.
                                                                                                            r10 = r6 + 5 - memoriueloman
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' The overline spans 13 px per character from the √
                                                                                            ' onward, minus 7, and is drawn only when the
                                                                                            ' numerator has a root sign.
                                                                                            If rstr1.IndexOf("√") >= 0 Then
                                                                                                g.DrawLine(pen1b, r12 + r5, yy - 13, r12 + r5 + (memoriueeisu * r13) - 7, yy - 13)
                                                                                            End If
                                                                                            For SUt1 = 0 To rstr2.Length - 1
                                                                                                If rstr2.Substring(SUt1, 1) >= "a" And rstr2.Substring(SUt1, 1) <= "z" Then
                                                                                                    ' Denominator columns are 13 px apart from xx + r +
                                                                                                    ' 5, without r5, and letters sit at yy + 10.
                                                                                                    g.DrawString(rstr2.Substring(SUt1, 1), kurikositaeisu, Brushes.Black, xx + r + 5 + (memoriueeisu * SUt1), 23 + yy - 12 - 5 + memoriueue)
                                                                                                Else
                                                                                                    If rstr2.Substring(SUt1, 1) = "^" Then
                                                                                                        ' A ^ puts its small 2 at yy + 13.
                                                                                                        g.DrawString("2", kurikositasu, Brushes.Black, xx + r + 5 + (memoriueeisu * SUt1), 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        If rstr2.Substring(SUt1, 1) = "ß" Then
                                                                                                            g.DrawString("√", kurikosita, Brushes.Black, xx + r + 5 + (memoriueeisu * SUt1), 23 + yy - 8)
                                                                                                            m = True
                                                                                                            ' Example: a ß in column 0 draws the √ at xx + r + 5
                                                                                                            ' and the overline from xx + r + 26 to xx + r + 36
                                                                                                            ' at yy + 16.
                                                                                                            g.DrawLine(pen1b, xx + r + memoriueeisu + (memoriueeisu * (SUt1 + 1)), 25 + yy - 9, xx + r + memoriueeisu + (memoriueeisu * (SUt1 + 1)) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If rstr2.Substring(SUt1, 1) = "á" Then
                                                                                                                g.DrawString("√", kurikosita, Brushes.Black, xx + r + 5 + (memoriueeisu * SUt1), 23 + yy - 8)
                                                                                                                m = True
                                                                                                                g.DrawLine(pen1b, xx + r + memoriueeisu + (memoriueeisu * (SUt1 + 1)), 25 + yy - 9, xx + r + memoriueeisu + (memoriueeisu * (SUt1 + 1)) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If m = False Then
                                                                                                                    ' Plain characters use the row yy + 13, or yy + 15
                                                                                                                    ' while m is set, so m lowers them only 2 px here.
                                                                                                                    g.DrawString(rstr2.Substring(SUt1, 1), kurikosita, Brushes.Black, xx + r + 5 + (memoriueeisu * SUt1), 23 + yy - 10)
                                                                                                                Else
                                                                                                                    g.DrawString(rstr2.Substring(SUt1, 1), kurikosita, Brushes.Black, xx + r + 5 + (memoriueeisu * SUt1), 23 + yy - 8)
                                                                                                                End If

                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' Bar width is 9 px per denominator character plus
                                                                                            ' 5. Example: two characters give r1 = 23, a bar
                                                                                            ' from xx + r + 5 to xx + r + 36, and an advance of
                                                                                            ' 35.
                                                                                            r1 = rstr2.ToString.Length * 9 + 5
                                                                                            g.DrawLine(pen1b, xx + r + 5, 25 + yy - 13, xx + r + r1 + 13, 25 + yy - 13)

                                                                                            r = r + r1 + 7 + 5
                                                                                            ' Units count the denominator length plus one, as in
                                                                                            ' gyou2.
                                                                                            r13asai = r13asai + rstr2.ToString.Length + 1
                                                                                        Else
                                                                                            '分子《分母/条件を書く
                                                                                            r5 = ((rstr1.ToString.Length) - (rstr2.ToString.Length)) * 3

                                                                                            ' In this layout the denominator shift r5 is 3 px
                                                                                            ' per character of difference, not 7 as in gyou2.
                                                                                            r6 = xx + r + 5
                                                                                            r7 = 0 : r8 = 0 : r9 = 0 : r11 = 0 : r10 = 0
                                                                                            For SUt1 = 0 To rstr1.Length - 1
                                                                                                If rstr1.Substring(SUt1, 1) = "√" Then
                                                                                                    ' In this layout the √ is 2 px higher, at yy − 14.
                                                                                                    g.DrawString("√", kurikosita, Brushes.Black, r6, yy - 14)
                                                                                                    r8 = r6 + memoriueeisu + 5
                                                                                                    r6 = r6 + memoriueeisu + 2
                                                                                                    r7 = 6
                                                                                                    r11 = 2
                                                                                                Else
                                                                                                    If rstr1.Substring(SUt1, 1) = "Æ" Then
                                                                                                        g.DrawString("+", kurikosita, Brushes.Black, r6, yy - memoriueloman)
                                                                                                        g.DrawString("-", kurikosita, Brushes.Black, r6, yy - 4)
                                                                                                        r6 = r6 + memoriueloman
                                                                                                    Else
                                                                                                        If rstr1.Substring(SUt1, 1) = "^" Then
                                                                                                            g.DrawString("2", kurikositasu, Brushes.Black, r6 + 4, yy - 12)
                                                                                                            r6 = r6 + 10
                                                                                                        Else
                                                                                                            If rstr1.Substring(SUt1, 1) >= "a" And rstr1.Substring(SUt1, 1) <= "z" Then
                                                                                                                ' Letters sit at yy − 13 in this layout too.
                                                                                                                g.DrawString(rstr1.Substring(SUt1, 1), kurikositaeisu, Brushes.Black, r6, yy - 12 - 5 + memoriueue)
                                                                                                            Else
                                                                                                                g.DrawString(rstr1.Substring(SUt1, 1), kurikosita, Brushes.Black, r6, yy - 12)
                                                                                                            End If

                                                                                                            r6 = r6 + memoriueloman
                                                                                                        End If
                                                                                                    End If
                                                                                                    If r7 = 6 Then
                                                                                                        If (rstr1.Substring(SUt1, 1) = "+" Or rstr1.Substring(SUt1, 1) = "-") Then
                                                                                                            r10 = r6 + 5 - memoriueloman
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' Same stop-at-sign rule as gyou2, with the overline
                                                                                            ' 13 px above the line.
                                                                                            If r7 = 6 Then
                                                                                                r9 = r6 + 5
                                                                                                If r9 > r10 And r10 > 0 Then
                                                                                                    ' Example: "√3+1", with X = xx + r + 5, gives r8 = X
                                                                                                    ' + 18, r10 = X + 31 and r9 = X + 53, so the
                                                                                                    ' overline runs from X + 18 to X + 31.
                                                                                                    g.DrawLine(pen1b, r8, yy - 13, r10, yy - 13)
                                                                                                Else
                                                                                                    g.DrawLine(pen1b, r8, yy - 13, r9, yy - 13)
                                                                                                End If

                                                                                            End If

                                                                                            For SUt1 = 0 To rstr2.Length - 1

                                                                                                If rstr2.Substring(SUt1, 1) >= "a" And rstr2.Substring(SUt1, 1) <= "z" Then
                                                                                                    ' Example: "12" over "5" gives r5 = 3, so the 5 goes
                                                                                                    ' at xx + r + 8 on the row yy + 11.
                                                                                                    g.DrawString(rstr2.Substring(SUt1, 1), kurikositaeisu, Brushes.Black, xx + r + 5 + r5 + r11 + (memoriueeisu * SUt1), 23 + yy - 12 - 5 + memoriueue)
                                                                                                Else
                                                                                                    If rstr2.Substring(SUt1, 1) = "^" Then
                                                                                                        g.DrawString("2", kurikositasu, Brushes.Black, xx + r + 5 + r5 + r11 + (memoriueeisu * SUt1), 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        If rstr2.Substring(SUt1, 1) = "ß" Then
                                                                                                            g.DrawString("√", kurikosita, Brushes.Black, xx + r + 5 + r5 + r11 + (memoriueeisu * SUt1), 23 + yy - 8)
                                                                                                            m = True
                                                                                                            g.DrawLine(pen1b, xx + r + memoriueeisu + r5 + r11 + (memoriueeisu * (SUt1 + 1)), 25 + yy - 9, xx + r + memoriueeisu + r5 + r11 + (memoriueeisu * (SUt1 + 1)) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If rstr2.Substring(SUt1, 1) = "á" Then
                                                                                                                g.DrawString("√", kurikosita, Brushes.Black, xx + r + 5 + r5 + r11 + (memoriueeisu * SUt1), 23 + yy - 8)
                                                                                                                m = True
                                                                                                                g.DrawLine(pen1b, xx + r + memoriueeisu + r5 + r11 + (memoriueeisu * (SUt1 + 1)), 25 + yy - 9, xx + r + memoriueeisu + r5 + r11 + (memoriueeisu * (SUt1 + 1)) + 25, 25 + yy - 9)

                                                                                                            Else
                                                                                                                If m = False Then
                                                                                                                    ' Plain characters here use yy + 11, so m lowers
                                                                                                                    ' them 4 px in this layout, against 2 in the other.
                                                                                                                    g.DrawString(rstr2.Substring(SUt1, 1), kurikosita, Brushes.Black, xx + r + 5 + r5 + r11 + (memoriueeisu * SUt1), 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(rstr2.Substring(SUt1, 1), kurikosita, Brushes.Black, xx + r + 5 + r5 + r11 + (memoriueeisu * SUt1), 23 + yy - 8)
                                                                                                                End If

                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' r1 is the numerator length × 11 + 5, and a root
                                                                                            ' adds 6 through r7. Example: "√3+1" gives r1 = 49,
                                                                                            ' the bar ends at xx + r + 62 and r advances 62.
                                                                                            r1 = rstr1.ToString.Length * memoriueloman + 5
                                                                                            g.DrawLine(pen1b, xx + r + 5, 25 + yy - 13, xx + r + r1 + 7 + r7, 25 + yy - 13)
                                                                                            ' r advances r1 + 7 + r7, as in gyou2 but with the
                                                                                            ' 11 px step. Example: "12" over "5" gives r1 = 27
                                                                                            ' and an advance of 34.
                                                                                            r = r + r1 + 7 + 5 + r7 - 5
                                                                                            r13asai = r13asai + rstr1.ToString.Length + 1
                                                                                        End If    ''分子》or《分母/条件を書く
                                                                                    End If    '分母=1そうでないとき終わり
                                                                                End If

                                                                            Else
                                                                                ''分数の終わり
                                                                                ''分数以外   終わり
                                                                                g.DrawString(Strings.Left(st, 1), kurikosita, Brushes.Black, xx + r, yy)
                                                                                ' Half width is 11 px, full width 24 and ° 12; units
                                                                                ' are counted as in gyou2.
                                                                                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                    ''半分文字ルーチン
                                                                                    r = r + memoriueloman
                                                                                    r13asai = r13asai + 1
                                                                                Else
                                                                                    ''全文字ルーチン
                                                                                    If Strings.Left(st, 1) = "°" Then
                                                                                        r = r + 12
                                                                                    Else
                                                                                        r = r + memoriueizon
                                                                                    End If
                                                                                    r13asai = r13asai + 2
                                                                                End If
                                                                            End If    '分数の終わり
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
            ' With su = 24, as Form62_Load passes it, a line ends at 48 units or beyond 648 px,
            ' and lines are 35 px apart.
            If (r13asai >= su * 2) Or r > 27 * su Then
                If (Mid(st, 2, 1) = "。") Or (Mid(st, 2, 1) = "，") Or (Mid(st, 2, 1) = ",") Or (Mid(st, 2, 1) = "｡") Then
                    ' A hanging mark is drawn in the main gyou3 font right after the current
                    ' character.
                    g.DrawString(Mid(st, 2, 1), kurikosita, Brushes.Black, xx + r, yy)
                    st = st + " "

                    st = st.Remove(0, 1)
                End If

                r3 = r
                r13asai = 0
                yy = yy + yoko
                r = 0
            End If
            ' Padding spaces advance 11 px and one unit each in the passes that remain.
            st = st.Remove(0, 1)
        Next
        kakkog.Dispose()
        kakkoimg.Dispose()
    End Sub
    ''' <summary>
    ''' A variant of gyou2 that draws onto g3, the 300×600 bitmap, not onto the sheet. It has no Þ/Ý
    ''' switch, and its denominators draw ß and á as ordinary characters.
    ''' </summary>
    Public Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ''　スロープ（ルート）などの演算処理
        Dim r1 As Integer, r2 As Integer, r3 As Integer, r4 As Integer, r5 As Integer, r6 As Integer, r7 As Integer
        ' gyou23 keeps no m flag, because it reads neither Þ and Ý nor ß and á as markers.
        Dim r8 As Integer, r9 As Integer, r10 As Integer, r11 As Integer, r12 As Integer, r13 As Integer
        Dim rstr1 As String, rstr2 As String, rstr3 As String, rstr4 As String
        Dim kakkoimg As New Bitmap(50, 100)
        Dim kakkog As Graphics = Graphics.FromImage(kakkoimg)
        ' Lines here are 40 px apart, as in gyou2.
        Dim yoko = 40
        yy = 12 + yy
        Dim r13asai As Integer = 0
        Dim r = 0
        ''　r操作
        Dim SUT As Integer
        ' Same loop rule as gyou2: the bound is fixed at the original length and one character
        ' goes per pass.
        For SUT = 1 To st.Length
            ' Only a to z take the letter path, drawn in fonttype3 4 px above the line top.
            If (Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z") Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + r, yy - 6 + 2)

                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    r = r + 22
                Else
                    r = r + 15
                End If
                r13asai = r13asai + 1
            Else
                If Strings.Left(st, 1) = "~" Then
                    ' Every draw in this method targets g3, so its output lands in img3 and not on
                    ' the sheet.
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + r + 3, yy)
                    r = r + 12
                    r13asai = r13asai + 1
                Else
                    If Strings.Left(st, 1) = "Í" Then
                        '(  ( ) { }分数対応
                        kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                        kakkog.DrawString("(", fonttype1, Brushes.Black, -7, 0)

                        ' The white 50×200 box hides whatever g3 already held at that spot.
                        g3.DrawImage(kakkoimg, xx + r + 5, yy - 12, 50, 200)
                        r = r + 11
                        r13asai = r13asai + 1
                    Else
                        If Strings.Left(st, 1) = "Ì" Then
                            '(  ( ) { }分数対応
                            kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            kakkog.DrawString(")", fonttype1, Brushes.Black, -4, 0)

                            g3.DrawImage(kakkoimg, xx + r + 3, yy - 12, 50, 200)
                            r = r + 14 - 5 + 3
                            r13asai = r13asai + 1
                        Else
                            If Strings.Left(st, 1) = "Ú" Then
                                '(  ( ) { }分数対応
                                kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                kakkog.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                g3.DrawImage(kakkoimg, xx + r + 5, yy - 12, 50, 200)
                                r = r + 11
                                r13asai = r13asai + 1
                            Else
                                If Strings.Left(st, 1) = "Ù" Then
                                    '(  ( ) { }分数対応
                                    kakkog.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    kakkog.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                    g3.DrawImage(kakkoimg, xx + r + 3, yy - 12, 50, 200)
                                    r = r + 14 - 5 + 3
                                    r13asai = r13asai + 1
                                Else
                                    ' Same &contents& rule and advances as gyou2, drawn on g3.
                                    If Strings.Left(st, 1) = "&" Then
                                        st = st.Remove(0, 1) + "   "

                                        r2 = st.IndexOf("&") '閉じ括弧までの長さ大な
                                        rstr1 = Strings.Left(st, r2)


                                        rstr2 = ""
                                        For r4 = 1 To rstr1.Length + 2
                                            rstr2 = rstr2 + " "
                                        Next

                                        st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける

                                        ' The root uses gyou2's offsets: √ 3 px in, contents 19 px
                                        ' after it, and 16 px per character plus 24.
                                        g3.DrawString("√", fonttype1, Brushes.Black, xx + r + 3, yy)
                                        g3.DrawString(rstr1, fonttype1, Brushes.Black, xx + r + 3 + 19, yy)
                                        r = r + (rstr1.Length * 16) + 24
                                        r13asai = r13asai + rstr1.Length + 1
                                        g3.DrawLine(pen1b, xx + r - (rstr1.Length * 16), yy + 1, xx + r, yy + 1)
                                    Else
                                        If Strings.Left(st, 1) = "@" Then
                                            st = st.Remove(0, 1) + "   "

                                            r2 = st.IndexOf("@") '閉じ括弧までの長さ大な
                                            rstr1 = Strings.Left(st, r2)


                                            rstr2 = ""
                                            For r4 = 1 To rstr1.Length + 2
                                                rstr2 = rstr2 + " "
                                            Next

                                            st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける
                                            g3.DrawString(rstr1, fonttype1, Brushes.Black, xx + r + 3, yy)
                                            r = r + (rstr1.Length * 16)
                                            r13asai = r13asai + rstr1.Length
                                        Else
                                            If Strings.Left(st, 1) = "¢" Then
                                                st = st.Remove(0, 1) + "   "

                                                r2 = st.IndexOf("¢") '閉じ括弧までの長さ大な
                                                rstr1 = Strings.Left(st, r2)

                                                rstr2 = ""
                                                For r4 = 1 To rstr1.Length + 2
                                                    rstr2 = rstr2 + " "
                                                Next

                                                st = st.Remove(0, r2) + rstr2   '閉じ括弧「」を消す。代わりにスペースを後ろにつける

                                                g3.DrawString(rstr1, fonttype1, Brushes.Black, xx + r + 3, yy)
                                                r = r + (rstr1.Length * 16)
                                                r13asai = r13asai + rstr1.Length
                                                g3.DrawArc(pen1b, xx + r - (rstr1.Length * 8) - 8, yy - 2, 24, 10, 185, 170)
                                            Else
                                                If Strings.Left(st, 1) = "Æ" Then
                                                    g3.DrawString("+", fonttype1, Brushes.Black, xx + r + 3, yy - 2)
                                                    g3.DrawString("-", fonttype1, Brushes.Black, xx + r + 3, yy + 8)
                                                    r = r + 17
                                                    r13asai = r13asai + 1
                                                Else
                                                    If Strings.Left(st, 1) = "^" Then
                                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + r + 3, yy)
                                                        r = r + 12
                                                        r13asai = r13asai + 1
                                                    Else
                                                        If Strings.Left(st, 1) = "Ò" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + r + 3, yy - 12)
                                                            r = r + 12
                                                            r13asai = r13asai + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ó" Then
                                                                g3.DrawString("3", fonttype2, Brushes.Black, xx + r + 3, yy - 12)
                                                                r = r + 12
                                                                r13asai = r13asai + 1
                                                            Else
                                                                ''分数 一時的作成
                                                                If Strings.Left(st, 1) = "#" Then
                                                                    ''2/3の分数を作る
                                                                    st = st.Remove(0, 1) + "  "
                                                                    r2 = st.IndexOf("/")
                                                                    rstr1 = Strings.Left(st, r2)    ''分子
                                                                    st = st.Remove(0, r2 + 1) + "                   　  " ''分数が作る後ろに(スラブを消す。
                                                                    r2 = st.IndexOf("#")
                                                                    rstr2 = Strings.Left(st, r2)    '分母  と決める
                                                                    st = st.Remove(0, r2) + "                    　 "

                                                                    r = r + 2
                                                                    If rstr1 = "0" Then
                                                                        g3.DrawString("0", fonttype1, Brushes.Black, xx + r, yy)
                                                                        r = r + 15
                                                                        r13asai = r13asai + 1
                                                                    Else
                                                                        If rstr2 = "1" Then   '分母=1のとき、分子だけ書く。分子が分数NOのとき【√】【-】【だけを作る】
                                                                            g3.DrawString(rstr1, fonttype1, Brushes.Black, xx + r, yy)
                                                                            r = r + rstr1.Length * 15
                                                                            r13asai = r13asai + rstr1.ToString.Length
                                                                        Else    '条件は分子》分母
                                                                            If rstr1.ToString.Length < rstr2.ToString.Length Then    ''分子》分母
                                                                                r5 = ((rstr2.ToString.Length) - (rstr1.ToString.Length)) * 7
                                                                                r6 = xx + r + 5
                                                                                r7 = 0 : r8 = 0 : r9 = 0 : r11 = 0 : r10 = 0
                                                                                For SUt1 = 0 To rstr1.Length - 1

                                                                                    If rstr1.Substring(SUt1, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, r6 + r5, yy - 12)
                                                                                        r8 = r6 + 15 + 5
                                                                                        ' r12 and r13 are not set in this method; the
                                                                                        ' overline below is placed from r8, r9 and r10,
                                                                                        ' shifted by r5.
                                                                                        r6 = r6 + 15 + 2
                                                                                        r7 = 6
                                                                                        r11 = 2
                                                                                    Else
                                                                                        If rstr1.Substring(SUt1, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, r6 + r5, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, r6 + r5, yy - 4)
                                                                                            r6 = r6 + 14
                                                                                        Else
                                                                                            If rstr1.Substring(SUt1, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, r6 + r5 + 4, yy - 12)
                                                                                                r6 = r6 + 10
                                                                                            Else
                                                                                                If rstr1.Substring(SUt1, 1) >= "a" And rstr1.Substring(SUt1, 1) <= "z" Then
                                                                                                    g3.DrawString(rstr1.Substring(SUt1, 1), fonttype3, Brushes.Black, r6 + r5, yy - 12 - 5 + 2)

                                                                                                Else
                                                                                                    g3.DrawString(rstr1.Substring(SUt1, 1), fonttype1, Brushes.Black, r6 + r5, yy - 12)
                                                                                                End If
                                                                                                r6 = r6 + 14
                                                                                            End If
                                                                                        End If
                                                                                        If r7 = 6 Then
                                                                                            If (rstr1.Substring(SUt1, 1) = "+" Or rstr1.Substring(SUt1, 1) = "-") Then
                                                                                                r10 = r6 + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' Example: "√3" over "123", with X = xx + r + 5,
                                                                                ' gives r5 = 7, r8 = X + 20, r9 = X + 36 and no
                                                                                ' sign, so the overline runs from X + 27 to X + 43
                                                                                ' at yy − 11.
                                                                                If r7 = 6 Then
                                                                                    r9 = r6 + 5
                                                                                    If r9 > r10 And r10 > 0 Then
                                                                                        g3.DrawLine(pen1b, r8 + r5, yy - 11, r10 + r5, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, r8 + r5, yy - 11, r9 + r5, yy - 11)
                                                                                    End If
                                                                                End If
                                                                                For SUt1 = 0 To rstr2.Length - 1

                                                                                    If rstr2.Substring(SUt1, 1) >= "a" And rstr2.Substring(SUt1, 1) <= "z" Then
                                                                                        g3.DrawString(rstr2.Substring(SUt1, 1), fonttype3, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If rstr2.Substring(SUt1, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(rstr2.Substring(SUt1, 1), fonttype1, Brushes.Black, xx + r + 5 + (15 * SUt1), 23 + yy - 12)
                                                                                        End If

                                                                                    End If
                                                                                Next
                                                                                ' The bar and the advance follow gyou2: 13 px per
                                                                                ' denominator character plus 5, then r grows by r1 +
                                                                                ' 12.
                                                                                r1 = rstr2.ToString.Length * 13 + 5
                                                                                g3.DrawLine(pen1b, xx + r + 5, 25 + yy - 12, xx + r + r1 + 13, 25 + yy - 12)

                                                                                r = r + r1 + 7 + 5
                                                                                r13asai = r13asai + rstr2.ToString.Length + 1
                                                                            Else
                                                                                '分子《分母/条件を書く
                                                                                r5 = ((rstr1.ToString.Length) - (rstr2.ToString.Length)) * 7

                                                                                r6 = xx + r + 5
                                                                                r7 = 0 : r8 = 0 : r9 = 0 : r11 = 0 : r10 = 0
                                                                                For SUt1 = 0 To rstr1.Length - 1
                                                                                    If rstr1.Substring(SUt1, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, r6, yy - 12)
                                                                                        r8 = r6 + 15 + 5
                                                                                        r6 = r6 + 15 + 2
                                                                                        r7 = 6
                                                                                        r11 = 2
                                                                                    Else
                                                                                        If rstr1.Substring(SUt1, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, r6, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, r6, yy - 4)
                                                                                            r6 = r6 + 14
                                                                                        Else
                                                                                            If rstr1.Substring(SUt1, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, r6 + 4, yy - 12)
                                                                                                r6 = r6 + 10
                                                                                            Else
                                                                                                If rstr1.Substring(SUt1, 1) >= "a" And rstr1.Substring(SUt1, 1) <= "z" Then
                                                                                                    g3.DrawString(rstr1.Substring(SUt1, 1), fonttype3, Brushes.Black, r6, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(rstr1.Substring(SUt1, 1), fonttype1, Brushes.Black, r6, yy - 12)
                                                                                                End If

                                                                                                r6 = r6 + 14
                                                                                            End If
                                                                                        End If
                                                                                        If r7 = 6 Then
                                                                                            If (rstr1.Substring(SUt1, 1) = "+" Or rstr1.Substring(SUt1, 1) = "-") Then
                                                                                                r10 = r6 + 5 - 14

                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' The overline follows gyou2's second layout: a sign
                                                                                ' after the √ stops it there.
                                                                                If r7 = 6 Then
                                                                                    r9 = r6 + 5
                                                                                    If r9 > r10 And r10 > 0 Then
                                                                                        g3.DrawLine(pen1b, r8, yy - 11, r10, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, r8, yy - 11, r9, yy - 11)
                                                                                    End If
                                                                                End If

                                                                                For SUt1 = 0 To rstr2.Length - 1

                                                                                    If rstr2.Substring(SUt1, 1) >= "a" And rstr2.Substring(SUt1, 1) <= "z" Then
                                                                                        g3.DrawString(rstr2.Substring(SUt1, 1), fonttype3, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If rstr2.Substring(SUt1, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(rstr2.Substring(SUt1, 1), fonttype1, Brushes.Black, xx + r + 5 + r5 + r11 + (15 * SUt1), 23 + yy - 12)

                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' Example: "123" over "45" gives r1 = 47, a bar from
                                                                                ' xx + r + 5 to xx + r + 54, and an advance of 54.
                                                                                r1 = rstr1.ToString.Length * 14 + 5
                                                                                g3.DrawLine(pen1b, xx + r + 5, 25 + yy - 12, xx + r + r1 + 7 + r7, 25 + yy - 12)
                                                                                r = r + r1 + 7 + 5 + r7 - 5
                                                                                r13asai = r13asai + rstr1.ToString.Length + 1
                                                                            End If    ''分子》or《分母/条件を書く
                                                                        End If    '分母=1そうでないとき終わり
                                                                    End If

                                                                Else
                                                                    ''分数の終わり
                                                                    ''分数以外   終わり
                                                                    g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + r, yy)
                                                                    ' The widths match gyou2: 14 px for half width, 28
                                                                    ' for full width and 12 for °.
                                                                    If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                        ''半分文字ルーチン
                                                                        r = r + 14
                                                                        r13asai = r13asai + 1
                                                                    Else
                                                                        ''全文字ルーチン
                                                                        If Strings.Left(st, 1) = "°" Then
                                                                            r = r + 12
                                                                        Else
                                                                            r = r + 28
                                                                        End If
                                                                        r13asai = r13asai + 2
                                                                    End If
                                                                End If    '分数の終わり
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
            ' Wrapping and the hanging of punctuation follow gyou2's rules, drawn on g3.
            If (r13asai >= su * 2) Or r > 27 * su Then
                If (Mid(st, 2, 1) = "。") Or (Mid(st, 2, 1) = "，") Or (Mid(st, 2, 1) = ",") Or (Mid(st, 2, 1) = "｡") Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + r, yy)
                    st = st + " "

                    st = st.Remove(0, 1)
                End If

                r3 = r
                r13asai = 0
                yy = yy + yoko
                r = 0
            End If
            ' Padding spaces advance 14 px and one unit each in the remaining passes.
            st = st.Remove(0, 1)

        Next
        kakkog.Dispose()
        kakkoimg.Dispose()
    End Sub

    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' A Yes/No box asks whether to copy the picture to the clipboard; nothing is copied unless
        ' Yes is chosen.
        Dim ret As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If ret = DialogResult.Yes Then
            With PictureBox1
                ' After Form62_Load has run, Image is canvas, so the 610 × 908 preview is copied
                ' and not the 1300 × 1935 sheet that prints.
                If .Image IsNot Nothing Then
                    ' Passing True keeps the image on the clipboard after the program exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If

    End Sub

    ''　================= ここでプログラムが開始 =========================
    Private Sub Form62_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' RadioButton1 on Form61 selects the bold font set for gyou2. gyou3 keeps its own fonts
        ' either way.
        If Form61.RadioButton1.Checked = True Then
            ' Bold set: fntb for the text, fnttb for the exponents and fntccb for the letters.
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            ' Regular set: fnt, fntt and fntcc in the same three roles.
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' picx and picy are overwritten for each cell by the Select Case below.
        Dim picx = 0
        Dim picy = 0
        ' Index 0 is never copied or read. Form61's arrays must have at least 101 elements.
        For i = 1 To 100
            ' Each element is copied one at a time, so assigning new values into Form61's arrays
            ' later does not change this sheet.
            moniti(i) = Form61.moniti(i)
            monkotas(i) = Form61.monkotas(i)
            za(i) = Form61.za(i)
        Next
        For i = 1 To 100
            ' mondai takes the same 1 to 100 range; its slots above 100 stay Nothing.
            mondai(i) = Form61.mondai(i)
        Next

        ' The sheet is cleared to white once. Everything below draws over it in order, so a later
        ' bracket's white box can cover earlier text.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        monnum = Form61.monnum
        ' Six problems in a 2 × 3 grid; picx and picy give the top-left corner of cell i.
        For i = 1 To 6
            Select Case i
                ' Example: cell 5 starts at (653, 645), so its number is drawn at x 653, y
                ' moniti(5) + 658, and its text starts at x 673.
                Case 1 : picx = 0 : picy = 0
                Case 2 : picx = 0 : picy = 645
                Case 3 : picx = 0 : picy = 1290
                Case 4 : picx = 653 : picy = 0
                Case 5 : picx = 653 : picy = 645
                Case 6 : picx = 653 : picy = 1290
            End Select
            ' The problem number is drawn in full-width digits, for example "１." for i = 1, 13 px
            ' below the first text line.
            g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + picx, moniti(i) + 13 + picy)
            ' A mondai(i + 40) of exactly "kakko" puts a 150 px brace at (200, 10) in the cell.
            If mondai(i + 40) = "kakko" Then
                gkakko(200 + picx, 10 + picy, 150)
            End If
            ' Problem text of 230 characters or more is skipped here and drawn by gyou3
            ' below. mondai(i) must not be Nothing, because .Length is read
            ' directly.
            If mondai(i).Length < 230 Then gyou2(20 + picx, moniti(i) + picy, mondai(i), 20)
            ' Each extra line is drawn only when both its text and its y offset are set. The third
            ' extra line takes its text from mondai(i + 30) and its y from moniti(i + 40).
            If mondai(i + 10) <> "" And moniti(i + 10) <> 0 Then gyou2(20 + picx, moniti(i + 10) + picy, mondai(i + 10), 20)
            ' The second extra line follows the same rule, using slots i + 20.
            If mondai(i + 20) <> "" And moniti(i + 20) <> 0 Then gyou2(20 + picx, moniti(i + 20) + picy, mondai(i + 20), 20)
            If mondai(i + 30) <> "" And moniti(i + 40) <> 0 Then gyou2(20 + picx, moniti(i + 40) + picy, mondai(i + 30), 20)

            ' A monkotas(i) of exactly one space marks the plain layout. Either way a long problem
            ' text is wrapped at 24 units in gyou3's smaller fonts.
            If monkotas(i) <> " " Then
                If mondai(i).Length < 230 Then
                    gyou2(20 + picx, moniti(i) + picy, mondai(i), 20)
                Else
                    gyou3(20 + picx, moniti(i) + picy, mondai(i), 24)
                End If
            Else
                ' With monkotas(i) equal to one space, only a long text is drawn here, by gyou3; a
                ' short one is drawn only by the earlier gyou2 call.
                If mondai(i).Length >= 230 Then gyou3(20 + picx, moniti(i) + picy, mondai(i), 24)
            End If
            ' The answer line sits at y 590 in each cell, with the label at x 100.
            gyou2(100 + picx, 590 + picy, "答え．", 18)
        Next

        ' Divider between the columns, just left of the second column at x 653.
        g.DrawLine(pen1b, 650, 50, 650, 1910)

        ' Scaling 1300×1935 to 610×908 uses the same factor, about 0.469, in both directions, so
        ' the preview keeps the sheet's proportions.
        gc.DrawImage(img, 0, 0, 610, 908)
        ' The PictureBox shows canvas itself; the click handler copies this image.
        PictureBox1.Image = canvas

    End Sub
End Class
