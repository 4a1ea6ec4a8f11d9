''' <summary>
''' The form builds six randomized word problems of one kind on simultaneous equations, draws the
''' last one into PictureBox1 and its model equations and answers into PictureBox3, and keeps all
''' six in the public arrays so other windows can read them.
''' </summary>
Public Class Form41

    ''' <summary>
    ''' gc is created from canvas when the form object is constructed, so it draws into that exact
    ''' bitmap for the life of the form. Assigning a new Bitmap to canvas later would leave gc still
    ''' drawing into the old one.
    ''' </summary>
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' pic and g4can1 are public bitmaps, each paired with a private Graphics on the next line. As
    ''' with every bitmap field here, that Graphics is made once at construction and reused, so
    ''' drawing through pg or g4c1 changes pic or g4can1 in place.
    ''' </summary>
    Public pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Public g4can1 As New Bitmap(600, 50)
    Dim g4c1 As Graphics = Graphics.FromImage(g4can1)

    ''' <summary>
    ''' PictureBox1 is 600x600, and the subs here clear and show only that part of img.
    ''' </summary>
    Dim img As New Bitmap(1300, 600)
    ''' <summary>
    ''' g is the one drawing target for problem text: gyou2, gkakko, syoki and the mon subs all draw
    ''' through it, so whatever one call draws stays on img until something fills it white again.
    ''' PictureBox1.Image holds a reference to this same bitmap, and the mon subs assign it after
    ''' their drawing is finished.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)

    ''' <summary>
    ''' img2 and img4 are 600x600 bitmaps with their own Graphics, g2 and g4, set up in the same way
    ''' as img and g.
    ''' </summary>
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' img3 is the answer image. kakko and gyou23 draw into it through g3, and PictureBox3 shows
    ''' it. Each draw adds to what is already on the bitmap, so old answers stay visible until one
    ''' of the clearing subs whitens that area.
    ''' </summary>
    Dim img3 As New Bitmap(500, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)

    ''' <summary>
    ''' fnt is the body text, fntcc the italic variables, and fntt the small digits for exponents.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23) '長方形内の文字 
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc is the 26-point face that kakko and gkakko use for their single brace glyph. They draw
    ''' it small and then stretch it vertically, so its size sets the stroke weight of the stretched
    ''' brace.
    ''' </summary>
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)

    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b draws every rule that gyou2 and gyou23 add to text: root overbars, fraction bars, the
    ''' short root bars in denominators, and the arc of a ¢ token. Changing its width changes all of
    ''' them at once, in both pictures.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)

    ''' <summary>
    ''' One Random is shared by the whole form. Creating a new one for each problem could repeat the
    ''' same seed on quick calls, because the default seed comes from the system clock.
    ''' </summary>
    Dim rnd As New Random()
    ''' <summary>
    ''' These arrays hold the batch of six problems in slots of 10, as filled by mon1 to mon6. monst
    ''' and mkota hold the single problem just generated. monst(1) is the problem text and monst(2)
    ''' the heading. mkota(1) and mkota(2) are the equations; mkota(3) and mkota(4) are the answers.
    ''' </summary>
    Public moniti(140) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    ''' <summary>
    ''' monnum records which kind of problem was generated last. The mon subs set it first, but the
    ''' Monq sub that each one calls sets it again: Monq11 to Monq16 set 1 to 6. So after any batch
    ''' it holds the Monq value, and Button8 relies on that value to regenerate the same kind.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' Monq12 declares locals named zan1 and zan2, which hide these two public fields inside that
    ''' sub. Assignments made there would not reach the fields.
    ''' </summary>
    Public dai, kota, dai1, dai2, zan1, zan2 As String
    Public za(100) As String
    ''' <summary>
    ''' Both arrays are used from index 1 up; no sub here writes index 0 of either one.
    ''' </summary>
    Public mkota(10), monst(10) As String
    ''' <summary>
    ''' itist holds 14 layout numbers for the current problem. syoki zeroes all of them, and each
    ''' Monq sub then sets itist(1) to 0 and itist(4) to a per-kind value from 240 to 400. Each mon
    ''' sub copies all 14 into moniti, using the ten-slot stride described there.
    ''' </summary>
    Public itist(14) As Integer

    ''' <summary>
    ''' Returns the Shift_JIS byte count: 1 for half-width characters and 2 for full-width ones.
    ''' </summary>
    Shared Function LenB(ByVal stTarget As String) As Integer
        ' The encoding is looked up by name on every call. gyou2 and gyou23 call this once for
        ' every plain character they draw, each time passing a one-character string.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter. A negative
    ''' iLength makes Substring throw ArgumentOutOfRangeException, and Nothing throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String,
