Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Text
''' <summary>
''' Form22_Load copies Form21's arrays, fills img white and draws six problem panels onto it through
''' g. Each panel gets a number, a gyou2 text and a gyou2 answer line. It then scales img into
''' canvas for PictureBox1. Button1 prints img at full resolution, and a click on the preview copies
''' canvas. kakko and gyou23 draw onto img3 through g3 instead, a path separate from the sheet.
''' gyou2 and gyou23 read fonttype1–3, so they depend on Form22_Load having chosen the font set
''' first.
''' </summary>
Public Class Form22
    ''' <summary>
    ''' Not assigned anywhere in this class.
    ''' </summary>
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Preview bitmap, the same size as PictureBox1 and scaled down from img in Form22_Load.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    ''' <summary>
    ''' gc is the only Graphics that writes into canvas. Form22_Load uses it once to scale the
    ''' finished sheet down, and PictureBox1 then shows canvas. Anything drawn on img after that
    ''' call does not appear in the preview until img is scaled into canvas again.
    ''' </summary>
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' The full-resolution sheet. All problem drawing goes here, and this bitmap, not canvas, is
    ''' what gets printed.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    ''' <summary>
    ''' g draws onto img for as long as the form lives. gyou2, gyou3, gkakko, and the numbers and
    ''' divider in Form22_Load all write through this one Graphics. Their output builds up on the
    ''' same sheet, and later drawing covers earlier drawing wherever the two overlap.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Drawing target of kakko and gyou23 only. It is never copied to the sheet here.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    ''' <summary>
    ''' These fonts are created once with the form and shared by every drawing call. Form22_Load
    ''' copies one of two sets into fonttype1–3, gyou3 reads its own bold 16 pt trio directly, and
    ''' kakko and gkakko use fntc for their brace glyph.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    ''' <summary>
    ''' fnt is the 20 pt regular face. Form22_Load draws the full-width problem numbers with it in
    ''' both modes. It also becomes fonttype1, the body font of gyou2 and gyou23, when RadioButton1
    ''' on Form21 is not checked.
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc is the 26 pt face in which kakko and gkakko render "{" before stretching it to the
    ''' requested height.
    ''' </summary>
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntgb As New Font("ＭＳ 明朝", 16, FontStyle.Bold)
    Dim fntgeb As New Font("Times New Roman", 16, FontStyle.Bold Or FontStyle.Italic)
    ''' <summary>
    ''' fnttb, 9 pt bold, has two uses. It is fonttype2 for small exponent digits when the bold set
    ''' is chosen, and gyou3 uses it for its small digits whichever set Form21 selects.
    ''' </summary>
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 9, FontStyle.Bold)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    ''' <summary>
    ''' fntb is the 20 pt bold face that replaces fnt as fonttype1 when RadioButton1 on Form21 is
    ''' checked. The italic bold fntccb pairs with it as fonttype3 for lowercase letters.
    ''' </summary>
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    ''' <summary>
    ''' fntt, 12 pt, is fonttype2 in the regular set, so small digits come out 3 pt larger there
    ''' than with the bold set's 9 pt fnttb.
    ''' </summary>
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b, 1 px black, draws every line in this class: root overlines, fraction bars, the arc
    ''' over a "¢" run and the column divider.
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
    ''' Index layout of the copied data: moniti(1..6) is the y of each problem text and
    ''' moniti(31..36) the y of its equation block. monkotas(1..6) and (11..16) hold the two
    ''' equations, and (21..26) and (31..36) the two answer parts. mondai(1..6) holds the problem
    ''' texts. Index 0 is never used.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' Nothing until Form22_Load sets them. gyou2 and gyou23 draw with them, so they must not be
    ''' called before that.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String

    ''' <summary>
    ''' Byte count in Shift_JIS, which is 1 for a half-width character and 2 for a full-width one.
    ''' gyou2, gyou3 and gyou23 use it to size each character.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        ' Shift_JIS stores ASCII and half-width katakana in one byte, and full-width characters
        ' and symbols such as "°" in two. So "A" and "ｱ" give 1 and "あ" gives 2. The callers
        ' compare this count with the string's Length to tell the two widths apart.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the whole string when iLength exceeds its length. A negative iLength makes Substring
    ''' throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String

        ' sRight("abcde", 2) takes Substring(3) and gives "de". sRight("abc", 5) returns "abc"
        ' unchanged, and an iLength of 0 gives an empty string. A Nothing target throws, because
        ' Length is read first.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the whole string when iLength exceeds its length. A negative iLength makes Substring
    ''' throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' sLeft("abcde", 2) gives "ab" and sLeft("abc", 0) gives an empty string. As with sRight,
        ' a Nothing target throws, because its Length is read before anything else.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If

    End Function
    ''' <summary>
    ''' Builds a one-page print job of img. Margins are preset but can still be changed in the
    ''' page-setup dialog.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' A new PrintDocument is built on every click, so printer and margin choices from an
        ' earlier click are not carried over to this one.
        Dim pd As New PrintDocument
        ' pd_PrintPage is the only code that draws on the page. It runs once per Print call
        ' because it sets HasMorePages to False.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        ' PrintDialogの作成
        Dim pdlg As New PrintDialog()

        ' プリンタに出力するデータをPrintDocumentから設定する
        pdlg.Document = pd


        ' Once Document is set, psdlg.PageSettings is the document's default page settings. The
        ' margins set below therefore go to pd and are printed with unless the user changes them
        ' in the dialog. Units are hundredths of an inch, so 150 means 1.5 inches on each side.
        Dim psdlg As New PageSetupDialog()

        ' ページ設定を行うデータをPrintDocumentから設定する
        psdlg.Document = pd

        ' マージンの設定を行う
        psdlg.PageSettings.Margins.Top = 150
        psdlg.PageSettings.Margins.Bottom = 150
        psdlg.PageSettings.Margins.Right = 150
        psdlg.PageSettings.Margins.Left = 150


        ' The printer is chosen first and page setup comes second. Cancelling either dialog prints
        ' nothing.
        If pdlg.ShowDialog() = DialogResult.OK Then
            If psdlg.ShowDialog() = DialogResult.OK Then
                ' Print raises PrintPage for each page. Here that is a single call to
                ' pd_PrintPage, which fits img into whatever margins the page-setup dialog left on
                ' pd.
                pd.Print()
            End If
        End If
        ' The three objects are disposed on every path through the click: after printing, after
        ' cancelling the printer dialog, and after cancelling page setup.
        psdlg.Dispose()
        pdlg.Dispose()
        pd.Dispose()

    End Sub
    ''' <summary>
    ''' Prints the full-resolution sheet img, not the reduced preview. DrawImage stretches it to
    ''' fill MarginBounds without keeping its aspect ratio, so the printed shape follows the paper's
    ''' margin box. For example, 850×1100 hundredths of an inch minus 150 on each side gives
    ''' 550×800.
    ''' </summary>
    Private Sub pd_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        ' The page unit stays at its default of hundredths of an inch, so lRect is in the same
        ' units as the 150 margins set in Button1_Click. Its origin is already offset by the left
        ' and top margins.
        Dim lRect = e.MarginBounds

        ' On letter paper with 1.5 inch margins the target is 550×800, a ratio of about 0.688,
        ' against the sheet's 1300/1935 ≈ 0.672. The printout therefore comes out about 2% wider
        ' in proportion than the sheet.
        e.Graphics.DrawImage(img, lRect)
        ' さらにページを印刷するか
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws a "{" rendered into a 30×60 scratch bitmap onto g3, stretched to 30×bai px with its
    ''' top-left at (xx-10, yy-13). The white fill makes the whole box opaque. With bai = 150, the
    ''' brace is 2.5 times its drawn height.
    ''' </summary>
    Public Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        ' Each call builds and disposes its own scratch bitmap, so successive braces never share
        ' pixels or state.
        Dim img22 As New Bitmap(30, 60)
        Dim g22 As Graphics = Graphics.FromImage(img22)
        g22.FillRectangle(Brushes.White, 0, 0, 30, 60)

        ' The glyph is drawn at the scratch bitmap's origin. Any part of it that falls outside
        ' 30×60 px is cut off before the stretch.
        g22.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Only the height follows bai, while the width stays 30. For xx = 100, yy = 200 and bai =
        ' 150, the opaque box covers x 90 to 120 and y 187 to 337 on img3.
        g3.DrawImage(img22, xx - 10, yy - 13, 30, bai)
        g22.Dispose()
        img22.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko but draws onto the full sheet g.
    ''' </summary>
    Public Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img22 As New Bitmap(30, 60)
        Dim g22 As Graphics = Graphics.FromImage(img22)
        g22.FillRectangle(Brushes.White, 0, 0, 30, 60)

        g22.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' As in kakko, the box is opaque white. With xx = 100, yy = 200 and bai = 60 it blanks x
        ' 90 to 120 and y 187 to 247 on the sheet, and anything already drawn there is covered.
        g.DrawImage(img22, xx - 10, yy - 13, 30, bai)
        g22.Dispose()
        img22.Dispose()
    End Sub
    ''' <summary>
    ''' Draws one marked-up string onto the full sheet g, with the pen starting at (xx, yy) and
    ''' wrapping by su. fonttype1–3 must already be set, which Form22_Load does before its first
    ''' call. Markup: "Í" "Ì" tall parentheses, "Ú" "Ù" tall braces, "&amp;…&amp;" square root,
    ''' "@…@" unbroken run, "¢…¢" run with an arc, "Æ" plus-minus, "^" "~" small 2 and 3, "Ò" "Ó"
    ''' raised 2 and 3, "#a/b#" fraction, "Þ" "Ý" denominator offset switch.
    ''' </summary>
    Public Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        ' xx and yy are passed by value, so the wraps move only this call's copies and the
        ' caller's position is unchanged. st must not be Nothing, because the loop bound reads
        ' st.Length. An empty st runs no passes and draws nothing.
        Dim iro1, iro2, iro3, s, i, h, sd, msd, lastsd, idx, wd, pmx, msd2 As Integer
        ' iro4 and iro5 are set only when a numerator holds "√". They are read only within that
        ' same fraction, by the overline drawn right after the numerator loop.
        Dim iro4, iro5 As Integer
        Dim a, a2, s1, s2 As String
        ' One 50×100 scratch bitmap serves every bracket in this call. Each bracket branch refills
        ' it white first, so the previous glyph never shows through.
        Dim img1 As New Bitmap(50, 100)
        Dim g1 As Graphics = Graphics.FromImage(img1)
        ' ch is local and starts False on every call, so the lowered-denominator mode never
        ' carries over from one gyou2 call into the next.
        Dim ch As Boolean = False
        ' Line pitch: each wrap moves yy down 40 px.
        s = 40
        ' Text is drawn 12 px below the given yy. Callers pass the top of the row, and fraction
        ' numerators start back at that top.
        yy = 12 + yy
        ' sd is the pen's x offset in pixels from xx. msd measures the same run in half-width
        ' units, with full-width characters counting 2. Both restart at every wrap.
        sd = 0
        msd = 0

        ' The pass count is fixed at the starting length of st, and each pass removes exactly one
        ' character at the bottom. A markup span such as "&…&", "@…@", "¢…¢" or "#…/…#" is handled
        ' in a single pass, so those branches append spaces to st to keep it from running empty
        ' before the last pass. The leftover passes draw those trailing spaces, which advance sd
        ' but leave nothing visible.
        For st_len As Integer = 1 To st.Length
            ' "Þ" and "Ý" draw nothing and add no width. They only set or clear ch, which makes
            ' ordinary denominator characters in later fractions sit 4 px lower (yy-8 instead of
            ' yy-12 from the row). ch also stays set after a "ß" or "á" until a "Ý" clears it.
            If Strings.Left(st, 1) = "Þ" Then
                ch = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    ch = False
                Else
                    ' Lowercase letters use the italic fonttype3, raised 4 px (-6+2). They advance
                    ' 15 px, or 22 px for the wider m and w.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, st_len) < "{" Then
                        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + sd, yy - 6 + 2)
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            sd += 22
                        Else
                            sd += 15
                        End If
                        ' msd counts each letter as one unit whatever its width. With su = 20, a
                        ' run of 15 px letters therefore wraps on pixels first: after the 37th
                        ' letter sd is 555, above 540, while msd is only 37. A run of m or w wraps
                        ' after the 25th letter, at 550 px.
                        msd += 1
                    Else
                        ' "~" and "^" draw a small 3 or 2 in fonttype2 at the text's top line, so
                        ' it sits high like an exponent. "Ò" and "Ó" put it a further 12 px up.
                        If Strings.Left(st, 1) = "~" Then
                            g.DrawString("3", fonttype2, Brushes.Black, xx + sd + 3, yy)
                            ' Small digits advance 12 px and one unit, as do "^", "Ò" and "Ó".
                            ' Swapping one of these markers for another never changes a line's
                            ' width or where it wraps.
                            sd += 12
                            msd += 1
                        Else
                            ' Brackets are drawn into a 50×100 scratch bitmap that is stretched to
                            ' 50×200, so the glyph stands twice as tall and spans a stacked
                            ' fraction. The scratch bitmap is filled white and drawn opaque. It
                            ' therefore blanks a 50×200 px box starting at the pen, erasing
                            ' anything drawn there earlier; text drawn later lands on top of it.
                            ' "(" advances 11 px and ")" advances 12 px (14-5+3).
                            If Strings.Left(st, 1) = "Í" Then
                                g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                ' Drawing at x -7 shifts the glyph left inside the scratch box,
                                ' and the box itself is placed 5 px right of the pen on the sheet.
                                g1.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                                ' yy - 12 is exactly the row top the caller passed, the same top
                                ' that fraction numerators use. A bracket therefore starts level
                                ' with a numerator and reaches 200 px down, well past the
                                ' denominator at row top + 23.
                                g.DrawImage(img1, xx + sd + 5, yy - 12, 50, 200)
                                ' The advance covers only the glyph's narrow stroke, not the 50 px
                                ' box. The following characters are drawn inside the box that was
                                ' just whitened, and they stay visible because they are drawn
                                ' after it.
                                sd += 11
                                msd += 1
                            Else
                                If Strings.Left(st, 1) = "Ì" Then
                                    g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g1.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                                    ' The closing bracket's box starts 2 px further left than the
                                    ' opening one's (sd + 3 against sd + 5). Its glyph also sits 3
                                    ' px less far left in the scratch bitmap (-4 against -7).
                                    g.DrawImage(img1, xx + sd + 3, yy - 12, 50, 200)
                                    sd += 14 - 5 + 3
                                    msd += 1
                                Else
                                    ' Braces reuse the parenthesis geometry exactly: the same
                                    ' offsets, the same 200 px stretch and the same 11 px and 12
                                    ' px advances.
                                    If Strings.Left(st, 1) = "Ú" Then
                                        g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g1.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                        g.DrawImage(img1, xx + sd + 5, yy - 12, 50, 200)
                                        sd += 11
                                        msd += 1
                                    Else
                                        If Strings.Left(st, 1) = "Ù" Then
                                            g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g1.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                            g.DrawImage(img1, xx + sd + 3, yy - 12, 50, 200)
                                            sd += 14 - 5 + 3
                                            msd += 1
                                        Else
                                            ' "&text&" draws a root sign, then the text 19 px to
                                            ' its right, then an overline across the last
                                            ' s1.Length×16 px. For "&3&", sd advances 16+24 = 40
                                            ' px and the bar covers the final 16 px. msd grows by
                                            ' length+1.
                                            If Strings.Left(st, 1) = "&" Then
                                                ' The opening marker is removed and three spaces are
                                                ' appended. After the text is cut out, the closing
                                                ' "&" stays at the front and s1.Length+2 more spaces
                                                ' are appended, which covers the passes the span
                                                ' used up. If there is no closing "&", idx is -1 and
                                                ' Strings.Left throws an ArgumentException.
                                                st = st.Remove(0, 1) & "   "
                                                ' The search starts after the removed opening
                                                ' marker, so idx equals the length of the root text.
                                                ' For "&12&" it is 2.
                                                idx = st.IndexOf("&")
                                                s1 = Strings.Left(st, idx)
                                                s2 = ""
                                                For w As Integer = 1 To s1.Length + 2
                                                    s2 &= " "
                                                Next
                                                ' Example from st = "&12&ab": after the first Remove
                                                ' st is "12&ab   ", s1 = "12" and s2 is four spaces.
                                                ' This line leaves "&ab" followed by seven spaces,
                                                ' and the bottom Remove then drops the "&" so "ab"
                                                ' follows in the next passes.
                                                st = st.Remove(0, idx) & s2
                                                ' The sign and the text are both drawn at yy, 12 px
                                                ' below the row top. The text starts 19 px right of
                                                ' the sign's left edge, so for "&12&" at sd = 0 it
                                                ' begins at xx + 22.
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + sd + 3, yy)
                                                g.DrawString(s1, fonttype1, Brushes.Black, xx + sd + 3 + 19, yy)
                                                sd = sd + s1.Length * 16 + 24
                                                msd += s1.Length + 1
                                                ' The bar ends at the new pen position and starts
                                                ' s1.Length × 16 px before it. For "&12&" from sd =
                                                ' 0, sd becomes 56 and msd grows by 3. The bar runs
                                                ' from xx + 24 to xx + 56, 1 px below the top of the
                                                ' text.
                                                g.DrawLine(pen1b, xx + sd - s1.Length * 16, yy + 1, xx + sd, yy + 1)
                                            Else
                                                ' "@text@" draws the whole run in a single
                                                ' DrawString at 16 px per character. The wrap test
                                                ' runs only after the span, so a run is never split
                                                ' across lines and can extend past the wrap width.
                                                If Strings.Left(st, 1) = "@" Then
                                                    st = st.Remove(0, 1) & "   "
                                                    idx = st.IndexOf("@")
                                                    ' For "@AB@" idx is 2 and s1 = "AB". A run with no
                                                    ' closing "@" makes idx -1, and Strings.Left throws,
                                                    ' just as for the root.
                                                    s1 = Strings.Left(st, idx)
                                                    s2 = ""
                                                    For w As Integer = 1 To s1.Length + 2
                                                        s2 &= " "
                                                    Next
                                                    st = st.Remove(0, idx) & s2
                                                    g.DrawString(s1, fonttype1, Brushes.Black, xx + sd + 3, yy)
                                                    ' Each character of a run costs 16 px and one unit,
                                                    ' even a full-width one that would otherwise cost 28
                                                    ' px and two units. Full-width text inside "@…@"
                                                    ' therefore packs tighter and wraps later than the
                                                    ' same text unmarked.
                                                    sd = sd + s1.Length * 16
                                                    msd += s1.Length
                                                Else
                                                    ' Same as "@" with a 24×10 arc added. Angles run
                                                    ' clockwise with y pointing down, so 185° sweeping
                                                    ' 170° is the upper half.
                                                    If Strings.Left(st, 1) = "¢" Then
                                                        st = st.Remove(0, 1) & "   "
                                                        idx = st.IndexOf("¢")
                                                        s1 = Strings.Left(st, idx)
                                                        s2 = ""
                                                        For w As Integer = 1 To s1.Length + 2
                                                            s2 &= " "
                                                        Next
                                                        st = st.Remove(0, idx) & s2
                                                        g.DrawString(s1, fonttype1, Brushes.Black, xx + sd + 3, yy)
                                                        sd = sd + s1.Length * 16
                                                        msd += s1.Length
                                                        ' The arc box is 24×10 px, with its left edge 8 px
                                                        ' left of the run's middle. For "¢AB¢" from sd = 0,
                                                        ' sd becomes 32 and the arc spans xx + 8 to xx + 32,
                                                        ' with its top at yy - 2, 10 px below the row top.
                                                        g.DrawArc(pen1b, xx + sd - s1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                    Else
                                                        ' Stacks "+" over a "-" placed 10 px lower to form a
                                                        ' plus-minus sign 17 px wide.
                                                        If Strings.Left(st, 1) = "Æ" Then
                                                            g.DrawString("+", fonttype1, Brushes.Black, xx + sd + 3, yy - 2)
                                                            g.DrawString("-", fonttype1, Brushes.Black, xx + sd + 3, yy + 8)
                                                            sd += 17
                                                            msd += 1
                                                        Else
                                                            If Strings.Left(st, 1) = "^" Then
                                                                ' The small 2 has its top at yy, level with the top
                                                                ' of body text. "Ò" below lifts the same digit 12
                                                                ' px, to the row top.
                                                                g.DrawString("2", fonttype2, Brushes.Black, xx + sd + 3, yy)
                                                                sd += 12
                                                                msd += 1
                                                            Else
                                                                If Strings.Left(st, 1) = "Ò" Then
                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + sd + 3, yy - 12)
                                                                    sd += 12
                                                                    msd += 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ó" Then
                                                                        g.DrawString("3", fonttype2, Brushes.Black, xx + sd + 3, yy - 12)
                                                                        sd += 12
                                                                        msd += 1
                                                                    Else
                                                                        ' "#num/den#" draws a fraction. a is the text up to
                                                                        ' the first "/", and a2 is the text up to the next
                                                                        ' "#". Both may contain markup of their own ("√",
                                                                        ' "Æ", "^", lowercase letters, and in a2 also "ß"
                                                                        ' and "á").
                                                                        If Strings.Left(st, 1) = "#" Then
                                                                            st = st.Remove(0, 1) & "  "
                                                                            ' IndexOf finds the first "/", so a numerator cannot
                                                                            ' itself contain "/". For "#1/12#" idx is 1 and a =
                                                                            ' "1".
                                                                            idx = st.IndexOf("/")
                                                                            a = Strings.Left(st, idx)
                                                                            ' The numerator and the "/" are cut away and a tail
                                                                            ' of spaces plus one full-width space is appended.
                                                                            ' The same is done after the denominator below, and
                                                                            ' the closing "#" is left for the Remove at the end
                                                                            ' of the pass. A missing "/" or closing "#" makes
                                                                            ' idx -1, and Strings.Left then throws.
                                                                            st = st.Remove(0, idx + 1) & "                   " & "　  "
                                                                            ' Example from st = "#1/12#x": after the first
                                                                            ' Remove and the cut, st starts with "12#x", so idx
                                                                            ' = 2 and a2 = "12". The next Remove leaves "#x" at
                                                                            ' the front, and the bottom Remove of this pass
                                                                            ' drops that "#".
                                                                            idx = st.IndexOf("#")
                                                                            a2 = Strings.Left(st, idx)
                                                                            st = st.Remove(0, idx) & "                    " & "　 "

                                                                            ' Every fraction starts with a 2 px gap.
                                                                            sd += 2
                                                                            ' A numerator of exactly "0" prints a single 0 with
                                                                            ' no bar.
                                                                            If a = "0" Then
                                                                                ' A zero numerator is tested before everything else.
                                                                                ' "#0/5#" and "#0/1#" both print a single 0, and the
                                                                                ' denominator text is dropped.
                                                                                g.DrawString("0", fonttype1, Brushes.Black, xx + sd, yy)
                                                                                sd += 15
                                                                                msd += 1
                                                                            Else

                                                                                ' A denominator of "1" prints the numerator inline
                                                                                ' as a whole number, at 15 px per character.
                                                                                If a2 = "1" Then

                                                                                    ' For "#3/1#" the whole fraction becomes "3",
                                                                                    ' costing 2 + 15 = 17 px and one unit. "#12/1#"
                                                                                    ' costs 2 + 30 px and two units.
                                                                                    g.DrawString(a, fonttype1, Brushes.Black, xx + sd, yy)

                                                                                    sd += a.Length * 15
                                                                                    msd += a.ToString.Length

                                                                                Else
                                                                                    ' The denominator is longer, so the numerator is
                                                                                    ' shifted right by h = 7 px per extra character to
                                                                                    ' centre it. For "1/12", h = 7.
                                                                                    If a.ToString.Length < a2.ToString.Length Then

                                                                                        h = (a2.ToString.Length - a.ToString.Length) * 7
                                                                                        ' i is the numerator's pen, starting 5 px into the
                                                                                        ' fraction. Every numerator glyph in this branch is
                                                                                        ' drawn at i + h, so h moves the whole numerator
                                                                                        ' without changing i.
                                                                                        i = xx + sd + 5
                                                                                        iro2 = 0
                                                                                        iro1 = 0
                                                                                        iro3 = 0
                                                                                        msd2 = 0
                                                                                        pmx = 0
                                                                                        ' Numerator layout: a plain character takes 14 px,
                                                                                        ' "Æ" takes 14, "^" takes 10 for a small 2, and "√"
                                                                                        ' takes 17 px and raises the iro2 flag to 6.
                                                                                        ' Lowercase letters use fonttype3 and sit slightly
                                                                                        ' higher.
                                                                                        For c As Integer = 0 To a.Length - 1

                                                                                            If a.Substring(c, 1) = "√" Then

                                                                                                ' Numerator glyphs are drawn at yy - 12, the row top
                                                                                                ' the caller passed. That is 23 px above the top of
                                                                                                ' the denominator characters.
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, i + h, yy - 12)
                                                                                                ' iro1 is where the root's overline starts, 20 px
                                                                                                ' past the root sign's left edge. msd2 nudges the
                                                                                                ' denominator 2 px right.
                                                                                                iro1 = i + 15 + 5
                                                                                                ' The root sign takes 17 px of numerator width, 3 px
                                                                                                ' more than a plain character.
                                                                                                i = i + 15 + 2
                                                                                                iro2 = 6
                                                                                                msd2 = 2
                                                                                                iro4 = i
                                                                                                ' iro5 counts the characters from the root sign to
                                                                                                ' the end of the numerator. The overline drawn below
                                                                                                ' is 15×iro5-7 px long from iro4. With "2√3", iro5 =
                                                                                                ' 2, which gives 23 px.
                                                                                                iro5 = a.Length - a.IndexOf("√")

                                                                                            Else
                                                                                                If a.Substring(c, 1) = "Æ" Then

                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, i + h, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, i + h, yy - 4)
                                                                                                    i = i + 14
                                                                                                Else
                                                                                                    If a.Substring(c, 1) = "^" Then

                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, i + h + 4, yy - 12)
                                                                                                        i = i + 10
                                                                                                    Else

                                                                                                        ' Lowercase numerator letters use fonttype3 and sit
                                                                                                        ' 3 px above the other numerator glyphs, at yy - 15
                                                                                                        ' against yy - 12.
                                                                                                        If a.Substring(c, 1) >= "a" And a.Substring(c, 1) <= "z" Then

                                                                                                            g.DrawString(a.Substring(c, 1), fonttype3, Brushes.Black, i + h, yy - 12 - 5 + 2)
                                                                                                        Else

                                                                                                            g.DrawString(a.Substring(c, 1), fonttype1, Brushes.Black, i + h, yy - 12)
                                                                                                        End If
                                                                                                        i = i + 14
                                                                                                    End If
                                                                                                End If

                                                                                            End If
                                                                                            ' After a root, each "+" or "-" sets pmx to that
                                                                                            ' sign's left edge plus 5, so the last sign in the
                                                                                            ' numerator wins. pmx stays 0 when no sign follows
                                                                                            ' the root.
                                                                                            If iro2 = 6 Then
                                                                                                If a.Substring(c, 1) = "+" Or a.Substring(c, 1) = "-" Then
                                                                                                    pmx = i + 5 - 14
                                                                                                End If

                                                                                            End If
                                                                                        Next
                                                                                        If a.IndexOf("√") >= 0 Then
                                                                                            ' The overline starts at iro4 + h, where the glyph
                                                                                            ' after the root sign is drawn, and lies at yy - 11,
                                                                                            ' 1 px below the numerator's top. Example
                                                                                            ' "#√3/123#": h = 7, the 3 is drawn at xx + sd + 29,
                                                                                            ' and with iro5 = 2 the bar runs 23 px from there to
                                                                                            ' xx + sd + 52.
                                                                                            g.DrawLine(pen1b, iro4 + h, yy - 11, iro4 + h + 15 * iro5 - 7, yy - 11)
                                                                                        End If
                                                                                        ' Denominator characters sit 15 px apart, starting 5
                                                                                        ' px into the fraction and 23 px below the
                                                                                        ' numerator.
                                                                                        For e As Integer = 0 To a2.Length - 1

                                                                                            If a2.Substring(e, 1) >= "a" And a2.Substring(e, 1) <= "z" Then
                                                                                                ' Lowercase denominator letters use fonttype3 and
                                                                                                ' sit 3 px above the plain denominator characters.
                                                                                                g.DrawString(a2.Substring(e, 1), fonttype3, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If a2.Substring(e, 1) = "^" Then
                                                                                                    ' A "^" in the denominator draws a small 2 at yy +
                                                                                                    ' 13, 2 px below the tops of the plain denominator
                                                                                                    ' characters at yy + 11.
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    ' In a denominator, "ß" and "á" draw a root sign
                                                                                                    ' with a 10 px or 25 px overline. They also set ch,
                                                                                                    ' so the denominator characters after them drop 4 px
                                                                                                    ' to sit under the root.
                                                                                                    If a2.Substring(e, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 8)
                                                                                                        ch = True
                                                                                                        ' The bar starts 10 px right of where the next
                                                                                                        ' denominator character is drawn. It lies at yy +
                                                                                                        ' 16, 1 px below the top of the lowered characters
                                                                                                        ' at yy + 15. With "ß" first (e = 0), the sign is at
                                                                                                        ' xx + sd + 5 and the 10 px bar runs from xx + sd +
                                                                                                        ' 30 to xx + sd + 40.
                                                                                                        g.DrawLine(pen1b, xx + sd + 15 + 15 * (e + 1), 25 + yy - 9, xx + sd + 15 + 15 * (e + 1) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If a2.Substring(e, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 8)
                                                                                                            ch = True
                                                                                                            ' With "á" the bar is 25 px long, so for e = 0 it
                                                                                                            ' runs from xx + sd + 30 to xx + sd + 55.
                                                                                                            g.DrawLine(pen1b, xx + sd + 15 + 15 * (e + 1), 25 + yy - 9, xx + sd + 15 + 15 * (e + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If ch = False Then
                                                                                                                g.DrawString(a2.Substring(e, 1), fonttype1, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 12)
                                                                                                                g.DrawString(a2.Substring(e, 1), fonttype1, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(a2.Substring(e, 1), fonttype1, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 8)
                                                                                                            End If

                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If

                                                                                        Next
                                                                                        ' Example "1/12": wd = 2×13+5 = 31. The bar runs
                                                                                        ' from 5 to 44 px past sd, sd advances 43 px and msd
                                                                                        ' grows by 3.
                                                                                        wd = a2.ToString.Length * 13 + 5

                                                                                        ' The bar lies at yy+13, between the numerator (top
                                                                                        ' at yy-12 from the row) and the denominator (top at
                                                                                        ' yy+11).
                                                                                        g.DrawLine(pen1b, xx + sd + 5, 25 + yy - 12, xx + sd + wd + 13, 25 + yy - 12)

                                                                                        sd = sd + wd + 7 + 5
                                                                                        msd += a2.ToString.Length + 1
                                                                                    Else
                                                                                        ' The numerator is at least as long, so the
                                                                                        ' denominator is shifted instead. It moves by h,
                                                                                        ' plus msd2 = 2 px when the numerator holds a root.
                                                                                        ' For "12/5", h = 7.
                                                                                        h = (a.ToString.Length - a2.ToString.Length) * 7
                                                                                        ' In this branch the numerator is not shifted: i
                                                                                        ' starts 5 px into the fraction, and h is applied to
                                                                                        ' the denominator instead.
                                                                                        i = xx + sd + 5
                                                                                        iro2 = 0
                                                                                        iro1 = 0
                                                                                        iro3 = 0
                                                                                        msd2 = 0
                                                                                        pmx = 0
                                                                                        For c As Integer = 0 To a.Length - 1
                                                                                            If a.Substring(c, 1) = "√" Then

                                                                                                ' The root sign here is drawn at i with no h added.
                                                                                                ' iro1 marks the start of its overline, 20 px past
                                                                                                ' the sign's left edge.
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, i, yy - 12)
                                                                                                iro1 = i + 15 + 5
                                                                                                i = i + 15 + 2
                                                                                                iro2 = 6
                                                                                                msd2 = 2
                                                                                            Else
                                                                                                If a.Substring(c, 1) = "Æ" Then

                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, i, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, i, yy - 4)
                                                                                                    i = i + 14
                                                                                                Else
                                                                                                    If a.Substring(c, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, i + 4, yy - 12)
                                                                                                        i = i + 10
                                                                                                    Else

                                                                                                        If a.Substring(c, 1) >= "a" And a.Substring(c, 1) <= "z" Then

                                                                                                            ' Lowercase numerator letters in this branch are
                                                                                                            ' drawn at yy - 17, 2 px higher than in the
                                                                                                            ' shorter-numerator branch.
                                                                                                            g.DrawString(a.Substring(c, 1), fonttype3, Brushes.Black, i, yy - 12 - 5)

                                                                                                        Else

                                                                                                            g.DrawString(a.Substring(c, 1), fonttype1, Brushes.Black, i, yy - 12)

                                                                                                        End If

                                                                                                        i = i + 14
                                                                                                    End If

                                                                                                End If
                                                                                            End If
                                                                                            If iro2 = 6 Then
                                                                                                If a.Substring(c, 1) = "+" Or a.Substring(c, 1) = "-" Then
                                                                                                    pmx = i + 5 - 14
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' The root's overline runs from iro1 to the last
                                                                                        ' sign after the root when there is one. Otherwise
                                                                                        ' it ends 5 px past the end of the numerator.
                                                                                        If iro2 = 6 Then
                                                                                            ' iro3 is 5 px past the numerator pen's final
                                                                                            ' position, which is past the last glyph's advance.
                                                                                            iro3 = i + 5

                                                                                            If iro3 > pmx And pmx > 0 Then
                                                                                                ' Example "#√3+1/2#" with i0 = xx + sd + 5: the sign
                                                                                                ' is at i0, the 3 at i0 + 17 and the plus at i0 +
                                                                                                ' 31, so pmx = i0 + 36 and iro3 = i0 + 64. The bar
                                                                                                ' runs from i0 + 20 to i0 + 36, over the 3 and
                                                                                                ' ending 5 px past the plus's left edge.
                                                                                                g.DrawLine(pen1b, iro1, yy - 11, pmx, yy - 11)
                                                                                            Else
                                                                                                ' With no following sign, pmx stays 0 and this
                                                                                                ' branch is taken. For "#√3/2#" the 3 ends the
                                                                                                ' numerator at i0 + 31, so the bar runs from i0 + 20
                                                                                                ' to i0 + 36.
                                                                                                g.DrawLine(pen1b, iro1, yy - 11, iro3, yy - 11)
                                                                                            End If
                                                                                        End If
                                                                                        ' Denominator characters here start at xx + sd + 5 +
                                                                                        ' h + msd2. For "#12/5#", h = 7 and msd2 = 0, so the
                                                                                        ' 5 is drawn at xx + sd + 12. With a root in the
                                                                                        ' numerator it moves 2 px further right.
                                                                                        For b As Integer = 0 To a2.Length - 1
                                                                                            If a2.Substring(b, 1) >= "a" And a2.Substring(b, 1) <= "z" Then
                                                                                                g.DrawString(a2.Substring(b, 1), fonttype3, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If a2.Substring(b, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    If a2.Substring(b, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 8)
                                                                                                        ch = True
                                                                                                        g.DrawLine(pen1b, xx + sd + 15 + h + msd2 + 15 * (b + 1), 25 + yy - 9, xx + sd + 15 + h + msd2 + 15 * (b + 1) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If a2.Substring(b, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 8)
                                                                                                            ch = True
                                                                                                            g.DrawLine(pen1b, xx + sd + 15 + h + msd2 + 15 * (b + 1), 25 + yy - 9, xx + sd + 15 + h + msd2 + 15 * (b + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If ch = False Then
                                                                                                                g.DrawString(a2.Substring(b, 1), fonttype1, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(a2.Substring(b, 1), fonttype1, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Example "12/5": wd = 2×14+5 = 33. The bar runs
                                                                                        ' from 5 to 40 px past sd and sd advances 40 px,
                                                                                        ' both 6 px more when the numerator holds a root.
                                                                                        ' msd grows by 3.
                                                                                        wd = a.ToString.Length * 14 + 5

                                                                                        g.DrawLine(pen1b, xx + sd + 5, 25 + yy - 12, xx + sd + wd + 7 + iro2, 25 + yy - 12)

                                                                                        sd = sd + wd + 7 + 5 + iro2 - 5

                                                                                        msd += a.ToString.Length + 1

                                                                                    End If

                                                                                End If

                                                                            End If

                                                                        Else

                                                                            ' Any other character is drawn in fonttype1. Its
                                                                            ' width comes from its Shift_JIS byte count: one
                                                                            ' byte advances 14 px and 1 unit, two bytes advance
                                                                            ' 28 px and 2 units. "°" counts 2 units but advances
                                                                            ' only 12 px.
                                                                            g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + sd, yy)
                                                                            ' A character whose Length equals its Shift_JIS byte
                                                                            ' count is half-width. "A" advances 14 px and one
                                                                            ' unit. "あ" has Length 1 but two bytes, so it
                                                                            ' advances 28 px and two units. Half-width "ｱ" is
                                                                            ' one byte and is treated like "A".
                                                                            If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                sd += 14
                                                                                msd += 1
                                                                            Else
                                                                                If Strings.Left(st, 1) = "°" Then
                                                                                    sd += 12
                                                                                Else
                                                                                    sd += 28
                                                                                End If
                                                                                msd += 2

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

            ' Wrap rule, tested after each character is drawn. A new line starts after su×2
            ' half-width units or once sd passes 27×su px. With su=20 that is 40 units or 540 px;
            ' with su=18 it is 36 units or 486 px.
            If msd >= su * 2 Or sd > 27 * su Then
                ' Mid is 1-based and the current character is still first in st, so this looks at
                ' the next character. Closing punctuation is drawn at the end of the current line
                ' instead of starting the new one. The current character is removed here, and the
                ' Remove at the bottom drops the punctuation. The appended space replaces the
                ' extra character consumed, so the pass count still fits.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    ' The pulled-up mark is drawn at the current sd, right after the last
                    ' character. sd is not advanced for it, because it is reset to 0 a few lines
                    ' below.
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + sd, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                lastsd = sd
                ' Example with su = 20 and full-width text: after the 19th character msd is 38 and
                ' sd 532, so no wrap yet. After the 20th, msd reaches 40 and sd 560, so each such
                ' line holds 20 characters.
                msd = 0
                ' The next line starts 40 px lower and back at xx.
                yy = yy + s
                sd = 0
            End If

            ' Drops the character handled in this pass. The markup branches leave their closing
            ' marker at the front of st so that this Remove discards it.
            st = st.Remove(0, 1)

        Next
        ' Only the per-call scratch bitmap is released here. g and img belong to the form and stay
        ' open for later calls.
        g1.Dispose()
        img1.Dispose()
    End Sub

    ''' <summary>
    ''' Same markup and flow as gyou2 at a smaller scale: 16 px bold fonts and a 30 px line pitch,
    ''' with spacing taken from s2t–s9t. It also accepts "¡" for a small 4. The wrap test and the
    ''' handling of the pass count and punctuation are the same as in gyou2.
    ''' </summary>
    Public Sub gyou3(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim iro1, iro2, iro3, s, i, h, sd, msd, lastsd, idx, wd, pmx, msd2 As Integer
        Dim a, a2, s1, s2 As String
        Dim img1 As New Bitmap(50, 100)
        Dim g1 As Graphics = Graphics.FromImage(img1)
        Dim ch As Boolean
        Dim iro4, iro5, s2t, s3t, s4t, s5t, s6t, s7t, s8t, s9t As Integer
        Dim fntmblt, fntaenorht, fntsmlt As Font

        ' gyou3 takes its fonts from the fixed bold 16 pt set rather than fonttype1–3. It draws
        ' the same way whichever set Form21 selects and does not need Form22_Load to have run
        ' first.
        fntmblt = fntgb
        fntaenorht = fntgeb
        fntsmlt = fnttb
        ' s2t: m and w width. s3t: letter width and denominator pitch. s4t: half-width advance.
        ' s5t: full-width advance. s6t: letter drop. s7t: "@" run width per character. s8t:
        ' small-digit width. s9t: "(" advance.
        s2t = 16
        s3t = 12
        s4t = 10
        s5t = 20
        s6t = 6
        s7t = 12
        s8t = 8
        s9t = 7

        ch = False
        ' Line pitch here is 30 px, against 40 in gyou2.
        s = 30
        ' Text is still drawn 12 px below the given yy, the same offset as gyou2, even though the
        ' font is smaller.
        yy = 12 + yy
        sd = 0
        msd = 0

        ' As in gyou2, the pass count is fixed here and the markup branches pad st to match.
        For st_len As Integer = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                ch = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    ch = False
                Else
                    ' Letters are drawn at yy - 6 + 6 = yy, level with the body text, rather than
                    ' raised 4 px as in gyou2. They advance 12 px, or 16 px for m and w.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, st_len) < "{" Then
                        g.DrawString(Strings.Left(st, 1), fntaenorht, Brushes.Black, xx + sd, yy - 6 + s6t)

                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            sd += s2t
                        Else
                            sd += s3t
                        End If
                        msd += 1
                    Else
                        If Strings.Left(st, 1) = "~" Then
                            g.DrawString("3", fntsmlt, Brushes.Black, xx + sd + 3, yy)
                            sd += s8t
                            msd += 1
                        Else
                            If Strings.Left(st, 1) = "¡" Then
                                ' The small 4 shares the 8 px advance of the other unraised small
                                ' digits here.
                                g.DrawString("4", fntsmlt, Brushes.Black, xx + sd + 3, yy)
                                sd += s8t
                                msd += 1
                            Else
                                If Strings.Left(st, 1) = "Í" Then
                                    g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g1.DrawString("(", fntmblt, Brushes.Black, -7, 0)
                                    ' Brackets are stretched to 50×210 px here, 10 px taller than
                                    ' in gyou2, and each one blanks a box of that size at the pen.
                                    g.DrawImage(img1, xx + sd + 5, yy - 12, 50, 210)
                                    sd += s9t
                                    msd += 1
                                Else
                                    If Strings.Left(st, 1) = "Ì" Then
                                        g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g1.DrawString(")", fntmblt, Brushes.Black, -4, 0)
                                        g.DrawImage(img1, xx + sd + 3, yy - 12, 50, 210)
                                        ' The closing bracket advances 10 - 5 + 3 = 8 px and the
                                        ' opening one s9t = 7 px, both one unit.
                                        sd += s4t - 5 + 3
                                        msd += 1
                                    Else
                                        If Strings.Left(st, 1) = "Ú" Then
                                            g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g1.DrawString("{", fntmblt, Brushes.Black, -7, 0)
                                            g.DrawImage(img1, xx + sd + 5, yy - 12, 50, 210)
                                            sd += s9t
                                            msd += 1
                                        Else
                                            If Strings.Left(st, 1) = "Ù" Then
                                                g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                                g1.DrawString("}", fntmblt, Brushes.Black, -4, 0)
                                                g.DrawImage(img1, xx + sd + 3, yy - 12, 50, 210)
                                                sd += s4t - 5 + 3
                                                msd += 1
                                            Else
                                                If Strings.Left(st, 1) = "&" Then
                                                    ' Root at this scale: the text starts 12 px after
                                                    ' the sign and the bar spans 13 px per character.
                                                    ' For "&3&", sd advances 13+17 = 30 px.
                                                    st = st.Remove(0, 1) & "   "
                                                    idx = st.IndexOf("&")
                                                    s1 = Strings.Left(st, idx)
                                                    s2 = ""
                                                    For w As Integer = 1 To s1.Length + 2
                                                        s2 &= " "
                                                    Next
                                                    st = st.Remove(0, idx) & s2
                                                    g.DrawString("√", fntmblt, Brushes.Black, xx + sd + 3, yy - 1)
                                                    g.DrawString(s1, fntmblt, Brushes.Black, xx + sd + 3 + 12, yy + 1)
                                                    sd = sd + s1.Length * 13 + 17
                                                    msd += s1.Length + 1
                                                    ' Example "&3&" from sd = 0: the sign is at xx + 3,
                                                    ' yy - 1 and the 3 at xx + 15, yy + 1. sd becomes 30
                                                    ' and the overline runs from xx + 17 to xx + 30 at
                                                    ' yy.
                                                    g.DrawLine(pen1b, xx + sd - s1.Length * 13, yy + 0, xx + sd, yy + 0)
                                                Else
                                                    If Strings.Left(st, 1) = "@" Then
                                                        st = st.Remove(0, 1) & "   "
                                                        idx = st.IndexOf("@")
                                                        s1 = Strings.Left(st, idx)
                                                        s2 = ""
                                                        For w As Integer = 1 To s1.Length + 2
                                                            s2 &= " "
                                                        Next
                                                        st = st.Remove(0, idx) & s2
                                                        g.DrawString(s1, fntmblt, Brushes.Black, xx + sd + 3, yy)
                                                        ' A "@" run costs s7t = 12 px and one unit per
                                                        ' character at this scale.
                                                        sd = sd + s1.Length * s7t
                                                        msd += s1.Length
                                                    Else
                                                        If Strings.Left(st, 1) = "¢" Then
                                                            st = st.Remove(0, 1) & "   "
                                                            idx = st.IndexOf("¢")
                                                            s1 = Strings.Left(st, idx)
                                                            s2 = ""
                                                            For w As Integer = 1 To s1.Length + 2
                                                                s2 &= " "
                                                            Next
                                                            st = st.Remove(0, idx) & s2
                                                            g.DrawString(s1, fntmblt, Brushes.Black, xx + sd + 3, yy)
                                                            ' The "¢" run keeps gyou2's 16 px per character and
                                                            ' the same 24×10 arc geometry, while the "@" run
                                                            ' above uses 12 px.
                                                            sd = sd + s1.Length * 16
                                                            msd += s1.Length
                                                            g.DrawArc(pen1b, xx + sd - s1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                        Else
                                                            If Strings.Left(st, 1) = "Æ" Then
                                                                g.DrawString("+", fntmblt, Brushes.Black, xx + sd + 3, yy - 2)
                                                                g.DrawString("-", fntmblt, Brushes.Black, xx + sd + 3, yy + 8)
                                                                ' Plus-minus keeps gyou2's offsets and its 17 px
                                                                ' advance at this scale.
                                                                sd += 17
                                                                msd += 1
                                                            Else
                                                                If Strings.Left(st, 1) = "^" Then
                                                                    g.DrawString("2", fntsmlt, Brushes.Black, xx + sd + 3, yy)
                                                                    sd += s8t
                                                                    msd += 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ò" Then
                                                                        ' Raised small digits keep gyou2's 12 px advance,
                                                                        ' while "^", "~" and "¡" advance s8t = 8 px.
                                                                        g.DrawString("2", fntsmlt, Brushes.Black, xx + sd + 3, yy - 12)
                                                                        sd += 12
                                                                        msd += 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "Ó" Then
                                                                            g.DrawString("3", fntsmlt, Brushes.Black, xx + sd + 3, yy - 12)
                                                                            sd += 12
                                                                            msd += 1
                                                                        Else
                                                                            If Strings.Left(st, 1) = "#" Then
                                                                                ' Same fraction parsing and padding as gyou2. A
                                                                                ' missing "/" or closing "#" throws in the same way.
                                                                                st = st.Remove(0, 1) & "  "
                                                                                idx = st.IndexOf("/")
                                                                                a = Strings.Left(st, idx)
                                                                                st = st.Remove(0, idx + 1) & "                   " & "　  "
                                                                                idx = st.IndexOf("#")
                                                                                a2 = Strings.Left(st, idx)
                                                                                st = st.Remove(0, idx) & "                    " & "　 "

                                                                                sd += 2
                                                                                If a = "0" Then
                                                                                    g.DrawString("0", fntmblt, Brushes.Black, xx + sd, yy)
                                                                                    ' A zero numerator costs 2 + 12 px and one unit
                                                                                    ' here.
                                                                                    sd += s3t
                                                                                    msd += 1
                                                                                Else

                                                                                    If a2 = "1" Then

                                                                                        ' A denominator of "1" prints the numerator inline
                                                                                        ' at s3t = 12 px per character, so "#12/1#" costs 2
                                                                                        ' + 24 px.
                                                                                        g.DrawString(a, fntmblt, Brushes.Black, xx + sd, yy)

                                                                                        sd += a.Length * s3t
                                                                                        msd += a.ToString.Length

                                                                                    Else
                                                                                        If a.ToString.Length < a2.ToString.Length Then

                                                                                            ' h is 7 px per extra denominator character, the
                                                                                            ' same as in gyou2.
                                                                                            h = (a2.ToString.Length - a.ToString.Length) * 7
                                                                                            i = xx + sd + 5
                                                                                            iro2 = 0
                                                                                            iro1 = 0
                                                                                            iro3 = 0
                                                                                            msd2 = 0
                                                                                            pmx = 0
                                                                                            For c As Integer = 0 To a.Length - 1

                                                                                                If a.Substring(c, 1) = "√" Then

                                                                                                    g.DrawString("√", fntmblt, Brushes.Black, i + h, yy - 12)
                                                                                                    iro1 = i + s3t + 5
                                                                                                    ' A root sign in the numerator advances s3t + 2 = 14
                                                                                                    ' px here, against 17 px in gyou2.
                                                                                                    i = i + s3t + 2
                                                                                                    iro2 = 6
                                                                                                    msd2 = 2
                                                                                                    iro4 = i
                                                                                                    iro5 = a.Length - a.IndexOf("√")

                                                                                                Else
                                                                                                    If a.Substring(c, 1) = "Æ" Then

                                                                                                        ' "Æ" in a numerator puts its plus at yy - 10, 4 px
                                                                                                        ' lower than gyou2's yy - 14, and advances s4t = 10
                                                                                                        ' px.
                                                                                                        g.DrawString("+", fntmblt, Brushes.Black, i + h, yy - s4t)
                                                                                                        g.DrawString("-", fntmblt, Brushes.Black, i + h, yy - 4)
                                                                                                        i = i + s4t
                                                                                                    Else
                                                                                                        If a.Substring(c, 1) = "^" Then

                                                                                                            g.DrawString("2", fntsmlt, Brushes.Black, i + h + 4, yy - 12)
                                                                                                            i = i + 10
                                                                                                        Else

                                                                                                            If a.Substring(c, 1) >= "a" And a.Substring(c, 1) <= "z" Then

                                                                                                                g.DrawString(a.Substring(c, 1), fntaenorht, Brushes.Black, i + h, yy - 12 - 5 + s6t)
                                                                                                            Else

                                                                                                                g.DrawString(a.Substring(c, 1), fntmblt, Brushes.Black, i + h, yy - 12)
                                                                                                            End If
                                                                                                            ' Plain numerator characters advance s4t = 10 px,
                                                                                                            ' while the denominator below steps s3t = 12 px per
                                                                                                            ' character.
                                                                                                            i = i + s4t
                                                                                                        End If
                                                                                                    End If

                                                                                                End If
                                                                                                If iro2 = 6 Then
                                                                                                    If a.Substring(c, 1) = "+" Or a.Substring(c, 1) = "-" Then
                                                                                                        pmx = i + 5 - s4t
                                                                                                    End If

                                                                                                End If
                                                                                            Next
                                                                                            If a.IndexOf("√") >= 0 Then
                                                                                                ' The overline lies at yy - 13 and runs s3t × iro5 -
                                                                                                ' 7 px from where the glyph after the root is drawn.
                                                                                                ' For "√3" that is 12 × 2 - 7 = 17 px.
                                                                                                g.DrawLine(pen1b, iro4 + h, yy - 13, iro4 + h + s3t * iro5 - 7, yy - 13)
                                                                                            End If
                                                                                            For e As Integer = 0 To a2.Length - 1

                                                                                                If a2.Substring(e, 1) >= "a" And a2.Substring(e, 1) <= "z" Then
                                                                                                    ' Lowercase denominator letters here sit at yy + 12,
                                                                                                    ' 1 px above the plain denominator characters.
                                                                                                    g.DrawString(a2.Substring(e, 1), fntaenorht, Brushes.Black, xx + sd + 5 + s3t * e, 23 + yy - 12 - 5 + s6t)
                                                                                                Else
                                                                                                    If a2.Substring(e, 1) = "^" Then
                                                                                                        ' The small 2 in a denominator sits at yy + 13,
                                                                                                        ' level with the plain denominator characters at
                                                                                                        ' this scale.
                                                                                                        g.DrawString("2", fntsmlt, Brushes.Black, xx + sd + 5 + s3t * e, 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        If a2.Substring(e, 1) = "ß" Then
                                                                                                            g.DrawString("√", fntmblt, Brushes.Black, xx + sd + 5 + s3t * e, 23 + yy - 8)
                                                                                                            ch = True
                                                                                                            ' The bar starts s3t × (e + 2) px past sd. For e = 0
                                                                                                            ' the sign is at xx + sd + 5 and the 10 px bar runs
                                                                                                            ' from xx + sd + 24 to xx + sd + 34.
                                                                                                            g.DrawLine(pen1b, xx + sd + s3t + s3t * (e + 1), 25 + yy - 9, xx + sd + s3t + s3t * (e + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If a2.Substring(e, 1) = "á" Then
                                                                                                                g.DrawString("√", fntmblt, Brushes.Black, xx + sd + 5 + s3t * e, 23 + yy - 8)
                                                                                                                ch = True
                                                                                                                g.DrawLine(pen1b, xx + sd + s3t + s3t * (e + 1), 25 + yy - 9, xx + sd + s3t + s3t * (e + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If ch = False Then
                                                                                                                    ' Plain denominator characters sit at yy + 13 here,
                                                                                                                    ' 2 px lower than in gyou2, or at yy + 15 while ch
                                                                                                                    ' is set.
                                                                                                                    g.DrawString(a2.Substring(e, 1), fntmblt, Brushes.Black, xx + sd + 5 + s3t * e, 23 + yy - 10)
                                                                                                                Else
                                                                                                                    g.DrawString(a2.Substring(e, 1), fntmblt, Brushes.Black, xx + sd + 5 + s3t * e, 23 + yy - 8)
                                                                                                                End If

                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If

                                                                                            Next
                                                                                            ' Example "1/12": wd = 2×9+5 = 23. The bar runs from
                                                                                            ' 5 to 36 px past sd and sd advances 35 px.
                                                                                            wd = a2.ToString.Length * 9 + 5

                                                                                            ' The bar is 4 px higher here than in gyou2 (yy+9
                                                                                            ' instead of yy+13).
                                                                                            g.DrawLine(pen1b, xx + sd + 5, 25 + yy - 16, xx + sd + wd + 13, 25 + yy - 16)

                                                                                            sd = sd + wd + 7 + 5
                                                                                            msd += a2.ToString.Length + 1
                                                                                        Else
                                                                                            ' h is 3 px per extra numerator character here,
                                                                                            ' against 7 in the case above.
                                                                                            h = (a.ToString.Length - a2.ToString.Length) * 3
                                                                                            i = xx + sd + 5
                                                                                            iro2 = 0
                                                                                            iro1 = 0
                                                                                            iro3 = 0
                                                                                            msd2 = 0
                                                                                            pmx = 0
                                                                                            For c As Integer = 0 To a.Length - 1
                                                                                                If a.Substring(c, 1) = "√" Then

                                                                                                    ' In this branch the root sign is drawn at yy - 14,
                                                                                                    ' 2 px above the other numerator glyphs.
                                                                                                    g.DrawString("√", fntmblt, Brushes.Black, i, yy - 14)
                                                                                                    iro1 = i + s3t + 5
                                                                                                    i = i + s3t + 2
                                                                                                    iro2 = 6
                                                                                                    msd2 = 2
                                                                                                Else
                                                                                                    If a.Substring(c, 1) = "Æ" Then

                                                                                                        g.DrawString("+", fntmblt, Brushes.Black, i, yy - s4t)
                                                                                                        g.DrawString("-", fntmblt, Brushes.Black, i, yy - 4)
                                                                                                        i = i + s4t
                                                                                                    Else
                                                                                                        If a.Substring(c, 1) = "^" Then
                                                                                                            g.DrawString("2", fntsmlt, Brushes.Black, i + 4, yy - 12)
                                                                                                            i = i + 10
                                                                                                        Else

                                                                                                            If a.Substring(c, 1) >= "a" And a.Substring(c, 1) <= "z" Then

                                                                                                                g.DrawString(a.Substring(c, 1), fntaenorht, Brushes.Black, i, yy - 12 - 5 + s6t)

                                                                                                            Else

                                                                                                                g.DrawString(a.Substring(c, 1), fntmblt, Brushes.Black, i, yy - 12)

                                                                                                            End If

                                                                                                            i = i + s4t
                                                                                                        End If

                                                                                                    End If
                                                                                                End If
                                                                                                If iro2 = 6 Then
                                                                                                    If a.Substring(c, 1) = "+" Or a.Substring(c, 1) = "-" Then
                                                                                                        pmx = i + 5 - s4t
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            If iro2 = 6 Then
                                                                                                iro3 = i + 5

                                                                                                If iro3 > pmx And pmx > 0 Then
                                                                                                    g.DrawLine(pen1b, iro1, yy - 13, pmx, yy - 13)
                                                                                                Else
                                                                                                    ' Example "#√3/2#" with i0 = xx + sd + 5: the 3 is
                                                                                                    ' drawn at i0 + 14 and i ends at i0 + 24. The bar
                                                                                                    ' therefore runs from i0 + 17 to i0 + 29 at yy - 13.
                                                                                                    g.DrawLine(pen1b, iro1, yy - 13, iro3, yy - 13)
                                                                                                End If
                                                                                            End If
                                                                                            ' Example "#12/5#": h = (2 - 1) × 3 = 3 and msd2 =
                                                                                            ' 0, so the 5 is drawn at xx + sd + 8.
                                                                                            For b As Integer = 0 To a2.Length - 1
                                                                                                If a2.Substring(b, 1) >= "a" And a2.Substring(b, 1) <= "z" Then
                                                                                                    g.DrawString(a2.Substring(b, 1), fntaenorht, Brushes.Black, xx + sd + 5 + h + msd2 + s3t * b, 23 + yy - 12 - 5 + s6t)
                                                                                                Else
                                                                                                    If a2.Substring(b, 1) = "^" Then
                                                                                                        g.DrawString("2", fntsmlt, Brushes.Black, xx + sd + 5 + h + msd2 + s3t * b, 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        If a2.Substring(b, 1) = "ß" Then
                                                                                                            g.DrawString("√", fntmblt, Brushes.Black, xx + sd + 5 + h + msd2 + s3t * b, 23 + yy - 8)
                                                                                                            ch = True
                                                                                                            g.DrawLine(pen1b, xx + sd + s3t + h + msd2 + s3t * (b + 1), 25 + yy - 9, xx + sd + s3t + h + msd2 + s3t * (b + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If a2.Substring(b, 1) = "á" Then
                                                                                                                g.DrawString("√", fntmblt, Brushes.Black, xx + sd + 5 + h + msd2 + s3t * b, 23 + yy - 8)
                                                                                                                ch = True
                                                                                                                g.DrawLine(pen1b, xx + sd + s3t + h + msd2 + s3t * (b + 1), 25 + yy - 9, xx + sd + s3t + h + msd2 + s3t * (b + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If ch = False Then
                                                                                                                    g.DrawString(a2.Substring(b, 1), fntmblt, Brushes.Black, xx + sd + 5 + h + msd2 + s3t * b, 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(a2.Substring(b, 1), fntmblt, Brushes.Black, xx + sd + 5 + h + msd2 + s3t * b, 23 + yy - 8)
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next

                                                                                            ' Example "12/5": wd = 2×10+5 = 25. The bar runs
                                                                                            ' from 5 to 32 px past sd, plus 6 with a root, and
                                                                                            ' sd advances the same amount.
                                                                                            wd = a.ToString.Length * s4t + 5

                                                                                            g.DrawLine(pen1b, xx + sd + 5, 25 + yy - 16, xx + sd + wd + 7 + iro2, 25 + yy - 16)

                                                                                            sd = sd + wd + 7 + 5 + iro2 - 5

                                                                                            msd += a.ToString.Length + 1

                                                                                        End If

                                                                                    End If

                                                                                End If

                                                                            Else

                                                                                g.DrawString(Strings.Left(st, 1), fntmblt, Brushes.Black, xx + sd, yy)
                                                                                ' Half-width characters advance 10 px and full-width
                                                                                ' ones 20 px. With su = 20, 20 full-width characters
                                                                                ' reach msd 40 at only 400 px, so full-width lines
                                                                                ' wrap on the unit count and never on the 540 px
                                                                                ' limit.
                                                                                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                    sd += s4t
                                                                                    msd += 1
                                                                                Else
                                                                                    If Strings.Left(st, 1) = "°" Then
                                                                                        sd += 12
                                                                                    Else
                                                                                        sd += s5t
                                                                                    End If
                                                                                    msd += 2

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

            ' Same wrap rule as gyou2: su×2 units or more than 27×su px.
            If msd >= su * 2 Or sd > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    ' The pulled-up punctuation mark is drawn in the same bold 16 pt face as the
                    ' rest of the line.
                    g.DrawString(Mid(st, 2, 1), fntmblt, Brushes.Black, xx + sd, yy)

                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                lastsd = sd
                msd = 0
                ' Each wrap moves down 30 px. The tops of the first and third lines of a text are
                ' therefore 60 px apart.
                yy = yy + s
                sd = 0
            End If

            st = st.Remove(0, 1)

        Next
        g1.Dispose()
        img1.Dispose()
    End Sub

    ''' <summary>
    ''' Same as gyou2 but draws onto g3 (img3, 300×600). It has no "Þ" or "Ý" switch and no "ß" or
    ''' "á" in denominators, so its denominators always sit at the same height.
    ''' </summary>
    Public Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim iro1, iro2, iro3, s, i, h, sd, msd, lastsd, idx, wd, pmx, msd2 As Integer
        Dim a, a2, s1, s2 As String
        ' Brackets go through this scratch bitmap onto g3 exactly as in gyou2, so each one blanks
        ' a 50×200 box on img3.
        Dim img1 As New Bitmap(50, 100)
        Dim g1 As Graphics = Graphics.FromImage(img1)


        s = 40
        yy = 12 + yy
        sd = 0
        msd = 0

        ' As in gyou2, the pass count is fixed and the markup branches pad st.
        For st_len As Integer = 1 To st.Length
            ' The lowercase test is a plain a-to-z range on the first character. Letters are drawn
            ' and advance exactly as in gyou2, only onto g3.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + sd, yy - 6 + 2)

                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    sd += 22
                Else
                    sd += 15
                End If
                msd += 1
            Else
                If Strings.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + sd + 3, yy)
                    sd += 12
                    msd += 1
                Else
                    If Strings.Left(st, 1) = "Í" Then
                        g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                        g1.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                        g3.DrawImage(img1, xx + sd + 5, yy - 12, 50, 200)
                        sd += 11
                        msd += 1
                    Else
                        If Strings.Left(st, 1) = "Ì" Then
                            g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g1.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                            g3.DrawImage(img1, xx + sd + 3, yy - 12, 50, 200)
                            sd += 14 - 5 + 3
                            msd += 1
                        Else
                            If Strings.Left(st, 1) = "Ú" Then
                                g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g1.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                g3.DrawImage(img1, xx + sd + 5, yy - 12, 50, 200)
                                sd += 11
                                msd += 1
                            Else
                                If Strings.Left(st, 1) = "Ù" Then
                                    g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g1.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                    g3.DrawImage(img1, xx + sd + 3, yy - 12, 50, 200)
                                    sd += 14 - 5 + 3
                                    msd += 1
                                Else
                                    If Strings.Left(st, 1) = "&" Then
                                        st = st.Remove(0, 1) & "   "
                                        idx = st.IndexOf("&")
                                        s1 = Strings.Left(st, idx)
                                        s2 = ""
                                        For w As Integer = 1 To s1.Length + 2
                                            s2 &= " "
                                        Next
                                        st = st.Remove(0, idx) & s2
                                        g3.DrawString("√", fonttype1, Brushes.Black, xx + sd + 3, yy)
                                        g3.DrawString(s1, fonttype1, Brushes.Black, xx + sd + 3 + 19, yy)
                                        ' Root spacing matches gyou2: "&12&" advances 56 px and
                                        ' three units, and its overline covers the last 32 px.
                                        sd = sd + s1.Length * 16 + 24
                                        msd += s1.Length + 1
                                        g3.DrawLine(pen1b, xx + sd - s1.Length * 16, yy + 1, xx + sd, yy + 1)
                                    Else
                                        If Strings.Left(st, 1) = "@" Then
                                            st = st.Remove(0, 1) & "   "
                                            idx = st.IndexOf("@")
                                            s1 = Strings.Left(st, idx)
                                            s2 = ""
                                            For w As Integer = 1 To s1.Length + 2
                                                s2 &= " "
                                            Next
                                            st = st.Remove(0, idx) & s2
                                            g3.DrawString(s1, fonttype1, Brushes.Black, xx + sd + 3, yy)
                                            ' A "@" run costs 16 px and one unit per character, as
                                            ' in gyou2.
                                            sd = sd + s1.Length * 16
                                            msd += s1.Length
                                        Else
                                            If Strings.Left(st, 1) = "¢" Then
                                                st = st.Remove(0, 1) & "   "
                                                idx = st.IndexOf("¢")
                                                s1 = Strings.Left(st, idx)
                                                s2 = ""
                                                For w As Integer = 1 To s1.Length + 2
                                                    s2 &= " "
                                                Next
                                                st = st.Remove(0, idx) & s2
                                                g3.DrawString(s1, fonttype1, Brushes.Black, xx + sd + 3, yy)
                                                sd = sd + s1.Length * 16
                                                msd += s1.Length
                                                g3.DrawArc(pen1b, xx + sd - s1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                            Else
                                                If Strings.Left(st, 1) = "Æ" Then
                                                    g3.DrawString("+", fonttype1, Brushes.Black, xx + sd + 3, yy - 2)
                                                    g3.DrawString("-", fonttype1, Brushes.Black, xx + sd + 3, yy + 8)
                                                    sd += 17
                                                    msd += 1
                                                Else
                                                    If Strings.Left(st, 1) = "^" Then
                                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + sd + 3, yy)
                                                        sd += 12
                                                        msd += 1
                                                    Else
                                                        If Strings.Left(st, 1) = "Ò" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + sd + 3, yy - 12)
                                                            sd += 12
                                                            msd += 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ó" Then
                                                                g3.DrawString("3", fonttype2, Brushes.Black, xx + sd + 3, yy - 12)
                                                                sd += 12
                                                                msd += 1
                                                            Else
                                                                If Strings.Left(st, 1) = "#" Then
                                                                    ' Same fraction parsing and padding as gyou2. A
                                                                    ' missing "/" or closing "#" throws.
                                                                    st = st.Remove(0, 1) & "  "
                                                                    idx = st.IndexOf("/")
                                                                    a = Strings.Left(st, idx)
                                                                    st = st.Remove(0, idx + 1) & "                   " & "　  "
                                                                    idx = st.IndexOf("#")
                                                                    a2 = Strings.Left(st, idx)
                                                                    st = st.Remove(0, idx) & "                    " & "　 "

                                                                    sd += 2
                                                                    If a = "0" Then
                                                                        g3.DrawString("0", fonttype1, Brushes.Black, xx + sd, yy)
                                                                        sd += 15
                                                                        msd += 1
                                                                    Else

                                                                        If a2 = "1" Then

                                                                            g3.DrawString(a, fonttype1, Brushes.Black, xx + sd, yy)

                                                                            sd += a.Length * 15
                                                                            msd += a.ToString.Length

                                                                        Else
                                                                            If a.ToString.Length < a2.ToString.Length Then

                                                                                ' h shifts the numerator by 7 px per extra
                                                                                ' denominator character, as in gyou2.
                                                                                h = (a2.ToString.Length - a.ToString.Length) * 7
                                                                                i = xx + sd + 5
                                                                                iro2 = 0
                                                                                iro1 = 0
                                                                                iro3 = 0
                                                                                msd2 = 0
                                                                                pmx = 0
                                                                                For c As Integer = 0 To a.Length - 1

                                                                                    If a.Substring(c, 1) = "√" Then

                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, i + h, yy - 12)
                                                                                        iro1 = i + 15 + 5
                                                                                        i = i + 15 + 2
                                                                                        iro2 = 6
                                                                                        msd2 = 2
                                                                                    Else
                                                                                        If a.Substring(c, 1) = "Æ" Then

                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, i + h, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, i + h, yy - 4)
                                                                                            i = i + 14
                                                                                        Else
                                                                                            If a.Substring(c, 1) = "^" Then

                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, i + h + 4, yy - 12)
                                                                                                i = i + 10
                                                                                            Else

                                                                                                If a.Substring(c, 1) >= "a" And a.Substring(c, 1) <= "z" Then

                                                                                                    g3.DrawString(a.Substring(c, 1), fonttype3, Brushes.Black, i + h, yy - 12 - 5 + 2)
                                                                                                Else

                                                                                                    g3.DrawString(a.Substring(c, 1), fonttype1, Brushes.Black, i + h, yy - 12)
                                                                                                End If
                                                                                                i = i + 14
                                                                                            End If
                                                                                        End If

                                                                                    End If
                                                                                    If iro2 = 6 Then
                                                                                        If a.Substring(c, 1) = "+" Or a.Substring(c, 1) = "-" Then
                                                                                            pmx = i + 5 - 14
                                                                                        End If

                                                                                    End If
                                                                                Next
                                                                                ' In this branch gyou23 draws the numerator root's
                                                                                ' overline from iro1 + h to pmx + h or iro3 + h,
                                                                                ' moving it by h along with the numerator. For
                                                                                ' "#√3/123#" with i0 = xx + sd + 5, h = 7, the 3 is
                                                                                ' drawn at i0 + 24 and the bar runs from i0 + 27 to
                                                                                ' i0 + 43.
                                                                                If iro2 = 6 Then
                                                                                    iro3 = i + 5
                                                                                    If iro3 > pmx And pmx > 0 Then
                                                                                        g3.DrawLine(pen1b, iro1 + h, yy - 11, pmx + h, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, iro1 + h, yy - 11, iro3 + h, yy - 11)
                                                                                    End If
                                                                                End If
                                                                                For e As Integer = 0 To a2.Length - 1

                                                                                    If a2.Substring(e, 1) >= "a" And a2.Substring(e, 1) <= "z" Then
                                                                                        g3.DrawString(a2.Substring(e, 1), fonttype3, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If a2.Substring(e, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 12 + 2)
                                                                                        Else

                                                                                            ' Every plain denominator character here sits at yy
                                                                                            ' + 11.
                                                                                            g3.DrawString(a2.Substring(e, 1), fonttype1, Brushes.Black, xx + sd + 5 + 15 * e, 23 + yy - 12)

                                                                                        End If
                                                                                    End If


                                                                                Next
                                                                                ' Bar and advance match gyou2: for "#1/12#", wd = 31
                                                                                ' and sd grows by 43 px.
                                                                                wd = a2.ToString.Length * 13 + 5

                                                                                g3.DrawLine(pen1b, xx + sd + 5, 25 + yy - 12, xx + sd + wd + 13, 25 + yy - 12)

                                                                                sd = sd + wd + 7 + 5
                                                                                msd += a2.ToString.Length + 1
                                                                            Else
                                                                                h = (a.ToString.Length - a2.ToString.Length) * 7
                                                                                i = xx + sd + 5
                                                                                iro2 = 0
                                                                                iro1 = 0
                                                                                iro3 = 0
                                                                                msd2 = 0
                                                                                pmx = 0
                                                                                For c As Integer = 0 To a.Length - 1
                                                                                    If a.Substring(c, 1) = "√" Then

                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, i, yy - 12)
                                                                                        iro1 = i + 15 + 5
                                                                                        i = i + 15 + 2
                                                                                        iro2 = 6
                                                                                        msd2 = 2
                                                                                    Else
                                                                                        If a.Substring(c, 1) = "Æ" Then

                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, i, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, i, yy - 4)
                                                                                            i = i + 14
                                                                                        Else
                                                                                            If a.Substring(c, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, i + 4, yy - 12)
                                                                                                i = i + 10
                                                                                            Else

                                                                                                If a.Substring(c, 1) >= "a" And a.Substring(c, 1) <= "z" Then

                                                                                                    g3.DrawString(a.Substring(c, 1), fonttype3, Brushes.Black, i, yy - 12 - 5 + 2)

                                                                                                Else

                                                                                                    g3.DrawString(a.Substring(c, 1), fonttype1, Brushes.Black, i, yy - 12)

                                                                                                End If

                                                                                                i = i + 14
                                                                                            End If

                                                                                        End If
                                                                                    End If
                                                                                    If iro2 = 6 Then
                                                                                        If a.Substring(c, 1) = "+" Or a.Substring(c, 1) = "-" Then
                                                                                            pmx = i + 5 - 14
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                If iro2 = 6 Then
                                                                                    iro3 = i + 5

                                                                                    If iro3 > pmx And pmx > 0 Then
                                                                                        g3.DrawLine(pen1b, iro1, yy - 11, pmx, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, iro1, yy - 11, iro3, yy - 11)
                                                                                    End If
                                                                                End If
                                                                                For b As Integer = 0 To a2.Length - 1
                                                                                    If a2.Substring(b, 1) >= "a" And a2.Substring(b, 1) <= "z" Then
                                                                                        g3.DrawString(a2.Substring(b, 1), fonttype3, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If a2.Substring(b, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            ' For "#√3/2#", msd2 = 2 and h = 7, so the
                                                                                            ' denominator's 2 is drawn at xx + sd + 14.
                                                                                            g3.DrawString(a2.Substring(b, 1), fonttype1, Brushes.Black, xx + sd + 5 + h + msd2 + 15 * b, 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' For "#12/5#", wd = 33, the bar ends at xx + sd +
                                                                                ' 40 and sd grows by 40 px. Both grow 6 px more when
                                                                                ' the numerator holds a root.
                                                                                wd = a.ToString.Length * 14 + 5

                                                                                g3.DrawLine(pen1b, xx + sd + 5, 25 + yy - 12, xx + sd + wd + 7 + iro2, 25 + yy - 12)

                                                                                sd = sd + wd + 7 + 5 + iro2 - 5

                                                                                msd += a.ToString.Length + 1

                                                                            End If

                                                                        End If

                                                                    End If

                                                                Else

                                                                    ' Any other character is drawn in fonttype1 and
                                                                    ' advances 14 px or 28 px by its Shift_JIS byte
                                                                    ' count, with "°" at 12 px, the same as in gyou2.
                                                                    g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + sd, yy)
                                                                    If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                        sd += 14
                                                                        msd += 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "°" Then
                                                                            sd += 12
                                                                        Else
                                                                            sd += 28
                                                                        End If
                                                                        msd += 2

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

            ' Same wrap and punctuation handling as gyou2, drawn on g3.
            If msd >= su * 2 Or sd > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + sd, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                lastsd = sd
                msd = 0
                yy = yy + s
                sd = 0
            End If

            st = st.Remove(0, 1)

        Next
        g1.Dispose()
        img1.Dispose()
    End Sub


    ''' <summary>
    ''' Offers to copy the preview image.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles PictureBox1.MouseClick

        ' MouseClick fires for any mouse button, so every click on the preview asks before
        ' copying.
        Dim ret As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", _
            MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If ret = DialogResult.Yes Then
            With PictureBox1
                ' With no image set, nothing is copied.
                If Not (.Image Is Nothing) Then
                    ' True keeps the image on the clipboard after the program exits. What is
                    ' copied is the 610×908 preview, not the full sheet.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            ' This confirmation appears after every Yes, including when no image was set and
            ' nothing was copied.
            MessageBox.Show("クリックボードにコピーしました。")

        End If

    End Sub

    ''' <summary>
    ''' Builds the problem sheet from Form21's data: six problem panels on img, then the reduced
    ''' preview.
    ''' </summary>
    Private Sub Form22_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' xx and yy hold the top-left of the current panel on the sheet. Both gyou2 calls and the
        ' number are placed relative to it.
        Dim xx, yy As Integer

        ' Selects the bold or regular font set from Form21. This must happen before the first
        ' gyou2 call.
        If Form21.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        ' Only indices 1–100 are copied. mondai is declared up to 121, but entries 101–121 stay
        ' Nothing.
        For i As Integer = 1 To 100
            ' Form21 is read through its default instance, so these are the values that instance
            ' holds at the moment this form loads.
            moniti(i) = Form21.moniti(i)
            monkotas(i) = Form21.monkotas(i)
            za(i) = Form21.za(i)
        Next
        For i As Integer = 1 To 100
            ' mondai(1) to mondai(6) are passed to gyou2 below. Each must not be Nothing, because
            ' gyou2 reads its Length. An empty text draws nothing.
            mondai(i) = Form21.mondai(i)
        Next
        ' g1 is the same Graphics as g, so this text, gyou2 and gkakko all draw onto img.
        Dim g1 As Graphics = g

        ' A new Bitmap starts fully transparent. The white fill makes every area no call draws on
        ' come out white in the preview, on paper and on the clipboard.
        g1.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        monnum = Form21.monnum

        ' Panels form two columns (x 0 and 653) and three rows (y 0, 645 and 1290). Three rows of
        ' 645 px make up the 1935 px sheet height.
        For i As Integer = 1 To 6
            ' Example: i = 5 selects xx = 653 and yy = 645, so the fifth problem sits in the right
            ' column, middle row.
            Select Case i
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


            ' The problem number is converted to full-width digits, e.g. "１.". gyou2 shifts its
            ' own text down 12 px, so the +13 sets the number on about the same line as the text.
            g1.DrawString(StrConv(i.ToString(), VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + xx, moniti(i) + 13 + yy)
            ' With su = 20, lines wrap at 40 units or 540 px. Starting at xx+20, the text stays
            ' inside the 653 px panel apart from a trailing punctuation mark.
            gyou2(20 + xx, moniti(i) + yy, mondai(i), 20)
            ' The answer line is fixed at 590 px into the panel, whatever the length of the text
            ' above it.
            gyou2(100 + xx, 590 + yy, "答え．", 18)
        Next

        ' Divider between the two columns, 3 px left of where the right column starts.
        g1.DrawLine(pen1b, 650, 50, 650, 1910)

        ' Scales the 1300×1935 sheet into the 610×908 preview. Both axes shrink by about 2.13, so
        ' the proportions are kept. The PictureBox has the same size as canvas.
        gc.DrawImage(img, 0, 0, 610, 908)
        ' The image is assigned only after all drawing, so the first preview shown is already
        ' complete. This same canvas is what a click on the PictureBox copies to the clipboard.
        PictureBox1.Image = canvas

    End Sub
End Class
