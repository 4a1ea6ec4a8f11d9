''' <summary>
''' Builds a printable sheet of six problems taken from Form71. Load picks a bold or regular font
''' set and copies Form71's slot arrays. For each cell of a 2×3 grid it draws a full-width number,
''' an optional stretched brace and the problem's text blocks onto the 1300×1935 master bitmap img
''' through g. The text blocks go through gyou2 or gyou3, renderers that walk a marked-up string one
''' character at a time, turn marker characters into roots, fractions, superscripts and stretched
''' brackets, and wrap rows by pixel width and half-width count; gyou23 and kakko do the same kind
''' of drawing onto img3 through g3. Load then shrinks img into canvas for PictureBox1, Button1
''' prints img at full size, and a click on the preview copies the reduced image. Everything depends
''' on Load running first, because the renderers need the fonts it assigns and printing needs the
''' sheet it draws.
''' </summary>
Public Class Form72
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Same size as PictureBox1, so the preview displays 1:1; gc draws into it.
    ''' </summary>
    Public canvas As New Bitmap(610, 908) '描画先とするImageオブジェクト
    ''' <summary>
    ''' gc stays open for the form's lifetime; Load uses it to shrink the master sheet into canvas
    ''' after every cell is drawn.
    ''' </summary>
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' Master problem sheet. Every cell is drawn here at full size, and both printing and the
    ''' preview read from it.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935) '描画先とするImageオブジェクトを作成する
    ''' <summary>
    ''' gkakko, gyou2 and gyou3 all write the master sheet through this g. gyou23 declares a local g
    ''' of its own that hides this field, so inside gyou23 the name means something else.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img) 'ImageオブジェクトのGraphicsオブジェクトを作成する
    Dim img2 As New Bitmap(600, 600) '描画先とするImageオブジェクトを作成する
    Dim g2 As Graphics = Graphics.FromImage(img2) 'ImageオブジェクトのGraphicsオブジェクトを作成する
    ''' <summary>
    ''' img3 is the 300×600 target of gyou23 and kakko through g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600) '描画先とするImageオブジェクトを作成する
    ''' <summary>
    ''' A new Bitmap starts fully transparent, so img3 holds only what kakko and gyou23 paint on it
    ''' through g3.
    ''' </summary>
    Dim g3 As Graphics = Graphics.FromImage(img3) 'ImageオブジェクトのGraphicsオブジェクトを作成する
    ''' <summary>
    ''' kakko and gkakko each declare locals named img4 and g4 that hide these fields, so those
    ''' methods never touch this 600×600 bitmap.
    ''' </summary>
    Dim img4 As New Bitmap(600, 600) '描画先とするImageオブジェクトを作成する
    Dim g4 As Graphics = Graphics.FromImage(img4) 'ImageオブジェクトのGraphicsオブジェクトを作成する

    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    Dim fntcm As New Font("Times New Roman", 23) '周りの数字
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16) '上部の番号
    ''' <summary>
    ''' fnt is the regular fonttype1 candidate. Load also uses it directly for each cell's
    ''' full-width number label, whichever font set is chosen.
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' kakko and gkakko render their brace glyph in fntc before the tile is stretched, so the brace
    ''' keeps this size horizontally.
    ''' </summary>
    Dim fntc As New Font("Times New Roman", 26) '筆算で使う
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    ''' <summary>
    ''' fntccb (bold) and fntcc (regular) are the two candidates for fonttype3, the italic font that
    ''' gyou2 and gyou23 use for letter glyphs.
    ''' </summary>
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    ''' <summary>
    ''' gyou3 binds fntgb, fntgeb and fnttb to its locals on every call, so gyou3 always renders
    ''' bold whatever Load picks. fnttb also serves as fonttype2 in the bold set.
    ''' </summary>
    Dim fntgb As New Font("ＭＳ 明朝", 18, FontStyle.Bold)
    Dim fntgeb As New Font("Times New Roman", 18, FontStyle.Bold Or FontStyle.Italic)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 9, FontStyle.Bold)

    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)

    ''' <summary>
    ''' fntb is the bold fonttype1 candidate; Load pairs it with fnttb and fntccb.
    ''' </summary>
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    ''' <summary>
    ''' fntt, at 12 points, is the regular fonttype2 that draws the small superscript digits. gyou3
    ''' declares a local with the same name that hides this field inside it.
    ''' </summary>
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws every root overline, fraction bar and arc in the renderers, and the column
    ''' divider on the sheet.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1) 'ペン
    Dim pen2b As New Pen(Color.Black, 2) 'ペン
    Dim pen3b As New Pen(Color.Black, 3) 'ペン
    Dim pen4b As New Pen(Color.Black, 4) 'ペン

    Dim hpen As New Pen(Color.Black, 1) 'ペン
    Dim npen As New Pen(Color.Black, 1) 'ペン
    Dim pen1r As New Pen(Color.Red, 1) 'ペン

    Dim rnd As New System.Random() '乱数

    ''' <summary>
    ''' These arrays hold indexes 0 to 100. Load fills 1 to 100 from Form71, and problem i reads
    ''' slots i, i + 10, i + 20 and so on.
    ''' </summary>
    Public moniti(100) As Integer '文章問題下方位置
    ''' <summary>
    ''' Load treats a single space in monkotas(i) as the marker of the three-row layout for problem
    ''' i.
    ''' </summary>
    Public monkotas(100) As String '文章の答え
    ''' <summary>
    ''' mondai has more slots than the other two arrays, but Load fills only 1 to 100, so slots 101
    ''' to 121 stay Nothing.
    ''' </summary>
    Public mondai(121) As String '文章
    Public monnum As Integer

    ''' <summary>
    ''' These stay Nothing until Load picks the bold or regular set.
    ''' </summary>
    Dim fonttype1 As Font 'ＭＳ 明朝 20
    ''' <summary>
    ''' fonttype2 draws the small digits for "~", "^", "Ò" and "Ó" in gyou2 and gyou23; gyou3 uses
    ''' its own fixed font instead.
    ''' </summary>
    Dim fonttype2 As Font 'ＭＳ Ｐゴシック
    ''' <summary>
    ''' fonttype3 is used for letter glyphs, both in running text and inside fraction numerators and
    ''' denominators.
    ''' </summary>
    Dim fonttype3 As Font 'Times New Roman 22 イタリック

    ''' <summary>
    ''' Load copies za(1) to za(100) from Form71 along with the problem arrays.
    ''' </summary>
    Public za(100) As String

    ''' <summary>
    ''' Counts Shift_JIS bytes: 1 for a half-width character, 2 for a full-width one, so "a" gives 1
    ''' and "あ" gives 2. The renderers use this to choose a glyph advance.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        ' Encoding.GetEncoding by name uses a replacement fallback. A character that Shift_JIS
        ' cannot encode therefore becomes one fallback byte and counts as half-width. The
        ' renderers compare this count with the string length (1) to pick the narrow or the wide
        ' advance.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the whole string when iLength exceeds its length. A negative iLength makes Substring
    ''' throw, and so does a Nothing string.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' When iLength equals the length, Substring(0) returns the whole string, so both branches
        ' agree at that boundary.
        If iLength <= stTarget.Length Then
            ' sRight("12345", 2) takes Substring(3) and gives "45".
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
        ' sLeft("12345", 2) gives "12". A Nothing stTarget throws on .Length before Substring is
        ' reached.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    '印刷
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' A new PrintDocument is made on each click, and its PrintPage handler draws the master
        ' sheet.
        Dim pd As New Printing.PrintDocument() 'プリントドキュメントオブジェクトを作成
        ' The handler is attached before any dialog opens. Whichever path reaches Print, the page
        ' content is the master sheet img as Load left it.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage 'PrintPageイベントハンドラを追加

        'PrintDialogで印刷するプリンタを選択する
        Dim dlg As New PrintDialog()

        'プリントドキュメントを指定
        dlg.Document = pd



        'PageSetupDialogでページ設定をする
        Dim dlg3 As New PageSetupDialog()
        ' Margins are in 1/100 inch, so 150 means 1.5 inches on each side. Attaching the document
        ' first makes these the document's default page settings, and printing uses them unless
        ' the page setup dialog changes them.
        dlg3.Document = pd
        'Margin: 1/100インチ単位
        dlg3.PageSettings.Margins.Top = 150
        dlg3.PageSettings.Margins.Bottom = 150
        dlg3.PageSettings.Margins.Right = 150
        dlg3.PageSettings.Margins.Left = 150

        ' The printer dialog comes first, then page setup. Cancelling either one prints nothing.
        If dlg.ShowDialog() = DialogResult.OK Then
            ' dlg3 edits pd's default page settings, so margins changed in page setup reach
            ' pd_PrintPage through e.MarginBounds.
            If dlg3.ShowDialog() = DialogResult.OK Then
                'PrintPageイベントで描画される
                pd.Print()
            End If
        End If
        ' Print returns only after the PrintPage events have run. The dialogs and the document can
        ' therefore be released here, whether or not anything printed.
        dlg3.Dispose()
        dlg.Dispose()
        pd.Dispose()
    End Sub

    '用意した画像を印刷
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
        '印刷する
        Dim rectToPrint As Rectangle = e.MarginBounds
        ' MarginBounds is in 1/100 inch, and DrawImage stretches img to fill it. The 1300:1935
        ' ratio holds only when the margin box has the same ratio; US Letter with 1.5 inch margins
        ' gives 550×800, which is 0.69 against 0.67.
        e.Graphics.DrawImage(img, rectToPrint)
        ' The sheet always prints as one page.
        e.HasMorePages = False


    End Sub

    ''' <summary>
    ''' Draws a "{" in fntc on an opaque white 30×60 tile and stretches it to 30 × bai px on g3 at
    ''' (xx - 10, yy - 13). bai = 150 stretches it 2.5 times; the white tile covers whatever is
    ''' beneath.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        ' These locals hide the img4 and g4 fields, so each call builds and releases its own 30×60
        ' tile and leaves the fields untouched.
        Dim img4 As New Bitmap(30, 60)
        Dim g4 As Graphics = Graphics.FromImage(img4)
        g4.FillRectangle(Brushes.White, 0, 0, 30, 60)

        g4.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Only the height is scaled, because the tile's 30 px width is kept. The vertical factor
        ' is bai / 60, so bai = 60 draws the brace unscaled.
        g3.DrawImage(img4, xx - 10, yy - 13, 30, bai)
        ' The tile's Graphics is released before its bitmap. Nothing keeps a reference to the tile
        ' after the call.
        g4.Dispose()
        img4.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace as kakko, but drawn on the master sheet through g.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        ' gkakko also hides the img4 and g4 fields with locals, so every call works on a fresh
        ' tile.
        Dim img4 As New Bitmap(30, 60)
        Dim g4 As Graphics = Graphics.FromImage(img4)
        g4.FillRectangle(Brushes.White, 0, 0, 30, 60)

        g4.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Load calls this with (200 + xxx, 10 + yyy, 150), so the tile lands at (190, -3) inside
        ' the cell and is 150 px tall; in the top row the 3 px above the sheet are clipped. Load
        ' draws it before the cell's text, so that text is painted over the white tile and stays
        ' visible.
        g.DrawImage(img4, xx - 10, yy - 13, 30, bai)
        g4.Dispose()
        img4.Dispose()
    End Sub

    ''' <summary>
    ''' Renders one markup string onto the master sheet through g, starting at (xx, yy) and wrapping
    ''' at su full-width characters per row. The markers handled are letters, small superscripts,
    ''' stretched brackets, paired root, plain and arc groups, plus-minus, and #num/den# fractions.
    ''' Every paired marker needs its closer.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        ' img1 and g1 are created for this call only and released at its end; the shared sheet
        ' Graphics g stays open.
        Dim img1 As New Bitmap(50, 100)
        Dim g1 As Graphics = Graphics.FromImage(img1)
        ' muki starts False on every call, so a position switch set in one string never reaches
        ' the next call.
        Dim muki As Boolean = False
        Dim i, j, l, m, n, x, z As Integer
        Dim st1, st2, st3, st4 As String
        Dim w, k As Integer
        Dim iix, iiy As Integer
        Dim iz, siz, ti As Integer
        Dim wi, wwi, iwi As Integer
        Dim wi0, wwi0, siz0, iwi0 As Integer
        Dim asiz As Integer
        Dim asiz0 As Integer

        ' asiz is the vertical step taken at each wrap; gyou3 uses 35 instead of 40.
        asiz = 40
        ' iix stays at xx for the whole call. x is measured from it and returns to 0 at each wrap,
        ' so every row starts at xx.
        iix = xx
        ' Text rows are drawn 12 px below the requested yy.
        iiy = yy + 12
        ' x is the pixel offset within the current row and z is that row's width in half-width
        ' units. The wrap test reads both after every pass.
        x = 0
        z = 0
        ' The loop runs exactly as many times as st had characters on entry, because a VB For
        ' evaluates its end value only once. Each pass handles the character at the head of st,
        ' and the Remove at the bottom of the loop then drops it. So st must never become empty
        ' before the last pass, or Remove(0, 1) throws. Every branch that consumes more than one
        ' character therefore pads st with spaces.
        For i = 1 To st.Length
            ' "Þ" and "Ý" draw nothing and take no width; they only switch muki.
            If Strings.Left(st, 1) = "Þ" Then
                muki = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    muki = False
                Else
                    ' Under binary string comparison, the i-character prefix sorts below "{"
                    ' whenever its first character does. Together with the ">= a" test on the
                    ' head, this takes heads "a" to "z". "|", "}" and "~" sort above "{", so they
                    ' go on to the later branches.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                        ' Letters are drawn with the italic fonttype3, 4 px above iiy. "m" and "w"
                        ' advance 22 px and the other letters 15 px.
                        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, iix + x, iiy - 6 + 2)
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            x = x + 22
                        Else
                            x = x + 15
                        End If
                        ' A letter counts one half-width unit, the same as a digit, even though
                        ' "m" and "w" take 22 px.
                        z = z + 1
                    Else
                        ' "~" and "^" draw a small "3" or "2" in fonttype2 level with the line top
                        ' and advance 12 px. "Ò" and "Ó" draw the same digits 12 px higher.
                        If Strings.Left(st, 1) = "~" Then
                            g.DrawString("3", fonttype2, Brushes.Black, iix + x + 3, iiy)
                            x = x + 12
                            z = z + 1
                        Else
                            ' The scratch bitmap img1 is reused, so it is filled white before each
                            ' bracket glyph to clear the previous one. The 50×100 tile is
                            ' stretched to 50×200 and drawn opaque. Anything already on the sheet
                            ' inside that 50×200 box is painted white, so the drawing order
                            ' against nearby content matters.
                            If Strings.Left(st, 1) = "Í" Then
                                g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g1.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                                ' Going from the 50×100 tile to 50×200 doubles only the height.
                                ' The bracket keeps fonttype1's width but spans two text lines'
                                ' worth of height below iiy - 12.
                                g.DrawImage(img1, iix + x + 5, iiy - 12, 50, 200)
                                ' An opener advances 11 px and a closer 12 px (14 - 5 + 3). A
                                ' bracketed pair therefore adds 23 px and 2 units of z around its
                                ' content.
                                x = x + 11
                                z = z + 1
                            Else
                                If Strings.Left(st, 1) = "Ì" Then
                                    g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g1.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                                    ' The closer is placed 2 px further left on the sheet than an
                                    ' opener would be, and its glyph sits at -4 in the tile
                                    ' against -7 for the opener.
                                    g.DrawImage(img1, iix + x + 3, iiy - 12, 50, 200)
                                    x = x + 14 - 5 + 3
                                    z = z + 1
                                Else
                                    If Strings.Left(st, 1) = "Ú" Then
                                        g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        ' The brace pair "Ú" and "Ù" reuses the paren offsets and
                                        ' advances exactly; only the glyph drawn into the tile
                                        ' changes.
                                        g1.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                        g.DrawImage(img1, iix + x + 5, iiy - 12, 50, 200)
                                        x = x + 11
                                        z = z + 1
                                    Else
                                        If Strings.Left(st, 1) = "Ù" Then
                                            g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g1.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                            g.DrawImage(img1, iix + x + 3, iiy - 12, 50, 200)
                                            x = x + 14 - 5 + 3
                                            z = z + 1
                                        Else
                                            If Strings.Left(st, 1) = "&" Then
                                                ' Root marker. The text up to the next "&" is the
                                                ' radicand, so a closing "&" must follow; otherwise
                                                ' IndexOf gives -1 and Left throws. The three spaces
                                                ' added here and the (length + 2) spaces added below
                                                ' replace what this token consumes. For example,
                                                ' "&12&x" is 5 characters and gets 5 passes; after
                                                ' this token st is "x" plus 7 spaces, which is 8
                                                ' characters for the 4 passes left.
                                                st = st.Remove(0, 1) + "   "
                                                ' After the leading "&" is dropped, iz is the
                                                ' radicand length. For "&12&x", st becomes "12&x"
                                                ' plus three spaces and iz = 2.
                                                iz = st.IndexOf("&")
                                                st1 = Strings.Left(st, iz)
                                                st2 = ""
                                                For j = 1 To st1.Length + 2
                                                    st2 = st2 + " "
                                                Next
                                                ' Remove(0, iz) stops at the closing "&". That "&"
                                                ' stays at the head and is dropped by the Remove at
                                                ' the bottom of this same pass.
                                                st = st.Remove(0, iz) + st2

                                                ' The radicand starts 19 px right of the √. The
                                                ' cursor advances 16 px per radicand character plus
                                                ' 24. The overline covers the last (length × 16) px
                                                ' ending at the new x, 1 px below iiy. For "12", x
                                                ' grows by 56 and the overline is 32 px long.
                                                g.DrawString("√", fonttype1, Brushes.Black, iix + x + 3, iiy)
                                                ' The radicand is drawn as one string in fonttype1.
                                                ' Letters inside a root are therefore upright, and
                                                ' markers inside it print literally instead of being
                                                ' interpreted.
                                                g.DrawString(st1, fonttype1, Brushes.Black, iix + x + 3 + 19, iiy)
                                                x = x + st1.Length * 16 + 24
                                                ' z counts the radicand plus 1 for the sign, so
                                                ' "&12&" adds 3 units toward the wrap limit.
                                                z = z + st1.Length + 1
                                                g.DrawLine(pen1b, iix + x - st1.Length * 16, iiy + 1, iix + x, iiy + 1)
                                            Else
                                                ' The text between a pair of "@" is drawn as one
                                                ' string, 16 px per character. The wrap check runs
                                                ' only after the whole group, so the group is never
                                                ' split across rows. A closing "@" is required.
                                                If Strings.Left(st, 1) = "@" Then
                                                    st = st.Remove(0, 1) + "   "
                                                    ' iz counts the characters between the two "@". So
                                                    ' "@abc@" draws "abc", advances 48 px and adds 3
                                                    ' units.
                                                    iz = st.IndexOf("@")
                                                    st1 = Strings.Left(st, iz)
                                                    st2 = ""
                                                    For j = 1 To st1.Length + 2
                                                        st2 = st2 + " "
                                                    Next
                                                    st = st.Remove(0, iz) + st2

                                                    ' The group is drawn in fonttype1, so letters inside
                                                    ' it stay upright and markers inside it print
                                                    ' literally.
                                                    g.DrawString(st1, fonttype1, Brushes.Black, iix + x + 3, iiy)
                                                    x = x + st1.Length * 16
                                                    z = z + st1.Length
                                                Else
                                                    ' Same as "@", plus an arc in a 24×10 box that
                                                    ' sweeps 170° from 185°. In GDI+'s clockwise angle
                                                    ' convention, that is the upper half of the ellipse.
                                                    ' A closing "¢" is required.
                                                    If Strings.Left(st, 1) = "¢" Then
                                                        st = st.Remove(0, 1) + "   "
                                                        iz = st.IndexOf("¢")
                                                        st1 = Strings.Left(st, iz)
                                                        st2 = ""
                                                        For j = 1 To st1.Length + 2
                                                            st2 = st2 + " "
                                                        Next
                                                        st = st.Remove(0, iz) + st2

                                                        g.DrawString(st1, fonttype1, Brushes.Black, iix + x + 3, iiy)
                                                        x = x + st1.Length * 16
                                                        z = z + st1.Length
                                                        ' For a 2-character group, x grows by 32 and the arc
                                                        ' box starts 8 px right of the group's start. Its 24
                                                        ' px width then sits roughly over the middle of the
                                                        ' group; in general the box's centre lands at len ×
                                                        ' 8 + 4 px from the start.
                                                        g.DrawArc(pen1b, iix + x - st1.Length * 8 - 8, iiy - 2, 24, 10, 185, 170)
                                                    Else
                                                        ' Stacks "+" 10 px above "-" to form a plus-minus
                                                        ' sign 17 px wide.
                                                        If Strings.Left(st, 1) = "Æ" Then
                                                            ' The "+" is raised 2 px and the "-" lowered 8 px
                                                            ' against the row, so the two read as one stacked
                                                            ' sign.
                                                            g.DrawString("+", fonttype1, Brushes.Black, iix + x + 3, iiy - 2)
                                                            g.DrawString("-", fonttype1, Brushes.Black, iix + x + 3, iiy + 8)
                                                            x = x + 17
                                                            z = z + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "^" Then
                                                                g.DrawString("2", fonttype2, Brushes.Black, iix + x + 3, iiy)
                                                                x = x + 12
                                                                z = z + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "Ò" Then
                                                                    g.DrawString("2", fonttype2, Brushes.Black, iix + x + 3, iiy - 12)
                                                                    x = x + 12
                                                                    z = z + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ó" Then
                                                                        g.DrawString("3", fonttype2, Brushes.Black, iix + x + 3, iiy - 12)
                                                                        x = x + 12
                                                                        z = z + 1
                                                                    Else
                                                                        ' Fraction marker in the form
                                                                        ' #numerator/denominator#. Both the "/" and the
                                                                        ' closing "#" must follow; otherwise IndexOf returns
                                                                        ' -1 and Left throws. st1 receives the numerator and
                                                                        ' st2 the denominator. The trailing spaces appended
                                                                        ' on each cut keep enough characters for the
                                                                        ' remaining passes.
                                                                        If Strings.Left(st, 1) = "#" Then

                                                                            st = st.Remove(0, 1) + "  "
                                                                            ' iz is measured after the "#" is dropped, so it is
                                                                            ' the numerator length. For "#3/12#", st starts
                                                                            ' "3/12#" and iz = 1.
                                                                            iz = st.IndexOf("/")
                                                                            st1 = Strings.Left(st, iz)
                                                                            ' Remove(0, iz + 1) drops the numerator and the "/",
                                                                            ' leaving the denominator at the head. The padding
                                                                            ' includes one full-width space, which a later pass
                                                                            ' draws as a 2-byte glyph worth 28 px and 2 units.
                                                                            st = st.Remove(0, iz + 1) + "                   　  "
                                                                            iz = st.IndexOf("#")
                                                                            st2 = Strings.Left(st, iz)
                                                                            ' As with "&", Remove(0, iz) keeps the closing "#"
                                                                            ' at the head for the Remove at the bottom of the
                                                                            ' pass. For "#3/12#", st2 is "12".
                                                                            st = st.Remove(0, iz) + "                    　 " '先頭～「#」を削除 

                                                                            ' This 2 px lead-in applies to every fraction form,
                                                                            ' including the "0" and denominator-"1" shortcuts.
                                                                            x = x + 2
                                                                            ' A numerator of "0" collapses the fraction to a
                                                                            ' single "0" 15 px wide, and the denominator is not
                                                                            ' drawn.
                                                                            If st1 = "0" Then
                                                                                g.DrawString("0", fonttype1, Brushes.Black, iix + x, iiy)
                                                                                x = x + 15
                                                                                z = z + 1
                                                                            Else
                                                                                ' A denominator of "1" prints the numerator inline
                                                                                ' as plain text, 15 px per character, with no bar.
                                                                                If st2 = "1" Then
                                                                                    ' An inline numerator uses 15 px per character, 1 px
                                                                                    ' wider than the default 14 px advance. Any markers
                                                                                    ' inside it print literally, because it is drawn as
                                                                                    ' one string.
                                                                                    g.DrawString(st1, fonttype1, Brushes.Black, iix + x, iiy)
                                                                                    x = x + st1.Length * 15
                                                                                    ' ToString on a String gives the same string, so z
                                                                                    ' grows by the numerator length.
                                                                                    z = z + st1.ToString.Length
                                                                                Else
                                                                                    ' Stacked fraction with a longer denominator. The
                                                                                    ' numerator is shifted right by ti = 7 px per extra
                                                                                    ' denominator character, which is half of a 14 px
                                                                                    ' glyph, so it sits centred; "3" over "12" gives ti
                                                                                    ' = 7. The numerator is drawn 12 px above iiy, the
                                                                                    ' denominator 11 px below it, and the bar at iiy +
                                                                                    ' 13.
                                                                                    If st1.ToString.Length < st2.ToString.Length Then
                                                                                        ti = (st2.ToString.Length - st1.ToString.Length) * 7
                                                                                        ' siz is the absolute x of the next numerator glyph
                                                                                        ' and starts 5 px into the fraction. ti is added at
                                                                                        ' each draw instead of to siz, so the root position
                                                                                        ' kept in w stays unshifted.
                                                                                        siz = iix + x + 5  '最初の座標（左上の座標）
                                                                                        siz0 = 0 '表示幅
                                                                                        wi = 0 '開始位置Ⅹ座標
                                                                                        wi0 = 0
                                                                                        iwi0 = 0
                                                                                        wwi = 0 '終了位置
                                                                                        ' The numerator is walked character by character,
                                                                                        ' unlike the inline case, so "√", "Æ", "^" and
                                                                                        ' letters each get their own placement and width.
                                                                                        For iz = 0 To st1.Length - 1
                                                                                            ' For a root inside the numerator, w records where
                                                                                            ' the radicand starts and k counts the characters
                                                                                            ' from the √ to the end of the numerator. Following
                                                                                            ' glyphs move 17 px right to clear the sign.
                                                                                            If st1.Substring(iz, 1) = "√" Then '左から（0、１．．．。）の文字が
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, siz + ti, iiy - 12)
                                                                                                wi = siz + 15 + 5
                                                                                                siz = siz + 15 + 2
                                                                                                siz0 = 6
                                                                                                iwi0 = 2
                                                                                                w = siz
                                                                                                ' IndexOf finds the first "√", so k counts from the
                                                                                                ' first root sign even when another follows.
                                                                                                k = st1.Length - st1.IndexOf("√")
                                                                                            Else
                                                                                                If st1.Substring(iz, 1) = "Æ" Then '左から（0、１．．．。）の文字が
                                                                                                    ' "Æ" in a numerator stacks "+" 14 px and "-" 4 px
                                                                                                    ' above iiy, and it takes 14 px.
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, siz + ti, iiy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, siz + ti, iiy - 4)
                                                                                                    siz = siz + 14
                                                                                                Else
                                                                                                    If st1.Substring(iz, 1) = "^" Then
                                                                                                        ' A "^" in the numerator draws a small "2" 4 px
                                                                                                        ' right of siz at numerator height. It takes only 10
                                                                                                        ' px.
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, siz + ti + 4, iiy - 12)
                                                                                                        siz = siz + 10
                                                                                                    Else
                                                                                                        If st1.Substring(iz, 1) >= "a" And st1.Substring(iz, 1) <= "z" Then
                                                                                                            If st1.Substring(iz, 1) = "y" Then
                                                                                                                ' "y" is drawn at iiy - 20 and the other letters at
                                                                                                                ' iiy - 15, so "y" sits 5 px higher than they do.
                                                                                                                g.DrawString(st1.Substring(iz, 1), fonttype3, Brushes.Black, siz + ti, iiy - 12 - 5 - 3)
                                                                                                            Else
                                                                                                                g.DrawString(st1.Substring(iz, 1), fonttype3, Brushes.Black, siz + ti, iiy - 12 - 5 + 2)
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' Any other character, digits included, is drawn
                                                                                                            ' upright at iiy - 12 and advances 14 px, the same
                                                                                                            ' as a letter.
                                                                                                            g.DrawString(st1.Substring(iz, 1), fonttype1, Brushes.Black, siz + ti, iiy - 12)
                                                                                                        End If
                                                                                                        siz = siz + 14
                                                                                                    End If
                                                                                                End If
                                                                                                If siz0 = 6 Then
                                                                                                    If st1.Substring(iz, 1) = "+" Or st1.Substring(iz, 1) = "-" Then
                                                                                                        wwi = siz + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' This overline is drawn only when the numerator
                                                                                        ' holds a √. It starts at w and is
                                                                                        ' 15 px per counted character minus 7 long, so "2√3"
                                                                                        ' gives k = 2 and a 23 px line.
                                                                                        If st1.IndexOf("√") >= 0 Then
                                                                                            g.DrawLine(pen1b, w + ti, iiy - 11, w + ti + 15 * k - 7, iiy - 11)
                                                                                        End If

                                                                                        ' Denominator glyphs in this branch sit on a fixed
                                                                                        ' 15 px pitch from the left edge of the fraction,
                                                                                        ' without the ti offset.
                                                                                        For iz = 0 To st2.Length - 1
                                                                                            If st2.Substring(iz, 1) >= "a" And st2.Substring(iz, 1) <= "z" Then
                                                                                                ' Denominator letters sit at iiy + 8, 3 px above
                                                                                                ' plain denominator characters at iiy + 11, all on
                                                                                                ' the 15 px pitch.
                                                                                                g.DrawString(st2.Substring(iz, 1), fonttype3, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If st2.Substring(iz, 1) = "^" Then
                                                                                                    ' "^" in the denominator draws a small "2" at iiy +
                                                                                                    ' 13 in its 15 px slot.
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 12 + 2)
                                                                                                Else
                                                                                                    If st2.Substring(iz, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 8)
                                                                                                        ' "ß" draws a √ with a 10 px overline in the
                                                                                                        ' denominator, and "á" draws one with a 25 px
                                                                                                        ' overline. Both set muki, so every later plain
                                                                                                        ' denominator character in this call sits 4 px
                                                                                                        ' lower.
                                                                                                        muki = True
                                                                                                        ' The overline starts at x + 30 + 15 × iz, which is
                                                                                                        ' 25 px right of the √ glyph's left edge at x + 5 +
                                                                                                        ' 15 × iz. Its length is fixed no matter how many
                                                                                                        ' characters follow.
                                                                                                        g.DrawLine(pen1b, iix + x + 15 + 15 * (iz + 1), 25 + iiy - 9, iix + x + 15 + 15 * (iz + 1) + 10, 25 + iiy - 9)
                                                                                                    Else
                                                                                                        If st2.Substring(iz, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 8)
                                                                                                            muki = True
                                                                                                            ' "á" draws the same √ at the same start point as
                                                                                                            ' "ß"; only the overline is longer.
                                                                                                            g.DrawLine(pen1b, iix + x + 15 + 15 * (iz + 1), 25 + iiy - 9, iix + x + 15 + 15 * (iz + 1) + 25, 25 + iiy - 9)
                                                                                                        Else
                                                                                                            ' muki is set by "Þ" or a denominator root and
                                                                                                            ' cleared by "Ý". It persists across fractions
                                                                                                            ' within one call, and it only decides whether plain
                                                                                                            ' denominator characters use iiy - 12 or iiy - 8.
                                                                                                            If muki = False Then
                                                                                                                g.DrawString(st2.Substring(iz, 1), fonttype1, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 12)
                                                                                                                g.DrawString(st2.Substring(iz, 1), fonttype1, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(st2.Substring(iz, 1), fonttype1, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Bar width comes from the denominator: 13 px per
                                                                                        ' character plus 5. The bar runs iwi + 8 px from x +
                                                                                        ' 5, and the cursor advances iwi + 12. For the
                                                                                        ' denominator "12", iwi = 31, the bar is 39 px, and
                                                                                        ' x grows by 43 on top of the 2 added before the
                                                                                        ' fraction.
                                                                                        iwi = st2.ToString.Length * 13 + 5
                                                                                        g.DrawLine(pen1b, iix + x + 5, 25 + iiy - 12, iix + x + iwi + 13, 25 + iiy - 12)
                                                                                        x = x + iwi + 7 + 5
                                                                                        ' z grows by the denominator length plus 1 here, and
                                                                                        ' by the numerator length plus 1 in the other
                                                                                        ' branch. The markers inside the fraction add no
                                                                                        ' units of their own.
                                                                                        z = z + st2.ToString.Length + 1
                                                                                    Else
                                                                                        ' Numerator at least as long as the denominator.
                                                                                        ' Here the numerator starts at the left edge, and
                                                                                        ' the denominator is shifted right by ti = 7 px per
                                                                                        ' extra numerator character.
                                                                                        ti = (st1.ToString.Length - st2.ToString.Length) * 7
                                                                                        siz = iix + x + 5  '最初の座標（左上の座標）
                                                                                        siz0 = 0 '表示幅
                                                                                        wi = 0 '開始位置Ⅹ座標
                                                                                        wi0 = 0
                                                                                        iwi0 = 0
                                                                                        wwi = 0 '終了位置
                                                                                        For iz = 0 To st1.Length - 1
                                                                                            ' A root in the numerator sets siz0 = 6, which
                                                                                            ' lengthens the bar and the advance by 6 px, and
                                                                                            ' iwi0 = 2, which nudges the denominator right. wi
                                                                                            ' marks where the overline begins.
                                                                                            If st1.Substring(iz, 1) = "√" Then '左から（0、１．．．。）の文字が
                                                                                                ' In this branch the √ is drawn at siz with no ti
                                                                                                ' shift. wi = siz + 20 marks where the overline
                                                                                                ' starts, 3 px past where the next glyph begins at
                                                                                                ' siz + 17.
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, siz, iiy - 12)
                                                                                                wi = siz + 15 + 5
                                                                                                siz = siz + 15 + 2
                                                                                                siz0 = 6
                                                                                                iwi0 = 2
                                                                                            Else
                                                                                                If st1.Substring(iz, 1) = "Æ" Then '左から（0、１．．．。）の文字が
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, siz, iiy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, siz, iiy - 4)
                                                                                                    siz = siz + 14
                                                                                                Else
                                                                                                    If st1.Substring(iz, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, siz + 4, iiy - 12)
                                                                                                        siz = siz + 10
                                                                                                    Else
                                                                                                        If st1.Substring(iz, 1) >= "a" And st1.Substring(iz, 1) <= "z" Then
                                                                                                            ' Letters here sit at iiy - 17, 2 px higher than the
                                                                                                            ' iiy - 15 used in the shorter-numerator branch, and
                                                                                                            ' "y" gets no separate offset.
                                                                                                            g.DrawString(st1.Substring(iz, 1), fonttype3, Brushes.Black, siz, iiy - 12 - 5)
                                                                                                        Else
                                                                                                            g.DrawString(st1.Substring(iz, 1), fonttype1, Brushes.Black, siz, iiy - 12)
                                                                                                        End If
                                                                                                        siz = siz + 14
                                                                                                    End If
                                                                                                End If
                                                                                                ' After a root, each "+" or "-" moves wwi to 5 px
                                                                                                ' past that sign's left edge. So wwi ends at the
                                                                                                ' last sign after the root, or stays 0 if there is
                                                                                                ' none.
                                                                                                If siz0 = 6 Then
                                                                                                    If st1.Substring(iz, 1) = "+" Or st1.Substring(iz, 1) = "-" Then
                                                                                                        wwi = siz + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' The overline stops at the last sign after the root
                                                                                        ' when one exists (wwi > 0); otherwise it runs to 5
                                                                                        ' px past the end of the numerator. For the
                                                                                        ' numerator "√2+1", only the "2" is covered.
                                                                                        If siz0 = 6 Then
                                                                                            wi0 = siz + 5
                                                                                            If wi0 > wwi And wwi > 0 Then
                                                                                                g.DrawLine(pen1b, wi, iiy - 11, wwi, iiy - 11)
                                                                                            Else
                                                                                                g.DrawLine(pen1b, wi, iiy - 11, wi0, iiy - 11)
                                                                                            End If
                                                                                        End If

                                                                                        For iz = 0 To st2.Length - 1
                                                                                            If st2.Substring(iz, 1) >= "a" And st2.Substring(iz, 1) <= "z" Then
                                                                                                ' For "√2+1" over "2", ti = (4 - 1) × 7 = 21 and
                                                                                                ' iwi0 = 2, so the denominator digit is drawn at x +
                                                                                                ' 5 + 21 + 2 = x + 28.
                                                                                                g.DrawString(st2.Substring(iz, 1), fonttype3, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If st2.Substring(iz, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 12 + 2)
                                                                                                Else
                                                                                                    If st2.Substring(iz, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 8)
                                                                                                        muki = True
                                                                                                        ' This uses the same 25 px overline offset as the
                                                                                                        ' shorter-numerator branch, shifted right by ti +
                                                                                                        ' iwi0.
                                                                                                        g.DrawLine(pen1b, iix + x + 15 + ti + iwi0 + 15 * (iz + 1), 25 + iiy - 9, iix + x + 15 + ti + iwi0 + 15 * (iz + 1) + 10, 25 + iiy - 9)
                                                                                                    Else
                                                                                                        If st2.Substring(iz, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 8)
                                                                                                            muki = True
                                                                                                            g.DrawLine(pen1b, iix + x + 15 + ti + iwi0 + 15 * (iz + 1), 25 + iiy - 9, iix + x + 15 + ti + iwi0 + 15 * (iz + 1) + 25, 25 + iiy - 9)
                                                                                                        Else
                                                                                                            If muki = False Then
                                                                                                                ' Plain denominator characters sit at iiy + 11, or
                                                                                                                ' at iiy + 15 once muki is set.
                                                                                                                g.DrawString(st2.Substring(iz, 1), fonttype1, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(st2.Substring(iz, 1), fonttype1, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Bar width comes from the numerator: 14 px per
                                                                                        ' character plus 5, with siz0 added. For "√2+1" over
                                                                                        ' "2", iwi = 61, the bar ends at x + 74, and the
                                                                                        ' cursor advances 74 px after the earlier 2.
                                                                                        iwi = st1.ToString.Length * 14 + 5
                                                                                        g.DrawLine(pen1b, iix + x + 5, 25 + iiy - 12, iix + x + iwi + 7 + siz0, 25 + iiy - 12)
                                                                                        x = x + iwi + 7 + 5 + siz0 - 5
                                                                                        ' For "√2+1" over "2", z grows by 5.
                                                                                        z = z + st1.ToString.Length + 1
                                                                                    End If
                                                                                End If
                                                                            End If

                                                                        Else
                                                                            ' Default glyph. Its width follows the Shift_JIS
                                                                            ' byte count: a 1-byte character advances 14 px and
                                                                            ' 1 unit of z, and a 2-byte character advances 28 px
                                                                            ' and 2 units. Within the multi-byte case, "°"
                                                                            ' advances only 12 px.
                                                                            g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, iix + x, iiy)
                                                                            If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                x = x + 14
                                                                                z = z + 1
                                                                            Else
                                                                                ' "°" still counts 2 units of z while taking only 12
                                                                                ' px, so it moves the unit-based wrap closer faster
                                                                                ' than the pixel-based one.
                                                                                If Strings.Left(st, 1) = "°" Then
                                                                                    x = x + 12
                                                                                Else
                                                                                    x = x + 28
                                                                                End If
                                                                                z = z + 2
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
            ' Wrap rule. su is the line length in full-width characters, while z counts half-width
            ' units. A line breaks once z reaches 2 × su or x passes 27 × su px. su = 20 gives 40
            ' units or 540 px, su = 18 gives 36 or 486, and su = 10 gives 20 or 270.
            If z >= su * 2 Or x > 27 * su Then
                ' When the next character is "。", "，", "," or "｡", it is drawn at the end of the
                ' current line so that no line starts with it. x is not advanced because the line
                ' resets straight after.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, iix + x, iiy)
                    ' Appending one space and then removing the current character leaves the
                    ' punctuation at the head for the Remove at the bottom of the loop. Two
                    ' characters are consumed while st shrinks by only one, so the pass count
                    ' still fits.
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                asiz0 = x
                z = 0
                ' Rows are asiz = 40 px apart. x and z restart from the left edge of the block.
                iiy = iiy + asiz
                x = 0

            End If
            ' Drops the head character handled in this pass. The space padding added by the
            ' multi-character markers keeps st at least one character long for every remaining
            ' pass. The passes over that padding draw blank half-width spaces, and they still
            ' advance x by 14 and z by 1. They can also trigger a wrap, which only moves the
            ' invisible cursor down.
            st = st.Remove(0, 1)
        Next
        ' Only the per-call scratch tile is released. g and img stay alive for later calls, for
        ' printing and for the preview.
        g1.Dispose()
        img1.Dispose()
    End Sub
    '
    Sub gyou3(xx As Integer, yy As Integer, st As String, su As Integer)
        ' gyou3 reads the same markup as gyou2 and draws on the master sheet through g. It uses a
        ' fixed bold font set, tighter advances and a 35 px row step, and it adds a "¡" marker
        ' that draws a small "4".
        Dim img1 As New Bitmap(50, 100)
        Dim g1 As Graphics = Graphics.FromImage(img1)
        Dim i, j, l, m, n, x, z As Integer
        Dim st1, st2, st3, st4 As String
        Dim muki As Boolean
        Dim w, k As Integer
        Dim iix, iiy As Integer
        Dim iz, siz, ti As Integer
        Dim wi, wwi, iwi As Integer
        Dim wi0, wwi0, siz0, iwi0 As Integer
        Dim asiz As Integer
        Dim asiz0 As Integer
        Dim fntl As Font
        Dim fntl2 As Font
        ' This local fntt hides the 12-point field of the same name. Inside gyou3, fntt means the
        ' bold 9-point fnttb.
        Dim fntt As Font
        Dim typeshita As Integer
        Dim typekip As Integer
        Dim typekipiuwa As Integer
        Dim typekipishita As Integer
        Dim typeaue As Integer
        Dim typekippp As Integer
        Dim typepoint1 As Integer
        Dim typepoint2 As Integer

        ' typekip is the letter and fraction-glyph pitch, typeshita the width of "m" and "w",
        ' typekipiuwa the half-width advance, typekipishita the full-width advance, typeaue the
        ' per-character width of "@" groups, typepoint1 and typepoint2 the bracket and superscript
        ' advances, and typekippp the letter drop.
        fntl = fntgb
        fntl2 = fntgeb
        fntt = fnttb
        ' Every advance is tighter than in gyou2: "m" and "w" take 19 px against 22, letters 13
        ' against 15, half-width 11 against 14, and full-width 24 against 28.
        typeshita = 19
        typekip = 13
        typekipiuwa = 11
        typekipishita = 24
        typekippp = 4
        typeaue = 14
        typepoint1 = 8
        typepoint2 = 8

        muki = False
        ' Rows are 35 px apart, 5 px closer than in gyou2.
        asiz = 35
        iix = xx
        iiy = yy + 12
        x = 0
        z = 0
        ' The pass count is fixed at the entry length, as in gyou2, so the paired markers' padding
        ' rules apply unchanged.
        For i = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                muki = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    muki = False
                Else
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                        ' Letters use the bold italic fntl2 and sit at iiy - 2, 2 px lower than in
                        ' gyou2.
                        g.DrawString(Strings.Left(st, 1), fntl2, Brushes.Black, iix + x, iiy - 6 + typekippp)
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            x = x + typeshita
                        Else
                            x = x + typekip
                        End If
                        z = z + 1
                    Else
                        If Strings.Left(st, 1) = "~" Then
                            ' "~" draws a small "3" at iiy + 1 and advances only 8 px, against 12
                            ' in gyou2.
                            g.DrawString("3", fntt, Brushes.Black, iix + x + 3, iiy + 1)
                            x = x + typepoint2
                            z = z + 1
                        Else
                            If Strings.Left(st, 1) = "¡" Then
                                ' "¡" has no branch in gyou2 or gyou23. It draws a small "4" where
                                ' "~" draws its "3" and advances the same 8 px.
                                g.DrawString("4", fntt, Brushes.Black, iix + x + 3, iiy + 1)
                                x = x + typepoint2
                                z = z + 1
                            Else
                                If Strings.Left(st, 1) = "Í" Then
                                    g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g1.DrawString("(", fntl, Brushes.Black, -7, 0)
                                    ' "(", ")", "{" and "}" are stretched to 210 px tall here.
                                    ' Each tile is opaque white over its whole
                                    ' box.
                                    g.DrawImage(img1, iix + x + 5, iiy - 12, 50, 210)
                                    ' Openers advance 8 px and closers 9 (11 - 5 + 3), so a pair
                                    ' takes 17 px against 23 in gyou2. The stretched height is 210
                                    ' px.
                                    x = x + typepoint1
                                    z = z + 1
                                Else
                                    If Strings.Left(st, 1) = "Ì" Then
                                        g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g1.DrawString(")", fntl, Brushes.Black, -4, 0)
                                        g.DrawImage(img1, iix + x + 3, iiy - 12, 50, 210)
                                        x = x + typekipiuwa - 5 + 3
                                        z = z + 1
                                    Else
                                        If Strings.Left(st, 1) = "Ú" Then
                                            g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g1.DrawString("{", fntl, Brushes.Black, -7, 0)
                                            g.DrawImage(img1, iix + x + 5, iiy - 12, 50, 210)
                                            x = x + typepoint1
                                            z = z + 1
                                        Else
                                            If Strings.Left(st, 1) = "Ù" Then
                                                g1.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                                g1.DrawString("}", fntl, Brushes.Black, -4, 0)
                                                g.DrawImage(img1, iix + x + 3, iiy - 12, 50, 210)
                                                x = x + typekipiuwa - 5 + 3
                                                z = z + 1
                                            Else
                                                If Strings.Left(st, 1) = "&" Then
                                                    ' Root parsing is the same as in gyou2, so a closing
                                                    ' "&" is required and the closing one is dropped by
                                                    ' the bottom Remove.
                                                    st = st.Remove(0, 1) + "   "
                                                    iz = st.IndexOf("&")
                                                    st1 = Strings.Left(st, iz)
                                                    st2 = ""
                                                    For j = 1 To st1.Length + 2
                                                        st2 = st2 + " "
                                                    Next
                                                    st = st.Remove(0, iz) + st2

                                                    ' The √ sits 1 px above the row line and the
                                                    ' radicand 1 px below it, starting 12 px right of
                                                    ' the sign.
                                                    g.DrawString("√", fntl, Brushes.Black, iix + x + 3, iiy - 1)
                                                    g.DrawString(st1, fntl, Brushes.Black, iix + x + 3 + 12, iiy + 1)
                                                    ' For "&12&", x grows by 2 × 13 + 17 = 43, and the
                                                    ' overline at iiy covers the last 24 px (12 per
                                                    ' character) ending at the new x.
                                                    x = x + st1.Length * 13 + 17
                                                    z = z + st1.Length + 1
                                                    g.DrawLine(pen1b, iix + x - st1.Length * 12, iiy + 0, iix + x, iiy + 0)
                                                Else
                                                    If Strings.Left(st, 1) = "@" Then
                                                        st = st.Remove(0, 1) + "   "
                                                        iz = st.IndexOf("@")
                                                        st1 = Strings.Left(st, iz)
                                                        st2 = ""
                                                        For j = 1 To st1.Length + 2
                                                            st2 = st2 + " "
                                                        Next
                                                        st = st.Remove(0, iz) + st2

                                                        g.DrawString(st1, fntl, Brushes.Black, iix + x + 3, iiy)
                                                        ' "@" groups take 14 px per character here, while
                                                        ' the "¢" groups below keep gyou2's 16 px and its
                                                        ' arc geometry.
                                                        x = x + st1.Length * typeaue
                                                        z = z + st1.Length
                                                    Else
                                                        If Strings.Left(st, 1) = "¢" Then
                                                            st = st.Remove(0, 1) + "   "
                                                            iz = st.IndexOf("¢")
                                                            st1 = Strings.Left(st, iz)
                                                            st2 = ""
                                                            For j = 1 To st1.Length + 2
                                                                st2 = st2 + " "
                                                            Next
                                                            st = st.Remove(0, iz) + st2

                                                            g.DrawString(st1, fntl, Brushes.Black, iix + x + 3, iiy)
                                                            x = x + st1.Length * 16
                                                            z = z + st1.Length
                                                            g.DrawArc(pen1b, iix + x - st1.Length * 8 - 8, iiy - 2, 24, 10, 185, 170)
                                                        Else
                                                            If Strings.Left(st, 1) = "Æ" Then
                                                                ' Plus-minus keeps gyou2's offsets and 17 px
                                                                ' advance, drawn in the bold font.
                                                                g.DrawString("+", fntl, Brushes.Black, iix + x + 3, iiy - 2)
                                                                g.DrawString("-", fntl, Brushes.Black, iix + x + 3, iiy + 8)
                                                                x = x + 17
                                                                z = z + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "^" Then
                                                                    g.DrawString("2", fntt, Brushes.Black, iix + x + 3, iiy + 1)
                                                                    ' "^" advances 8 px, but "Ò" and "Ó" below keep
                                                                    ' gyou2's 12 px advance.
                                                                    x = x + typepoint2
                                                                    z = z + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ò" Then
                                                                        g.DrawString("2", fntt, Brushes.Black, iix + x + 3, iiy - 12)
                                                                        x = x + 12
                                                                        z = z + 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "Ó" Then
                                                                            g.DrawString("3", fntt, Brushes.Black, iix + x + 3, iiy - 12)
                                                                            x = x + 12
                                                                            z = z + 1
                                                                        Else
                                                                            If Strings.Left(st, 1) = "#" Then

                                                                                ' Fraction parsing is identical to gyou2, so the "/"
                                                                                ' and the closing "#" are both required.
                                                                                st = st.Remove(0, 1) + "  "
                                                                                iz = st.IndexOf("/")
                                                                                st1 = Strings.Left(st, iz)
                                                                                st = st.Remove(0, iz + 1) + "                   　  "
                                                                                iz = st.IndexOf("#")
                                                                                st2 = Strings.Left(st, iz)
                                                                                st = st.Remove(0, iz) + "                    　 " '先頭～「#」を削除 

                                                                                x = x + 2
                                                                                If st1 = "0" Then
                                                                                    g.DrawString("0", fntl, Brushes.Black, iix + x, iiy)
                                                                                    ' The "0" shortcut advances 13 px here, against 15
                                                                                    ' in gyou2.
                                                                                    x = x + typekip
                                                                                    z = z + 1
                                                                                Else
                                                                                    If st2 = "1" Then
                                                                                        g.DrawString(st1, fntl, Brushes.Black, iix + x, iiy)
                                                                                        ' An inline numerator takes 13 px per character.
                                                                                        x = x + st1.Length * typekip
                                                                                        z = z + st1.ToString.Length
                                                                                    Else
                                                                                        If st1.ToString.Length < st2.ToString.Length Then
                                                                                            ' The shift stays at 7 px per extra denominator
                                                                                            ' character, as in gyou2, although numerator glyphs
                                                                                            ' here step 11 px.
                                                                                            ti = (st2.ToString.Length - st1.ToString.Length) * 7
                                                                                            siz = iix + x + 5  '最初の座標（左上の座標）
                                                                                            siz0 = 0 '表示幅
                                                                                            wi = 0 '開始位置Ⅹ座標
                                                                                            wi0 = 0
                                                                                            iwi0 = 0
                                                                                            wwi = 0 '終了位置
                                                                                            For iz = 0 To st1.Length - 1
                                                                                                If st1.Substring(iz, 1) = "√" Then '左から（0、１．．．。）の文字が
                                                                                                    g.DrawString("√", fntl, Brushes.Black, siz + ti, iiy - 12)
                                                                                                    ' A root moves the numerator on by 15 px (typekip +
                                                                                                    ' 2) and marks the overline start at siz + 18.
                                                                                                    wi = siz + typekip + 5
                                                                                                    siz = siz + typekip + 2
                                                                                                    siz0 = 6
                                                                                                    iwi0 = 2
                                                                                                    w = siz
                                                                                                    k = st1.Length - st1.IndexOf("√")
                                                                                                Else
                                                                                                    If st1.Substring(iz, 1) = "Æ" Then '左から（0、１．．．。）の文字が
                                                                                                        ' "+" is drawn at iiy - 11 and "-" at iiy - 4,
                                                                                                        ' advancing 11 px.
                                                                                                        g.DrawString("+", fntl, Brushes.Black, siz + ti, iiy - typekipiuwa)
                                                                                                        g.DrawString("-", fntl, Brushes.Black, siz + ti, iiy - 4)
                                                                                                        siz = siz + typekipiuwa
                                                                                                    Else
                                                                                                        If st1.Substring(iz, 1) = "^" Then
                                                                                                            ' The small "2" sits at iiy - 11, 1 px lower than in
                                                                                                            ' gyou2.
                                                                                                            g.DrawString("2", fntt, Brushes.Black, siz + ti + 4, iiy - 12 + 1)
                                                                                                            siz = siz + 10
                                                                                                        Else
                                                                                                            If st1.Substring(iz, 1) >= "a" And st1.Substring(iz, 1) <= "z" Then
                                                                                                                ' Numerator letters sit at iiy - 13 in fntl2.
                                                                                                                g.DrawString(st1.Substring(iz, 1), fntl2, Brushes.Black, siz + ti, iiy - 12 - 5 + typekippp)
                                                                                                            Else
                                                                                                                g.DrawString(st1.Substring(iz, 1), fntl, Brushes.Black, siz + ti, iiy - 12)
                                                                                                            End If
                                                                                                            ' Every plain numerator character advances 11 px.
                                                                                                            siz = siz + typekipiuwa
                                                                                                        End If
                                                                                                    End If
                                                                                                    If siz0 = 6 Then
                                                                                                        If st1.Substring(iz, 1) = "+" Or st1.Substring(iz, 1) = "-" Then
                                                                                                            wwi = siz + 5 - typekipiuwa
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            If st1.IndexOf("√") >= 0 Then
                                                                                                ' The overline sits at iiy - 13, 2 px higher than
                                                                                                ' gyou2's. It is 13 px per counted character minus
                                                                                                ' 7, so "2√3" gives k = 2 and a 19 px line.
                                                                                                g.DrawLine(pen1b, w + ti, iiy - 13, w + ti + typekip * k - 7, iiy - 13)
                                                                                            End If

                                                                                            For iz = 0 To st2.Length - 1
                                                                                                If st2.Substring(iz, 1) >= "a" And st2.Substring(iz, 1) <= "z" Then
                                                                                                    ' Denominator glyphs step 13 px, and letters sit at
                                                                                                    ' iiy + 10.
                                                                                                    g.DrawString(st2.Substring(iz, 1), fntl2, Brushes.Black, iix + x + 5 + typekip * iz, 23 + iiy - 12 - 5 + typekippp)
                                                                                                Else
                                                                                                    If st2.Substring(iz, 1) = "^" Then
                                                                                                        g.DrawString("2", fntt, Brushes.Black, iix + x + 5 + typekip * iz, 23 + iiy - 12 + 2)
                                                                                                    Else
                                                                                                        If st2.Substring(iz, 1) = "ß" Then
                                                                                                            g.DrawString("√", fntl, Brushes.Black, iix + x + 5 + typekip * iz, 23 + iiy - 8)
                                                                                                            muki = True
                                                                                                            ' The overline starts at x + 26 + 13 × iz, which is
                                                                                                            ' 21 px right of the √ glyph at x + 5 + 13 × iz.
                                                                                                            g.DrawLine(pen1b, iix + x + typekip + typekip * (iz + 1), 25 + iiy - 9, iix + x + typekip + typekip * (iz + 1) + 10, 25 + iiy - 9)
                                                                                                        Else
                                                                                                            If st2.Substring(iz, 1) = "á" Then
                                                                                                                g.DrawString("√", fntl, Brushes.Black, iix + x + 5 + typekip * iz, 23 + iiy - 8)
                                                                                                                muki = True
                                                                                                                g.DrawLine(pen1b, iix + x + typekip + typekip * (iz + 1), 25 + iiy - 9, iix + x + typekip + typekip * (iz + 1) + 25, 25 + iiy - 9)
                                                                                                            Else
                                                                                                                If muki = False Then
                                                                                                                    ' Plain denominator characters sit at iiy + 13, or
                                                                                                                    ' at iiy + 15 after a root has set muki.
                                                                                                                    g.DrawString(st2.Substring(iz, 1), fntl, Brushes.Black, iix + x + 5 + typekip * iz, 23 + iiy - 10)
                                                                                                                Else
                                                                                                                    g.DrawString(st2.Substring(iz, 1), fntl, Brushes.Black, iix + x + 5 + typekip * iz, 23 + iiy - 8)
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' The bar width is 9 px per denominator character
                                                                                            ' plus 5. For "12", iwi = 23, the bar at iiy + 12
                                                                                            ' runs 31 px from x + 5, and x grows by 35.
                                                                                            iwi = st2.ToString.Length * 9 + 5
                                                                                            g.DrawLine(pen1b, iix + x + 5, 25 + iiy - 13, iix + x + iwi + 13, 25 + iiy - 13)
                                                                                            x = x + iwi + 7 + 5
                                                                                            z = z + st2.ToString.Length + 1
                                                                                        Else
                                                                                            ' In this branch the denominator shift is only 3 px
                                                                                            ' per extra numerator character, not the 7 used
                                                                                            ' above.
                                                                                            ti = (st1.ToString.Length - st2.ToString.Length) * 3
                                                                                            siz = iix + x + 5  '最初の座標（左上の座標）
                                                                                            siz0 = 0 '表示幅
                                                                                            wi = 0 '開始位置Ⅹ座標
                                                                                            wi0 = 0
                                                                                            iwi0 = 0
                                                                                            wwi = 0 '終了位置
                                                                                            For iz = 0 To st1.Length - 1
                                                                                                If st1.Substring(iz, 1) = "√" Then '左から（0、１．．．。）の文字が
                                                                                                    ' In this branch the numerator √ sits at iiy - 14, 2
                                                                                                    ' px above the other branch's.
                                                                                                    g.DrawString("√", fntl, Brushes.Black, siz, iiy - 14)
                                                                                                    wi = siz + typekip + 5
                                                                                                    siz = siz + typekip + 2
                                                                                                    siz0 = 6
                                                                                                    iwi0 = 2
                                                                                                Else
                                                                                                    If st1.Substring(iz, 1) = "Æ" Then '左から（0、１．．．。）の文字が
                                                                                                        g.DrawString("+", fntl, Brushes.Black, siz, iiy - typekipiuwa)
                                                                                                        g.DrawString("-", fntl, Brushes.Black, siz, iiy - 4)
                                                                                                        siz = siz + typekipiuwa
                                                                                                    Else
                                                                                                        If st1.Substring(iz, 1) = "^" Then
                                                                                                            g.DrawString("2", fntt, Brushes.Black, siz + 4, iiy - 12)
                                                                                                            siz = siz + 10
                                                                                                        Else
                                                                                                            If st1.Substring(iz, 1) >= "a" And st1.Substring(iz, 1) <= "z" Then
                                                                                                                g.DrawString(st1.Substring(iz, 1), fntl2, Brushes.Black, siz, iiy - 12 - 5 + typekippp)
                                                                                                            Else
                                                                                                                g.DrawString(st1.Substring(iz, 1), fntl, Brushes.Black, siz, iiy - 12)
                                                                                                            End If
                                                                                                            siz = siz + typekipiuwa
                                                                                                        End If
                                                                                                    End If
                                                                                                    If siz0 = 6 Then
                                                                                                        If st1.Substring(iz, 1) = "+" Or st1.Substring(iz, 1) = "-" Then
                                                                                                            wwi = siz + 5 - typekipiuwa
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            If siz0 = 6 Then
                                                                                                wi0 = siz + 5
                                                                                                If wi0 > wwi And wwi > 0 Then
                                                                                                    ' Both overline cases sit at iiy - 13 here, matching
                                                                                                    ' the shorter-numerator branch.
                                                                                                    g.DrawLine(pen1b, wi, iiy - 13, wwi, iiy - 13)
                                                                                                Else
                                                                                                    g.DrawLine(pen1b, wi, iiy - 13, wi0, iiy - 13)
                                                                                                End If
                                                                                            End If

                                                                                            For iz = 0 To st2.Length - 1
                                                                                                If st2.Substring(iz, 1) >= "a" And st2.Substring(iz, 1) <= "z" Then
                                                                                                    ' With ti at 3 px per extra numerator character,
                                                                                                    ' "√2+1" over "2" gives ti = 9 and iwi0 = 2, so the
                                                                                                    ' denominator starts at x + 16.
                                                                                                    g.DrawString(st2.Substring(iz, 1), fntl2, Brushes.Black, iix + x + 5 + ti + iwi0 + typekip * iz, 23 + iiy - 12 - 5 + typekippp)
                                                                                                Else
                                                                                                    If st2.Substring(iz, 1) = "^" Then
                                                                                                        g.DrawString("2", fntt, Brushes.Black, iix + x + 5 + ti + iwi0 + typekip * iz, 23 + iiy - 12 + 2)
                                                                                                    Else
                                                                                                        If st2.Substring(iz, 1) = "ß" Then
                                                                                                            g.DrawString("√", fntl, Brushes.Black, iix + x + 5 + ti + iwi0 + typekip * iz, 23 + iiy - 8)
                                                                                                            muki = True
                                                                                                            g.DrawLine(pen1b, iix + x + typekip + ti + iwi0 + typekip * (iz + 1), 25 + iiy - 9, iix + x + typekip + ti + iwi0 + typekip * (iz + 1) + 10, 25 + iiy - 9)
                                                                                                        Else
                                                                                                            If st2.Substring(iz, 1) = "á" Then
                                                                                                                g.DrawString("√", fntl, Brushes.Black, iix + x + 5 + ti + iwi0 + typekip * iz, 23 + iiy - 8)
                                                                                                                muki = True
                                                                                                                g.DrawLine(pen1b, iix + x + typekip + ti + iwi0 + typekip * (iz + 1), 25 + iiy - 9, iix + x + typekip + ti + iwi0 + typekip * (iz + 1) + 25, 25 + iiy - 9)
                                                                                                            Else
                                                                                                                If muki = False Then
                                                                                                                    ' Plain denominator characters sit at iiy + 11 here,
                                                                                                                    ' 2 px above the shorter-numerator branch's iiy +
                                                                                                                    ' 13.
                                                                                                                    g.DrawString(st2.Substring(iz, 1), fntl, Brushes.Black, iix + x + 5 + ti + iwi0 + typekip * iz, 23 + iiy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(st2.Substring(iz, 1), fntl, Brushes.Black, iix + x + 5 + ti + iwi0 + typekip * iz, 23 + iiy - 8)
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' For "√2+1" over "2", iwi = 4 × 11 + 5 = 49, the
                                                                                            ' bar ends at x + 62 and x grows by 62.
                                                                                            iwi = st1.ToString.Length * typekipiuwa + 5
                                                                                            g.DrawLine(pen1b, iix + x + 5, 25 + iiy - 13, iix + x + iwi + 7 + siz0, 25 + iiy - 13)
                                                                                            x = x + iwi + 7 + 5 + siz0 - 5
                                                                                            z = z + st1.ToString.Length + 1
                                                                                        End If
                                                                                    End If
                                                                                End If

                                                                            Else
                                                                                g.DrawString(Strings.Left(st, 1), fntl, Brushes.Black, iix + x, iiy)
                                                                                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                    ' Half-width characters, padding spaces included,
                                                                                    ' advance 11 px; full-width ones advance 24 px.
                                                                                    x = x + typekipiuwa
                                                                                    z = z + 1
                                                                                Else
                                                                                    If Strings.Left(st, 1) = "°" Then
                                                                                        x = x + 12
                                                                                    Else
                                                                                        x = x + typekipishita
                                                                                    End If
                                                                                    z = z + 2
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
            ' Same wrap rule as gyou2. With su = 24, a row breaks at 48 half-width units or past
            ' 648 px.
            If z >= su * 2 Or x > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    ' The carried punctuation is drawn in the bold fntl, matching the rest of the
                    ' row.
                    g.DrawString(Mid(st, 2, 1), fntl, Brushes.Black, iix + x, iiy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                asiz0 = x
                z = 0
                iiy = iiy + asiz
                x = 0

            End If
            ' Same pass invariant as gyou2: the padding keeps st non-empty until the fixed pass
            ' count runs out.
            st = st.Remove(0, 1)
        Next
        ' Only the per-call scratch tile is released; g and img stay open.
        g1.Dispose()
        img1.Dispose()
    End Sub
    '
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        ' These locals hide the master sheet fields img and g. Inside gyou23, g means this 50×100
        ' scratch tile, and all visible output goes to g3.
        Dim img As New Bitmap(50, 100)
        Dim g As Graphics = Graphics.FromImage(img)
        Dim i, j, l, m, n, x, z As Integer
        Dim st1, st2, st3, st4 As String
        Dim w, k As Integer
        Dim iix, iiy As Integer
        Dim iz, siz, ti As Integer
        Dim wi, wwi, iwi As Integer
        Dim wi0, wwi0, siz0, iwi0 As Integer
        Dim asiz As Integer
        Dim asiz0 As Integer

        ' gyou23 keeps gyou2's advances, 40 px row step and fonttype1 to fonttype3, so Load's font
        ' choice applies here. Only the target differs, and several markers are absent.
        asiz = 40
        iix = xx
        iiy = yy + 12
        x = 0
        z = 0
        ' Pass count is fixed at the entry length, as in gyou2, so the padding rules for paired
        ' markers still apply.
        For i = 1 To st.Length
            ' Unlike gyou2, this letter test checks only the head against "a" and "z". There are
            ' no "Þ" or "Ý" switches and no muki, so those characters reach the default branch and
            ' are drawn as glyphs.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, iix + x, iiy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    x = x + 22
                Else
                    x = x + 15
                End If
                z = z + 1
            Else
                If Strings.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, iix + x + 3, iiy)
                    x = x + 12
                    z = z + 1
                Else
                    If Strings.Left(st, 1) = "Í" Then
                        g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                        g.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                        g3.DrawImage(img, iix + x + 5, iiy - 12, 50, 200)
                        x = x + 11
                        z = z + 1
                    Else
                        If Strings.Left(st, 1) = "Ì" Then
                            g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                            g3.DrawImage(img, iix + x + 3, iiy - 12, 50, 200)
                            x = x + 14 - 5 + 3
                            z = z + 1
                        Else
                            If Strings.Left(st, 1) = "Ú" Then
                                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                g3.DrawImage(img, iix + x + 5, iiy - 12, 50, 200)
                                x = x + 11
                                z = z + 1
                            Else
                                If Strings.Left(st, 1) = "Ù" Then
                                    g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                    g3.DrawImage(img, iix + x + 3, iiy - 12, 50, 200)
                                    x = x + 14 - 5 + 3
                                    z = z + 1
                                Else
                                    If Strings.Left(st, 1) = "&" Then
                                        st = st.Remove(0, 1) + "   "
                                        iz = st.IndexOf("&")
                                        st1 = Strings.Left(st, iz)
                                        st2 = ""
                                        For j = 1 To st1.Length + 2
                                            st2 = st2 + " "
                                        Next
                                        st = st.Remove(0, iz) + st2

                                        g3.DrawString("√", fonttype1, Brushes.Black, iix + x + 3, iiy)
                                        g3.DrawString(st1, fonttype1, Brushes.Black, iix + x + 3 + 19, iiy)
                                        ' Root width and overline match gyou2, so "&12&" grows x
                                        ' by 56 with a 32 px overline.
                                        x = x + st1.Length * 16 + 24
                                        z = z + st1.Length + 1
                                        g3.DrawLine(pen1b, iix + x - st1.Length * 16, iiy + 1, iix + x, iiy + 1)
                                    Else
                                        If Strings.Left(st, 1) = "@" Then
                                            st = st.Remove(0, 1) + "   "
                                            iz = st.IndexOf("@")
                                            st1 = Strings.Left(st, iz)
                                            st2 = ""
                                            For j = 1 To st1.Length + 2
                                                st2 = st2 + " "
                                            Next
                                            st = st.Remove(0, iz) + st2

                                            g3.DrawString(st1, fonttype1, Brushes.Black, iix + x + 3, iiy)
                                            x = x + st1.Length * 16
                                            z = z + st1.Length
                                        Else
                                            If Strings.Left(st, 1) = "¢" Then
                                                st = st.Remove(0, 1) + "   "
                                                iz = st.IndexOf("¢")
                                                st1 = Strings.Left(st, iz)
                                                st2 = ""
                                                For j = 1 To st1.Length + 2
                                                    st2 = st2 + " "
                                                Next
                                                st = st.Remove(0, iz) + st2

                                                g3.DrawString(st1, fonttype1, Brushes.Black, iix + x + 3, iiy)
                                                x = x + st1.Length * 16
                                                z = z + st1.Length
                                                g3.DrawArc(pen1b, iix + x - st1.Length * 8 - 8, iiy - 2, 24, 10, 185, 170)
                                            Else
                                                If Strings.Left(st, 1) = "Æ" Then
                                                    g3.DrawString("+", fonttype1, Brushes.Black, iix + x + 3, iiy - 2)
                                                    g3.DrawString("-", fonttype1, Brushes.Black, iix + x + 3, iiy + 8)
                                                    x = x + 17
                                                    z = z + 1
                                                Else
                                                    If Strings.Left(st, 1) = "^" Then
                                                        g3.DrawString("2", fonttype2, Brushes.Black, iix + x + 3, iiy)
                                                        x = x + 12
                                                        z = z + 1
                                                    Else
                                                        If Strings.Left(st, 1) = "Ò" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, iix + x + 3, iiy - 12)
                                                            x = x + 12
                                                            z = z + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ó" Then
                                                                g3.DrawString("3", fonttype2, Brushes.Black, iix + x + 3, iiy - 12)
                                                                x = x + 12
                                                                z = z + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "#" Then

                                                                    ' Fraction parsing is identical to gyou2, so the "/"
                                                                    ' and the closing "#" are required.
                                                                    st = st.Remove(0, 1) + "  "
                                                                    iz = st.IndexOf("/")
                                                                    st1 = Strings.Left(st, iz)
                                                                    st = st.Remove(0, iz + 1) + "                   　  "
                                                                    iz = st.IndexOf("#")
                                                                    st2 = Strings.Left(st, iz)
                                                                    st = st.Remove(0, iz) + "                    　 " '先頭～「#」を削除 

                                                                    x = x + 2
                                                                    If st1 = "0" Then
                                                                        g3.DrawString("0", fonttype1, Brushes.Black, iix + x, iiy)
                                                                        x = x + 15
                                                                        z = z + 1
                                                                    Else
                                                                        If st2 = "1" Then
                                                                            g3.DrawString(st1, fonttype1, Brushes.Black, iix + x, iiy)
                                                                            x = x + st1.Length * 15
                                                                            z = z + st1.ToString.Length
                                                                        Else
                                                                            If st1.ToString.Length < st2.ToString.Length Then
                                                                                ti = (st2.ToString.Length - st1.ToString.Length) * 7
                                                                                siz = iix + x + 5  '最初の座標（左上の座標）
                                                                                siz0 = 0 '表示幅
                                                                                wi = 0 '開始位置Ⅹ座標
                                                                                wi0 = 0
                                                                                iwi0 = 0
                                                                                wwi = 0 '終了位置
                                                                                For iz = 0 To st1.Length - 1
                                                                                    If st1.Substring(iz, 1) = "√" Then '左から（0、１．．．。）の文字が
                                                                                        ' This branch sets wi, wwi and wi0 but not w or k.
                                                                                        ' Its overline below runs from wi + ti, shifted like
                                                                                        ' the numerator glyphs.
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, siz + ti, iiy - 12)
                                                                                        wi = siz + 15 + 5
                                                                                        siz = siz + 15 + 2
                                                                                        siz0 = 6
                                                                                        iwi0 = 2
                                                                                    Else
                                                                                        If st1.Substring(iz, 1) = "Æ" Then '左から（0、１．．．。）の文字が
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, siz + ti, iiy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, siz + ti, iiy - 4)
                                                                                            siz = siz + 14
                                                                                        Else
                                                                                            If st1.Substring(iz, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, siz + ti + 4, iiy - 12)
                                                                                                siz = siz + 10
                                                                                            Else
                                                                                                If st1.Substring(iz, 1) >= "a" And st1.Substring(iz, 1) <= "z" Then
                                                                                                    g3.DrawString(st1.Substring(iz, 1), fonttype3, Brushes.Black, siz + ti, iiy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(st1.Substring(iz, 1), fonttype1, Brushes.Black, siz + ti, iiy - 12)
                                                                                                End If
                                                                                                siz = siz + 14
                                                                                            End If
                                                                                        End If
                                                                                        If siz0 = 6 Then
                                                                                            If st1.Substring(iz, 1) = "+" Or st1.Substring(iz, 1) = "-" Then
                                                                                                wwi = siz + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                If siz0 = 6 Then
                                                                                    wi0 = siz + 5
                                                                                    If wi0 > wwi And wwi > 0 Then
                                                                                        ' The overline ends at the last "+" or "-" after the
                                                                                        ' root, or 5 px past the numerator, with both ends
                                                                                        ' shifted by ti.
                                                                                        g3.DrawLine(pen1b, wi + ti, iiy - 11, wwi + ti, iiy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, wi + ti, iiy - 11, wi0 + ti, iiy - 11)
                                                                                    End If
                                                                                End If

                                                                                ' Denominators here handle only letters, "^" and
                                                                                ' plain characters. "ß" and "á" have no branch in
                                                                                ' gyou23, so they are drawn as they stand at iiy +
                                                                                ' 11.
                                                                                For iz = 0 To st2.Length - 1
                                                                                    If st2.Substring(iz, 1) >= "a" And st2.Substring(iz, 1) <= "z" Then
                                                                                        g3.DrawString(st2.Substring(iz, 1), fonttype3, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If st2.Substring(iz, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(st2.Substring(iz, 1), fonttype1, Brushes.Black, iix + x + 5 + 15 * iz, 23 + iiy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' For "12", iwi = 31, the bar is 39 px and x grows
                                                                                ' by 43, as in gyou2.
                                                                                iwi = st2.ToString.Length * 13 + 5
                                                                                g3.DrawLine(pen1b, iix + x + 5, 25 + iiy - 12, iix + x + iwi + 13, 25 + iiy - 12)
                                                                                x = x + iwi + 7 + 5
                                                                                z = z + st2.ToString.Length + 1
                                                                            Else
                                                                                ti = (st1.ToString.Length - st2.ToString.Length) * 7
                                                                                siz = iix + x + 5  '最初の座標（左上の座標）
                                                                                siz0 = 0 '表示幅
                                                                                wi = 0 '開始位置Ⅹ座標
                                                                                wi0 = 0
                                                                                iwi0 = 0
                                                                                wwi = 0 '終了位置
                                                                                For iz = 0 To st1.Length - 1
                                                                                    If st1.Substring(iz, 1) = "√" Then '左から（0、１．．．。）の文字が
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, siz, iiy - 12)
                                                                                        wi = siz + 15 + 5
                                                                                        siz = siz + 15 + 2
                                                                                        siz0 = 6
                                                                                        iwi0 = 2
                                                                                    Else
                                                                                        If st1.Substring(iz, 1) = "Æ" Then '左から（0、１．．．。）の文字が
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, siz, iiy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, siz, iiy - 4)
                                                                                            siz = siz + 14
                                                                                        Else
                                                                                            If st1.Substring(iz, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, siz + 4, iiy - 12)
                                                                                                siz = siz + 10
                                                                                            Else
                                                                                                If st1.Substring(iz, 1) >= "a" And st1.Substring(iz, 1) <= "z" Then
                                                                                                    ' Letters in this branch sit at iiy - 15, 2 px lower
                                                                                                    ' than the matching branch of gyou2.
                                                                                                    g3.DrawString(st1.Substring(iz, 1), fonttype3, Brushes.Black, siz, iiy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(st1.Substring(iz, 1), fonttype1, Brushes.Black, siz, iiy - 12)
                                                                                                End If
                                                                                                siz = siz + 14
                                                                                            End If
                                                                                        End If
                                                                                        If siz0 = 6 Then
                                                                                            If st1.Substring(iz, 1) = "+" Or st1.Substring(iz, 1) = "-" Then
                                                                                                wwi = siz + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                If siz0 = 6 Then
                                                                                    wi0 = siz + 5
                                                                                    If wi0 > wwi And wwi > 0 Then
                                                                                        g3.DrawLine(pen1b, wi, iiy - 11, wwi, iiy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, wi, iiy - 11, wi0, iiy - 11)
                                                                                    End If
                                                                                End If

                                                                                For iz = 0 To st2.Length - 1
                                                                                    If st2.Substring(iz, 1) >= "a" And st2.Substring(iz, 1) <= "z" Then
                                                                                        ' The denominator starts at x + 5 + ti + iwi0 and
                                                                                        ' steps 15 px, as in gyou2's longer-numerator
                                                                                        ' branch.
                                                                                        g3.DrawString(st2.Substring(iz, 1), fonttype3, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If st2.Substring(iz, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(st2.Substring(iz, 1), fonttype1, Brushes.Black, iix + x + 5 + ti + iwi0 + 15 * iz, 23 + iiy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' The bar width comes from the numerator, 14 px per
                                                                                ' character plus 5, and a root adds siz0 = 6 to both
                                                                                ' the bar and the advance.
                                                                                iwi = st1.ToString.Length * 14 + 5
                                                                                g3.DrawLine(pen1b, iix + x + 5, 25 + iiy - 12, iix + x + iwi + 7 + siz0, 25 + iiy - 12)
                                                                                x = x + iwi + 7 + 5 + siz0 - 5
                                                                                z = z + st1.ToString.Length + 1
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Default glyphs go to g3 with gyou2's widths: 14 px
                                                                    ' for one Shift_JIS byte, 28 for two, and 12 for
                                                                    ' "°".
                                                                    g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, iix + x, iiy)
                                                                    If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                        x = x + 14
                                                                        z = z + 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "°" Then
                                                                            x = x + 12
                                                                        Else
                                                                            x = x + 28
                                                                        End If
                                                                        z = z + 2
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
            ' Same wrap and punctuation rule as gyou2, applied to g3.
            If z >= su * 2 Or x > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    ' The carried punctuation is drawn on g3 like the rest of the row.
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, iix + x, iiy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                asiz0 = x
                z = 0
                iiy = iiy + asiz
                x = 0

            End If
            st = st.Remove(0, 1)
        Next
        ' This releases the local scratch tile. The master sheet fields are untouched, because the
        ' locals hide them.
        g.Dispose()
        img.Dispose()
    End Sub
    'イメージをクリップボードにコピー
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' Any click on the preview asks before copying.
        Dim ret As DialogResult =
            MessageBox.Show("クリックボードにコピーしますか？", "",
                            MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        ' Choosing No leaves the clipboard as it was and shows nothing more.
        If ret = DialogResult.Yes Then
            With PictureBox1
                ' Copies the reduced 610×908 preview image. SetDataObject with True keeps it on
                ' the clipboard after the program exits.
                If Not (.Image Is Nothing) Then
                    'クリップボードに画像をコピー
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")

        End If

    End Sub
    Private Sub Form72_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' xxx and yyy hold the top-left corner of the current cell on the master sheet.
        Dim xxx, yyy As Integer
        Dim i As Integer

        ' Picks the bold or regular font set from Form71's RadioButton1 through the default form
        ' instance. This must run before any gyou2 or gyou3 call, because those read fonttype1 to
        ' fonttype3, and DrawString throws ArgumentNullException on a Nothing font.
        If Form71.RadioButton1.Checked = True Then
            ' A checked RadioButton1 selects the bold set fntb, fnttb and fntccb; otherwise fnt,
            ' fntt and fntcc are used.
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        ' Copies slots 1 to 100 from Form71; slot 0 is never filled. Problem i reads slots i, i +
        ' 10, i + 20 and so on, so the six problems use indexes 1–6, 11–16, 21–26, up to 71–76.
        For i = 1 To 100
            ' These reads go through Form71's default instance, so Form71 must already have filled
            ' its arrays when this form loads.
            moniti(i) = Form71.moniti(i)
            monkotas(i) = Form71.monkotas(i)
            za(i) = Form71.za(i)
        Next

        For i = 1 To 100
            ' Only slots 1 to 100 are copied, so mondai(101) to mondai(121) stay Nothing.
            mondai(i) = Form71.mondai(i)
        Next

        ' Clears the master sheet to white once; everything after this draws on top of it.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        monnum = Form71.monnum

        ' Six cells in 2 columns by 3 rows on the 1300×1935 sheet. Columns start at x 0 and 653,
        ' and rows at y 0, 645 and 1290, so i = 5 is placed at (653, 645).
        For i = 1 To 6
            If i = 1 Then
                xxx = 0
                yyy = 0
            End If
            If i = 2 Then
                xxx = 0
                yyy = 645
            End If
            If i = 3 Then
                xxx = 0
                yyy = 1290
            End If
            If i = 4 Then
                xxx = 653
                yyy = 0
            End If
            If i = 5 Then
                xxx = 653
                yyy = 645
            End If
            If i = 6 Then
                xxx = 653
                yyy = 1290
            End If

            ' StrConv with vbWide turns the number into a full-width digit, so 1 becomes "１.". It
            ' is drawn 13 px below the first text row.
            g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0 + xxx, moniti(i) + 13 + yyy)

            ' When mondai(i + 40) holds "kakko", a 150 px brace is drawn at (200, 10) inside the
            ' cell.
            If mondai(i + 40) = "kakko" Then
                gkakko(200 + xxx, 10 + yyy, 150)
            End If
            ' Problem text shorter than 230 characters is drawn here with gyou2 at 20 full-width
            ' characters per row. Longer text is drawn only by the gyou3 calls in the branches
            ' below.
            If mondai(i).Length < 230 Then
                ' With su = 20, a row breaks once x passes 540 px, so text starting at x 20 keeps
                ' its cursor near x 560 inside the 650 px column.
                gyou2(20 + xxx, moniti(i) + yyy, mondai(i), 20)
            End If
            ' Each extra text block is drawn only when both its text and its position are set. A
            ' position of 0 skips the block even when text is present.
            If mondai(i + 10) <> "" And moniti(i + 10) <> 0 Then
                ' VB's <> treats a Nothing string as "", so an unfilled slot is skipped just like
                ' an empty one. mondai(i) above has no such guard and must be set, because .Length
                ' on Nothing throws.
                gyou2(20 + xxx, moniti(i + 10) + yyy, mondai(i + 10), 20)
            End If
            If mondai(i + 20) <> "" And moniti(i + 20) <> 0 Then
                gyou2(20 + xxx, moniti(i + 20) + yyy, mondai(i + 20), 20)
            End If
            If mondai(i + 30) <> "" And moniti(i + 40) <> 0 Then
                ' This block takes its text from slot i + 30 and its vertical position from slot i
                ' + 40.
                gyou2(20 + xxx, moniti(i + 40) + yyy, mondai(i + 30), 20)
            End If

            ' A single space in monkotas(i) marks the three-row layout. In both layouts long
            ' problems use the bold renderer at 24 full-width characters per row.
            If monkotas(i) <> " " Then
                ' A Nothing monkotas(i) also differs from " ", so an unfilled slot takes this
                ' layout.
                If mondai(i).Length < 230 Then
                    gyou2(20 + xxx, moniti(i) + yyy, mondai(i), 20)
                Else
                    gyou3(20 + xxx, moniti(i) + yyy, mondai(i), 24)
                End If
            Else
                If mondai(i).Length >= 230 Then
                    ' In the three-row layout, only text of 230 characters or more is drawn at
                    ' this step.
                    gyou3(20 + xxx, moniti(i) + yyy, mondai(i), 24)
                End If
            End If
            ' The answer line sits at a fixed 590 px below the cell top, with the label at x 100.
            gyou2(100 + xxx, 590 + yyy, "答え．", 18)
        Next
        ' The vertical rule at x 650 separates the columns, since the right column starts at 653.
        ' It runs from y 50 to 1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Shrinks the 1300×1935 sheet to the 610×908 preview. The scale is about 0.469 on both
        ' axes, so the aspect ratio is kept. Printing still uses the full-size sheet.
        Me.gc.DrawImage(img, 0, 0, 610, 908)
        ' canvas matches PictureBox1's size, so it shows without further scaling. The clipboard
        ' copy takes this reduced image.
        PictureBox1.Image = Me.canvas '印刷用のイメージをPictureBox1に表示

    End Sub
End Class