ByVal iLength As Integer) As String
        ' Example: sRight("12345", 2) takes Substring(3) and returns "45". sRight("ab", 5) returns
        ' "ab" unchanged. An iLength of 0 gives Substring(Length), which is the empty string.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter. A negative
    ''' iLength throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String,
ByVal iLength As Integer) As String
        ' Example: sLeft("12345", 2) returns "12", sLeft("ab", 5) returns "ab", and an iLength of
        ' 0 returns the empty string. Unlike sRight, the cut here always starts at index 0.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Draws a "{" on the answer image (g3). The glyph is drawn at 30x60 and stretched to a height
    ''' of bai, with its top 13 px above yy. Example: kakko(7, 73, 150) covers y 60 to 210, which
    ''' spans both equation lines drawn at 60 and 120.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        ' The scratch bitmap is filled white before the glyph goes on, so the whole stretched 30
        ' px wide block is painted onto g3, not just the brace. Anything already drawn under that
        ' block is covered. The brace must therefore come before any text that overlaps it, which
        ' is the order Button7 uses.
        Dim imgs As New Bitmap(30, 60)
        Dim gs As Graphics = Graphics.FromImage(imgs)
        gs.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gs.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Only the height is scaled, because the destination width stays 30, the same as the
        ' source. So bai = 60 draws the glyph at its natural size, and bai = 150 stretches it 2.5
        ' times taller.
        g3.DrawImage(imgs, xx - 10, yy - 13, 30, bai)
        ' The scratch Graphics and bitmap are created for each call and disposed here. The
        ' Graphics goes first because it was made from the bitmap.
        gs.Dispose()
        imgs.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko, but draws on the problem image (g).
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        ' gkakko repeats kakko line for line; only the target Graphics differs. A change to the
        ' brace size or offsets has to be made in both subs, or the two pictures will draw braces
        ' differently.
        Dim imgs As New Bitmap(30, 60)
        Dim gs As Graphics = Graphics.FromImage(imgs)
        gs.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gs.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(imgs, xx - 10, yy - 13, 30, bai)
        gs.Dispose()
        imgs.Dispose()
    End Sub
    ''' <summary>
    ''' Lays out a string with inline markup onto g (the problem image), starting at (xx, yy), and
    ''' wraps it by su. Lower-case letters are drawn in italic Times. ^, Ò and Ó draw a small 2 or
    ''' 3; ~ and ¡ draw a small 3 or 4. Í Ì and Ú Ù draw tall parentheses and braces, and Æ draws a
    ''' plus-minus sign. &amp;…&amp; draws a root, @…@ draws text in upright type, ¢…¢ draws text
    ''' with an arc, and #p/q# draws a stacked fraction. Þ and Ý switch the lowered denominator mode
    ''' on and off.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ' x is used as the fixed line step and set to 40 below. i is the pen's pixel offset from
        ' xx on the current line, and y is the column count used for wrapping. h2, kk, l1, l2,
        ' ll1, lll1, p, rtx and rtn hold positions while a fraction or root is being laid out.
        Dim x, y, xk, i, i1, j, h1, h2, k, kk, l1, l2, ll1, ll2, lll1, p As Integer
        Dim pp, qq, rr, ss As String
        ' One 50x100 scratch bitmap serves every tall bracket in the string. Each bracket branch
        ' fills it white before drawing, so a glyph never shows the previous bracket behind it.
        Dim imgs As New Bitmap(50, 100)
        Dim gs As Graphics = Graphics.FromImage(imgs)
        Dim bb As Boolean
        Dim jj As Integer
        Dim rtx, rtn As Integer
        ' bb starts False on every call. Lowering switched on by ß, á or Þ in an earlier string
        ' therefore never carries into the next call.
        bb = False
        x = 40
        ' Starting 12 px lower means a fraction numerator, drawn 12 px above the line, begins at
        ' the y passed in.
        yy = 12 + yy
        i = 0
        y = 0
        ' The loop count is fixed from the length st has on entry, and each pass eats the first
        ' character with st.Remove(0, 1). A marker token that is used up in one pass (&…&, @…@,
        ' ¢…¢, #p/q#) therefore appends spaces, so that enough characters remain for the passes
        ' still to run. Without that padding, Remove(0, 1) would reach an empty string and throw
        ' ArgumentOutOfRangeException. The padding draws as blank space at the end of the text.
        For ii = 1 To st.Length
            ' Þ and Ý set and clear bb, which controls the lower position of plain denominator
            ' characters. They draw nothing, but each still counts as one pass of the loop.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                bb = True
            Else
                If Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                    bb = False
                Else
                    ' Only a character from a to z passes both tests. With the default binary
                    ' comparison, every such letter sorts before "{", which is the character right
                    ' after z, while full-width and other characters above "a" sort after it.
                    If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, ii) < "{" Then
                        g.DrawString(Microsoft.VisualBasic.Left(st, 1), fntcc, Brushes.Black, xx + i, yy - 6 + 2)
                        ' m and w get 22 px of advance and every other letter gets 15 px. Each
                        ' letter counts as one column toward the wrap limit.
                        If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                            i = i + 22
                        Else
                            i = i + 15
                        End If
                        y = y + 1
                    Else

                        ' ~, ¡ and ^ draw their small digit at yy, level with the top of the body
                        ' text. Ò and Ó draw theirs at yy - 12, the height a fraction numerator
                        ' uses. All five advance 12 px and one column.
                        If Microsoft.VisualBasic.Left(st, 1) = "~" Then
                            g.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy)
                            i = i + 12
                            y = y + 1

                        Else
                            If Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                                g.DrawString("4", fntt, Brushes.Black, xx + i + 3, yy)
                                i = i + 12
                                y = y + 1
                            Else

                                ' The tall brackets start at yy - 12 and are 200 px tall after
                                ' scaling, so they reach far below the current line. Because the
                                ' scratch bitmap is white, the whole 50x200 block is painted,
                                ' covering anything drawn earlier inside it; text drawn afterwards
                                ' lands on top. Í and Ú advance 11 px, Ì and Ù 12 px.
                                If Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                                    gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    gs.DrawString("(", fnt, Brushes.Black, -7, 0)
                                    ' The bracket glyph is drawn into a 50x100 bitmap and then
                                    ' placed at 50x200, which doubles its height. The -7 and -4
                                    ' offsets move the glyph left inside the small bitmap.
                                    g.DrawImage(imgs, xx + i + 5, yy - 12, 50, 200)
                                    i = i + 11
                                    y = y + 1
                                Else
                                    If Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                                        gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        gs.DrawString(")", fnt, Brushes.Black, -4, 0)
                                        g.DrawImage(imgs, xx + i + 3, yy - 12, 50, 200)
                                        i = i + 14 - 5 + 3
                                        y = y + 1
                                    Else

                                        If Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                                            gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            gs.DrawString("{", fnt, Brushes.Black, -7, 0)
                                            g.DrawImage(imgs, xx + i + 5, yy - 12, 50, 200)
                                            i = i + 11
                                            y = y + 1
                                        Else
                                            If Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                                                gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                                gs.DrawString("}", fnt, Brushes.Black, -4, 0)
                                                g.DrawImage(imgs, xx + i + 3, yy - 12, 50, 200)
                                                i = i + 14 - 5 + 3
                                                y = y + 1
                                            Else

                                                If Microsoft.VisualBasic.Left(st, 1) = "&" Then  'ルート3
                                                    ' Turns "&3&" into a root sign, the 3, and a bar
                                                    ' over the 3. The closing & must be present: if
                                                    ' IndexOf returns -1, Left gets a negative length
                                                    ' and throws. After this, st starts at the closing
                                                    ' &, which the Remove at the end of the pass drops.
                                                    st = st.Remove(0, 1) + "   "
                                                    h1 = st.IndexOf("&")
                                                    qq = Microsoft.VisualBasic.Left(st, h1)
                                                    ss = ""
                                                    For jj = 1 To qq.Length + 2
                                                        ss = ss + " "
                                                    Next
                                                    st = st.Remove(0, h1) + ss
                                                    ' The √ is drawn at i + 3 and the radicand 19 px
                                                    ' further right, at i + 22. The bar drawn afterwards
                                                    ' runs from i + 24 to the new pen position, so it
                                                    ' begins 2 px inside the radicand rather than over
                                                    ' the sign.
                                                    g.DrawString("√", fnt, Brushes.Black, xx + i + 3, yy)
                                                    g.DrawString(qq, fnt, Brushes.Black, xx + i + 3 + 19, yy)
                                                    ' Example: "&3&" advances the pen by 16 + 24 = 40 px
                                                    ' and draws a 16 px bar ending at the new pen
                                                    ' position.
                                                    i = i + qq.Length * 16 + 24
                                                    y = y + qq.Length + 1
                                                    g.DrawLine(pen1b, xx + i - qq.Length * 16, yy + 1, xx + i, yy + 1)
                                                Else
                                                    ' Text between @ markers is drawn as a block in
                                                    ' upright type at 16 px per character, so unit
                                                    ' letters such as cm are not set as italic
                                                    ' variables.
                                                    If Microsoft.VisualBasic.Left(st, 1) = "@" Then
                                                        st = st.Remove(0, 1) + "   "
                                                        h1 = st.IndexOf("@")
                                                        qq = Microsoft.VisualBasic.Left(st, h1)
                                                        ss = ""
                                                        For jj = 1 To qq.Length + 2
                                                            ss = ss + " "
                                                        Next
                                                        st = st.Remove(0, h1) + ss
                                                        g.DrawString(qq, fnt, Brushes.Black, xx + i + 3, yy)
                                                        ' Each character between the @ markers is charged 16
                                                        ' px and one column, whatever its width. A
                                                        ' full-width character inside @…@ therefore gets
                                                        ' less room than the 28 px it would get as plain
                                                        ' text.
                                                        i = i + qq.Length * 16
                                                        y = y + qq.Length
                                                    Else
                                                        If Microsoft.VisualBasic.Left(st, 1) = "¢" Then  '120°
                                                            st = st.Remove(0, 1) + "   "
                                                            h1 = st.IndexOf("¢")
                                                            qq = Microsoft.VisualBasic.Left(st, h1)
                                                            ss = ""
                                                            For jj = 1 To qq.Length + 2
                                                                ss = ss + " "
                                                            Next
                                                            st = st.Remove(0, h1) + ss
                                                            g.DrawString(qq, fnt, Brushes.Black, xx + i + 3, yy)
                                                            i = i + qq.Length * 16
                                                            y = y + qq.Length
                                                            ' The arc's 24 px box starts 8*len + 8 px back from
                                                            ' the new pen position, so its centre falls 8*len +
                                                            ' 4 px after the token's start, near the middle of
                                                            ' the 16*len px advance. Example: "¢AB¢" starting at
                                                            ' i = 0 moves i to 32, and the box spans xx+8 to
                                                            ' xx+32. Start 185° with a 170° sweep traces the
                                                            ' upper half, since GDI+ angles run clockwise with y
                                                            ' pointing down.
                                                            g.DrawArc(pen1b, xx + i - qq.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                        Else
                                                            ' Æ draws a plus sign with a minus sign 10 px below
                                                            ' it.
                                                            If Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                                                                g.DrawString("+", fnt, Brushes.Black, xx + i + 3, yy - 2)
                                                                g.DrawString("-", fnt, Brushes.Black, xx + i + 3, yy + 8)
                                                                i = i + 17
                                                                y = y + 1
                                                            Else
                                                                If Microsoft.VisualBasic.Left(st, 1) = "^" Then
                                                                    g.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy)
                                                                    i = i + 12
                                                                    y = y + 1
                                                                Else
                                                                    If Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                                                                        g.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy - 12)
                                                                        i = i + 12
                                                                        y = y + 1
                                                                    Else
                                                                        If Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                                                                            g.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy - 12)
                                                                            i = i + 12
                                                                            y = y + 1
                                                                        Else

                                                                            If Microsoft.VisualBasic.Left(st, 1) = "#" Then  'フラクション 
                                                                                ' A fraction is written "#numerator/denominator#".
                                                                                ' pp takes the text up to the first "/", and qq the
                                                                                ' text up to the next "#". Both markers must exist,
                                                                                ' or Left gets a negative length and throws. The
                                                                                ' long space runs keep the pass count satisfied, as
                                                                                ' described for the loop above.
                                                                                st = st.Remove(0, 1) + "  "
                                                                                ' Tracing "#3/10#": after the first Remove, st is
                                                                                ' "3/10#" plus padding, so h1 = 1 and pp = "3". The
                                                                                ' next Remove drops "3/" and leaves "10#…", so qq =
                                                                                ' "10". The last Remove leaves st starting at the
                                                                                ' closing #, which the Remove at the end of the pass
                                                                                ' drops.
                                                                                h1 = st.IndexOf("/")
                                                                                pp = Microsoft.VisualBasic.Left(st, h1)
                                                                                ' Each padding string includes one full-width space.
                                                                                ' When padding is drawn at the end of the text, it
                                                                                ' goes through the plain-character branch, where
                                                                                ' that space advances 28 px and two columns.
                                                                                ' Trailing padding can therefore still trigger a
                                                                                ' wrap.
                                                                                st = st.Remove(0, h1 + 1) + "                   　  "
                                                                                h1 = st.IndexOf("#")
                                                                                qq = Microsoft.VisualBasic.Left(st, h1)
                                                                                st = st.Remove(0, h1) + "                    　 "
                                                                                ' The 2 px is added before any of the cases below,
                                                                                ' so even the 0 and whole-number results start 2 px
                                                                                ' to the right of the pen.
                                                                                i = i + 2
                                                                                ' A zero numerator prints just 0, and a denominator
                                                                                ' of 1 prints the numerator alone, so whole numbers
                                                                                ' are never drawn as stacked fractions.
                                                                                If pp = "0" Then  '0
                                                                                    g.DrawString("0", fnt, Brushes.Black, xx + i, yy)
                                                                                    i = i + 15
                                                                                    y = y + 1
                                                                                Else
                                                                                    If qq = "1" Then
                                                                                        ' A whole number written as p/1 advances 15 px per
                                                                                        ' character here. That is one more than the 14 px a
                                                                                        ' plain half-width character gets outside a
                                                                                        ' fraction.
                                                                                        g.DrawString(pp, fnt, Brushes.Black, xx + i, yy)
                                                                                        i = i + pp.Length * 15
                                                                                        y = y + pp.ToString.Length
                                                                                    Else
                                                                                        If pp.ToString.Length < qq.ToString.Length Then

                                                                                            ' Centres the shorter part of the fraction by moving
                                                                                            ' it 7 px, half a 14 px glyph, for each character of
                                                                                            ' difference. Example: "#3/10#" moves the numerator
                                                                                            ' 7 px to the right.
                                                                                            kk = (qq.ToString.Length - pp.ToString.Length) * 7
                                                                                            ' h2 is the absolute x where the next numerator
                                                                                            ' glyph goes. It starts 5 px right of the pen, the
                                                                                            ' same point where the fraction bar drawn below
                                                                                            ' begins.
                                                                                            h2 = xx + i + 5
                                                                                            l1 = 0
                                                                                            l2 = 0
                                                                                            ll1 = 0
                                                                                            lll1 = 0
                                                                                            p = 0
                                                                                            ' Inside this loop, √ advances the numerator 17 px,
                                                                                            ' ^ advances it 10 px, and every other character 14
                                                                                            ' px. All of them are shifted right by kk, because
                                                                                            ' here the numerator is the shorter part.
                                                                                            For h = 0 To pp.Length - 1
                                                                                                If pp.Substring(h, 1) = "√" Then
                                                                                                    g.DrawString("√", fnt, Brushes.Black, h2 + kk, yy - 12)
                                                                                                    l2 = h2 + 15 + 5
                                                                                                    h2 = h2 + 15 + 2
                                                                                                    l1 = 6
                                                                                                    lll1 = 2
                                                                                                    ' rtx records where the radicand starts. rtn counts
                                                                                                    ' the √ plus every character after it. The overbar
                                                                                                    ' drawn after the loop uses both, spanning 15 px per
                                                                                                    ' counted character minus 7.
                                                                                                    rtx = h2
                                                                                                    rtn = pp.Length - pp.IndexOf("√")
                                                                                                Else
                                                                                                    If pp.Substring(h, 1) = "Æ" Then
                                                                                                        g.DrawString("+", fnt, Brushes.Black, h2 + kk, yy - 14)
                                                                                                        g.DrawString("-", fnt, Brushes.Black, h2 + kk, yy - 4)
                                                                                                        h2 = h2 + 14
                                                                                                    Else
                                                                                                        If pp.Substring(h, 1) = "^" Then
                                                                                                            g.DrawString("2", fntt, Brushes.Black, h2 + kk + 4, yy - 12)
                                                                                                            h2 = h2 + 10
                                                                                                        Else
                                                                                                            If pp.Substring(h, 1) >= "a" And pp.Substring(h, 1) <= "z" Then
                                                                                                                g.DrawString(pp.Substring(h, 1), fntcc, Brushes.Black, h2 + kk, yy - 12 - 5 + 2)
                                                                                                            Else
                                                                                                                g.DrawString(pp.Substring(h, 1), fnt, Brushes.Black, h2 + kk, yy - 12)
                                                                                                            End If
                                                                                                            h2 = h2 + 14
                                                                                                        End If
                                                                                                    End If
                                                                                                    If l1 = 6 Then
                                                                                                        ' p is set only for a + or - that comes after a √,
                                                                                                        ' which is when l1 = 6. It lands 5 px into the sign,
                                                                                                        ' because h2 has already moved 14 px past the sign's
                                                                                                        ' start.
                                                                                                        If pp.Substring(h, 1) = "+" Or pp.Substring(h, 1) = "-" Then p = h2 + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' Example: "#√3/100#" has kk = 7. With B = xx + i,
                                                                                            ' the √ is drawn at B+12 and the 3 at B+29, and the
                                                                                            ' overbar runs from B+29 to B+52, starting at the 3
                                                                                            ' and covering it.
                                                                                            If pp.IndexOf("√") >= 0 Then
                                                                                                g.DrawLine(pen1b, rtx + kk, yy - 11, rtx + kk + 15 * rtn - 7, yy - 11)
                                                                                            End If
                                                                                            ' In this branch the denominator is the longer part,
                                                                                            ' so it starts at xx + i + 5 with no kk shift. Each
                                                                                            ' of its characters takes a fixed 15 px slot, so
                                                                                            ' slot h sits 15*h px along.
                                                                                            For h = 0 To qq.Length - 1
                                                                                                If qq.Substring(h, 1) >= "a" And qq.Substring(h, 1) <= "z" Then
                                                                                                    g.DrawString(qq.Substring(h, 1), fntcc, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    If qq.Substring(h, 1) = "^" Then
                                                                                                        g.DrawString("2", fntt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        ' ß and á in a denominator draw a root sign with a
                                                                                                        ' 10 px or a 25 px overbar. They also set bb, which
                                                                                                        ' draws every later plain denominator character 4 px
                                                                                                        ' lower. bb stays set for the rest of the string
                                                                                                        ' until a Ý is read.
                                                                                                        If qq.Substring(h, 1) = "ß" Then
                                                                                                            ' The overbar starts 25 px after the √, at 15*(h+1)
                                                                                                            ' + 15 from xx + i. It lies at yy + 16, 1 px below
                                                                                                            ' the top at which lowered denominator characters
                                                                                                            ' are drawn (yy + 15).
                                                                                                            g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 8)
                                                                                                            bb = True
                                                                                                            g.DrawLine(pen1b, xx + i + 15 + 15 * (h + 1), 25 + yy - 9, xx + i + 15 + 15 * (h + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If qq.Substring(h, 1) = "á" Then
                                                                                                                g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 8)
                                                                                                                bb = True
                                                                                                                g.DrawLine(pen1b, xx + i + 15 + 15 * (h + 1), 25 + yy - 9, xx + i + 15 + 15 * (h + 1) + 25, 25 + yy - 9)
                                                                                                            Else

                                                                                                                If bb = False Then
                                                                                                                    g.DrawString(qq.Substring(h, 1), fnt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 12)
                                                                                                                    g.DrawString(qq.Substring(h, 1), fnt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(qq.Substring(h, 1), fnt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 8)
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' The fraction bar follows the denominator length.
                                                                                            ' For "#3/10#", j = 2*13 + 5 = 31, so the bar runs
                                                                                            ' from xx+i+5 to xx+i+44 and the pen moves on 43 px.
                                                                                            ' The bar lies 13 px below yy, between the numerator
                                                                                            ' at yy-12 and the denominator at yy+11.
                                                                                            j = qq.ToString.Length * 13 + 5
                                                                                            g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + j + 13, 25 + yy - 12)
                                                                                            i = i + j + 7 + 5
                                                                                            y = y + qq.ToString.Length + 1
                                                                                        Else
                                                                                            ' Here the numerator is at least as long as the
                                                                                            ' denominator. kk shifts the denominator instead,
                                                                                            ' and the numerator is drawn from h2 without any
                                                                                            ' shift. Equal lengths give kk = 0.
                                                                                            kk = (pp.ToString.Length - qq.ToString.Length) * 7
                                                                                            h2 = xx + i + 5
                                                                                            l1 = 0
                                                                                            l2 = 0
                                                                                            ll1 = 0
                                                                                            lll1 = 0
                                                                                            p = 0
                                                                                            For h = 0 To pp.Length - 1
                                                                                                If pp.Substring(h, 1) = "√" Then
                                                                                                    ' In this branch l2 is taken before h2 advances, so
                                                                                                    ' the overbar begins 20 px after the √'s left edge.
                                                                                                    ' lll1 = 2 later moves the denominator 2 px further
                                                                                                    ' right whenever the numerator holds a √.
                                                                                                    g.DrawString("√", fnt, Brushes.Black, h2, yy - 12)
                                                                                                    l2 = h2 + 15 + 5
                                                                                                    h2 = h2 + 15 + 2
                                                                                                    l1 = 6
                                                                                                    lll1 = 2
                                                                                                Else
                                                                                                    If pp.Substring(h, 1) = "Æ" Then
                                                                                                        g.DrawString("+", fnt, Brushes.Black, h2, yy - 14)
                                                                                                        g.DrawString("-", fnt, Brushes.Black, h2, yy - 4)
                                                                                                        h2 = h2 + 14
                                                                                                    Else
                                                                                                        If pp.Substring(h, 1) = "^" Then
                                                                                                            g.DrawString("2", fntt, Brushes.Black, h2 + 4, yy - 12)
                                                                                                            h2 = h2 + 10
                                                                                                        Else
                                                                                                            If pp.Substring(h, 1) >= "a" And pp.Substring(h, 1) <= "z" Then
                                                                                                                ' Letters in this numerator are drawn at yy - 17.
                                                                                                                ' That is 5 px above the numerator digits and 2 px
                                                                                                                ' higher than letters in the shorter-numerator
                                                                                                                ' branch.
                                                                                                                g.DrawString(pp.Substring(h, 1), fntcc, Brushes.Black, h2, yy - 12 - 5)
                                                                                                            Else
                                                                                                                g.DrawString(pp.Substring(h, 1), fnt, Brushes.Black, h2, yy - 12)
                                                                                                            End If
                                                                                                            h2 = h2 + 14
                                                                                                        End If
                                                                                                    End If
                                                                                                    If l1 = 6 Then
                                                                                                        If pp.Substring(h, 1) = "+" Or pp.Substring(h, 1) = "-" Then p = h2 + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' A √ in the numerator adds a 6 px extension (l1) to
                                                                                            ' the fraction bar and draws an overbar from just
                                                                                            ' after the √. The overbar stops at the last + or -
                                                                                            ' found after the √; if there is none, it stops at
                                                                                            ' the end of the numerator.
                                                                                            If l1 = 6 Then
                                                                                                ' Example: "#√3+1/2#", with B = xx + i, puts the √
                                                                                                ' at B+5, the 3 at B+22, the + at B+36 and the 1 at
                                                                                                ' B+50. That gives p = B+41 and ll1 = B+69, so the
                                                                                                ' overbar runs from B+25 to B+41 and stops at the +.
                                                                                                ll1 = h2 + 5
                                                                                                If ll1 > p And p > 0 Then
                                                                                                    g.DrawLine(pen1b, l2, yy - 11, p, yy - 11)
                                                                                                Else
                                                                                                    g.DrawLine(pen1b, l2, yy - 11, ll1, yy - 11)
                                                                                                End If
                                                                                            End If
                                                                                            ' The denominator here starts kk + lll1 px further
                                                                                            ' right than in the other branch. For "#√3+1/2#"
                                                                                            ' that is 21 + 2 px, so the 2 is drawn at xx + i +
                                                                                            ' 28.
                                                                                            For h = 0 To qq.Length - 1
                                                                                                If qq.Substring(h, 1) >= "a" And qq.Substring(h, 1) <= "z" Then
                                                                                                    g.DrawString(qq.Substring(h, 1), fntcc, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    If qq.Substring(h, 1) = "^" Then
                                                                                                        g.DrawString("2", fntt, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        If qq.Substring(h, 1) = "ß" Then
                                                                                                            g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 8)
                                                                                                            bb = True
                                                                                                            g.DrawLine(pen1b, xx + i + 15 + kk + lll1 + 15 * (h + 1), 25 + yy - 9, xx + i + 15 + kk + lll1 + 15 * (h + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If qq.Substring(h, 1) = "á" Then
                                                                                                                g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 8)
                                                                                                                bb = True
                                                                                                                g.DrawLine(pen1b, xx + i + 15 + kk + lll1 + 15 * (h + 1), 25 + yy - 9, xx + i + 15 + kk + lll1 + 15 * (h + 1) + 25, 25 + yy - 9)
                                                                                                            Else

                                                                                                                If bb = False Then
                                                                                                                    g.DrawString(qq.Substring(h, 1), fnt, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(qq.Substring(h, 1), fnt, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 8)
                                                                                                                End If

                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next

                                                                                            ' When the numerator is longer or the same length,
                                                                                            ' the bar follows the numerator instead. Example:
                                                                                            ' "#12/5#" gives j = 33, moves the denominator 7 px,
                                                                                            ' and advances the pen by 40 px, or 46 px when the
                                                                                            ' numerator holds a √.
                                                                                            j = pp.ToString.Length * 14 + 5
                                                                                            ' Continuing "#√3+1/2#": j = 4*14 + 5 = 61, so the
                                                                                            ' bar runs from xx+i+5 to xx+i+74 and the pen moves
                                                                                            ' on 74 px. The 6 px of l1 lengthen both the bar and
                                                                                            ' the advance.
                                                                                            g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + j + 7 + l1, 25 + yy - 12)
                                                                                            i = i + j + 7 + 5 + l1 - 5
                                                                                            y = y + pp.ToString.Length + 1
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            Else
                                                                                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fnt, Brushes.Black, xx + i, yy)
                                                                                ' A character that takes one byte in Shift_JIS is
                                                                                ' treated as half-width, with 14 px and 1 column. A
                                                                                ' two-byte character gets 28 px and 2 columns. The
                                                                                ' degree sign is two bytes but gets only 12 px. A
                                                                                ' character Shift_JIS cannot encode is replaced by a
                                                                                ' single byte, so it is spaced as half-width.
                                                                                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                                                                                    i = i + 14
                                                                                    y = y + 1
                                                                                Else
                                                                                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                                                                                        i = i + 12
                                                                                    Else
                                                                                        i = i + 14 * 2
                                                                                    End If

                                                                                    y = y + 2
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
            ' Wrapping is tested only after a whole token has been drawn, so a token that crosses
            ' the limit is still drawn whole on the current line. y counts columns, with 1 for a
            ' half-width character and 2 for a full-width one; i counts pixels. With su = 20 both
            ' limits trip together after 20 full-width characters: y = 40 >= 40 and i = 560 > 540.
            ' From xx = 20 that line ends at 580, inside the 600 px picture. Each new line is 40
            ' px lower.
            If y >= su * 2 Or i > 27 * su Then
                ' If the next character is a Japanese or ASCII full stop or comma, it is drawn at
                ' the end of the line being closed, so a line never starts with one. Two
                ' characters are used up in this pass, so one space is appended to keep the pass
                ' count. After a marker token, st still begins with the token's closing marker, so
                ' Mid(st, 2, 1) is the character that follows the token.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                xk = i
                y = 0
                ' Only yy moves on a wrap; xx stays the same. Every continuation line therefore
                ' starts at the same left edge as the first line.
                yy = yy + x
                i = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' The scratch bitmap and its Graphics exist only for this call and are disposed once the
        ' loop has finished.
        gs.Dispose()
        imgs.Dispose()
    End Sub
    ''' <summary>
    ''' Uses the same markup and wrapping as gyou2, but draws on g3 (the answer image). Þ, Ý, ß and
    ''' á have no special handling here and are drawn as plain characters. With su = 18, a line
    ''' wraps after 36 columns or 486 px.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ' The body repeats gyou2's parser branch for branch, with g3 as the target. The advances,
        ' marker consumption, padding and wrap test work the same way here. A change to the layout
        ' rules in one sub has to be copied to the other, or problem text and answer text will be
        ' set differently.
        Dim x, y, xk, i, i1, j, h1, h2, k, kk, l1, l2, ll1, ll2, lll1, p As Integer
        Dim pp, qq, rr, ss As String
        Dim imgs As New Bitmap(50, 100)
        Dim gs As Graphics = Graphics.FromImage(imgs)
        Dim jj As Integer
        x = 40
        yy = 12 + yy
        i = 0
        y = 0
        For ii = 1 To st.Length
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, ii) < "{" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fntcc, Brushes.Black, xx + i, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15
                End If
                y = y + 1
            Else

                If Microsoft.VisualBasic.Left(st, 1) = "~" Then
                    g3.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy)
                    i = i + 12
                    y = y + 1

                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                        g3.DrawString("4", fntt, Brushes.Black, xx + i + 3, yy)
                        i = i + 12
                        y = y + 1
                    Else

                        If Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                            gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            gs.DrawString("(", fnt, Brushes.Black, -7, 0)
                            g3.DrawImage(imgs, xx + i + 5, yy - 12, 50, 200)
                            i = i + 11
                            y = y + 1
                        Else
                            If Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                                gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                gs.DrawString(")", fnt, Brushes.Black, -4, 0)
                                g3.DrawImage(imgs, xx + i + 3, yy - 12, 50, 200)
                                i = i + 14 - 5 + 3
                                y = y + 1
                            Else

                                If Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                                    gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    gs.DrawString("{", fnt, Brushes.Black, -7, 0)
                                    g3.DrawImage(imgs, xx + i + 5, yy - 12, 50, 200)
                                    i = i + 11
                                    y = y + 1
                                Else
                                    If Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                                        gs.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        gs.DrawString("}", fnt, Brushes.Black, -4, 0)
                                        g3.DrawImage(imgs, xx + i + 3, yy - 12, 50, 200)
                                        i = i + 14 - 5 + 3
                                        y = y + 1
                                    Else

                                        If Microsoft.VisualBasic.Left(st, 1) = "&" Then  'ルート3
                                            st = st.Remove(0, 1) + "   "
                                            h1 = st.IndexOf("&")
                                            qq = Microsoft.VisualBasic.Left(st, h1)
                                            ss = ""
                                            For jj = 1 To qq.Length + 2
                                                ss = ss + " "
                                            Next
                                            st = st.Remove(0, h1) + ss
                                            g3.DrawString("√", fnt, Brushes.Black, xx + i + 3, yy)
                                            g3.DrawString(qq, fnt, Brushes.Black, xx + i + 3 + 19, yy)
                                            i = i + qq.Length * 16 + 24
                                            y = y + qq.Length + 1
                                            g3.DrawLine(pen1b, xx + i - qq.Length * 16, yy + 1, xx + i, yy + 1)
                                        Else
                                            If Microsoft.VisualBasic.Left(st, 1) = "@" Then
                                                st = st.Remove(0, 1) + "   "
                                                h1 = st.IndexOf("@")
                                                qq = Microsoft.VisualBasic.Left(st, h1)
                                                ss = ""
                                                For jj = 1 To qq.Length + 2
                                                    ss = ss + " "
                                                Next
                                                st = st.Remove(0, h1) + ss
                                                g3.DrawString(qq, fnt, Brushes.Black, xx + i + 3, yy)
                                                i = i + qq.Length * 16
                                                y = y + qq.Length
                                            Else
                                                If Microsoft.VisualBasic.Left(st, 1) = "¢" Then  '120°
                                                    st = st.Remove(0, 1) + "   "
                                                    h1 = st.IndexOf("¢")
                                                    qq = Microsoft.VisualBasic.Left(st, h1)
                                                    ss = ""
                                                    For jj = 1 To qq.Length + 2
                                                        ss = ss + " "
                                                    Next
                                                    st = st.Remove(0, h1) + ss
                                                    g3.DrawString(qq, fnt, Brushes.Black, xx + i + 3, yy)
                                                    i = i + qq.Length * 16
                                                    y = y + qq.Length
                                                    g3.DrawArc(pen1b, xx + i - qq.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                Else
                                                    If Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                                                        g3.DrawString("+", fnt, Brushes.Black, xx + i + 3, yy - 2)
                                                        g3.DrawString("-", fnt, Brushes.Black, xx + i + 3, yy + 8)
                                                        i = i + 17
                                                        y = y + 1
                                                    Else
                                                        If Microsoft.VisualBasic.Left(st, 1) = "^" Then
                                                            g3.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy)
                                                            i = i + 12
                                                            y = y + 1
                                                        Else
                                                            If Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                                                                g3.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy - 12)
                                                                i = i + 12
                                                                y = y + 1
                                                            Else
                                                                If Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                                                                    g3.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy - 12)
                                                                    i = i + 12
                                                                    y = y + 1
                                                                Else

                                                                    If Microsoft.VisualBasic.Left(st, 1) = "#" Then  'フラクション 
                                                                        st = st.Remove(0, 1) + "  "
                                                                        h1 = st.IndexOf("/")
                                                                        pp = Microsoft.VisualBasic.Left(st, h1)
                                                                        ' The padding strings here are longer than in gyou2,
                                                                        ' so a fraction leaves more trailing blank passes.
                                                                        ' Each blank still advances i and y when it is
                                                                        ' drawn, so it counts toward the wrap limits.
                                                                        st = st.Remove(0, h1 + 1) + "                                       　  "
                                                                        h1 = st.IndexOf("#")
                                                                        qq = Microsoft.VisualBasic.Left(st, h1)
                                                                        st = st.Remove(0, h1) + "                                    　 "
                                                                        i = i + 2
                                                                        If pp = "0" Then  '0
                                                                            g3.DrawString("0", fnt, Brushes.Black, xx + i, yy)
                                                                            i = i + 15
                                                                            y = y + 1
                                                                        Else
                                                                            If qq = "1" Then
                                                                                g3.DrawString(pp, fnt, Brushes.Black, xx + i, yy)
                                                                                i = i + pp.Length * 15
                                                                                y = y + pp.ToString.Length
                                                                            Else
                                                                                If pp.ToString.Length < qq.ToString.Length Then

                                                                                    kk = (qq.ToString.Length - pp.ToString.Length) * 7
                                                                                    h2 = xx + i + 5
                                                                                    l1 = 0
                                                                                    l2 = 0
                                                                                    ll1 = 0
                                                                                    lll1 = 0
                                                                                    p = 0
                                                                                    For h = 0 To pp.Length - 1
                                                                                        If pp.Substring(h, 1) = "√" Then
                                                                                            g3.DrawString("√", fnt, Brushes.Black, h2 + kk, yy - 12)
                                                                                            l2 = h2 + 15 + 5
                                                                                            h2 = h2 + 15 + 2
                                                                                            l1 = 6
                                                                                            lll1 = 2
                                                                                        Else
                                                                                            If pp.Substring(h, 1) = "Æ" Then
                                                                                                g3.DrawString("+", fnt, Brushes.Black, h2 + kk, yy - 14)
                                                                                                g3.DrawString("-", fnt, Brushes.Black, h2 + kk, yy - 4)
                                                                                                h2 = h2 + 14
                                                                                            Else
                                                                                                If pp.Substring(h, 1) = "^" Then
                                                                                                    ' A ^ in a shorter numerator is drawn at yy - 10
                                                                                                    ' here, 2 px lower than in the matching branch of
                                                                                                    ' gyou2.
                                                                                                    g3.DrawString("2", fntt, Brushes.Black, h2 + kk + 4, yy - 12 + 2)
                                                                                                    h2 = h2 + 10
                                                                                                Else
                                                                                                    If pp.Substring(h, 1) >= "a" And pp.Substring(h, 1) <= "z" Then
                                                                                                        g3.DrawString(pp.Substring(h, 1), fntcc, Brushes.Black, h2 + kk, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(pp.Substring(h, 1), fnt, Brushes.Black, h2 + kk, yy - 12)
                                                                                                    End If
                                                                                                    h2 = h2 + 14
                                                                                                End If
                                                                                            End If
                                                                                            If l1 = 6 Then
                                                                                                If pp.Substring(h, 1) = "+" Or pp.Substring(h, 1) = "-" Then p = h2 + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    ' In this branch the √ overbar runs from l2 + kk to
                                                                                    ' ll1 + kk, or to p + kk when a sign follows the √,
                                                                                    ' so it sits over the centred numerator. Example:
                                                                                    ' "#√3/100#", with B = xx + i, gives l2 = B+25 and
                                                                                    ' ll1 = B+41, so the bar runs from B+32 to B+48.
                                                                                    If l1 = 6 Then
                                                                                        ll1 = h2 + 5
                                                                                        If ll1 > p And p > 0 Then
                                                                                            g3.DrawLine(pen1b, l2 + kk, yy - 11, p + kk, yy - 11)
                                                                                        Else
                                                                                            g3.DrawLine(pen1b, l2 + kk, yy - 11, ll1 + kk, yy - 11)
                                                                                        End If
                                                                                    End If
                                                                                    For h = 0 To qq.Length - 1
                                                                                        If qq.Substring(h, 1) >= "a" And qq.Substring(h, 1) <= "z" Then
                                                                                            g3.DrawString(qq.Substring(h, 1), fntcc, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                        Else
                                                                                            If qq.Substring(h, 1) = "^" Then
                                                                                                g3.DrawString("2", fntt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 12 + 2)
                                                                                            Else

                                                                                                ' With no bb flag in this sub, denominator
                                                                                                ' characters are always drawn at yy + 11, never at
                                                                                                ' the lowered yy + 15 that gyou2 can use.
                                                                                                g3.DrawString(qq.Substring(h, 1), fnt, Brushes.Black, xx + i + 5 + 15 * h, 23 + yy - 12)

                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    j = qq.ToString.Length * 13 + 5
                                                                                    g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + j + 13, 25 + yy - 12)
                                                                                    i = i + j + 7 + 5
                                                                                    y = y + qq.ToString.Length + 1
                                                                                Else
                                                                                    kk = (pp.ToString.Length - qq.ToString.Length) * 7
                                                                                    h2 = xx + i + 5
                                                                                    l1 = 0
                                                                                    l2 = 0
                                                                                    ll1 = 0
                                                                                    lll1 = 0
                                                                                    p = 0
                                                                                    For h = 0 To pp.Length - 1
                                                                                        If pp.Substring(h, 1) = "√" Then
                                                                                            g3.DrawString("√", fnt, Brushes.Black, h2, yy - 12)
                                                                                            l2 = h2 + 15 + 5
                                                                                            h2 = h2 + 15 + 2
                                                                                            l1 = 6
                                                                                            lll1 = 2
                                                                                        Else
                                                                                            If pp.Substring(h, 1) = "Æ" Then
                                                                                                g3.DrawString("+", fnt, Brushes.Black, h2, yy - 14)
                                                                                                g3.DrawString("-", fnt, Brushes.Black, h2, yy - 4)
                                                                                                h2 = h2 + 14
                                                                                            Else
                                                                                                If pp.Substring(h, 1) = "^" Then
                                                                                                    g3.DrawString("2", fntt, Brushes.Black, h2 + 4, yy - 12)
                                                                                                    h2 = h2 + 10
                                                                                                Else
                                                                                                    If pp.Substring(h, 1) >= "a" And pp.Substring(h, 1) <= "z" Then
                                                                                                        ' Letters in a longer numerator are drawn at yy - 15
                                                                                                        ' here, 2 px lower than in the matching branch of
                                                                                                        ' gyou2.
                                                                                                        g3.DrawString(pp.Substring(h, 1), fntcc, Brushes.Black, h2, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(pp.Substring(h, 1), fnt, Brushes.Black, h2, yy - 12)
                                                                                                    End If
                                                                                                    h2 = h2 + 14
                                                                                                End If
                                                                                            End If
                                                                                            If l1 = 6 Then
                                                                                                If pp.Substring(h, 1) = "+" Or pp.Substring(h, 1) = "-" Then p = h2 + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    Next

                                                                                    If l1 = 6 Then
                                                                                        ll1 = h2 + 5
                                                                                        If ll1 > p And p > 0 Then
                                                                                            g3.DrawLine(pen1b, l2, yy - 11, p, yy - 11)
                                                                                        Else
                                                                                            g3.DrawLine(pen1b, l2, yy - 11, ll1, yy - 11)
                                                                                        End If
                                                                                    End If
                                                                                    For h = 0 To qq.Length - 1
                                                                                        If qq.Substring(h, 1) >= "a" And qq.Substring(h, 1) <= "z" Then
                                                                                            g3.DrawString(qq.Substring(h, 1), fntcc, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 12 - 5 + 2)
                                                                                        Else
                                                                                            If qq.Substring(h, 1) = "^" Then
                                                                                                g3.DrawString("2", fntt, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 12 + 2)
                                                                                            Else

                                                                                                g3.DrawString(qq.Substring(h, 1), fnt, Brushes.Black, xx + i + 5 + kk + lll1 + 15 * h, 23 + yy - 12)

                                                                                            End If
                                                                                        End If
                                                                                    Next

                                                                                    j = pp.ToString.Length * 14 + 5
                                                                                    g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + j + 7 + l1, 25 + yy - 12)
                                                                                    i = i + j + 7 + 5 + l1 - 5
                                                                                    y = y + pp.ToString.Length + 1
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fnt, Brushes.Black, xx + i, yy)
                                                                        If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                                                                            i = i + 14
                                                                            y = y + 1
                                                                        Else
                                                                            If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                                                                                i = i + 12
                                                                            Else
                                                                                i = i + 14 * 2
                                                                            End If

                                                                            y = y + 2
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
            If y >= su * 2 Or i > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                xk = i
                y = 0
                yy = yy + x
                i = 0
            End If
            st = st.Remove(0, 1)
        Next
        gs.Dispose()
        imgs.Dispose()
    End Sub
    ''' <summary>
    ''' Clears both pictures and resets monst(1..4), mkota(1..8) and itist(1..14), so nothing from
    ''' the previous problem carries into the next one. Each Monq sub calls this first.
    ''' </summary>
    Sub syoki()
        ' Both pictures are cleared to the size of their boxes, not their bitmaps. A resized box
        ' therefore changes how much of img or img3 gets whitened.
        g.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = img
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3

        ' monst(5) to monst(8) are not cleared here. Every Monq sub sets monst(5) itself, and no
        ' sub in this form assigns monst(6) to monst(8), so those stay Nothing and are copied into
        ' mondai as Nothing.
        For moi2 = 1 To 4
            monst(moi2) = ""
        Next
        ' mkota(5) to mkota(8) are emptied here, and no Monq sub fills them. The mon subs
        ' therefore copy empty strings into monkotas(su2 + 40) to monkotas(su2 + 70).
        For moi2 = 1 To 8
            mkota(moi2) = ""
        Next
        ' The Monq sub that follows sets itist(1) and itist(4) again; the other twelve stay 0 for
        ' the whole problem.
        For moi2 = 1 To 14
            itist(moi2) = 0
        Next
    End Sub
    ''' <summary>
    ''' Builds a rectangle problem: placing xk equal rectangles side by side makes a square, so the
    ''' height x is xk times the width y. Example: xk = 3 and xn = 4 give x = 12 and a perimeter of
    ''' 32, with the equations 2x+2y=32 and x=3y.
    ''' </summary>
    Sub Monq11()
        syoki()
        monnum = 1

        Dim moni As String

        Dim xx, xy, xn, xk, xs, i, su As Integer

        ' rnd.Next(0, 3) gives 0, 1 or 2; the upper bound is exclusive. The height ranges are 10
        ' to 20, 9 to 30 and 12 to 40.
        Select Case rnd.Next(0, 3)
            Case 0
                xn = rnd.Next(5, 11)
                xk = 2
                xy = xn * xk
            Case 1
                xn = rnd.Next(3, 11)
                xk = 3
                xy = xn * xk
            Case 2
                xn = rnd.Next(3, 11)
                xk = 4
                xy = xn * xk
        End Select
        ' xs is the perimeter, twice the height plus twice the width, so it is always even.
        ' Example: xk = 2 and xn = 7 give xy = 14 and xs = 42.
        xs = 2 * xy + 2 * xn

        ' The answers put the unit inside @ markers, so gyou23 draws cm upright. The full-width
        ' label and the number are plain characters.
        mkota(3) = "縦 " + xy.ToString + "@cm@"
        mkota(4) = "横 " + xn.ToString + "@cm@"

        ' x stands for the height and y for the width, matching the wording of the text. The first
        ' equation is the perimeter, and the second says the height is xk widths. Example: xk = 2
        ' and xn = 7 give 2x+2y=42 and x=2y.
        mkota(1) = "2x+2y=" + xs.ToString
        mkota(2) = "x=" + (xk).ToString + "y"

        ' xk is a single digit, and StrConv turns it into a full-width digit to match the Japanese
        ' text. "@cm@" keeps the unit in upright type instead of italic letters.
        moni = "　縦の長さが横の長さより長い長方形がある。周の長さが" + xs.ToString + "@cm@で，同じ長方形を" + StrConv(xk.ToString, VbStrConv.Wide, 0) + "つ並べると正方形になる。もとの長方形の縦をx@cm@，横の長さをy@cm@として連立方程式をつくり，縦と横の長さを求めなさい。"
        ' The text depends only on xs and xk. When the mon sub checks for repeats, two problems
        ' therefore count as the same exactly when both of those match.
        monst(1) = moni
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        ' itist(1) = 0 puts the problem at the top of PictureBox1: the number label at y 13 and
        ' the text from y 0, which gyou2 moves down to 12. itist(4) differs from kind to kind.
        itist(1) = 0
        itist(4) = 240
    End Sub
    Sub Monq12()
        syoki()
        monnum = 2

        Dim moni, moni2 As String
        Dim xx, xy1, xy2, xt As Integer
        Dim xn, xra As Integer
        Dim xk1, xk2, xs1, xs2, i, xl As Integer
        Dim jih, jis As Integer
        Dim kai1, kai2, zan1, zan2 As String

        ' xn is 220, 240, 260 or 280 m, and xt is 10 to 16 m per second.
        xn = 200 + rnd.Next(1, 5) * 20
        xt = 10 + rnd.Next(0, 7)
        ' The tunnel length is chosen so that tunnel plus train is xt * k * 10. That makes the
        ' tunnel time xs2 a whole number of seconds, from 50 to 150. The smallest tunnel is
        ' 10*5*10 - 280 = 220 m, so xy1 is always positive. Example: xn = 240, xt = 12, k = 8
        ' gives xy1 = 720 and xs2 = 80.
        xy1 = (xt * rnd.Next(5, 16) * 10) - xn
        ' xy2, the express train's speed, is 25 to 35 m per second. xs1 is the sum of the two
        ' speeds.
        xy2 = 25 + rnd.Next(0, 11)
        xs1 = xt + xy2
        ' The / operator gives a Double, but the sum is a multiple of xt by construction, so the
        ' value stored in the Integer is exact.
        xs2 = (xy1 + xn) / xt

        ' Times of 60 s or more are written in minutes and seconds, and the seconds are left out
        ' when they are zero. Example: 80 becomes "１分20秒" and 120 becomes "２分"; 50 stays "50秒".
        If xs2 >= 60 Then
            ' \ is integer division, so jih is whole minutes and jis is the remainder in seconds.
            ' Only the minute count is widened with StrConv; the seconds stay as half-width
            ' digits.
            jih = xs2 \ 60
            jis = xs2 - jih * 60
            moni2 = StrConv(jih.ToString, VbStrConv.Wide, 0) + "分" + jis.ToString + "秒"
            If jis = 0 Then
                moni2 = StrConv(jih.ToString, VbStrConv.Wide, 0) + "分"
            End If
        Else
            moni2 = (xs2).ToString + "秒"
        End If

        ' Searches for the smallest pass time i, starting from 5 seconds, that gives an express
        ' train length xl between 61 and 199 m, using xl = i(xt + xy2) - xn. At i = 5, xl is at
        ' most 5*51 - 220 = 35, so the search always starts below the window. Each step adds xs1,
        ' which is at most 51 and less than the window width, so the search cannot jump past the
        ' window and always ends. Example: xn = 240, xt = 12, xy2 = 30 gives xs1 = 42. Then i = 8
        ' gives xl = 96, and 240 + 96 = 8 * (12 + 30).
        i = 4
        Do
            i = i + 1
            xl = xs1 * i - xn
        Loop Until xl > 60 And xl < 200

        ' The answers give the freight train's length and speed, the values that x and y must
        ' take.
        mkota(3) = "貨物列車 " + xn.ToString + "@m@"
        mkota(4) = "速さ 秒速" + xt.ToString + "@m@"

        ' With the example above, this gives x+720=80y, and the next equation is x+96=8(y+30). x =
        ' 240 and y = 12 satisfy both: 240 + 720 = 80*12, and 240 + 96 = 8*42.
        mkota(1) = "x+" + xy1.ToString + "=" + (xs2).ToString + "y"
        ' The second equation uses the closing speed: while passing, both train lengths are
        ' covered at y + xy2 metres per second.
        mkota(2) = "x+" + xl.ToString + "=" + (i).ToString + "(y+" + xy2.ToString + ")"

        ' The text states the tunnel time in the minutes-and-seconds form built above, while
        ' mkota(1) uses the plain seconds count xs2. For example, the text can say １分20秒 where the
        ' equation has 80y.
        moni = "　一定の速さで走っている貨物列車が，長さ" + xy1.ToString + "@m@のトンネルの入口にさしかかってから完全に抜き出るまで" + moni2 + "かかった。また，秒速" + xy2.ToString + "@m@で長さ" + xl.ToString + "@m@の特急列車とすれ違うのに" + (i).ToString + "秒かかった。貨物列車の長さをx@m@，速さを秒速y@m@とし連立方程式をつくり，貨物列車の長さと速さを求めなさい。"
        monst(1) = moni
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 360
    End Sub

    Sub Monq13()
        syoki()
        monnum = 3

        Dim moni, moni2, moni3 As String
        Dim y1, y2 As Integer
        Dim x12, x13 As String
        Dim y22, y23 As String
        Dim y32, y33 As String
        Dim xx, xy1, xy2, xs1 As Integer

        moni3 = ""
        moni2 = ""
        moni = ""
        y22 = ""
        y23 = ""
        y32 = ""
        y33 = ""
        ' In every case the prices 300 and y2 are in the stated ratio: 300:200 = 3:2, 300:225 =
        ' 4:3 and 300:100 = 3:1. y22 must state the same ratio. "500@m@L" uses markup so that the
        ' m is not drawn as an italic variable.
        Select Case rnd.Next(0, 3)
            Case 0
                x12 = "2L"
                x13 = "1L"

                y1 = 300
                y2 = 200

                moni2 = "3:2"
                y22 = "2x=3y"
                y23 = "x:y=3:2"
            Case 1
                x12 = "2L"
                x13 = "1.5L"

                y1 = 300
                y2 = 225

                moni2 = "4:3"
                y22 = "3x=4y"
                y23 = "x:y=4:3"
            Case 2
                x12 = "2L"
                x13 = "500@m@L"

                y1 = 300
                y2 = 100

                moni2 = "3:1"
                y22 = "x=3y"
                y23 = "x:y=3:1"
        End Select

        ' xx is the number of 2L bottles, 2 to 8, and xy1 is the number of the second size, 4 to
        ' 9.
        xx = rnd.Next(2, 9)  '本数
        xy1 = rnd.Next(4, 10)
        ' Example: case 1 with xx = 3 and xy1 = 4 gives 3*300 + 4*225 = 1800 yen.
        xy2 = y1 * xx + y2 * xy1

        mkota(3) = x12 + " " + y1.ToString + "円"
        mkota(4) = x13 + " " + y2.ToString + "円"

        ' mkota(1) is the total-price equation. With the example above it reads 3x+4y=1800, and
        ' mkota(2) reads 3x=4y  (x:y=4:3).
        mkota(1) = (xx).ToString + "x+" + xy1.ToString + "y" + "=" + xy2.ToString
        ' The parentheses in this string are ordinary characters to gyou23; only Í and Ì draw tall
        ' ones.
        mkota(2) = y22 + "  (" + y23 + ")"
        ' Upper-case L falls outside the a to z test in gyou2, so it is drawn upright. Counts and
        ' totals are written as half-width digits here, while several other Monq subs widen small
        ' counts with StrConv.
        moni = "　" + x12 + "のペットボトルのスポーツドリンクを" + (xx).ToString + "本，" + x13 + "のペットボトルのスポーツドリンクを" + (xy1).ToString + "本買ったところ，代金の合計は" + (xy2).ToString + "円でした。" + x12 + "のスポーツドリンク１本と" + x13 + "のスポーツドリンク１本の値段の比が" + moni2 + "あることがわかっているとき，" + x12 + "のスポーツドリンク１本をx円，" + x13 + "のスポーツドリンク１本をy円として連立方程式をつくり，それぞれの1本の値段を求めなさい。"
        monst(1) = moni
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 400
    End Sub
    Sub Monq14()
        syoki()
        monnum = 4
        Dim moni As String
        Dim xx As Integer
        Dim kotas As Integer
        Dim x1, x2, x3, x4, y1, y2, y3, y4 As Integer
        Dim x22, y22 As String

        ' The ticket price is 4500 to 6500 yen in steps of 500, and the bus price is 72000 to
        ' 79000 yen in steps of 1000. Example: 5000 and 75000 yen with 45 people on 1 bus give
        ' 300000 yen.
        xx = 4000 + rnd.Next(1, 6) * 500
        kotas = rnd.Next(72, 80) * 1000
        x22 = ""
        y22 = ""
        Select Case rnd.Next(0, 3)
            Case 0
                x1 = rnd.Next(40, 51)
                ' The first trip uses x2 buses and the second y2. The three cases are one then
                ' two, one then three, and two then three, and the rider ranges grow with the bus
                ' count.
                x2 = 1
                y1 = xx * x1 + kotas * x2
                x22 = x1.ToString + "x+y=" + y1.ToString

                y2 = 2
                Do
                    x3 = rnd.Next(80, 96)
                Loop While x1 * y2 = x2 * x3
                ' Both totals are built from the hidden answers xx and kotas, so the system is
                ' solved exactly by x = xx and y = kotas.
                y3 = xx * x3 + kotas * y2
                y22 = x3.ToString + "x+2y=" + y3.ToString
            Case 1
                x1 = rnd.Next(40, 51)
                x2 = 1
                y1 = xx * x1 + kotas * x2
                x22 = x1.ToString + "x+y=" + y1.ToString

                y2 = 3
                Do
                    x3 = rnd.Next(140, 160)
                Loop While x1 * y2 = x2 * x3
                y3 = xx * x3 + kotas * y2
                y22 = x3.ToString + "x+3y=" + y3.ToString
            Case 2
                x1 = rnd.Next(80, 96)
                x2 = 2
                y1 = xx * x1 + kotas * x2
                x22 = x1.ToString + "x+2y=" + y1.ToString

                y2 = 3
                Do
                    x3 = rnd.Next(140, 160)
                Loop While x1 * y2 = x2 * x3
                y3 = xx * x3 + kotas * y2
                y22 = x3.ToString + "x+3y=" + y3.ToString
        End Select


        mkota(3) = "チケット代 " + xx.ToString + "円"
        mkota(4) = "バス" + kotas.ToString + "円"

        mkota(1) = x22
        mkota(2) = y22
        ' Bus counts are widened with StrConv for the text, while rider counts and totals stay as
        ' half-width digits.
        moni = "　ある地区でコンサートツアーを企画しました。１回目は参加者" + x1.ToString + "人であったので，バスを" + StrConv(x2.ToString, VbStrConv.Wide, 0) + "台借りたところ，コンサートチケット代とバス代の合計は全部で" + y1.ToString + "円でした。２回目の参加者は" + x3.ToString + "人だったので，バスを" + StrConv(y2.ToString, VbStrConv.Wide, 0) + "台借りたところ，チケット代とバス代の合計が" + y3.ToString + "円でした。１人分のチケット代をx円，１台のバス代をy円として方程式をつくり，１人分のチケット代と１台のバス代を求めなさい。"
        monst(1) = moni
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 400
    End Sub
    Sub Monq15()

        syoki()
        monnum = 5
        Dim moni, moni0 As String
        Dim x4, x5, x12 As String
        Dim x1, x2, x3 As Integer
        Dim y1, y2, y3, x6, x7, kaisu, kotas, xk, xs As Integer


        x12 = ""
        ' The seven cases fix the boys' rate x1 at 10, 12, 14, 16, 18, 20 or 15 percent. Every
        ' case then draws the girls' rate and runs the same search for the girls' total.
        Select Case rnd.Next(0, 7)
            Case 0
                x1 = 10
                y1 = rnd.Next(10, 25) * 10
                ' In every case the step of y1 is chosen so that y1 times the boys' rate is whole:
                ' 10k times 0.1, 25k times 0.12, 50k times 0.14, 25k times 0.16, 50k times 0.18,
                ' 5k times 0.2, and 20k times 0.15. Assigning the Double product to an Integer
                ' rounds away the tiny floating-point error. Changing a rate without changing the
                ' step of its y1 would silently round the count of boys who cycle.
                y2 = y1 * 0.1

                Do
                    ' x2 is an even girls' rate from 10 to 20 percent, drawn again until it
                    ' differs from x1. When x1 is 15, the only odd rate, the first draw is always
                    ' accepted.
                    x2 = rnd.Next(5, 11) * 2
                Loop While x1 = x2

                ' Searches for a girls' total y3 near the boys' total so that x2 percent of y3 is
                ' a whole number of students. For an even rate from 10 to 20, y3 must be a
                ' multiple of 10, 25, 50, 25, 50 or 5. Each of those steps is at most 50, so one
                ' of the 53 values from y1-21 to y1+31 always qualifies, and the search ends
                ' inside that window. Example: y1 = 150 and x2 = 12 give y3 = 150 and x6 = 18.
                y3 = y1 - 22
                Do
                    y3 = y3 + 1
                    x3 = y3 * x2 Mod 100
                    ' Once y3 passes y1 + 31 with no match, a new girls' rate is drawn and the
                    ' search restarts, checking y1 - 21 next.
                    If y3 > y1 + 31 Then
                        Do
                            x2 = rnd.Next(5, 11) * 2
                        Loop While x1 = x2
                        y3 = y1 - 22
                    End If
                Loop Until x3 = 0
                ' When the loop ends, the product is divisible by 100, so this Double division
                ' stores an exact whole number of cycling girls.
                x6 = y3 * x2 / 100
            Case 1
                x1 = 12
                y1 = rnd.Next(4, 11) * 25
                y2 = y1 * 0.12

                Do
                    x2 = rnd.Next(5, 11) * 2
                Loop While x1 = x2

                y3 = y1 - 22
                Do
                    y3 = y3 + 1
                    x3 = y3 * x2 Mod 100
                    If y3 > y1 + 31 Then
                        Do
                            x2 = rnd.Next(5, 11) * 2
                        Loop While x1 = x2
                        y3 = y1 - 22
                    End If
                Loop Until x3 = 0
                x6 = y3 * x2 / 100
            Case 2
                x1 = 14
                y1 = rnd.Next(2, 6) * 50
                y2 = y1 * 0.14

                Do
                    x2 = rnd.Next(5, 11) * 2
                Loop While x1 = x2

                y3 = y1 - 22
                Do
                    y3 = y3 + 1
                    x3 = y3 * x2 Mod 100
                    If y3 > y1 + 31 Then
                        Do
                            x2 = rnd.Next(5, 11) * 2
                        Loop While x1 = x2
                        y3 = y1 - 22
                    End If
                Loop Until x3 = 0
                x6 = y3 * x2 / 100
            Case 3
                x1 = 16
                y1 = rnd.Next(4, 11) * 25
                y2 = y1 * 0.16

                Do
                    x2 = rnd.Next(5, 11) * 2
                Loop While x1 = x2

                y3 = y1 - 22
                Do
                    y3 = y3 + 1
                    x3 = y3 * x2 Mod 100
                    If y3 > y1 + 31 Then
                        Do
                            x2 = rnd.Next(5, 11) * 2
                        Loop While x1 = x2
                        y3 = y1 - 22
                    End If
                Loop Until x3 = 0
                x6 = y3 * x2 / 100
            Case 4
                x1 = 18
                y1 = rnd.Next(2, 6) * 50
                y2 = y1 * 0.18

                Do
                    x2 = rnd.Next(5, 11) * 2
                Loop While x1 = x2

                y3 = y1 - 22
                Do
                    y3 = y3 + 1
                    x3 = y3 * x2 Mod 100
                    If y3 > y1 + 31 Then
                        Do
                            x2 = rnd.Next(5, 11) * 2
                        Loop While x1 = x2
                        y3 = y1 - 22
                    End If
                Loop Until x3 = 0
                x6 = y3 * x2 / 100


            Case 5
                x1 = 20
                y1 = rnd.Next(20, 51) * 5
                y2 = y1 * 0.2

                Do
                    x2 = rnd.Next(5, 11) * 2
                Loop While x1 = x2

                y3 = y1 - 22
                Do
                    y3 = y3 + 1
                    x3 = y3 * x2 Mod 100
                    If y3 > y1 + 31 Then
                        Do
                            x2 = rnd.Next(5, 11) * 2
                        Loop While x1 = x2
                        y3 = y1 - 22
                    End If
                Loop Until x3 = 0
                x6 = y3 * x2 / 100
            Case 6
                x1 = 15
                y1 = rnd.Next(5, 13) * 20
                y2 = y1 * 0.15

                Do
                    x2 = rnd.Next(5, 11) * 2
                Loop While x1 = x2

                y3 = y1 - 22
                Do
                    y3 = y3 + 1
                    x3 = y3 * x2 Mod 100
                    If y3 > y1 + 31 Then
                        Do
                            x2 = rnd.Next(5, 11) * 2
                        Loop While x1 = x2
                        y3 = y1 - 22
                    End If
                Loop Until x3 = 0
                x6 = y3 * x2 / 100
        End Select
        ' x7 is the boys' cycling count minus the girls'. Its sign chooses the wording, and the
        ' digits are always written positive.
        x7 = y2 - x6
        If x7 = 0 Then
            moni0 = "同じだった。"
        Else
            If x7 > 0 Then
                moni0 = "，男子が女子より" + x7.ToString + "人多かった。"
            Else
                moni0 = "，男子が女子より" + (-1 * x7).ToString + "人少なかった。"
            End If
        End If

        mkota(3) = "男子" + y1.ToString + "人"
        mkota(4) = "女子" + y3.ToString + "人"

        ' The first equation is the school total. The second takes both rates as decimals and
        ' equals the signed difference x7. Example: y1 = y3 = 150 gives x+y=300.
        mkota(1) = "x+y=" + (y1 + y3).ToString
        ' The rates are printed as decimals, for example 0.1x-0.12y=-3 for 15 boys and 18 girls
        ' cycling out of 150 each.
        mkota(2) = (x1 / 100).ToString + "x-" + (x2 / 100).ToString + "y=" + x7.ToString
        ' The rates appear in the text as whole percentages followed by ％, while the equation uses
        ' the same rates as decimals.
        moni = "　ある中学校の生徒数は" + (y1 + y3).ToString + "人である。このうち男子生徒の" + x1.ToString + "％と女子の" + x2.ToString + "％が自転車通学をしており，自転車通学の男子生徒と自転車通学の女子生徒の人数の差は" + moni0 + "この中学校の男子をx人，女子をy人として連立方程式をつくり，男女の人数を求めなさい。"
        monst(1) = moni
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260

    End Sub
    Sub Monq16()

        syoki()
        monnum = 6
        Dim moni As String
        Dim x1, x2, x3, x4 As Integer
        Dim xx, xy, xz, x5, x6, i1, i2 As Integer

        ' Can A costs 210 to 300 yen and can B 310 to 440 yen, both in steps of 10. Counts x1 and
        ' x2 are 2 to 6 and differ from each other.
        xx = rnd.Next(21, 31) * 10
        xy = rnd.Next(31, 45) * 10
        x1 = rnd.Next(2, 7)

        Do
            x2 = rnd.Next(2, 7)
        Loop While x1 = x2

        ' x3 is 2 to 7, one more possible value than the range of x1 and x2.
        x3 = rnd.Next(2, 8)

        Do

            x4 = rnd.Next(2, 8)
        Loop While x3 = x4 Or x2 = x4 Or x1 * x4 = x2 * x3
        mkota(3) = "缶詰Ａ " + xx.ToString + "円"
        mkota(4) = "缶詰Ｂ " + xy.ToString + "円"

        ' Example: xx = 250, xy = 350, x1 = 2, x2 = 3, x3 = 4 and x4 = 5 give xz = 1550 and x5 =
        ' 2750. The equations are then 2x+3y=1550 and 4x+5y=2750.
        xz = xx * x1 + xy * x2
        x5 = xx * x3 + xy * x4
        mkota(1) = x1.ToString + "x+" + x2.ToString + "y=" + xz.ToString
        mkota(2) = x3.ToString + "x+" + x4.ToString + "y=" + x5.ToString
        ' The four counts are widened with StrConv for the text, while the totals stay as
        ' half-width digits.
        moni = "　２種類のくだものの缶詰Ａ，Ｂがあります。Ａを" + StrConv(x1.ToString, VbStrConv.Wide, 0) + "個，Ｂを" + StrConv(x2.ToString, VbStrConv.Wide, 0) + "個買うときの代金の合計は" + xz.ToString + "円，Ａを" + StrConv(x3.ToString, VbStrConv.Wide, 0) + "個，Ｂを" + StrConv(x4.ToString, VbStrConv.Wide, 0) + "個買うときの代金の合計は" + x5.ToString + "円でした。缶詰Ａ１個をx円，Ｂ１個をy円として連立方程式をつくり，それぞれの代金を求めなさい。"
        monst(1) = moni
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 280
    End Sub

    Sub mon1()
        monnum = 1
        ' g is whitened over the 600x600 area that PictureBox1 shows, and g3 over its left 300 px.
        ' The problem area is cleared again after the batch, just before the last problem is
        ' drawn.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim su1, su2 As Integer
        Dim m11, kotaj As String
        Dim Monst1 As Boolean

        ' su1 is the batch size. The duplicate check compares each new text against su1 - 1 stored
        ' texts.
        su1 = 6

        ' Only monkotas(1) to monkotas(6) are emptied here. The loop below overwrites every higher
        ' slot that this batch uses.
        For m = 1 To su1
            monkotas(m) = ""
        Next
        ' This copies the current itist into moniti(1..14). The loop then overwrites slots 1 to 6
        ' and 11 to 14, so only moniti(7) to moniti(10) keep these copied values.
        For moi2 = 1 To 14
            moniti(moi2) = itist(moi2)
        Next

        su2 = 0
        ' su and su2 advance together, so su2 is simply the slot number, 1 to 6, of the problem
        ' being stored.
        For su = 1 To su1
            su2 = su2 + 1
            Do
                kotaj = ""
                m11 = ""
                ' Monst1 is cleared before each attempt, so an earlier repeat cannot force a
                ' later, distinct text to be thrown away.
                Monst1 = False
                ' Each attempt calls Monq11, which runs syoki first. Both pictures are whitened
                ' and monst, mkota and itist are reset on every attempt, including rejected ones.
                Monq11()
                m11 = monst(1)
                ' Compares the new problem text with mondai(1) to mondai(5) as they stand. Those
                ' slots may still hold texts from an earlier batch, and slot 6 is not checked. A
                ' repeat sends control back to generate again, so a kind with fewer than about six
                ' possible texts would loop for a long time.
                For k = 1 To su1 - 1
                    If m11 = mondai(k) Then
                        Monst1 = True
                    End If
                Next
            Loop While Monst1 = True
            ' The six problems are stored in parallel slots: slot n (1 to 6) is kept at n + 10*k.
            ' For mondai, k runs 0 to 7 over monst(1..8). For monkotas, k runs 0 to 7 over
            ' mkota(1..8). For moniti, k runs 0 to 13 over itist(1..14). The highest indexes used
            ' are 76, 76 and 136, which fit the array bounds.
            mondai(su2) = monst(1)
            mondai(su2 + 10) = monst(2)
            mondai(su2 + 20) = monst(3)
            mondai(su2 + 30) = monst(4)
            mondai(su2 + 40) = monst(5)
            mondai(su2 + 50) = monst(6)
            mondai(su2 + 60) = monst(7)
            mondai(su2 + 70) = monst(8)

            monkotas(su2) = mkota(1)
            monkotas(su2 + 10) = mkota(2)
            monkotas(su2 + 20) = mkota(3)
            monkotas(su2 + 30) = mkota(4)
            monkotas(su2 + 40) = mkota(5)
            monkotas(su2 + 50) = mkota(6)
            monkotas(su2 + 60) = mkota(7)
            monkotas(su2 + 70) = mkota(8)


            moniti(su2) = itist(1)
            moniti(su2 + 10) = itist(2)
            moniti(su2 + 20) = itist(3)
            moniti(su2 + 30) = itist(4)
            moniti(su2 + 40) = itist(5)
            moniti(su2 + 50) = itist(6)
            moniti(su2 + 60) = itist(7)
            moniti(su2 + 70) = itist(8)
            moniti(su2 + 80) = itist(9)
            moniti(su2 + 90) = itist(10)
            moniti(su2 + 100) = itist(11)
            moniti(su2 + 110) = itist(12)
            moniti(su2 + 120) = itist(13)
            moniti(su2 + 130) = itist(14)
        Next
        ' monst still holds the last problem generated, so the picture shows the sixth one of the
        ' batch. itist(1) is the y offset for both the number label and the text.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        ' The number label is drawn directly with DrawString at x 0, outside gyou2's markup
        ' handling, and the problem text starts at x 20.
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    Sub mon2()
        ' mon2 follows the same steps as mon1, but it calls Monq12 and labels the picture ２. The
        ' slot layout written to mondai, monkotas and moniti is identical.
        monnum = 2
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim su1, su2 As Integer
        Dim m11, kotaj As String
        Dim Monst1 As Boolean

        su1 = 6

        For m = 1 To su1
            monkotas(m) = ""
        Next
        For moi2 = 1 To 14
            moniti(moi2) = itist(moi2)
        Next

        su2 = 0
        For su = 1 To su1
            su2 = su2 + 1
            Do
                kotaj = ""
                m11 = ""
                Monst1 = False
                ' A Monq12 text contains the tunnel length, the tunnel time, the express speed and
                ' length, and the passing time. A repeat needs all of those values to match.
                Monq12()
                m11 = monst(1)
                For k = 1 To su1 - 1
                    If m11 = mondai(k) Then
                        Monst1 = True
                    End If
                Next
            Loop While Monst1 = True
            mondai(su2) = monst(1)
            mondai(su2 + 10) = monst(2)
            mondai(su2 + 20) = monst(3)
            mondai(su2 + 30) = monst(4)
            mondai(su2 + 40) = monst(5)
            mondai(su2 + 50) = monst(6)
            mondai(su2 + 60) = monst(7)
            mondai(su2 + 70) = monst(8)

            monkotas(su2) = mkota(1)
            monkotas(su2 + 10) = mkota(2)
            monkotas(su2 + 20) = mkota(3)
            monkotas(su2 + 30) = mkota(4)
            monkotas(su2 + 40) = mkota(5)
            monkotas(su2 + 50) = mkota(6)
            monkotas(su2 + 60) = mkota(7)
            monkotas(su2 + 70) = mkota(8)


            moniti(su2) = itist(1)
            moniti(su2 + 10) = itist(2)
            moniti(su2 + 20) = itist(3)
            moniti(su2 + 30) = itist(4)
            moniti(su2 + 40) = itist(5)
            moniti(su2 + 50) = itist(6)
            moniti(su2 + 60) = itist(7)
            moniti(su2 + 70) = itist(8)
            moniti(su2 + 80) = itist(9)
            moniti(su2 + 90) = itist(10)
            moniti(su2 + 100) = itist(11)
            moniti(su2 + 110) = itist(12)
            moniti(su2 + 120) = itist(13)
            moniti(su2 + 130) = itist(14)

        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    Sub mon3()

        ' mon3 follows the same steps as mon1, but it calls Monq13 and labels the picture ３.
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim su1, su2 As Integer
        Dim m11, kotaj As String
        Dim Monst1 As Boolean

        su1 = 6

        For m = 1 To su1
            monkotas(m) = ""
        Next
        For moi2 = 1 To 14
            moniti(moi2) = itist(moi2)
        Next

        su2 = 0
        For su = 1 To su1
            su2 = su2 + 1
            Do
                kotaj = ""
                m11 = ""
                Monst1 = False
                ' A Monq13 text is fixed by its case, xx and xy1, so there are 3*7*6 = 126
                ' possible texts for the duplicate check to choose among.
                Monq13()
                m11 = monst(1)
                For k = 1 To su1 - 1
                    If m11 = mondai(k) Then
                        Monst1 = True
                    End If
                Next
            Loop While Monst1 = True
            mondai(su2) = monst(1)
            mondai(su2 + 10) = monst(2)
            mondai(su2 + 20) = monst(3)
            mondai(su2 + 30) = monst(4)
            mondai(su2 + 40) = monst(5)
            mondai(su2 + 50) = monst(6)
            mondai(su2 + 60) = monst(7)
            mondai(su2 + 70) = monst(8)

            monkotas(su2) = mkota(1)
            monkotas(su2 + 10) = mkota(2)
            monkotas(su2 + 20) = mkota(3)
            monkotas(su2 + 30) = mkota(4)
            monkotas(su2 + 40) = mkota(5)
            monkotas(su2 + 50) = mkota(6)
            monkotas(su2 + 60) = mkota(7)
            monkotas(su2 + 70) = mkota(8)


            moniti(su2) = itist(1)
            moniti(su2 + 10) = itist(2)
            moniti(su2 + 20) = itist(3)
            moniti(su2 + 30) = itist(4)
            moniti(su2 + 40) = itist(5)
            moniti(su2 + 50) = itist(6)
            moniti(su2 + 60) = itist(7)
            moniti(su2 + 70) = itist(8)
            moniti(su2 + 80) = itist(9)
            moniti(su2 + 90) = itist(10)
            moniti(su2 + 100) = itist(11)
            moniti(su2 + 110) = itist(12)
            moniti(su2 + 120) = itist(13)
            moniti(su2 + 130) = itist(14)

        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    Sub mon4()
        ' monnum is set to 3 here, but Monq14 sets it to 4 on every attempt, so after this sub it
        ' holds 4.
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim su1, su2 As Integer
        Dim m11, kotaj As String
        Dim Monst1 As Boolean

        su1 = 6

        For m = 1 To su1
            monkotas(m) = ""
        Next
        For moi2 = 1 To 14
            moniti(moi2) = itist(moi2)
        Next

        su2 = 0
        For su = 1 To su1
            su2 = su2 + 1
            Do
                kotaj = ""
                m11 = ""
                Monst1 = False
                ' Monq14 writes both trips' rider counts, bus counts and totals into the text, so
                ' a repeat needs all of them to match.
                Monq14()
                m11 = monst(1)
                For k = 1 To su1 - 1
                    If m11 = mondai(k) Then
                        Monst1 = True
                    End If
                Next
            Loop While Monst1 = True
            mondai(su2) = monst(1)
            mondai(su2 + 10) = monst(2)
            mondai(su2 + 20) = monst(3)
            mondai(su2 + 30) = monst(4)
            mondai(su2 + 40) = monst(5)
            mondai(su2 + 50) = monst(6)
            mondai(su2 + 60) = monst(7)
            mondai(su2 + 70) = monst(8)

            monkotas(su2) = mkota(1)
            monkotas(su2 + 10) = mkota(2)
            monkotas(su2 + 20) = mkota(3)
            monkotas(su2 + 30) = mkota(4)
            monkotas(su2 + 40) = mkota(5)
            monkotas(su2 + 50) = mkota(6)
            monkotas(su2 + 60) = mkota(7)
            monkotas(su2 + 70) = mkota(8)


            moniti(su2) = itist(1)
            moniti(su2 + 10) = itist(2)
            moniti(su2 + 20) = itist(3)
            moniti(su2 + 30) = itist(4)
            moniti(su2 + 40) = itist(5)
            moniti(su2 + 50) = itist(6)
            moniti(su2 + 60) = itist(7)
            moniti(su2 + 70) = itist(8)
            moniti(su2 + 80) = itist(9)
            moniti(su2 + 90) = itist(10)
            moniti(su2 + 100) = itist(11)
            moniti(su2 + 110) = itist(12)
            moniti(su2 + 120) = itist(13)
            moniti(su2 + 130) = itist(14)

        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    Sub mon5()
        ' monnum is set to 3 here, but Monq15 sets it to 5 on every attempt, so after this sub it
        ' holds 5.
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim su1, su2 As Integer
        Dim m11, kotaj As String
        Dim Monst1 As Boolean

        su1 = 6

        For m = 1 To su1
            monkotas(m) = ""
        Next
        For moi2 = 1 To 14
            moniti(moi2) = itist(moi2)
        Next

        su2 = 0
        For su = 1 To su1
            su2 = su2 + 1
            Do
                kotaj = ""
                m11 = ""
                Monst1 = False
                ' Monq15 can loop internally while it searches for the girls' total, so one
                ' attempt may take several random draws before its text is compared here.
                Monq15()
                m11 = monst(1)
                For k = 1 To su1 - 1
                    If m11 = mondai(k) Then
                        Monst1 = True
                    End If
                Next
            Loop While Monst1 = True
            mondai(su2) = monst(1)
            mondai(su2 + 10) = monst(2)
            mondai(su2 + 20) = monst(3)
            mondai(su2 + 30) = monst(4)
            mondai(su2 + 40) = monst(5)
            mondai(su2 + 50) = monst(6)
            mondai(su2 + 60) = monst(7)
            mondai(su2 + 70) = monst(8)

            monkotas(su2) = mkota(1)
            monkotas(su2 + 10) = mkota(2)
            monkotas(su2 + 20) = mkota(3)
            monkotas(su2 + 30) = mkota(4)
            monkotas(su2 + 40) = mkota(5)
            monkotas(su2 + 50) = mkota(6)
            monkotas(su2 + 60) = mkota(7)
            monkotas(su2 + 70) = mkota(8)


            moniti(su2) = itist(1)
            moniti(su2 + 10) = itist(2)
            moniti(su2 + 20) = itist(3)
            moniti(su2 + 30) = itist(4)
            moniti(su2 + 40) = itist(5)
            moniti(su2 + 50) = itist(6)
            moniti(su2 + 60) = itist(7)
            moniti(su2 + 70) = itist(8)
            moniti(su2 + 80) = itist(9)
            moniti(su2 + 90) = itist(10)
            moniti(su2 + 100) = itist(11)
            moniti(su2 + 110) = itist(12)
            moniti(su2 + 120) = itist(13)
            moniti(su2 + 130) = itist(14)

        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    Sub mon6()
        ' monnum is set to 3 here, but Monq16 sets it to 6 on every attempt, so after this sub it
        ' holds 6.
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim su1, su2 As Integer
        Dim m11, kotaj As String
        Dim Monst1 As Boolean

        su1 = 6

        For m = 1 To su1
            monkotas(m) = ""
        Next
        For moi2 = 1 To 14
            moniti(moi2) = itist(moi2)
        Next

        su2 = 0
        For su = 1 To su1
            su2 = su2 + 1
            Do
                kotaj = ""
                m11 = ""
                Monst1 = False
                ' A Monq16 text contains all four counts and both totals, so a repeat needs every
                ' one of them to match.
                Monq16()
                m11 = monst(1)
                For k = 1 To su1 - 1
                    If m11 = mondai(k) Then
                        Monst1 = True
                    End If
                Next
            Loop While Monst1 = True
            mondai(su2) = monst(1)
            mondai(su2 + 10) = monst(2)
            mondai(su2 + 20) = monst(3)
            mondai(su2 + 30) = monst(4)
            mondai(su2 + 40) = monst(5)
            mondai(su2 + 50) = monst(6)
            mondai(su2 + 60) = monst(7)
            mondai(su2 + 70) = monst(8)

            monkotas(su2) = mkota(1)
            monkotas(su2 + 10) = mkota(2)
            monkotas(su2 + 20) = mkota(3)
            monkotas(su2 + 30) = mkota(4)
            monkotas(su2 + 40) = mkota(5)
            monkotas(su2 + 50) = mkota(6)
            monkotas(su2 + 60) = mkota(7)
            monkotas(su2 + 70) = mkota(8)


            moniti(su2) = itist(1)
            moniti(su2 + 10) = itist(2)
            moniti(su2 + 20) = itist(3)
            moniti(su2 + 30) = itist(4)
            moniti(su2 + 40) = itist(5)
            moniti(su2 + 50) = itist(6)
            moniti(su2 + 60) = itist(7)
            moniti(su2 + 70) = itist(8)
            moniti(su2 + 80) = itist(9)
            moniti(su2 + 90) = itist(10)
            moniti(su2 + 100) = itist(11)
            moniti(su2 + 110) = itist(12)
            moniti(su2 + 120) = itist(13)
            moniti(su2 + 130) = itist(14)

        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Each of Button1 to Button6 generates a full batch of six problems of one kind,
        ' overwriting the previous batch in mondai, monkotas and moniti slot by slot.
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

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ' monnum keeps its Integer default of 0 until a problem button has been pressed once.
        If monnum = 0 Then
            ' The error box says no problem has been chosen, and nothing else runs.
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Because the Monq sub called last sets monnum, this Select Case regenerates the kind
            ' of the most recent batch.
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
            ' Calling Close and then Show on a default form instance gives a fresh instance,
            ' because the closed form is disposed. Its Load runs again after the arrays above have
            ' been refilled.
            Form42.Close()
            Form42.Show()
            Form43.Close()
            Form43.Show()
        End If
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' Only the left 230 px is cleared here; the mon subs clear 300 px and syoki clears the
        ' whole visible 350x370.
        g3.FillRectangle(Brushes.White, 0, 0, 230, 600)
        ' A problem must be generated first. Until then monst(2) is Nothing, and the sub stops
        ' here without drawing. The heading, equations and answers drawn
        ' here all come from the last problem generated, which is the sixth of the batch.
        If monst(2) Is Nothing Then Exit Sub
        ' The heading is drawn at x 0, y 10 with su = 18. gyou23 adds 12, so its first line sits
        ' at y 22, above the brace's top at y 60.
        Call gyou23(0, 10, monst(2), 18)
        If monst(3) <> "" Then
            ' monst(3) and monst(4) are set to a single space by every Monq sub, so they are never
            ' empty after a problem has been generated, and both blocks always draw.
            Call kakko(7, 73, 150)
            Call gyou23(20, 60, mkota(1), 18)
            Call gyou23(20, 120, mkota(2), 18)

        End If
        If monst(4) <> "" Then
            ' The two answers are 40 px apart, the same as gyou23's line step. An answer long
            ' enough to wrap would draw its second line over the next answer.
            Call gyou23(20, 200, mkota(3), 18)
            Call gyou23(20, 240, mkota(4), 18)

        End If
        ' PictureBox3 is given img3 again after all the drawing on it is done.
        PictureBox3.Image = img3
    End Sub

    ''' <summary>
    ''' The dialog asks whether to copy the picture to the clipboard; only Yes continues.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult =
MessageBox.Show("クリックボードにコピーしますか？", "",
MessageBoxButtons.YesNo,
MessageBoxIcon.Information)
        If result = DialogResult.Yes Then

            With PictureBox1
                ' The clipboard receives the whole bitmap behind the box. For PictureBox1 that is
                ' all 1300x600 of img, not only the 600x600 part that is shown.
                If .Image IsNot Nothing Then
                    ' With copy set to True, the image stays on the clipboard after the
                    ' application exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With

            ' This confirmation is shown after Yes even when the box has no image and nothing was
            ' copied.
            MessageBox.Show("クリックボードにコピーしました。")
        End If

    End Sub

    Private Sub PictureBox3_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseClick
        Dim result As DialogResult =
MessageBox.Show("クリックボードにコピーしますか？", "",
MessageBoxButtons.YesNo,
MessageBoxIcon.Information)
        If result = DialogResult.Yes Then

            With PictureBox3
                If .Image IsNot Nothing Then
                    ' For PictureBox3 the bitmap is img3, 500x600, so the copy again covers more
                    ' than the part the box shows.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With

            MessageBox.Show("クリックボードにコピーしました。")
        End If

    End Sub

    ''' <summary>
    ''' Closes the two windows that Button8 opens when this form closes.
    ''' </summary>
    Private Sub Form41_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed

        ' Form42 and Form43 are closed here whether or not Button8 has opened them during this
        ' session.
        Form42.Close()
        Form43.Close()
    End Sub
    Dim b10 As Boolean

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        ' Close and then Show reopens Form45 as a fresh default instance.
        Form45.Close()
        Form45.Show()
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        ' Close and then Show reopens Form44 as a fresh default instance.
        Form44.Close()
        Form44.Show()
    End Sub
End Class
