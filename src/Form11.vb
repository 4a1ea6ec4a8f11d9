''' <summary>
''' Generates word problems on simultaneous linear equations in two unknowns from random numbers,
''' draws them as bitmaps in two picture boxes, and keeps the texts, equations, answers and layout
''' values in public arrays. Each numbered button calls a mon routine, which calls one Monq
''' generator six times. Every generator first runs syoki to clear both images and the per-problem
''' arrays, then fills monst (sentence and heading), mkota (equations and answers) and itist (layout
''' values). The mon routine rejects sentences already held in mondai, files each accepted problem
''' into mondai, monkotas and moniti at slot plus multiples of ten, and draws the last one into img
''' through gyou2. Button7 later draws the heading, a brace, the equations and the answers into img3
''' through gyou23 and kakko. gyou2 and gyou23 read a markup of single marker characters for
''' brackets, small digits and ±, and paired markers for roots, upright text, arcs and fractions,
''' and both wrap lines by width and character count.
''' </summary>
Public Class Form11
    Inherits Form
    ''' <summary>
    ''' A 1300×1935 public bitmap; gc is bound to it through Graphics.FromImage, so anything drawn
    ''' through gc lands in canvas, and gc can be used only while canvas is alive.
    ''' </summary>
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' A 600×600 public bitmap paired with its own Graphics pg, built in the same way as canvas and
    ''' gc.
    ''' </summary>
    Public pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    ''' <summary>
    ''' A 600×50 public bitmap paired with g4c1, which draws into it.
    ''' </summary>
    Public g4can1 As New Bitmap(600, 50)
    Dim g4c1 As Graphics = Graphics.FromImage(g4can1)

    ''' <summary>
    ''' img is the 1300×600 surface shown in PictureBox1, and g draws on it; gyou2 and gkakko write
    ''' here, and the mon routines clear only its left 600×600 part.
    ''' </summary>
    Dim img As New Bitmap(1300, 600)
    Dim g As Graphics = Graphics.FromImage(img)
    ''' <summary>
    ''' img2 and img4 each get their own 600×600 bitmap and Graphics in the same pattern as img and
    ''' g.
    ''' </summary>
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' img3 is the 300×600 surface shown in PictureBox3; g3 is the target of gyou23 and kakko, and
    ''' Button7 clears its left 230 pixels before drawing the answer panel.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)

    ''' <summary>
    ''' Fonts for the drawing routines: fnt is the upright face for text and digits, fntcc the
    ''' italic face for letter variables, fntt the small face for exponents and small digits, and
    ''' fntc the 26-point face that kakko and gkakko stretch into a tall brace.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)       'cm
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)       '問題用
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)  'e,y,x用
    ''' <summary>
    ''' pen1b draws every fraction bar, root overline and the arc over ¢ groups in gyou2 and gyou23;
    ''' the other pens give lines of other widths and colours.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)             '罫線
    Dim pen2b As New Pen(Color.Black, 2)             '罫線
    Dim pen3b As New Pen(Color.Black, 3)             '罫線
    Dim pen4b As New Pen(Color.Black, 4)             '罫線
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)               '罫線
    ''' <summary>
    ''' A single Random created with the form; every generator draws from this one sequence across
    ''' all of its calls.
    ''' </summary>
    Dim rnd As New Random()

    ''' <summary>
    ''' Layout values per problem slot: for slot kto (1 to 6) the mon routines store itist(k) at
    ''' index kto + 10·(k − 1) for k from 1 to 14, so the highest index written is 6 + 130 = 136,
    ''' inside the bound of 140.
    ''' </summary>
    Public moniti(140) As Integer       '描くy座標
    ''' <summary>
    ''' Equations and answers per slot, in the same layout as moniti: mkota(k) goes to kto + 10·(k −
    ''' 1) for k from 1 to 8, so the highest index written is 76.
    ''' </summary>
    Public monkotas(100) As String      '解答（x=3のように）
    ''' <summary>
    ''' Problem texts per slot in the same layout; mondai(1) to mondai(6) hold the full sentences
    ''' that the duplicate check compares against, and monst(2) to monst(8) go to the higher
    ''' decades.
    ''' </summary>
    Public mondai(120) As String        '問題（短文）

    ''' <summary>
    ''' Each Monq generator sets this to its own number from 1 to 6, and Button8 reads it to rebuild
    ''' the same kind of set; while it is still 0, Button8 only shows an error box.
    ''' </summary>
    Public monnum As Integer            '生成した問題の種類
    ''' <summary>
    ''' Shared string fields; the mon routines declare locals named dai and za, which shadow this
    ''' dai and the za array, so those routines leave these fields untouched.
    ''' </summary>
    Public dai As String
    Public kota As String
    Public dai1 As String
    Public dai2 As String
    Public zan1 As String
    Public zan2 As String
    Public za(100) As String
    ''' <summary>
    ''' Filled by the current generator: entries 1 and 2 hold the two equations in gyou markup, 3
    ''' and 4 the answers as text; syoki blanks 1 to 8, so 5 to 8 stay empty strings.
    ''' </summary>
    Public mkota(10) As String          'ゲットした問題のテキスト　 x=1とか
    ''' <summary>
    ''' Entry 1 holds the problem sentence and 2 the heading that Button7 draws; the generators set
    ''' 3 to 5 to a single space, which Button7 treats as non-empty and so draws the equations and
    ''' answers.
    ''' </summary>
    Public monst(10) As String      '問題の説明文テキスト
    ''' <summary>
    ''' Layout values for the current problem: syoki zeroes 1 to 14, and each generator sets entry 1
    ''' to 0 (the y at which the mon routine draws the problem) and entry 4 to 260.
    ''' </summary>
    Public itist(14) As Integer

    Private b10 As Boolean
    ''' <summary>
    ''' Counts the bytes the string takes in Shift_JIS; the drawing routines compare this with the
    ''' character count to tell a half-width character (1 byte) from a full-width one (2 bytes) and
    ''' give it the matching advance. For example, "a" gives 1 and "あ" gives 2.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength exceeds its length;
    ''' "12345" with 2 gives "45" and with 9 gives "12345". A negative iLength pushes the start
    ''' index past the end, so Substring throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        '文字列の右iLength文字を得る
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget    '入力文字数超えてた場合、原文を返す
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength exceeds its length;
    ''' "12345" with 2 gives "12". A negative iLength makes Substring throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        '文字列の左iLength文字を得る
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget  '入力文字数超えてた場合、原文を返す
        End If
    End Function
    ''' <summary>
    ''' Draws a curly brace of any height into img3: the glyph is rendered once into a 30×60 tile on
    ''' white, then stretched to 30 wide and bai tall with its top-left at (xx − 10, yy − 13).
    ''' Button7 passes bai = 150, a 2.5× vertical stretch that spans both equation lines. The white
    ''' fill makes the whole tile opaque, so it also covers whatever lay under it in img3.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim gbcan As New Bitmap(30, 60)
        Dim gg As Graphics = Graphics.FromImage(gbcan)
        gg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gg.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(gbcan, xx - 10, yy - 13, 30, bai)
        ' The tile and its Graphics are made anew on each call and disposed only after DrawImage
        ' has copied the pixels into img3.
        gg.Dispose()
        gbcan.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace drawing as kakko, with the same tile, offsets and stretch, but the target is img
    ''' through g, so the brace lands in the PictureBox1 image.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim gbcan As New Bitmap(30, 60)
        Dim gg As Graphics = Graphics.FromImage(gbcan)
        gg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gg.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(gbcan, xx - 10, yy - 13, 30, bai)
        gg.Dispose()
        gbcan.Dispose()
    End Sub

    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer) 'スタート座標、文字列、１行あたりの文字数
        ' A 50×100 scratch tile for bracket glyphs; each bracket branch clears it to white, draws
        ' the glyph, then stretches it to 50×200 into img, so brackets come out twice as tall as
        ' they were drawn.
        Dim gbcan As New Bitmap(50, 100)
        Dim gg As Graphics = Graphics.FromImage(gbcan)
        ' Set by the Þ marker and by a root marker in a fraction's denominator, cleared by Ý;
        ' while set, plain denominator characters are drawn 4 pixels lower, at yy − 8 instead of
        ' yy − 12 before the 23-pixel drop.
        Dim nannta As Boolean = False
        Dim ay As Integer
        Dim w, w4, w5, w6, w7, w8, w9 As Integer
        Dim a As Integer
        Dim a1, a2, a3, a4 As String
        ' Line pitch is 40 pixels; yy is shifted down 12 once, so items drawn at yy − 12, such as
        ' numerators and brackets, begin at the caller's y.
        ay = 40
        yy = 12 + yy
        w = 0  '一行の文字列の長さ
        Dim moji As Integer = 0          '一行の文字の数
        Dim pw, z, w10, z10 As Integer
        ' Each pass looks only at the front of st and always removes one character at the bottom
        ' of the loop; group branches also cut out their contents, so that the closing marker is
        ' the character the bottom removal takes away.
        For i = 1 To st.Length
            ' Þ and Ý only switch nannta; they draw nothing and move neither w nor moji.
            If Strings.Left(st, 1) = "Þ" Then
                nannta = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    nannta = False
                Else
                    ' Letter branch: the front character is drawn in the italic face 4 pixels
                    ' above yy, and m and w take 22 pixels while every other letter takes 15; each
                    ' counts as one half-width unit.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then  '変数
                        g.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black, xx + w, yy - 6 + 2)
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            w += 22
                        Else
                            w += 15
                        End If
                        moji += 1
                    Else
                        ' ~ and ¡ draw the small digits 3 and 4 at yy, 3 pixels past w, advance 12
                        ' pixels and count as one unit.
                        If Strings.Left(st, 1) = "~" Then   '大なり
                            g.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy)
                            w = w + 12
                            moji += 1
                        Else
                            If Strings.Left(st, 1) = "¡" Then
                                g.DrawString("4", fntt, Brushes.Black, xx + w + 3, yy)
                                w = w + 12
                                moji += 1
                            Else
                                ' Round opening bracket: drawn 7 pixels left inside the tile, then
                                ' placed 5 pixels right of w and 12 above yy with double height;
                                ' the advance is 11.
                                If Strings.Left(st, 1) = "Í" Then   ' (かっこの記号
                                    gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    gg.DrawString("(", fnt, Brushes.Black, -7, 0)
                                    g.DrawImage(gbcan, xx + w + 5, yy - 12, 50, 200)
                                    w = w + 11
                                    moji += 1
                                Else
                                    ' The closing bracket is placed 3 pixels right of w rather
                                    ' than 5, and advances 14 − 5 + 3 = 12 pixels, one more than
                                    ' the opening bracket.
                                    If Strings.Left(st, 1) = "Ì" Then   ' )かっこの記号
                                        gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        gg.DrawString(")", fnt, Brushes.Black, -4, 0)
                                        g.DrawImage(gbcan, xx + w + 3, yy - 12, 50, 200)
                                        w = w + 14 - 5 + 3
                                        moji += 1
                                    Else
                                        ' Ú and Ù give curly braces with the same tile, placement
                                        ' and advances as the round brackets.
                                        If Strings.Left(st, 1) = "Ú" Then   '{のかっこの記号
                                            gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            gg.DrawString("{", fnt, Brushes.Black, -7, 0)
                                            g.DrawImage(gbcan, xx + w + 5, yy - 12, 50, 200)
                                            w = w + 11
                                            moji += 1
                                        Else
                                            If Strings.Left(st, 1) = "Ù" Then   '}2のかっこの記号
                                                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                                gg.DrawString("}", fnt, Brushes.Black, -4, 0)
                                                g.DrawImage(gbcan, xx + w + 3, yy - 12, 50, 200)
                                                w = w + 14 - 5 + 3
                                                moji += 1
                                            Else
                                                ' Root group &…&: the enclosed text is drawn after a
                                                ' √ sign and under an overline. For &3& the text a1
                                                ' is "3": √ goes at w + 3 and the digit 19 pixels
                                                ' further, w grows by 16 + 24 = 40, moji by 2, and
                                                ' the overline runs 16 pixels back from the new w, 1
                                                ' pixel below yy. Without a closing &, IndexOf gives
                                                ' −1 and Strings.Left with a negative length throws
                                                ' ArgumentException.
                                                If Strings.Left(st, 1) = "&" Then   'ルートのとき x を使う。お庭の記号を”&"に、その中を"@”に変換する
                                                    ' Removing the opening marker adds three spaces, and
                                                    ' cutting out a1 below adds a1.Length + 2 more, so
                                                    ' st ends longer than before and the later passes
                                                    ' and the bottom Remove(0, 1) stay within the
                                                    ' string.
                                                    st = st.Remove(0, 1) + "   "           '先頭の記号を取り除く
                                                    pw = st.IndexOf("&")
                                                    a1 = Strings.Left(st, pw)
                                                    a2 = ""
                                                    For j = 1 To a1.Length + 2
                                                        a2 = a2 + " "
                                                    Next
                                                    ' st now starts with the closing &, which the
                                                    ' removal at the bottom of the loop discards.
                                                    st = st.Remove(0, pw) + a2
                                                    g.DrawString("√", fnt, Brushes.Black, xx + w + 3, yy)
                                                    g.DrawString(a1, fnt, Brushes.Black, xx + w + 3 + 19, yy)
                                                    w = w + a1.Length * 16 + 24
                                                    moji = moji + a1.Length + 1
                                                    g.DrawLine(pen1b, xx + w - a1.Length * 16, yy + 1, xx + w, yy + 1)
                                                Else
                                                    ' Upright group @…@: the enclosed text is drawn in
                                                    ' the upright face rather than italic, 16 pixels per
                                                    ' character. The generators write the metre unit as
                                                    ' @m@, so "@m@離れた" draws "m" at w + 3, advances 16
                                                    ' and leaves "@離れた…" for the bottom removal to trim.
                                                    If Strings.Left(st, 1) = "@" Then   'ルート中 y を"数字"にする　""取り除く
                                                        st = st.Remove(0, 1) + "   "           '先頭の記号を取り除く
                                                        pw = st.IndexOf("@")
                                                        a1 = Strings.Left(st, pw)
                                                        a2 = ""
                                                        For j = 1 To a1.Length + 2
                                                            a2 = a2 + " "
                                                        Next
                                                        st = st.Remove(0, pw) + a2
                                                        g.DrawString(a1, fnt, Brushes.Black, xx + w + 3, yy)
                                                        w = w + a1.Length * 16
                                                        moji = moji + a1.Length
                                                    Else
                                                        ' Arc group ¢…¢: the text is drawn as in @…@, then
                                                        ' an arc 24 wide and 10 high is drawn above it,
                                                        ' swept 170 degrees from 185; in GDI+'s clockwise
                                                        ' angles this is the upper half of the ellipse. The
                                                        ' arc's left edge is the new w less a1.Length·8 + 8,
                                                        ' so for one character it starts at the old w and
                                                        ' spans 24 pixels over the glyph.
                                                        If Strings.Left(st, 1) = "¢" Then
                                                            st = st.Remove(0, 1) + "   "           '先頭の記号を取り除く
                                                            pw = st.IndexOf("¢")
                                                            a1 = Strings.Left(st, pw)
                                                            a2 = ""
                                                            For j = 1 To a1.Length + 2
                                                                a2 = a2 + " "
                                                            Next
                                                            st = st.Remove(0, pw) + a2
                                                            g.DrawString(a1, fnt, Brushes.Black, xx + w + 3, yy)
                                                            w = w + a1.Length * 16
                                                            moji = moji + a1.Length
                                                            g.DrawArc(pen1b, xx + w - a1.Length * 8 - 8, yy - 2, 24, 10, 180 + 5, 170)
                                                        Else
                                                            ' Æ draws + and − stacked 10 pixels apart at one
                                                            ' position to form ±, advancing 17 and counting as
                                                            ' one unit.
                                                            If Strings.Left(st, 1) = "Æ" Then   '±
                                                                g.DrawString("+", fnt, Brushes.Black, xx + w + 3, yy - 2)
                                                                g.DrawString("-", fnt, Brushes.Black, xx + w + 3, yy + 8)
                                                                w = w + 17
                                                                moji = moji + 1
                                                            Else
                                                                ' ^ draws a small 2 at yy, while Ò and Ó draw a
                                                                ' small 2 or 3 12 pixels higher; all three advance
                                                                ' 12 and count as one unit.
                                                                If Strings.Left(st, 1) = "^" Then
                                                                    g.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy)
                                                                    w = w + 12
                                                                    moji = moji + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ò" Then  'x2の2
                                                                        g.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                        w = w + 12
                                                                        moji = moji + 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "Ó" Then  'x3の3
                                                                            g.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                            w = w + 12
                                                                            moji = moji + 1
                                                                        Else
                                                                            ' Fraction group #num/den#: the part before /
                                                                            ' becomes a1 and the part up to the next # becomes
                                                                            ' a2. A numerator of "0" is drawn as a lone 0 and a
                                                                            ' denominator of "1" as the numerator alone, with no
                                                                            ' bar. Otherwise the numerator is drawn 12 pixels
                                                                            ' above yy, the denominator 11 pixels below yy and a
                                                                            ' bar at yy + 13. For #x/60#, a1 is "x" and a2 is
                                                                            ' "60". A missing / or closing # makes IndexOf give
                                                                            ' −1, and Strings.Left then throws.
                                                                            If Strings.Left(st, 1) = "#" Then   '分数の分数用 #2x/5x# x-4 で分母が１の時を"数字"にする
                                                                                st = st.Remove(0, 1) + "  "           '先頭の記号を取り除く
                                                                                pw = st.IndexOf("/")
                                                                                a1 = Strings.Left(st, pw)
                                                                                ' Both cuts append padding, a run of spaces plus one
                                                                                ' full-width space, so the string keeps enough
                                                                                ' characters for the fixed number of passes after
                                                                                ' the group's characters are gone.
                                                                                st = st.Remove(0, pw + 1) + "                   " + "　" + "  "
                                                                                pw = st.IndexOf("#")
                                                                                a2 = Strings.Left(st, pw)
                                                                                st = st.Remove(0, pw) + "                    " + "　" + " "

                                                                                ' A 2-pixel gap separates the fraction from what
                                                                                ' precedes it, for the plain 0 and numerator-only
                                                                                ' cases as well.
                                                                                w = w + 2
                                                                                If a1 = "0" Then
                                                                                    g.DrawString("0", fnt, Brushes.Black, xx + w, yy)
                                                                                    w = w + 15
                                                                                    moji = moji + 1
                                                                                Else
                                                                                    If a2 = "1" Then
                                                                                        g.DrawString(a1, fnt, Brushes.Black, xx + w, yy)
                                                                                        w = w + a1.Length * 15
                                                                                        moji = moji + a1.ToString.Length
                                                                                    Else
                                                                                        ' Numerator shorter than denominator: pw = (length
                                                                                        ' difference) × 7, half a 14-pixel character per
                                                                                        ' missing character, moves the numerator right so
                                                                                        ' that it sits centred over the denominator; for x
                                                                                        ' over 60, pw = 7.
                                                                                        If a1.ToString.Length < a2.ToString.Length Then
                                                                                            pw = (a2.ToString.Length - a1.ToString.Length) * 7
                                                                                            w4 = xx + w + 5
                                                                                            w5 = 0              'EX=-5のとき１ 数字をプラス５する
                                                                                            w6 = 0              '1つ目の√
                                                                                            w9 = 0
                                                                                            w7 = 0              '分子の長さ
                                                                                            w8 = 0
                                                                                            ' w4 is the absolute x of the next numerator glyph.
                                                                                            ' A √ sets w5 = 6 and w9 = 2, and w10 and z10 record
                                                                                            ' where the root starts and how many characters from
                                                                                            ' the √ to the end it covers; Æ draws ± and advances
                                                                                            ' 14, ^ draws a small 2 and advances 10, letters are
                                                                                            ' italic and other characters upright, each
                                                                                            ' advancing 14.
                                                                                            For j = 0 To a1.Length - 1 '分子
                                                                                                If a1.Substring(j, 1) = "√" Then  'もしrがあれば
                                                                                                    g.DrawString("√", fnt, Brushes.Black, w4 + pw, yy - 12)
                                                                                                    w6 = w4 + 15 + 5
                                                                                                    w4 = w4 + 15 + 2
                                                                                                    w5 = 6
                                                                                                    w9 = 2
                                                                                                    w10 = w4
                                                                                                    z10 = a1.Length - a1.IndexOf("√")
                                                                                                Else
                                                                                                    If a1.Substring(j, 1) = "Æ" Then   '±
                                                                                                        g.DrawString("+", fnt, Brushes.Black, w4 + pw, yy - 14)
                                                                                                        g.DrawString("-", fnt, Brushes.Black, w4 + pw, yy - 4)
                                                                                                        w4 = w4 + 14
                                                                                                    Else
                                                                                                        If a1.Substring(j, 1) = "^" Then
                                                                                                            g.DrawString("2", fntt, Brushes.Black, w4 + pw + 4, yy - 12)
                                                                                                            w4 = w4 + 10
                                                                                                        Else
                                                                                                            If a1.Substring(j, 1) >= "a" And a1.Substring(j, 1) <= "z" Then  '分子が
                                                                                                                g.DrawString(a1.Substring(j, 1), fntcc, Brushes.Black, w4 + pw, yy - 12 - 5 + 2)
                                                                                                            Else
                                                                                                                g.DrawString(a1.Substring(j, 1), fnt, Brushes.Black, w4 + pw, yy - 12)
                                                                                                            End If
                                                                                                            w4 = w4 + 14
                                                                                                        End If
                                                                                                    End If
                                                                                                End If

                                                                                                ' Once a root has been seen, each later + or − sets
                                                                                                ' w8 to that sign's start plus 5, a point where an
                                                                                                ' overline can stop.
                                                                                                If w5 = 6 Then
                                                                                                    If a1.Substring(j, 1) = "+" Or a1.Substring(j, 1) = "-" Then
                                                                                                        w8 = w4 + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' In this branch the overline starts at w10 shifted
                                                                                            ' by pw and is 15 pixels per covered character less
                                                                                            ' 7; for "√3", z10 is 2 and the line is 23 pixels
                                                                                            ' long.
                                                                                            If a1.IndexOf("√") >= 0 Then
                                                                                                g.DrawLine(pen1b, w10 + pw, yy - 11, w10 + pw + 15 * z10 - 7, yy - 11)
                                                                                            End If

                                                                                            ' Denominator character j goes at xx + w + 5 + 15·j,
                                                                                            ' 23 pixels below the numerator row. ß and á draw a
                                                                                            ' √ followed by an overline 10 or 25 pixels long,
                                                                                            ' and set nannta so that the following digits drop 4
                                                                                            ' pixels to sit under that line.
                                                                                            For j = 0 To a2.Length - 1 '分母
                                                                                                If a2.Substring(j, 1) >= "a" And a2.Substring(j, 1) <= "z" Then  '分母が変数
                                                                                                    g.DrawString(a2.Substring(j, 1), fntcc, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    If a2.Substring(j, 1) = "^" Then  '指数
                                                                                                        g.DrawString("2", fntt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        If a2.Substring(j, 1) = "ß" Then '分母がルートのとき
                                                                                                            g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 8)
                                                                                                            nannta = True
                                                                                                            g.DrawLine(pen1b, xx + w + 15 + 15 * (j + 1), 25 + yy - 9, xx + w + 15 + 15 * (j + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If a2.Substring(j, 1) = "á" Then '分母がルートのとき
                                                                                                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 8)
                                                                                                                nannta = True
                                                                                                                g.DrawLine(pen1b, xx + w + 15 + 15 * (j + 1), 25 + yy - 9, xx + w + 15 + 15 * (j + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If nannta = False Then
                                                                                                                    g.DrawString(a2.Substring(j, 1), fnt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 12)
                                                                                                                    g.DrawString(a2.Substring(j, 1), fnt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(a2.Substring(j, 1), fnt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 8)
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' Here the bar follows the denominator: z =
                                                                                            ' length·13 + 5, the bar runs from xx + w + 5 to xx
                                                                                            ' + w + z + 13, and w advances z + 12. For #x/60#, z
                                                                                            ' = 31, the bar is 39 pixels long, w grows by 43 and
                                                                                            ' moji by 3.
                                                                                            z = a2.ToString.Length * 13 + 5
                                                                                            g.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 13, 25 + yy - 12) '文字長さ
                                                                                            w = w + z + 7 + 5
                                                                                            moji = moji + a2.ToString.Length + 1
                                                                                        Else
                                                                                            ' Numerator at least as long as denominator: the
                                                                                            ' numerator starts at w + 5 with no shift, and pw =
                                                                                            ' (length difference) × 7 moves the denominator
                                                                                            ' instead, plus w9 = 2 when the numerator holds a
                                                                                            ' root.
                                                                                            pw = (a1.ToString.Length - a2.ToString.Length) * 7
                                                                                            w4 = xx + w + 5
                                                                                            w5 = 0              'EX=-5のとき１ 数字をプラス５する
                                                                                            w6 = 0              '1つ目の√
                                                                                            w9 = 0
                                                                                            w7 = 0              '分子の長さ
                                                                                            w8 = 0
                                                                                            For j = 0 To a1.Length - 1 '分子
                                                                                                If a1.Substring(j, 1) = "√" Then  'もしrがあれば
                                                                                                    g.DrawString("√", fnt, Brushes.Black, w4, yy - 12)
                                                                                                    w6 = w4 + 15 + 5
                                                                                                    w4 = w4 + 15 + 2
                                                                                                    w5 = 6
                                                                                                    w9 = 2
                                                                                                Else
                                                                                                    If a1.Substring(j, 1) = "Æ" Then   '±
                                                                                                        g.DrawString("+", fnt, Brushes.Black, w4, yy - 14)
                                                                                                        g.DrawString("-", fnt, Brushes.Black, w4, yy - 4)
                                                                                                        w4 = w4 + 14
                                                                                                    Else
                                                                                                        If a1.Substring(j, 1) = "^" Then
                                                                                                            g.DrawString("2", fntt, Brushes.Black, w4 + 4, yy - 12)
                                                                                                            w4 = w4 + 10
                                                                                                        Else
                                                                                                            If a1.Substring(j, 1) >= "a" And a1.Substring(j, 1) <= "z" Then  '分子が
                                                                                                                g.DrawString(a1.Substring(j, 1), fntcc, Brushes.Black, w4, yy - 12 - 5)
                                                                                                            Else
                                                                                                                g.DrawString(a1.Substring(j, 1), fnt, Brushes.Black, w4, yy - 12)
                                                                                                            End If
                                                                                                            w4 = w4 + 14
                                                                                                        End If
                                                                                                    End If
                                                                                                End If

                                                                                                If w5 = 6 Then
                                                                                                    If a1.Substring(j, 1) = "+" Or a1.Substring(j, 1) = "-" Then
                                                                                                        w8 = w4 + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' When the numerator holds a root, its overline
                                                                                            ' starts at w6, just past the √, and ends at w8 if a
                                                                                            ' + or − followed the root, otherwise at w7 = w4 +
                                                                                            ' 5, the numerator's end; so for "√3+1" the line
                                                                                            ' covers √3 and stops 5 pixels into the +.
                                                                                            If w5 = 6 Then
                                                                                                w7 = w4 + 5
                                                                                                If w7 > w8 And w8 > 0 Then
                                                                                                    g.DrawLine(pen1b, w6, yy - 11, w8, yy - 11)
                                                                                                Else
                                                                                                    g.DrawLine(pen1b, w6, yy - 11, w7, yy - 11)
                                                                                                End If
                                                                                            End If
                                                                                            For j = 0 To a2.Length - 1 '分母
                                                                                                If a2.Substring(j, 1) >= "a" And a2.Substring(j, 1) <= "z" Then  '分母が変数
                                                                                                    g.DrawString(a2.Substring(j, 1), fntcc, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    If a2.Substring(j, 1) = "^" Then  '指数
                                                                                                        g.DrawString("2", fntt, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 12 + 2)
                                                                                                    Else
                                                                                                        If a2.Substring(j, 1) = "ß" Then '分母がルートのとき
                                                                                                            g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 8)
                                                                                                            nannta = True
                                                                                                            g.DrawLine(pen1b, xx + w + 15 + pw + w9 + 15 * (j + 1), 25 + yy - 9, xx + w + 15 + pw + w9 + 15 * (j + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If a2.Substring(j, 1) = "á" Then '分母がルートのとき
                                                                                                                g.DrawString("√", fnt, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 8)
                                                                                                                nannta = True
                                                                                                                g.DrawLine(pen1b, xx + w + 15 + pw + w9 + 15 * (j + 1), 25 + yy - 9, xx + w + 15 + pw + w9 + 15 * (j + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If nannta = False Then
                                                                                                                    g.DrawString(a2.Substring(j, 1), fnt, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 12)
                                                                                                                Else
                                                                                                                    g.DrawString(a2.Substring(j, 1), fnt, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 8)
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' Here the bar follows the numerator: z = length·14
                                                                                            ' + 5, the bar reaches xx + w + z + 7 + w5, so it is
                                                                                            ' 6 pixels longer when a root is present, and w
                                                                                            ' advances z + 7 + w5. For #2x/5#, z = 33, the bar
                                                                                            ' runs from w + 5 to w + 40, w grows by 40 and moji
                                                                                            ' by 3.
                                                                                            z = a1.ToString.Length * 14 + 5
                                                                                            g.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 7 + w5, 25 + yy - 12) '文字長さ
                                                                                            w = w + z + 7 + 5 + w5 - 5
                                                                                            moji = moji + a1.ToString.Length + 1
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            Else
                                                                                ' Any other character is drawn upright at w. If its
                                                                                ' Shift_JIS byte count equals its length it is
                                                                                ' half-width, advances 14 and adds 1 to moji;
                                                                                ' otherwise it advances 28, or 12 for °, and adds 2,
                                                                                ' so moji counts half-width units.
                                                                                g.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + w, yy)
                                                                                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                    w = w + 14
                                                                                    moji = moji + 1
                                                                                Else
                                                                                    If Strings.Left(st, 1) = "°" Then
                                                                                        w = w + 12
                                                                                    Else
                                                                                        w = w + 28
                                                                                    End If
                                                                                    moji = moji + 2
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
            ' Line-break test after every pass: with su = 20 a line ends once moji reaches 40
            ' half-width units or w passes 540 pixels. If the next character is a comma or full
            ' stop, it is drawn at the end of this line and dropped from st, so it does not begin
            ' the next one, and a space is appended to keep the length.
            If moji >= su * 2 Or w > 27 * su Then   ''x 句読点があればそこを折り返し40文字
                ' Mid is 1-based, so Mid(st, 2, 1) is the character after the one just handled,
                ' which is still at the front of st.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + w, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                a = w
                ' Resetting w and moji and moving yy down by ay starts the next line back at xx.
                moji = 0
                yy = yy + ay
                w = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' The bracket tile and its Graphics are disposed only after every pass has finished with
        ' them.
        gg.Dispose()
        gbcan.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the same markup as gyou2 into img3 through g3, for the heading, equations and answers
    ''' that Button7 places. It has no Þ/Ý toggle, its fraction denominators handle only letters, ^
    ''' and plain characters, and in the shorter-numerator case the root overline runs from w6 to w8
    ''' or w7, shifted by pw. Widths, wrapping rules, group handling and the padding that keeps the
    ''' fixed loop count within the string otherwise follow gyou2.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer) 'スタート座標、文字列、１行あたりの文字数
        Dim gbcan As New Bitmap(50, 100)
        Dim gg As Graphics = Graphics.FromImage(gbcan)
        Dim ay As Integer
        Dim w, w4, w5, w6, w7, w8, w9 As Integer
        Dim a As Integer
        Dim a1, a2, a3, a4 As String
        ay = 40
        yy = 12 + yy
        w = 0  '一行の文字列の長さ
        Dim moji As Integer = 0          '一行の文字の数
        Dim pw, z, w10, z10 As Integer
        ' One pass per character of the starting string; group branches consume extra characters
        ' and pad the tail with spaces so that the bottom removal always finds a character.
        For i = 1 To st.Length

            ' Letter variables are drawn italic 4 pixels above yy; m and w take 22 pixels, every
            ' other letter 15.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then  '変数
                g3.DrawString(Strings.Left(st, 1), fntcc, Brushes.Black, xx + w, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    w += 22
                Else
                    w += 15
                End If
                moji += 1
            Else
                If Strings.Left(st, 1) = "~" Then   '大なり
                    g3.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy)
                    w = w + 12
                    moji += 1
                Else
                    If Strings.Left(st, 1) = "¡" Then
                        g3.DrawString("4", fntt, Brushes.Black, xx + w + 3, yy)
                        w = w + 12
                        moji += 1
                    Else
                        ' Brackets use the same 50×100 tile stretched to double height as in
                        ' gyou2, so the equations in the answer panel get tall brackets too.
                        If Strings.Left(st, 1) = "Í" Then   ' (かっこの記号
                            gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            gg.DrawString("(", fnt, Brushes.Black, -7, 0)
                            g3.DrawImage(gbcan, xx + w + 5, yy - 12, 50, 200)
                            w = w + 11
                            moji += 1
                        Else
                            If Strings.Left(st, 1) = "Ì" Then   ' )かっこの記号
                                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                gg.DrawString(")", fnt, Brushes.Black, -4, 0)
                                g3.DrawImage(gbcan, xx + w + 3, yy - 12, 50, 200)
                                w = w + 14 - 5 + 3
                                moji += 1
                            Else
                                If Strings.Left(st, 1) = "Ú" Then   '{のかっこの記号
                                    gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    gg.DrawString("{", fnt, Brushes.Black, -7, 0)
                                    g3.DrawImage(gbcan, xx + w + 5, yy - 12, 50, 200)
                                    w = w + 11
                                    moji += 1
                                Else
                                    If Strings.Left(st, 1) = "Ù" Then   '}2のかっこの記号
                                        gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        gg.DrawString("}", fnt, Brushes.Black, -4, 0)
                                        g3.DrawImage(gbcan, xx + w + 3, yy - 12, 50, 200)
                                        w = w + 14 - 5 + 3
                                        moji += 1
                                    Else
                                        ' Root group: for &3&, √ and the digit are drawn, w grows
                                        ' by 40, moji by 2, and a 16-pixel overline sits just
                                        ' below yy over the digit.
                                        If Strings.Left(st, 1) = "&" Then   'ルートのとき x を使う。お庭の記号を”&"に、その中を"@”に変換する
                                            st = st.Remove(0, 1) + "   "           '先頭の記号を取り除く
                                            pw = st.IndexOf("&")
                                            a1 = Strings.Left(st, pw)
                                            a2 = ""
                                            For j = 1 To a1.Length + 2
                                                a2 = a2 + " "
                                            Next
                                            st = st.Remove(0, pw) + a2
                                            g3.DrawString("√", fnt, Brushes.Black, xx + w + 3, yy)
                                            g3.DrawString(a1, fnt, Brushes.Black, xx + w + 3 + 19, yy)
                                            w = w + a1.Length * 16 + 24
                                            moji = moji + a1.Length + 1
                                            g3.DrawLine(pen1b, xx + w - a1.Length * 16, yy + 1, xx + w, yy + 1)
                                        Else
                                            ' Upright group: the enclosed text is drawn in the
                                            ' upright face at 16 pixels per character, and the
                                            ' closing @ is left for the bottom removal.
                                            If Strings.Left(st, 1) = "@" Then   'ルート中 y を"数字"にする　""取り除く
                                                st = st.Remove(0, 1) + "   "           '先頭の記号を取り除く
                                                pw = st.IndexOf("@")
                                                a1 = Strings.Left(st, pw)
                                                a2 = ""
                                                For j = 1 To a1.Length + 2
                                                    a2 = a2 + " "
                                                Next
                                                st = st.Remove(0, pw) + a2
                                                g3.DrawString(a1, fnt, Brushes.Black, xx + w + 3, yy)
                                                w = w + a1.Length * 16
                                                moji = moji + a1.Length
                                            Else
                                                If Strings.Left(st, 1) = "¢" Then
                                                    st = st.Remove(0, 1) + "   "           '先頭の記号を取り除く
                                                    pw = st.IndexOf("¢")
                                                    a1 = Strings.Left(st, pw)
                                                    a2 = ""
                                                    For j = 1 To a1.Length + 2
                                                        a2 = a2 + " "
                                                    Next
                                                    st = st.Remove(0, pw) + a2
                                                    g3.DrawString(a1, fnt, Brushes.Black, xx + w + 3, yy)
                                                    w = w + a1.Length * 16
                                                    moji = moji + a1.Length
                                                    g3.DrawArc(pen1b, xx + w - a1.Length * 8 - 8, yy - 2, 24, 10, 180 + 5, 170)
                                                Else
                                                    ' Æ draws + over − as ±, ^ a small 2 at yy, and Ò
                                                    ' and Ó a small 2 or 3 raised 12 pixels, as in
                                                    ' gyou2.
                                                    If Strings.Left(st, 1) = "Æ" Then   '±
                                                        g3.DrawString("+", fnt, Brushes.Black, xx + w + 3, yy - 2)
                                                        g3.DrawString("-", fnt, Brushes.Black, xx + w + 3, yy + 8)
                                                        w = w + 17
                                                        moji = moji + 1
                                                    Else
                                                        If Strings.Left(st, 1) = "^" Then
                                                            g3.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy)
                                                            w = w + 12
                                                            moji = moji + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ò" Then  'x2の2
                                                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                w = w + 12
                                                                moji = moji + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "Ó" Then  'x3の3
                                                                    g3.DrawString("3", fntt, Brushes.Black, xx + w + 3, yy - 12)
                                                                    w = w + 12
                                                                    moji = moji + 1
                                                                Else
                                                                    ' Fraction group, as in gyou2. For Monq16's
                                                                    ' "#x/60#+#y/150#=6", the first pass cuts out x and
                                                                    ' 60 and leaves "#+#y/150#=6…", so the bottom
                                                                    ' removal drops that #; the next pass draws the +
                                                                    ' upright, the third consumes #y/150# the same way,
                                                                    ' then = and 6 are drawn as plain characters.
                                                                    If Strings.Left(st, 1) = "#" Then   '分数の分数用 #2x/5x# x-4 で分母が１の時を"数字"にする
                                                                        st = st.Remove(0, 1) + "  "           '先頭の記号を取り除く
                                                                        pw = st.IndexOf("/")
                                                                        a1 = Strings.Left(st, pw)
                                                                        ' The padding appended here is longer than in gyou2,
                                                                        ' leaving more spare characters for the fixed pass
                                                                        ' count after a fraction is cut out.
                                                                        st = st.Remove(0, pw + 1) + "                                       " + "　" + "  "
                                                                        pw = st.IndexOf("#")
                                                                        a2 = Strings.Left(st, pw)
                                                                        st = st.Remove(0, pw) + "                                    " + "　" + " "

                                                                        w = w + 2
                                                                        If a1 = "0" Then
                                                                            g3.DrawString("0", fnt, Brushes.Black, xx + w, yy)
                                                                            w = w + 15
                                                                            moji = moji + 1
                                                                        Else
                                                                            If a2 = "1" Then
                                                                                g3.DrawString(a1, fnt, Brushes.Black, xx + w, yy)
                                                                                w = w + a1.Length * 15
                                                                                moji = moji + a1.ToString.Length
                                                                            Else
                                                                                ' Shorter numerator: for x over 60, pw = 7, so the x
                                                                                ' is drawn 7 pixels right of w + 5, centred over the
                                                                                ' two digits.
                                                                                If a1.ToString.Length < a2.ToString.Length Then
                                                                                    pw = (a2.ToString.Length - a1.ToString.Length) * 7
                                                                                    w4 = xx + w + 5
                                                                                    w5 = 0              'EX=-5のとき１ 数字をプラス５する
                                                                                    w6 = 0              '1つ目の√
                                                                                    w9 = 0
                                                                                    w7 = 0              '分子の長さ
                                                                                    w8 = 0
                                                                                    For j = 0 To a1.Length - 1 '分子
                                                                                        If a1.Substring(j, 1) = "√" Then  'もしrがあれば
                                                                                            g3.DrawString("√", fnt, Brushes.Black, w4 + pw, yy - 12)
                                                                                            w6 = w4 + 15 + 5
                                                                                            w4 = w4 + 15 + 2
                                                                                            w5 = 6
                                                                                            w9 = 2
                                                                                        Else
                                                                                            If a1.Substring(j, 1) = "Æ" Then   '±
                                                                                                g3.DrawString("+", fnt, Brushes.Black, w4 + pw, yy - 14)
                                                                                                g3.DrawString("-", fnt, Brushes.Black, w4 + pw, yy - 4)
                                                                                                w4 = w4 + 14
                                                                                            Else
                                                                                                If a1.Substring(j, 1) = "^" Then
                                                                                                    g3.DrawString("2", fntt, Brushes.Black, w4 + pw + 4, yy - 12 + 2)
                                                                                                    w4 = w4 + 10
                                                                                                Else
                                                                                                    If a1.Substring(j, 1) >= "a" And a1.Substring(j, 1) <= "z" Then  '分子が
                                                                                                        g3.DrawString(a1.Substring(j, 1), fntcc, Brushes.Black, w4 + pw, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(a1.Substring(j, 1), fnt, Brushes.Black, w4 + pw, yy - 12)
                                                                                                    End If
                                                                                                    w4 = w4 + 14
                                                                                                End If
                                                                                            End If
                                                                                        End If

                                                                                        If w5 = 6 Then
                                                                                            If a1.Substring(j, 1) = "+" Or a1.Substring(j, 1) = "-" Then
                                                                                                w8 = w4 + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    ' The numerator glyphs were drawn shifted by pw,
                                                                                    ' while w6, w7 and w8 were measured without it, so
                                                                                    ' both ends of the overline get pw added.
                                                                                    If w5 = 6 Then
                                                                                        w7 = w4 + 5
                                                                                        If w7 > w8 And w8 > 0 Then
                                                                                            g3.DrawLine(pen1b, w6 + pw, yy - 11, w8 + pw, yy - 11)
                                                                                        Else
                                                                                            g3.DrawLine(pen1b, w6 + pw, yy - 11, w7 + pw, yy - 11)
                                                                                        End If
                                                                                    End If
                                                                                    ' Denominator characters go at xx + w + 5 + 15·j, 23
                                                                                    ' pixels below the numerator row; letters are
                                                                                    ' italic, ^ a small 2, and everything else upright,
                                                                                    ' with no root markers here.
                                                                                    For j = 0 To a2.Length - 1 '分母
                                                                                        If a2.Substring(j, 1) >= "a" And a2.Substring(j, 1) <= "z" Then  '分母が変数
                                                                                            g3.DrawString(a2.Substring(j, 1), fntcc, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                        Else
                                                                                            If a2.Substring(j, 1) = "^" Then  '指数
                                                                                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 12 + 2)
                                                                                            Else
                                                                                                g3.DrawString(a2.Substring(j, 1), fnt, Brushes.Black, xx + w + 5 + 15 * j, 23 + yy - 12)
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    ' Bar sized by the denominator: for "60", z = 31,
                                                                                    ' the bar is 39 pixels long, w grows by 43 and moji
                                                                                    ' by 3.
                                                                                    z = a2.ToString.Length * 13 + 5
                                                                                    g3.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 13, 25 + yy - 12) '文字長さ
                                                                                    w = w + z + 7 + 5
                                                                                    moji = moji + a2.ToString.Length + 1
                                                                                Else
                                                                                    ' Numerator at least as long: the denominator is
                                                                                    ' moved right by pw, plus 2 when the numerator holds
                                                                                    ' a root.
                                                                                    pw = (a1.ToString.Length - a2.ToString.Length) * 7
                                                                                    w4 = xx + w + 5
                                                                                    w5 = 0              'EX=-5のとき１ 数字をプラス５する
                                                                                    w6 = 0              '1つ目の√
                                                                                    w9 = 0
                                                                                    w7 = 0              '分子の長さ
                                                                                    w8 = 0
                                                                                    For j = 0 To a1.Length - 1 '分子
                                                                                        If a1.Substring(j, 1) = "√" Then  'もしrがあれば
                                                                                            g3.DrawString("√", fnt, Brushes.Black, w4, yy - 12)
                                                                                            w6 = w4 + 15 + 5
                                                                                            w4 = w4 + 15 + 2
                                                                                            w5 = 6
                                                                                            w9 = 2
                                                                                        Else
                                                                                            If a1.Substring(j, 1) = "Æ" Then   '±
                                                                                                g3.DrawString("+", fnt, Brushes.Black, w4, yy - 14)
                                                                                                g3.DrawString("-", fnt, Brushes.Black, w4, yy - 4)
                                                                                                w4 = w4 + 14
                                                                                            Else
                                                                                                If a1.Substring(j, 1) = "^" Then
                                                                                                    g3.DrawString("2", fntt, Brushes.Black, w4 + 4, yy - 12)
                                                                                                    w4 = w4 + 10
                                                                                                Else
                                                                                                    If a1.Substring(j, 1) >= "a" And a1.Substring(j, 1) <= "z" Then  '分子が
                                                                                                        g3.DrawString(a1.Substring(j, 1), fntcc, Brushes.Black, w4, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(a1.Substring(j, 1), fnt, Brushes.Black, w4, yy - 12)
                                                                                                    End If
                                                                                                    w4 = w4 + 14
                                                                                                End If
                                                                                            End If
                                                                                        End If

                                                                                        If w5 = 6 Then
                                                                                            If a1.Substring(j, 1) = "+" Or a1.Substring(j, 1) = "-" Then
                                                                                                w8 = w4 + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    ' The root overline ends at the last + or − that
                                                                                    ' follows the √, or at the numerator's end when
                                                                                    ' there is none.
                                                                                    If w5 = 6 Then
                                                                                        w7 = w4 + 5
                                                                                        If w7 > w8 And w8 > 0 Then
                                                                                            g3.DrawLine(pen1b, w6, yy - 11, w8, yy - 11)
                                                                                        Else
                                                                                            g3.DrawLine(pen1b, w6, yy - 11, w7, yy - 11)
                                                                                        End If
                                                                                    End If
                                                                                    For j = 0 To a2.Length - 1 '分母
                                                                                        If a2.Substring(j, 1) >= "a" And a2.Substring(j, 1) <= "z" Then  '分母が変数
                                                                                            g3.DrawString(a2.Substring(j, 1), fntcc, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                        Else
                                                                                            If a2.Substring(j, 1) = "^" Then  '指数
                                                                                                g3.DrawString("2", fntt, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 12 + 2)
                                                                                            Else
                                                                                                g3.DrawString(a2.Substring(j, 1), fnt, Brushes.Black, xx + w + 5 + pw + w9 + 15 * j, 23 + yy - 12)
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    ' Bar sized by the numerator: for "2x" over "5", z =
                                                                                    ' 33, the bar runs from w + 5 to w + 40, and w grows
                                                                                    ' by 40.
                                                                                    z = a1.ToString.Length * 14 + 5
                                                                                    g3.DrawLine(pen1b, xx + w + 5, 25 + yy - 12, xx + w + z + 7 + w5, 25 + yy - 12) '文字長さ
                                                                                    w = w + z + 7 + 5 + w5 - 5
                                                                                    moji = moji + a1.ToString.Length + 1
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        ' Half-width characters advance 14 and count 1 unit,
                                                                        ' full-width ones advance 28, or 12 for °, and count
                                                                        ' 2, judged by LenB as in gyou2.
                                                                        g3.DrawString(Strings.Left(st, 1), fnt, Brushes.Black, xx + w, yy)
                                                                        If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                            w = w + 14
                                                                            moji = moji + 1
                                                                        Else
                                                                            If Strings.Left(st, 1) = "°" Then
                                                                                w = w + 12
                                                                            Else
                                                                                w = w + 28
                                                                            End If
                                                                            moji = moji + 2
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
            ' Button7 passes su = 18, so a line wraps at 36 half-width units or beyond 486 pixels,
            ' with a trailing comma or full stop pulled back onto the line first.
            If moji >= su * 2 Or w > 27 * su Then   ''x 句読点があればそこを折り返し40文字
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + w, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                a = w
                moji = 0
                yy = yy + ay
                w = 0
            End If
            st = st.Remove(0, 1)
        Next
        gg.Dispose()
        gbcan.Dispose()
    End Sub

    ''' <summary>
    ''' Clears both images to white over the area their picture boxes show, reattaches them to the
    ''' boxes, and blanks the per-problem arrays, so each generator starts from empty monst(1..4),
    ''' mkota(1..8) and zeroed itist(1..14). monst(5) is not blanked here; every generator sets it
    ''' itself.
    ''' </summary>
    Sub syoki()
        g.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = img
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        For i = 1 To 4
            monst(i) = ""
        Next
        For i = 1 To 8
            mkota(i) = ""
        Next
        For i = 1 To 14
            itist(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Team-size problem: x and y are distinct team counts from 10 to 20, c2 is the size of the
    ''' first kind of team (3 to 6), and d2 = c2 + 1 to 4, so d2 is always larger. Example x = 12, y
    ''' = 15, c2 = 4, d2 = 6: ans1 = 27 and ans2 = 48 + 90 = 138, giving x+y=27 and 4x+6y=138.
    ''' </summary>
    Sub Monq11()
        '連立方程式 y+x=e cx++dy=f x y 見つける
        syoki()
        monnum = 1
        Dim st2 As String
        Dim c2 As Integer
        Dim x, y, ans1, ans2 As Integer
        ' Random.Next excludes its upper bound, so Next(10, 21) yields 10 to 20 and Next(3, 7)
        ' yields 3 to 6.
        x = rnd.Next(10, 21)
        ' y is redrawn until it differs from x, so the two team counts are never equal.
        Do
            y = rnd.Next(10, 21)
        Loop Until x <> y
        c2 = rnd.Next(3, 7)
        Dim d2 = c2 + rnd.Next(1, 5)
        ans1 = x + y
        ans2 = x * c2 + y * d2
        ' mkota(1) and mkota(2) are the equations in gyou markup, with x and y drawn as italic
        ' letters; mkota(3) and mkota(4) are the answers shown in Button7's panel.
        mkota(1) = "x+y=" + ans1.ToString
        mkota(2) = c2.ToString + "x+" + d2.ToString + "y=" + ans2.ToString
        mkota(3) = c2.ToString + "人の班 " + x.ToString + "班"
        mkota(4) = d2.ToString + "人の班 " + y.ToString + "班"
        ' The sentence gives ans2 as the number of students and ans1 as the number of teams; its
        ' full-width commas and full stop are the characters gyou2 may pull back to a line's end.
        st2 = "　ある中学校の２年生" + ans2.ToString + "人が，班に分かれ老人ホームでボランティアをすることになった。" + c2.ToString + "人の班と" + d2.ToString + "人の班で合計" + ans1.ToString + "の班をつくるとき，" + c2.ToString + "人の班をx班，" + d2.ToString + "人の班をy班として連立方程式をつくり，それぞれの班の人数を求めなさい。"
        monst(1) = st2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        ' itist(1) = 0 makes the mon routine draw the problem at the top of img; itist(4) = 260 is
        ' copied into moniti at slot + 30.
        itist(1) = 0
        itist(4) = 260
    End Sub
    ''' <summary>
    ''' Tortoise-and-flamingo problem: n1 tortoises (15 to 30) and n2 flamingos (20 to 40), always
    ''' different, so ans1 = n1 − n2 is never 0, and the legs give ans2 = 4·n1 + 2·n2. Example n1 =
    ''' 18, n2 = 25: ans1 = −7, the sentence says 7 fewer, and the equations are x-y=-7 and
    ''' 4x+2y=122.
    ''' </summary>
    Sub Monq12()
        '連立方程式 y=y+x=e cx++dy=f x y 見つける
        syoki()
        monnum = 2
        Dim st1, st2 As String
        Dim ans1, ans2 As Integer
        Dim n1, n2 As Integer
        n1 = rnd.Next(15, 31)
        Do
            n2 = rnd.Next(20, 41)
        Loop Until n1 <> n2
        ans1 = n1 - n2
        ' The sign of ans1 picks the wording; the negative case prints the absolute value, so the
        ' sentence carries no minus sign while mkota(1) keeps the signed value.
        If ans1 > 0 Then
            st1 = ans1.ToString + "多かった。"
        Else
            st1 = (ans1 * -1).ToString + "少なかった。"
        End If
        ' Four legs per tortoise and two per flamingo; for 18 and 25 this is 72 + 50 = 122.
        ans2 = n1 * 4 + n2 * 2
        mkota(3) = "亀 " + n1.ToString + "匹"
        mkota(4) = "フラミンゴ " + n2.ToString + "羽"
        mkota(1) = "x-y=" + ans1.ToString
        mkota(2) = "4x+2y=" + ans2.ToString
        st2 = "　ある動物園にいる亀の数はフラミンゴの数より" + st1 + "また，亀とフラミンゴの足の数を数えたら" + ans2.ToString + "本であった。亀をx匹，フラミンゴをy羽として連立方程式をつくり亀とフラミンゴの数を求めなさい。"

        monst(1) = st2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260
    End Sub
    ''' <summary>
    ''' Purchase problem: x cream puffs (2 to 4) at c4 yen (100 to 140 in steps of 10) and y cakes
    ''' (3 to 5, different from x) at d4 yen (300 to 390 in steps of 10). Example x = 3, y = 4, c4 =
    ''' 120, d4 = 350: ans1 = 7 and ans2 = 360 + 1400 = 1760.
    ''' </summary>
    Sub Monq13()
        '連立方程式 y=y+x=e cx+dy=f x y 見つける
        syoki()
        monnum = 3
        Dim st2 As String
        Dim c4, d4, ans1, ans2 As Integer
        Dim x, y As Integer
        x = rnd.Next(2, 5)
        Do
            y = rnd.Next(3, 6)
        Loop Until x <> y
        ' Multiplying by 10 keeps both prices whole tens, so every total is a multiple of 10.
        c4 = rnd.Next(10, 15) * 10
        d4 = rnd.Next(30, 40) * 10
        ans1 = x + y
        ans2 = c4 * x + d4 * y
        mkota(3) = "シュークリーム " + x.ToString + "個"
        mkota(4) = "ケーキ" + y.ToString + "個"
        mkota(1) = "x+y=" + ans1.ToString
        mkota(2) = c4.ToString + "x+" + d4.ToString + "y=" + ans2.ToString
        ' The two trailing line breaks become part of monst(1), so they take part in the duplicate
        ' check and pass through gyou2's plain-character branch like any other character.
        st2 = "　１個" + c4.ToString + "円のシュークリームと１個" + d4.ToString + "円のケーキを" +
              "合わせて" + ans1.ToString + "個買ったところ，代金の合計は" + ans2.ToString + "円になった。" +
              "シュークリームをx個，ケーキをy個として連立方程式をつくりシュークリームとケーキの個数を" +
              "求めなさい。" + vbCrLf + vbCrLf

        monst(1) = st2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260
    End Sub
    ''' <summary>
    ''' Swapped-quantity problem: prices c4 (30 to 100) and d4 (100 to 170), both multiples of 10
    ''' and redrawn until different, and counts x (4 to 6) and y (2 to 5), also distinct. ans1
    ''' prices the purchase as made and ans2 with the counts swapped. Example c4 = 50, d4 = 120, x =
    ''' 5, y = 3: ans1 = 250 + 360 = 610 and ans2 = 600 + 150 = 750.
    ''' </summary>
    Sub Monq14()
        '連立方程式 x+ y=e y+ x=f 見つける
        syoki()
        monnum = 4
        Dim st2 As String
        Dim c4, d4, ans1, ans2 As Integer
        Dim x, y As Integer
        c4 = rnd.Next(3, 11) * 10
        ' Both price ranges include 100, so this loop is what keeps the two prices apart and the
        ' two equations different.
        Do
            d4 = rnd.Next(10, 18) * 10
        Loop Until c4 <> d4

        x = rnd.Next(4, 7)
        Do
            y = rnd.Next(2, 6)
        Loop Until x <> y
        ' The swap shows in the coefficients: mkota(1) pairs c4 with x and mkota(2) pairs d4 with
        ' x.
        ans1 = c4 * x + d4 * y
        ans2 = d4 * x + c4 * y
        mkota(3) = "みかん" + x.ToString + "個"
        mkota(4) = "りんご" + CStr(y) + "個"
        mkota(1) = c4.ToString + "x+" + d4.ToString + "y=" + ans1.ToString
        mkota(2) = d4.ToString + "x+" + c4.ToString + "y=" + ans2.ToString
        st2 = "　" + c4.ToString + "円のみかんと" + d4.ToString + "円りんごをそれぞれ何個か買って" + ans1.ToString + "円払った。" +
              "またみかんとりんごを買う個数を逆にすると" + ans2.ToString + "円になったという。" +
              "最初に買ったみかんの個数をx個，りんごをy個とし連立方程式をつくり，" +
              "それぞれの個数を求めなさい。"

        monst(1) = st2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260
    End Sub

    ''' <summary>
    ''' Walk-then-run problem with times as unknowns: walking speed c3 (50 to 80 m per minute),
    ''' running speed d4 (110 to 180), total time kei minutes, x minutes walking, y running,
    ''' distance est = c3·x + d4·y. The equations are x+y=kei and c3x+d4y=est. Example c3 = 60, d4 =
    ''' 150, kei = 6, x = 4, y = 2: est = 240 + 300 = 540.
    ''' </summary>
    Sub Monq15()
        '連立方程式 歩いて　x　走って　y進んで拡力でd ans: xy 
        syoki()
        monnum = 5
        Dim st2 As String
        Dim c3, d4, ans1, ans2, est As Integer   'ans1:x  ans2:y est:全体の時間
        Dim x, y As Integer
        c3 = rnd.Next(5, 9) * 10     'ある
        d4 = rnd.Next(11, 19) * 10   'ひく
        Dim d5, d6 As Integer   '割り算のあまり用
        Dim kei As Integer = 2 ' est:kei%
        ' Searches kei upward from 3 for the first value above 5 at which c3·kei and d4·kei are
        ' both multiples of d4 − c3. Because d4·kei − c3·kei = (d4 − c3)·kei, d6 always equals d5,
        ' so only c3·kei decides. For 60 and 150 the divisor is 90, kei must be a multiple of 3,
        ' and the search stops at 6. d4 − c3 is at least 30, so Mod never divides by zero.
        Do   'd5=c3 * kei mod d4 - c3   d4= (c3 + d4 )* j mod d4 - c3 := 0なら成立
            kei = kei + 1
            d5 = (c3 * kei) Mod (d4 - c3)
            d6 = (d4 * kei) Mod (d4 - c3)
            ' Past 60 the speeds are redrawn and kei restarts; the Until test then fails because
            ' kei is 2, so the search goes on from 3 with the new speeds.
            If kei > 60 Then
                c3 = rnd.Next(5, 9) * 10     'ある
                d4 = rnd.Next(11, 19) * 10   'ひく
                kei = 2
            End If
        Loop Until d5 = 0 And d6 = 0 And kei > 5
        ' kei > 5 makes kei − 1 larger than 3, so Next(3, kei − 1) has a valid range: x runs from
        ' 3 to kei − 2 and y = kei − x from 2 to kei − 3. With kei = 6, x is 3 or 4 and y is 3 or
        ' 2.
        x = rnd.Next(3, kei - 1)
        y = kei - x

        est = (c3 * x + d4 * y)
        mkota(3) = "歩いた時間" + x.ToString + "分"
        mkota(4) = "走った時間" + y.ToString + "分"
        mkota(1) = "x+y=" + kei.ToString
        mkota(2) = c3.ToString + "x+" + d4.ToString + "y=" + est.ToString

        ' The unit is wrapped as @m@ so that gyou2 draws the m upright instead of as an italic
        ' variable.
        st2 = "　Ａさんは，家から" + est.ToString + "@m@離れた駅まで行くのに，" +
              "はじめは分速" + c3.ToString + "@m@で歩き，" +
              "途中から分速" + d4.ToString + "@m@で走ったところ" + kei.ToString + "分かかった。" +
             "歩いた道のりの時間をx分，走った道のりの時間をy分として連立方程式をつくり，" +
             "xとyの値を求めなさい。"

        monst(1) = st2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260
    End Sub
    ''' <summary>
    ''' Same speeds, kei search and split as Monq15, but the unknowns are distances: walked x·c3 and
    ''' ran y·d4 metres, with x+y=est and x/c3 + y/d4 = kei. With c3 = 60, d4 = 150, x = 4, y = 2
    ''' the answers are 240 m and 300 m, and the equations are x+y=540 and #x/60#+#y/150#=6.
    ''' </summary>
    Sub Monq16()
        '連立方程式 歩いてx　走ってy　進んで拡力でd
        syoki()
        monnum = 6
        Dim st2 As String
        Dim c3, d4, ans1, ans2, est As Integer   'ans1:x  ans2:y est:全体の時間
        Dim x, y As Integer

        c3 = rnd.Next(5, 9) * 10     'ある
        d4 = rnd.Next(11, 19) * 10   'ひく
        Dim d5, d6 As Integer   '割り算のあまり用
        Dim kei As Integer = 2 ' est:kei%
        ' The divisibility search is repeated here in full, on this generator's own speeds.
        Do   'd5=c3 * kei mod d4 - c3   d4= (c3 + d4 )* j mod d4 - c3 := 0なら成立
            kei = kei + 1
            d5 = (c3 * kei) Mod (d4 - c3)
            d6 = (d4 * kei) Mod (d4 - c3)
            If kei > 60 Then
                c3 = rnd.Next(5, 9) * 10     'ある
                d4 = rnd.Next(11, 19) * 10   'ひく
                kei = 2
            End If
        Loop Until d5 = 0 And d6 = 0 And kei > 5
        x = rnd.Next(3, kei - 1)
        y = kei - x
        est = (c3 * x + d4 * y)
        ' The answers use @m@, so Button7 draws the unit upright after the numbers.
        mkota(3) = "歩いた距離" + (x * c3).ToString + "@m@"
        mkota(4) = "走った距離" + (y * d4).ToString + "@m@"

        mkota(1) = "x+y=" + est.ToString
        ' The # markup makes gyou23 draw each term as a stacked fraction with a bar; the + and =
        ' between the groups are drawn as plain characters.
        mkota(2) = "#x/" + c3.ToString + "#+#y/" + d4.ToString + "#=" + kei.ToString

        st2 = "　Ａさんは，家から" + est.ToString + "@m@離れた駅まで行くのに，" +
              "はじめは分速" + c3.ToString + "@m@で歩き，" +
              "途中から分速" + d4.ToString + "@m@で走ったところ" + kei.ToString + "分かかった。" +
             "歩いた道のりをx@m@，走った道のりをy@m@として連立方程式をつくり，" +
             "xとyの値を求めなさい。"
        monst(1) = st2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "
        itist(1) = 0
        itist(4) = 260
    End Sub

    ''' <summary>
    ''' Builds a set of six distinct problems with Monq11, files them by slot into mondai, monkotas
    ''' and moniti, and shows the last one in PictureBox1. Each candidate sentence is regenerated
    ''' until it matches none of mondai(1) to mondai(5); those hold sentences from this loop or, in
    ''' slots not yet refilled, from the previous set, so the earlier texts in those slots are
    ''' avoided too.
    ''' </summary>
    Sub mon1()
        monnum = 1
        ' Only the left 600×600 of img and all of img3 are cleared here; each Monq call's syoki
        ' clears again to the picture box sizes.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3

        Dim kto As Integer
        ' hairetu fixes the set at six; slot kto runs 1 to 6, and the ten-wide layout of the
        ' shared arrays needs it to stay below 10 so that slots do not collide.
        Dim hairetu As Integer = 6
        Dim dai, za As String
        Dim fg As Boolean
        ' Only slots 1 to 6 of monkotas are blanked; the higher decades are overwritten slot by
        ' slot below.
        For i = 1 To hairetu
            monkotas(i) = ""
        Next
        ' moniti(1) to moniti(14) first take the layout left from the last generator run; the slot
        ' copies below then overwrite entries 1 to 6 and each tenth entry.
        For i = 1 To 14
            moniti(i) = itist(i)
        Next
        kto = 0
        For i = 1 To hairetu
            kto = kto + 1
            ' The retry has no cap, so it ends only once the generator produces a sentence not
            ' among the five compared.
            Do  '問題の重複チェック
                za = ""
                dai = ""
                fg = False
                Monq11()
                dai = monst(1)
                ' j stops at hairetu − 1, so mondai(6) is left out of the comparison.
                For j = 1 To hairetu - 1
                    If dai = mondai(j) Then
                        fg = True
                    End If
                Next
            Loop Until fg = False
            ' Entry k of monst for slot kto lands at kto + 10·(k − 1); monst(6) to monst(8) are
            ' copied as they stand, since the generators set only 1 to 5.
            mondai(kto) = monst(1)
            mondai(kto + 10) = monst(2)
            mondai(kto + 20) = monst(3)
            mondai(kto + 30) = monst(4)
            mondai(kto + 40) = monst(5)
            mondai(kto + 50) = monst(6)
            mondai(kto + 60) = monst(7)
            mondai(kto + 70) = monst(8)

            ' mkota 1 to 4 are the generator's equations and answers; 5 to 8 are the empty strings
            ' syoki left.
            monkotas(kto) = mkota(1)
            monkotas(kto + 10) = mkota(2)
            monkotas(kto + 20) = mkota(3)
            monkotas(kto + 30) = mkota(4)
            monkotas(kto + 40) = mkota(5)
            monkotas(kto + 50) = mkota(6)
            monkotas(kto + 60) = mkota(7)
            monkotas(kto + 70) = mkota(8)

            ' All 14 layout values of this slot are kept, from moniti(kto) up to moniti(kto +
            ' 130).
            moniti(kto) = itist(1)
            moniti(kto + 10) = itist(2)
            moniti(kto + 20) = itist(3)
            moniti(kto + 30) = itist(4)
            moniti(kto + 40) = itist(5)
            moniti(kto + 50) = itist(6)
            moniti(kto + 60) = itist(7)
            moniti(kto + 70) = itist(8)
            moniti(kto + 80) = itist(9)
            moniti(kto + 90) = itist(10)
            moniti(kto + 100) = itist(11)
            moniti(kto + 110) = itist(12)
            moniti(kto + 120) = itist(13)
            moniti(kto + 130) = itist(14)
        Next
        ' monst still holds the sixth generated problem, so that one is numbered and drawn: the
        ' label at y itist(1) + 13 and the text from x 20, wrapping at 20 full-width characters.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Same set-building procedure as mon1, using Monq12 and the label ２.
    ''' </summary>
    Sub mon2()
        monnum = 2
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3

        Dim kto As Integer
        Dim hairetu As Integer = 6
        Dim dai, za As String
        Dim fg As Boolean
        For i = 1 To hairetu
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next
        kto = 0
        For i = 1 To hairetu
            kto = kto + 1
            Do  '問題の重複チェック
                za = ""
                dai = ""
                fg = False
                ' Monq12 runs syoki on every call, so a rejected candidate leaves nothing behind
                ' except the random numbers it consumed.
                Monq12()
                dai = monst(1)
                For j = 1 To hairetu - 1
                    If dai = mondai(j) Then
                        fg = True
                    End If
                Next
            Loop Until fg = False
            mondai(kto) = monst(1)
            mondai(kto + 10) = monst(2)
            mondai(kto + 20) = monst(3)
            mondai(kto + 30) = monst(4)
            mondai(kto + 40) = monst(5)
            mondai(kto + 50) = monst(6)
            mondai(kto + 60) = monst(7)
            mondai(kto + 70) = monst(8)

            monkotas(kto) = mkota(1)
            monkotas(kto + 10) = mkota(2)
            monkotas(kto + 20) = mkota(3)
            monkotas(kto + 30) = mkota(4)
            monkotas(kto + 40) = mkota(5)
            monkotas(kto + 50) = mkota(6)
            monkotas(kto + 60) = mkota(7)
            monkotas(kto + 70) = mkota(8)

            moniti(kto) = itist(1)
            moniti(kto + 10) = itist(2)
            moniti(kto + 20) = itist(3)
            moniti(kto + 30) = itist(4)
            moniti(kto + 40) = itist(5)
            moniti(kto + 50) = itist(6)
            moniti(kto + 60) = itist(7)
            moniti(kto + 70) = itist(8)
            moniti(kto + 80) = itist(9)
            moniti(kto + 90) = itist(10)
            moniti(kto + 100) = itist(11)
            moniti(kto + 110) = itist(12)
            moniti(kto + 120) = itist(13)
            moniti(kto + 130) = itist(14)
        Next
        ' The tortoise sentence of the sixth slot is drawn with the same position and wrap width
        ' as in mon1.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Same set-building procedure as mon1, using Monq13 and the label ３.
    ''' </summary>
    Sub mon3()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3

        Dim kto As Integer
        Dim hairetu As Integer = 6
        Dim dai, za As String
        Dim fg As Boolean
        For i = 1 To hairetu
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next
        kto = 0
        For i = 1 To hairetu
            kto = kto + 1
            Do  '問題の重複チェック
                za = ""
                dai = ""
                fg = False
                ' Monq13's sentences end in two line breaks, which take part in the comparison
                ' like any other characters.
                Monq13()
                dai = monst(1)
                For j = 1 To hairetu - 1
                    If dai = mondai(j) Then
                        fg = True
                    End If
                Next
            Loop Until fg = False
            mondai(kto) = monst(1)
            mondai(kto + 10) = monst(2)
            mondai(kto + 20) = monst(3)
            mondai(kto + 30) = monst(4)
            mondai(kto + 40) = monst(5)
            mondai(kto + 50) = monst(6)
            mondai(kto + 60) = monst(7)
            mondai(kto + 70) = monst(8)

            monkotas(kto) = mkota(1)
            monkotas(kto + 10) = mkota(2)
            monkotas(kto + 20) = mkota(3)
            monkotas(kto + 30) = mkota(4)
            monkotas(kto + 40) = mkota(5)
            monkotas(kto + 50) = mkota(6)
            monkotas(kto + 60) = mkota(7)
            monkotas(kto + 70) = mkota(8)

            moniti(kto) = itist(1)
            moniti(kto + 10) = itist(2)
            moniti(kto + 20) = itist(3)
            moniti(kto + 30) = itist(4)
            moniti(kto + 40) = itist(5)
            moniti(kto + 50) = itist(6)
            moniti(kto + 60) = itist(7)
            moniti(kto + 70) = itist(8)
            moniti(kto + 80) = itist(9)
            moniti(kto + 90) = itist(10)
            moniti(kto + 100) = itist(11)
            moniti(kto + 110) = itist(12)
            moniti(kto + 120) = itist(13)
            moniti(kto + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Same set-building procedure with Monq14 and the label ４. monnum is set to 3 first, but
    ''' Monq14 sets it to 4 on every call in the loop, so afterwards monnum is 4 and Button8
    ''' rebuilds with mon4.
    ''' </summary>
    Sub mon4()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3

        Dim kto As Integer
        Dim hairetu As Integer = 6
        Dim dai, za As String
        Dim fg As Boolean
        For i = 1 To hairetu
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next
        kto = 0
        For i = 1 To hairetu
            kto = kto + 1
            Do  '問題の重複チェック
                za = ""
                dai = ""
                fg = False
                ' Only the numbers in the sentence vary, so two candidates match exactly when
                ' prices, counts and totals all match.
                Monq14()
                dai = monst(1)
                For j = 1 To hairetu - 1
                    If dai = mondai(j) Then
                        fg = True
                    End If
                Next
            Loop Until fg = False
            mondai(kto) = monst(1)
            mondai(kto + 10) = monst(2)
            mondai(kto + 20) = monst(3)
            mondai(kto + 30) = monst(4)
            mondai(kto + 40) = monst(5)
            mondai(kto + 50) = monst(6)
            mondai(kto + 60) = monst(7)
            mondai(kto + 70) = monst(8)

            monkotas(kto) = mkota(1)
            monkotas(kto + 10) = mkota(2)
            monkotas(kto + 20) = mkota(3)
            monkotas(kto + 30) = mkota(4)
            monkotas(kto + 40) = mkota(5)
            monkotas(kto + 50) = mkota(6)
            monkotas(kto + 60) = mkota(7)
            monkotas(kto + 70) = mkota(8)

            moniti(kto) = itist(1)
            moniti(kto + 10) = itist(2)
            moniti(kto + 20) = itist(3)
            moniti(kto + 30) = itist(4)
            moniti(kto + 40) = itist(5)
            moniti(kto + 50) = itist(6)
            moniti(kto + 60) = itist(7)
            moniti(kto + 70) = itist(8)
            moniti(kto + 80) = itist(9)
            moniti(kto + 90) = itist(10)
            moniti(kto + 100) = itist(11)
            moniti(kto + 110) = itist(12)
            moniti(kto + 120) = itist(13)
            moniti(kto + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Same set-building procedure with Monq15 and the label ５; Monq15 sets monnum to 5, replacing
    ''' the 3 written here.
    ''' </summary>
    Sub mon5()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3

        Dim kto As Integer
        Dim hairetu As Integer = 6
        Dim dai, za As String
        Dim fg As Boolean
        For i = 1 To hairetu
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next
        kto = 0
        For i = 1 To hairetu
            kto = kto + 1
            Do  '問題の重複チェック
                za = ""
                dai = ""
                fg = False
                ' Each Monq15 call runs its kei search anew, so a retry may also pick new speeds
                ' and a new total time.
                Monq15()
                dai = monst(1)
                For j = 1 To hairetu - 1
                    If dai = mondai(j) Then
                        fg = True
                    End If
                Next
            Loop Until fg = False
            mondai(kto) = monst(1)
            mondai(kto + 10) = monst(2)
            mondai(kto + 20) = monst(3)
            mondai(kto + 30) = monst(4)
            mondai(kto + 40) = monst(5)
            mondai(kto + 50) = monst(6)
            mondai(kto + 60) = monst(7)
            mondai(kto + 70) = monst(8)

            monkotas(kto) = mkota(1)
            monkotas(kto + 10) = mkota(2)
            monkotas(kto + 20) = mkota(3)
            monkotas(kto + 30) = mkota(4)
            monkotas(kto + 40) = mkota(5)
            monkotas(kto + 50) = mkota(6)
            monkotas(kto + 60) = mkota(7)
            monkotas(kto + 70) = mkota(8)

            moniti(kto) = itist(1)
            moniti(kto + 10) = itist(2)
            moniti(kto + 20) = itist(3)
            moniti(kto + 30) = itist(4)
            moniti(kto + 40) = itist(5)
            moniti(kto + 50) = itist(6)
            moniti(kto + 60) = itist(7)
            moniti(kto + 70) = itist(8)
            moniti(kto + 80) = itist(9)
            moniti(kto + 90) = itist(10)
            moniti(kto + 100) = itist(11)
            moniti(kto + 110) = itist(12)
            moniti(kto + 120) = itist(13)
            moniti(kto + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub
    ''' <summary>
    ''' Same set-building procedure with Monq16 and the label ６; Monq16 sets monnum to 6, replacing
    ''' the 3 written here.
    ''' </summary>
    Sub mon6()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3

        Dim kto As Integer
        Dim hairetu As Integer = 6
        Dim dai, za As String
        Dim fg As Boolean
        For i = 1 To hairetu
            monkotas(i) = ""
        Next
        For i = 1 To 14
            moniti(i) = itist(i)
        Next
        kto = 0
        For i = 1 To hairetu
            kto = kto + 1
            Do  '問題の重複チェック
                za = ""
                dai = ""
                fg = False
                ' Monq16's sentence differs from Monq15's in wording, so the two kinds never match
                ' each other in the comparison.
                Monq16()
                dai = monst(1)
                For j = 1 To hairetu - 1
                    If dai = mondai(j) Then
                        fg = True
                    End If
                Next
            Loop Until fg = False
            mondai(kto) = monst(1)
            mondai(kto + 10) = monst(2)
            mondai(kto + 20) = monst(3)
            mondai(kto + 30) = monst(4)
            mondai(kto + 40) = monst(5)
            mondai(kto + 50) = monst(6)
            mondai(kto + 60) = monst(7)
            mondai(kto + 70) = monst(8)

            monkotas(kto) = mkota(1)
            monkotas(kto + 10) = mkota(2)
            monkotas(kto + 20) = mkota(3)
            monkotas(kto + 30) = mkota(4)
            monkotas(kto + 40) = mkota(5)
            monkotas(kto + 50) = mkota(6)
            monkotas(kto + 60) = mkota(7)
            monkotas(kto + 70) = mkota(8)

            moniti(kto) = itist(1)
            moniti(kto + 10) = itist(2)
            moniti(kto + 20) = itist(3)
            moniti(kto + 30) = itist(4)
            moniti(kto + 40) = itist(5)
            moniti(kto + 50) = itist(6)
            moniti(kto + 60) = itist(7)
            moniti(kto + 70) = itist(8)
            moniti(kto + 80) = itist(9)
            moniti(kto + 90) = itist(10)
            moniti(kto + 100) = itist(11)
            moniti(kto + 110) = itist(12)
            moniti(kto + 120) = itist(13)
            moniti(kto + 130) = itist(14)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Button1 to Button6 map directly to mon1 to mon6, each building and showing one kind of
    ''' problem.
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
    ''' Rebuilds a fresh set of the kind last generated and reopens Form12 and Form13. An Integer
    ''' compared with Nothing is compared with 0, so before any generator has run only the error box
    ''' appears.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        If monnum = Nothing Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK,
               MessageBoxIcon.Error)
            Exit Sub
        End If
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
        ' With Visual Basic default form instances, Close disposes the open form and the next Show
        ' creates a new one, so these two forms open fresh after the new set is in place.
        Form12.Close()
        Form12.Show()
        Form13.Close()
        Form13.Show()
    End Sub

    ''' <summary>
    ''' Draws the answer panel into img3: the heading from monst(2) at the top, a brace with the two
    ''' equations from mkota(1) and mkota(2) at y 60 and 120, then the answers from mkota(3) and
    ''' mkota(4) at y 200 and 240, all wrapping at 18 full-width characters.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' Only the left 230 of img3's 300 pixels are cleared before drawing.
        g3.FillRectangle(Brushes.White, 0, 0, 230, 600)
        ' monst(2) stays Nothing until a generator has run, so before the first problem the panel
        ' stays blank.
        If monst(2) Is Nothing Then Exit Sub
        gyou23(0, 10, monst(2), 18)

        ' Visual Basic string comparison treats Nothing as empty, and the generators set monst(3)
        ' and monst(4) to a single space, so both blocks are drawn after any generator.
        If monst(3) <> "" Then
            ' The brace's top sits at 73 − 13 = 60, level with the first equation, and at 150
            ' pixels tall it reaches past the second equation at 120.
            kakko(7, 73, 150)
            gyou23(20, 60, mkota(1), 18)
            gyou23(20, 120, mkota(2), 18)
        End If
        If monst(4) <> "" Then
            gyou23(20, 200, mkota(3), 18)
            gyou23(20, 240, mkota(4), 18)
        End If
        PictureBox3.Image = img3
    End Sub

    ''' <summary>
    ''' Offers to copy the image shown in PictureBox1 to the clipboard; passing True to
    ''' SetDataObject keeps the data on the clipboard after the program exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim ret = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)
        If ret = DialogResult.Yes Then
            With PictureBox1
                If (.Image IsNot Nothing) Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Same copy offer for the answer panel shown in PictureBox3.
    ''' </summary>
    Private Sub PictureBox3_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseClick
        Dim ret = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)
        If ret = DialogResult.Yes Then
            With PictureBox3
                If (.Image IsNot Nothing) Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Closing this form also closes Form12 and Form13.
    ''' </summary>
    Private Sub Form11_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Form12.Close()
        Form13.Close()
    End Sub

    ''' <summary>
    ''' Closes any open Form15 through its default instance, then shows a new one.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Form15.Close()
        Form15.Show()
    End Sub

    ''' <summary>
    ''' Closes any open Form14 through its default instance, then shows a new one.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Form14.Close()
        Form14.Show()
    End Sub
End Class
