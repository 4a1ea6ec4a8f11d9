Imports System.Text
''' <summary>
''' Generates randomized word problems for simultaneous equations, keeps each set of six in shared
''' public tables, and draws the current problem and its answer as bitmaps that can be copied to the
''' clipboard. Each of Button1 to Button6 calls a monN routine, which calls the matching MonqNN
''' generator over and over. Each generator first clears the per-problem fields through syoki, then
''' fills monst (text), mkota (equations and answers) and itist (positions) and sets monnum. monN
''' copies those fields into mondai, monkotas and moniti before the next generator call overwrites
''' them, then draws the last problem into img through gyou2. Button7 draws the answer into img3
''' from the same per-problem fields through gyou23 and kakko, so it always shows whichever problem
''' was generated last, and Button8 rebuilds the kind recorded in monnum and reopens the companion
''' forms.
''' </summary>
Public Class Form51
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)

    '描画先とするImageオブジェクトを作成する
    Public pic As Bitmap = New Bitmap(600, 600)
    Private pg As Graphics = Graphics.FromImage(pic)

    Public g4can1 As New Bitmap(600, 50)
    Dim g4c1 As Graphics = Graphics.FromImage(g4can1)

    ''' <summary>
    ''' Only the left 600 px of img fit in PictureBox1, but the clipboard copy takes the whole
    ''' bitmap.
    ''' </summary>
    Dim img As New Bitmap(1300, 600)
    ''' <summary>
    ''' Every drawing call in gyou2, gkakko and the monN routines goes through g, so the problem
    ''' preview exists only in img and is shown by assigning img to PictureBox1.Image.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Answer bitmap for PictureBox3, drawn through g3 by gyou23 and kakko. The monN routines clear
    ''' its left 300 px, Button7 its left 230 px and syoki the area matching PictureBox3's size,
    ''' while a clipboard copy takes all 500 px.
    ''' </summary>
    Dim img3 As New Bitmap(500, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)

    ''' <summary>
    ''' Shared fonts: fnt carries ordinary text, brackets and fraction digits, fntcc the italic
    ''' letters a to z, fntt the small raised or lowered digits, and fntc the brace that kakko and
    ''' gkakko stretch.
    ''' </summary>
    Dim fntcm As Font = New Font("Times New Roman", 23)
    Dim fnts As Font = New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As Font = New Font("ＭＳ 明朝", 20)
    Dim fntn As Font = New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnti As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As Font = New Font("Times New Roman", 26)
    Dim fntcc As Font = New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntg As Font = New Font("ＭＳ 明朝", 16)
    Dim fntgi As Font = New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As Font = New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As Font = New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As Font = New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As Font = New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws every fraction bar, root overline and angle arc in gyou2 and gyou23, so changing
    ''' its width changes all of them at once.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)

    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)

    Dim pen1r As New Pen(Color.Red, 1)
    ''' <summary>
    ''' One generator for the form. New Random instances created in quick succession on .NET
    ''' Framework can share a time-based seed and repeat problems.
    ''' </summary>
    Dim rnd As New Random()

    ''' <summary>
    ''' Per-set tables: field n of problem k sits at index k + 10*(n-1). The largest index used is
    ''' 136 in moniti, 76 in mondai and monkotas.
    ''' </summary>
    Public moniti(140) As Integer
    Public monkotas(100) As String
    ''' <summary>
    ''' Text fields of each problem in the set; mon1 to mon6 write fields 1 to 8 of problems 1 to 6,
    ''' and each new problem's statement is compared against slots 1 to 5 to reject repeats.
    ''' </summary>
    Public mondai(120) As String
    ''' <summary>
    ''' Each MonqNN sets this to its own number (1 to 6), and Button8 dispatches on it to rebuild a
    ''' set of the same kind.
    ''' </summary>
    Public monnum As Integer
    Public dai As String
    Public kota As String
    Public dai1 As String
    Public dai2 As String
    Public zan1 As String
    Public zan2 As String

    Public za(100) As String
    ''' <summary>
    ''' Equation and answer strings of the current problem: 1 and 2 hold the equation pair, 3 and 4
    ''' the two answers, and 6 an extra equation that only Monq15 fills. syoki blanks 1 to 8.
    ''' </summary>
    Public mkota(10) As String
    ''' <summary>
    ''' Text fields of the current problem: 1 is the statement in gyou2 markup, 2 a heading, and 3
    ''' and 4 work as switches for Button7. syoki blanks 1 to 4, and every generator writes 1 to 5.
    ''' </summary>
    Public monst(10) As String
    ''' <summary>
    ''' Positions of the current problem: itist(1) is the statement's top y used by the monN
    ''' preview, while itist(4) and itist(6) are set by the generators and only copied into moniti
    ''' by this form.
    ''' </summary>
    Public itist(14) As Integer
    Private b10 As Boolean

    ''' <summary>
    ''' Counts Shift_JIS bytes; gyou2 treats a one-byte character as half width.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        ' A full-width character such as あ gives 2 and a half-width one such as a gives 1, so
        ' comparing this count against the string length tells gyou2 how many cells a character
        ' takes.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' iLength must not be negative, or Substring throws.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        'iLength未満ならstTargetをそのまま返す
        If (iLength > stTarget.Length) Then Return stTarget
        'iLength分右の文字列返す
        Return stTarget.Substring(stTarget.Length - iLength)
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter; as with
    ''' sRight, a negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        'iLength未満ならstTargetをそのまま返す
        If (iLength > stTarget.Length) Then Return stTarget
        'iLength分左の文字列返す
        Return stTarget.Substring(0, iLength)
    End Function

    ''' <summary>
    ''' Draws a "{" stretched to bai px high onto the answer image, shifted 10 px left and 13 px up
    ''' from (xx, yy).
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        ' A 30×60 scratch glyph is drawn and then stretched so its height becomes bai while its
        ' width stays 30; the white fill makes the stretched box opaque over whatever lies under
        ' it in img3.
        Dim imguku As New Bitmap(30, 60)
        Dim gg As Graphics = Graphics.FromImage(imguku)
        gg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gg.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Example: Button7 passes (7, 73, 150), which covers x from -3 to 27 and y from 60 to 210
        ' in img3.
        g3.DrawImage(imguku, xx - 10, yy - 13, 30, bai)
        ' A new Graphics and bitmap are made on each call, so both are released before returning.
        gg.Dispose()
        imguku.Dispose()
    End Sub

    ''' <summary>
    ''' The same brace as kakko, drawn onto the problem image instead.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        ' Only the target differs from kakko: the stretched brace goes into img through g instead
        ' of img3.
        Dim imguku As New Bitmap(30, 60)
        Dim gg As Graphics = Graphics.FromImage(imguku)
        gg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gg.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(imguku, xx - 10, yy - 13, 30, bai)
        gg.Dispose()
        imguku.Dispose()
    End Sub

    ''' <summary>
    ''' Renders the marked-up string st into img from (xx, yy), one character per loop pass, keeping
    ''' a pixel advance poo1 and a half-width cell count poo2 for the current line and wrapping 40
    ''' px lower when either passes the limit set by su. Plain characters advance by their Shift_JIS
    ''' width, a to z are drawn in the italic font, single marker characters draw small digits, tall
    ''' brackets or a plus over a minus, the paired markers &amp;, @ and ¢ enclose a payload, and
    ''' #p/q# draws a stacked fraction. Markers that consume several characters shorten st and pad
    ''' it with spaces so the fixed loop count still lines up.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim imgu As New Bitmap(50, 100)
        Dim gu As Graphics = Graphics.FromImage(imgu)

        Dim bbb As Boolean = False
        Dim i As Integer
        Dim k As Integer
        Dim ks As Integer
        Dim oks As Integer
        Dim haba As Integer
        Dim mzansu As Integer
        Dim poo1 As Integer
        Dim poo2 As Integer
        Dim poo22 As Integer
        Dim poo3 As Integer
        Dim flg As Integer
        Dim buf As String
        Dim buf2 As String
        Dim spos As Integer
        Dim spos1 As Integer
        Dim spos2 As Integer
        Dim buf21 As String
        Dim buf22 As String
        Dim cnt As Integer
        Dim cnt2 As Integer
        Dim p As String
        Dim q As String
        Dim rt1 As String
        Dim rt As String
        Dim rt2 As String
        Dim pp1 As Integer
        Dim pp2 As Integer
        Dim sokukaijo As Integer
        Dim pp As Integer
        Dim pp3 As Integer
        Dim akr As Integer
        Dim taka As Integer
        Dim dake As Integer
        Dim lenp As Integer
        Dim lenq As Integer
        Dim yr As String
        Dim lenmojip As Integer
        Dim lenmojiq As Integer
        Dim putx As Integer
        Dim qxIndex As Integer
        Dim qxLen As Integer
        Dim lenp2 As Integer
        Dim lenq2 As Integer
        Dim sokurp As Integer
        Dim sp As Integer
        Dim sq As Integer
        Dim spp As Integer
        Dim lenkugiri As Integer


        '赤鉛筆
        Dim redflg As Boolean
        Dim nx As Integer
        Dim ny As Integer
        Dim nxs As Integer
        Dim nw As Integer
        Dim ddd As Integer
        Dim ggg As Integer


        '定型
        mzansu = 40
        ' haba is the line pitch: each wrap moves yy down by 40 px.
        haba = 40
        ' Every line is drawn 12 px below yy, which callers allow for when placing a number beside
        ' the first line.
        yy = 12 + yy
        ' poo1 is the x advance on the current line in pixels and poo2 the same line measured in
        ' half-width cells; both restart at 0 after each wrap.
        poo1 = 0
        poo2 = 0
        redflg = False
        ' A For bound is read once, so this runs st's starting length times even though markers
        ' below consume several characters in one pass.
        For i = 1 To st.Length
            '一般
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                ' Þ only switches on the lowered-denominator mode described at the fraction
                ' branch; it draws nothing, takes no space and is consumed by the Remove at the
                ' end of the pass.
                bbb = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                ' Ý switches that mode off, also without drawing or advancing.
                bbb = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i) < "{" Then
                '文字表示
                g.DrawString((Microsoft.VisualBasic.Left(st, 1)), fntcc, Brushes.Black, xx + poo1, yy - 6 + 2)

                ' m and w are wider in the italic font and need 22 px instead of 15.
                If (Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w") Then
                    poo1 = poo1 + 22
                Else
                    poo1 = poo1 + 15
                End If
                ' Each letter counts as one cell whatever its pixel width, so a line of m and w
                ' can reach the pixel limit before the cell limit.
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                'スーパー3
                g.DrawString("3", fntt, Brushes.Black, xx + poo1 + 3, yy)
                ' ~ draws a small 3 level with the text line, whereas Ó lifts it 12 px; both take
                ' 12 px and one cell, and the same pairing holds for ^ and Ò with 2.
                poo1 = poo1 + 12
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                'スーパー4
                g.DrawString("4", fntt, Brushes.Black, xx + poo1 + 3, yy)
                ' ¡ is the same level small digit as ~, drawing 4 instead of 3.
                poo1 = poo1 + 12
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                'カッコ
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gu.DrawString("(", fnt, Brushes.Black, -7, 0)
                ' The 50×100 glyph image is stretched to 200 px high, giving a bracket twice the
                ' text height. Its opaque white box covers the canvas to the right, which later
                ' characters redraw.
                g.DrawImage(imgu, xx + poo1 + 5, yy - 12, 50, 200)
                ' An opening bracket advances only 11 px although the stretched image is 50 px
                ' wide, so the next character is drawn over the bracket's white box.
                poo1 = poo1 + 11
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                ' The scratch image still holds the previous glyph, so it is cleared to white
                ' before each bracket is drawn into it.
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gu.DrawString(")", fnt, Brushes.Black, -4, 0)
                g.DrawImage(imgu, xx + poo1 + 3, yy - 12, 50, 200)
                ' The closing bracket advances 14 - 5 + 3 = 12 px and is placed 3 px in rather
                ' than 5.
                poo1 = poo1 + 14 - 5 + 3
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                'グループのカッコ
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ' { and } reuse the bracket geometry exactly: the same offsets, the same 200 px
                ' stretch and the same advances as ( and ).
                gu.DrawString("{", fnt, Brushes.Black, -7, 0)
                g.DrawImage(imgu, xx + poo1 + 5, yy - 12, 50, 200)
                poo1 = poo1 + 11
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gu.DrawString("}", fnt, Brushes.Black, -4, 0)
                g.DrawImage(imgu, xx + poo1 + 3, yy - 12, 50, 200)
                poo1 = poo1 + 14 - 5 + 3
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                '角つみ
                st = st.Remove(0, 1) & "   "
                ' After the opening & is dropped, the payload runs up to the next &; a missing
                ' closing & gives -1 and makes Left throw. Example: "&3&" leaves buf21 = "3".
                spos = st.IndexOf("&")
                buf21 = Microsoft.VisualBasic.Left(st, spos)
                buf22 = ""
                ' The padding keeps st from running out before the For loop ends, since this pass
                ' consumes the opening &, the payload and the closing & while the loop counts only
                ' one; the spaces end up after the real text and draw as blanks.
                For k = 1 To buf21.Length + 2
                    buf22 = buf22 & " "
                Next
                ' Leaves the closing marker at the front, where the Remove at the end of this
                ' iteration drops it.
                st = st.Remove(0, spos) & buf22

                ' The root sign sits 3 px in and the radicand 19 px further; the advance is 16 px
                ' per payload character plus 24, and the cell count is the payload length plus
                ' one.
                g.DrawString("√", fnt, Brushes.Black, xx + poo1 + 3, yy)
                g.DrawString(buf21, fnt, Brushes.Black, xx + poo1 + 3 + 19, yy)
                poo1 = poo1 + (buf21.Length * 16) + 24
                poo2 = poo2 + buf21.Length + 1

                ' The overline is drawn after poo1 has moved past the radicand, so it spans the
                ' last len*16 px of that advance. Example: "&3&" at poo1 = 0 ends at poo1 = 40 and
                ' draws the line from x 24 to 40, 1 px below yy.
                g.DrawLine(pen1b, xx + poo1 - (buf21.Length * 16), yy + 1, xx + poo1, yy + 1)

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                '外角
                st = st.Remove(0, 1) & "   "
                ' Same payload extraction as &, but the payload is drawn plainly at 16 px per
                ' character with no sign, and it takes one cell per character.
                spos = st.IndexOf("@")
                buf21 = Microsoft.VisualBasic.Left(st, spos)
                buf22 = ""
                For k = 1 To buf21.Length + 2
                    buf22 = buf22 & " "
                Next
                st = st.Remove(0, spos) & buf22
                g.DrawString(buf21, fnt, Brushes.Black, xx + poo1 + 3, yy)
                poo1 = poo1 + (buf21.Length * 16)
                poo2 = poo2 + buf21.Length

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                '角度の弧
                st = st.Remove(0, 1) & "   "
                ' Same payload extraction again; the payload is drawn plainly and then an arc is
                ' added over it.
                spos = st.IndexOf("¢")
                buf21 = Microsoft.VisualBasic.Left(st, spos)
                buf22 = ""
                For k = 1 To buf21.Length + 2
                    buf22 = buf22 & " "
                Next
                st = st.Remove(0, spos) & buf22
                g.DrawString(buf21, fnt, Brushes.Black, xx + poo1 + 3, yy)
                poo1 = poo1 + (buf21.Length * 16)
                poo2 = poo2 + buf21.Length


                ' The arc box is 24×10 px and sweeps 170° from 185°, which in GDI+ runs clockwise
                ' through the top of the box, so it arches over the payload. Example: a
                ' one-character payload at poo1 = 0 ends at poo1 = 16 and puts the box from x 0 to
                ' 24.
                g.DrawArc(pen1b, xx + (poo1 - (buf21.Length * 8)) - 8, (yy - 2), 24, 10, 185, 170)

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                '－
                g.DrawString("+", fnt, Brushes.Black, xx + poo1 + 3, yy - 2)
                ' Æ stacks a plus 2 px above yy and a minus 8 px below it, in a 17 px, one-cell
                ' slot.
                g.DrawString("-", fnt, Brushes.Black, xx + poo1 + 3, yy + 8)
                poo1 = poo1 + 17
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                '２乗
                g.DrawString("2", fntt, Brushes.Black, xx + poo1 + 3, yy)
                ' ^ keeps the small 2 level with the text line, while Ò below lifts it 12 px.
                poo1 = poo1 + 12
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                'スーパー2
                g.DrawString("2", fntt, Brushes.Black, xx + poo1 + 3, yy - 12)
                poo1 = poo1 + 12
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                'スーパー3
                g.DrawString("3", fntt, Brushes.Black, xx + poo1 + 3, yy - 12)
                poo1 = poo1 + 12
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' Every # must be followed by "/" and a closing "#"; otherwise IndexOf returns -1
                ' and Left throws. Example: "#x/60#" gives p = "x" and q = "60".
                st = st.Remove(0, 1) & "  "
                spos = st.IndexOf("/")
                p = Microsoft.VisualBasic.Left(st, spos)

                ' The appended spaces pad st so later passes of the fixed-count loop still find
                ' characters after the whole fraction is consumed in this pass; gyou23 uses a
                ' longer pad.
                st = st.Remove(0, spos + 1) & "                   　  "
                spos = st.IndexOf("#")
                q = Microsoft.VisualBasic.Left(st, spos)

                st = st.Remove(0, spos) & "                    　 "

                ' Every fraction form, including the 0 and denominator-1 cases, starts with a 2 px
                ' gap.
                poo1 = poo1 + 2
                ' A numerator of "0" is drawn on its own, with no bar.
                If p = "0" Then
                    g.DrawString(p, fnt, Brushes.Black, xx + poo1, yy)
                    poo1 = poo1 + 15
                    poo2 = poo2 + 1

                ElseIf q = "1" Then
                    ' A denominator of 1 prints only the numerator inline at 15 px per character,
                    ' so "#3/1#" reads as 3.
                    g.DrawString(p, fnt, Brushes.Black, xx + poo1, yy)

                    poo1 = poo1 + ((p.Length) * 15)
                    poo2 = poo2 + p.ToString.Length

                Else
                    ' The longer part decides the layout: this branch handles a longer
                    ' denominator, which sets the bar, and the Else branch a numerator at least as
                    ' long.
                    If p.ToString.Length < q.ToString.Length Then
                        ' Centres the shorter part, at 7 px (half a 14 px cell) per character of
                        ' difference. p = "x", q = "60" gives 7, so x sits over the middle of 60.
                        poo22 = (q.ToString.Length - p.ToString.Length) * 7
                        ' sokukaijo is the x cursor for numerator characters; it starts 5 px after
                        ' the fraction start and moves 14 px per character, 17 after a root sign
                        ' and 10 after ^.
                        sokukaijo = xx + poo1 + 5

                        ks = 0
                        akr = 0
                        taka = 0
                        oks = 0
                        sokurp = 0

                        ' Numerator characters are drawn one row up, at yy - 12, so the bar at yy
                        ' + 13 separates them from the denominator drawn at yy + 11.
                        For j = 0 To p.Length - 1
                            If p.Substring(j, 1) = "√" Then
                                g.DrawString("√", fnt, Brushes.Black, sokukaijo + poo22, yy - 12)
                                ' akr records where an overline would start, 5 px past the cursor
                                ' after the root sign, and putx records the cursor just after the
                                ' sign; this branch draws its overline from putx.
                                akr = sokukaijo + 15 + 5
                                sokukaijo = sokukaijo + 15 + 2
                                ks = 6
                                oks = 2
                                putx = sokukaijo
                                ' lenp counts the characters from the root sign to the end of p,
                                ' and sets the overline length at 15 px each.
                                lenp = p.Length - p.IndexOf("√")
                            ElseIf p.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fnt, Brushes.Black, sokukaijo + poo22, yy - 14)
                                g.DrawString("-", fnt, Brushes.Black, sokukaijo + poo22, yy - 4)
                                sokukaijo = sokukaijo + 14
                            ElseIf p.Substring(j, 1) = "^" Then
                                '２乗
                                g.DrawString("2", fntt, Brushes.Black, sokukaijo + poo22 + 4, yy - 12)
                                sokukaijo = sokukaijo + 10
                            Else
                                If p.Substring(j, 1) >= "a" And p.Substring(j, 1) <= "z" Then
                                    ' y is lifted 5 px further than the other letters, to yy - 20
                                    ' instead of yy - 15.
                                    If p.Substring(j, 1) = "y" Then
                                        g.DrawString(p.Substring(j, 1), fntcc, Brushes.Black, sokukaijo + poo22, yy - 12 - 5 - 3)
                                    Else
                                        g.DrawString(p.Substring(j, 1), fntcc, Brushes.Black, sokukaijo + poo22, yy - 12 - 5 + 2)
                                    End If
                                Else
                                    ' Digits and other numerator characters use fnt at yy - 12,
                                    ' one row above the line's text.
                                    g.DrawString(p.Substring(j, 1), fnt, Brushes.Black, sokukaijo + poo22, yy - 12)
                                End If
                                sokukaijo = sokukaijo + 14
                            End If

                            'ルート有りのみ
                            If ks = 6 Then
                                If p.Substring(j, 1) = "+" Or p.Substring(j, 1) = "-" Then
                                    sokurp = sokukaijo + 5 - 14
                                End If
                            End If
                        Next

                        If p.IndexOf("√") >= 0 Then
                            ' Example: p = "√3" over a three-character denominator gives poo22 = 7
                            ' and lenp = 2, so the line runs from putx + 7 for 15*2 - 7 = 23 px, 1
                            ' px above the numerator row.
                            g.DrawLine(pen1b, putx + poo22, yy - 11, putx + poo22 + 15 * lenp - 7, yy - 11)
                        End If

                        ' Denominator characters are placed at a fixed 15 px pitch from the
                        ' fraction start, with no centring offset, because here the denominator is
                        ' the longer part.
                        For j = 0 To q.Length - 1
                            If q.Substring(j, 1) >= "a" And q.Substring(j, 1) <= "z" Then
                                g.DrawString(q.Substring(j, 1), fntcc, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 12 - 5 + 2)

                            ElseIf q.Substring(j, 1) = "^" Then
                                ' ^ in a denominator becomes a small 2 placed 2 px below the
                                ' denominator digits.
                                g.DrawString("2", fntt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 12 + 2)
                            ElseIf q.Substring(j, 1) = "ß" Then
                                ' ß and á draw a root sign 4 px lower than plain denominator
                                ' digits, then an overline starting 10 px past the next character
                                ' cell: 10 px long for ß and 25 px for á.
                                g.DrawString("√", fnt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 8)
                                bbb = True

                                g.DrawLine(pen1b, xx + poo1 + 15 + (15 * (j + 1)), 25 + yy - 9, xx + poo1 + 15 + (15 * (j + 1)) + 10, 25 + yy - 9)
                            ElseIf q.Substring(j, 1) = "á" Then
                                g.DrawString("√", fnt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 8)
                                bbb = True

                                g.DrawLine(pen1b, xx + poo1 + 15 + (15 * (j + 1)), 25 + yy - 9, xx + poo1 + 15 + (15 * (j + 1)) + 25, 25 + yy - 9)
                            Else
                                ' bbb is set by Þ or by a root in a denominator and stays set
                                ' until Ý. While it holds, later denominator characters sit 4 px
                                ' lower.
                                If bbb = False Then
                                    g.DrawString(q.Substring(j, 1), fnt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 12)
                                    g.DrawString(q.Substring(j, 1), fnt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 12)
                                Else
                                    g.DrawString(q.Substring(j, 1), fnt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 8)
                                End If
                            End If
                        Next

                        ' The bar is sized from the longer denominator. q = "60" gives ny = 31, a
                        ' bar from +5 to +44 and an advance of 43 px.
                        ny = (q.ToString.Length * 13) + 5
                        g.DrawLine(pen1b, xx + poo1 + 5, 25 + yy - 12, xx + poo1 + ny + 13, 25 + yy - 12)
                        poo1 = poo1 + ny + 7 + 5
                        ' A fraction counts as its longer part plus one cell.
                        poo2 = poo2 + q.ToString.Length + 1
                    Else
                        ' Here the denominator is centred under the longer numerator; equal
                        ' lengths give poo22 = 0.
                        poo22 = (p.ToString.Length - q.ToString.Length) * 7
                        sokukaijo = xx + poo1 + 5

                        ks = 0
                        akr = 0
                        taka = 0
                        oks = 0
                        sokurp = 0

                        ' Numerator characters here are not shifted by poo22, because the
                        ' numerator itself is the longer part.
                        For j = 0 To p.Length - 1
                            If p.Substring(j, 1) = "√" Then
                                g.DrawString("√", fnt, Brushes.Black, sokukaijo, yy - 12)
                                akr = sokukaijo + 15 + 5
                                sokukaijo = sokukaijo + 15 + 2
                                ks = 6
                                oks = 2
                            ElseIf p.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fnt, Brushes.Black, sokukaijo, yy - 14)
                                g.DrawString("-", fnt, Brushes.Black, sokukaijo, yy - 4)
                                sokukaijo = sokukaijo + 14
                            ElseIf p.Substring(j, 1) = "^" Then
                                '２乗
                                g.DrawString("2", fntt, Brushes.Black, sokukaijo + 4, yy - 12)
                                sokukaijo = sokukaijo + 10
                            Else
                                If p.Substring(j, 1) >= "a" And p.Substring(j, 1) <= "z" Then
                                    ' Letters in this branch sit at yy - 17, 2 px higher than in
                                    ' the shorter-numerator branch, and y gets no extra lift.
                                    g.DrawString(p.Substring(j, 1), fntcc, Brushes.Black, sokukaijo, yy - 12 - 5)
                                Else
                                    g.DrawString(p.Substring(j, 1), fnt, Brushes.Black, sokukaijo, yy - 12)
                                End If
                                sokukaijo = sokukaijo + 14
                            End If

                            'ルート有りのみ
                            If ks = 6 Then
                                ' With a root present, each later + or - sets sokurp 5 px into
                                ' that sign's cell; the last one wins, and the overline stops
                                ' there instead of at the end.
                                If p.Substring(j, 1) = "+" Or p.Substring(j, 1) = "-" Then
                                    sokurp = sokukaijo + 5 - 14
                                End If
                            End If
                        Next

                        ' Example: p = "√3+1" starting at sokukaijo = s gives akr = s + 20, sokurp
                        ' = s + 36 from the + and taka = s + 64, so the overline runs from s + 20
                        ' to s + 36 and leaves "+1" uncovered.
                        If ks = 6 Then
                            taka = sokukaijo + 5
                            ' sokurp stays 0 when no sign follows the root, which selects the
                            ' full-length line up to taka.
                            If taka > sokurp And sokurp > 0 Then
                                g.DrawLine(pen1b, akr, yy - 11, sokurp, yy - 11)
                            Else
                                g.DrawLine(pen1b, akr, yy - 11, taka, yy - 11)
                            End If
                        End If

                        ' The denominator is shifted right by poo22 to centre it and by oks, which
                        ' is 2 px when the numerator holds a root and 0 otherwise.
                        For j = 0 To q.Length - 1
                            If q.Substring(j, 1) >= "a" And q.Substring(j, 1) <= "z" Then
                                g.DrawString(q.Substring(j, 1), fntcc, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 12 - 5 + 2)

                            ElseIf q.Substring(j, 1) = "^" Then
                                g.DrawString("2", fntt, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 12 + 2)
                            ElseIf q.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fnt, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 8)
                                bbb = True
                                g.DrawLine(pen1b, xx + poo1 + 15 + poo22 + oks + (15 * (j + 1)), 25 + yy - 9, xx + poo1 + 15 + poo22 + oks + (15 * (j + 1)) + 10, 25 + yy - 9)
                            ElseIf q.Substring(j, 1) = "á" Then
                                g.DrawString("√", fnt, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 8)
                                bbb = True
                                g.DrawLine(pen1b, xx + poo1 + 15 + poo22 + oks + (15 * (j + 1)), 25 + yy - 9, xx + poo1 + 15 + poo22 + oks + (15 * (j + 1)) + 25, 25 + yy - 9)

                            Else
                                If bbb = False Then
                                    g.DrawString(q.Substring(j, 1), fnt, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 12)
                                Else
                                    g.DrawString(q.Substring(j, 1), fnt, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 8)
                                End If
                            End If
                        Next

                        ' The bar is sized from the longer numerator, widened by ks (6) when it
                        ' holds a root.
                        ny = (p.ToString.Length * 14) + 5
                        g.DrawLine(pen1b, xx + poo1 + 5, 25 + yy - 12, xx + poo1 + ny + 7 + ks, 25 + yy - 12)
                        ' The advance is ny + 7 + ks. Example: p = "√3+1" gives ny = 61, a bar
                        ' from +5 to +74 and an advance of 74 px.
                        poo1 = poo1 + ny + 7 + 5 + ks - 5
                        poo2 = poo2 + p.ToString.Length + 1
                    End If
                End If
            Else
                ' Digits, kana, kanji, symbols and any character no earlier test claims are drawn
                ' in fnt at yy.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fnt, Brushes.Black, xx + poo1, yy)
                ' A character taking one byte in Shift_JIS counts as half width: 14 px and one
                ' cell. Anything else counts as two cells.
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    poo1 = poo1 + 14
                    poo2 = poo2 + 1
                Else
                    ' ° takes two bytes in Shift_JIS but is drawn narrow, so it advances only 12
                    ' px.
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        poo1 = poo1 + 12
                    Else
                        poo1 = poo1 + 28
                    End If
                    poo2 = poo2 + 2
                End If
            End If
            ' Wraps when su*2 half-width cells are used or the advance passes 27*su px. With su =
            ' 20 that is 40 cells or 540 px, which keeps lines inside the 600 px preview.
            If poo2 >= su * 2 Or poo1 > 27 * su Then
                ' The current character is still at the front, so Mid(st, 2, 1) is the next one. A
                ' following 。，,｡ is drawn at the end of this line so that no line starts with
                ' punctuation.
                If Microsoft.VisualBasic.Mid(st, 2, 1) = "。" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "，" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "," Or Microsoft.VisualBasic.Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Microsoft.VisualBasic.Mid(st, 2, 1), fnt, Brushes.Black, xx + poo1, yy)
                    ' Appending a space before dropping the current character keeps the length.
                    ' The punctuation mark is now at the front and is removed below.
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                ' oks is reused here to hold the finished line's width; each fraction resets it to
                ' 0 before reading it.
                oks = poo1
                poo2 = 0
                ' yy is never checked against the 600 px image height, so lines that fall below it
                ' are drawn outside the bitmap and not shown.
                yy = yy + haba
                poo1 = 0
            End If

            ' Consumes exactly one character per iteration; multi-character markers have already
            ' trimmed their payload above.
            st = st.Remove(0, 1)
        Next
        ' gu and imgu serve every bracket drawn in this call and are released once at the end.
        gu.Dispose()
        imgu.Dispose()

    End Sub

    ''' <summary>
    ''' Uses the same markup and wrapping as gyou2 but draws onto the answer image (g3). It has no
    ''' Þ/Ý state and no root forms in denominators.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim imgu As New Bitmap(50, 100)
        Dim gu As Graphics = Graphics.FromImage(imgu)

        Dim i As Integer
        Dim k As Integer
        Dim ks As Integer
        Dim oks As Integer
        Dim haba As Integer
        Dim mzansu As Integer
        Dim poo1 As Integer
        Dim poo2 As Integer
        Dim poo22 As Integer
        Dim poo3 As Integer
        Dim flg As Integer
        Dim buf As String
        Dim buf2 As String
        Dim spos As Integer
        Dim spos1 As Integer
        Dim spos2 As Integer
        Dim buf21 As String
        Dim buf22 As String
        Dim cnt As Integer
        Dim cnt2 As Integer
        Dim p As String
        Dim q As String
        Dim rt1 As String
        Dim rt As String
        Dim rt2 As String
        Dim pp1 As Integer
        Dim pp2 As Integer
        Dim sokukaijo As Integer
        Dim pp As Integer
        Dim pp3 As Integer
        Dim akr As Integer
        Dim taka As Integer
        Dim dake As Integer
        Dim lenp As Integer
        Dim lenq As Integer
        Dim yr As String
        Dim lenmojip As Integer
        Dim lenmojiq As Integer
        Dim putx As Integer
        Dim qxIndex As Integer
        Dim qxLen As Integer
        Dim lenp2 As Integer
        Dim lenq2 As Integer
        Dim sokurp As Integer
        Dim sp As Integer
        Dim sq As Integer
        Dim spp As Integer
        Dim lenkugiri As Integer


        '赤鉛筆
        Dim redflg As Boolean
        Dim nx As Integer
        Dim ny As Integer
        Dim nxs As Integer
        Dim nw As Integer
        Dim ddd As Integer
        Dim ggg As Integer


        '定型
        mzansu = 40
        haba = 40
        ' Same 12 px drop as gyou2, so Button7's y arguments are row tops and each row's text
        ' appears 12 px below them.
        yy = 12 + yy
        poo1 = 0
        poo2 = 0
        For i = 1 To st.Length
            '一般
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i) < "{" Then
                '文字表示
                g3.DrawString((Microsoft.VisualBasic.Left(st, 1)), fntcc, Brushes.Black, xx + poo1, yy - 6 + 2)

                If (Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w") Then
                    poo1 = poo1 + 22
                Else
                    poo1 = poo1 + 15
                End If
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                'スーパー3
                g3.DrawString("3", fntt, Brushes.Black, xx + poo1 + 3, yy)
                poo1 = poo1 + 12
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                'スーパー4
                g3.DrawString("4", fntt, Brushes.Black, xx + poo1 + 3, yy)
                poo1 = poo1 + 12
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                'カッコ
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gu.DrawString("(", fnt, Brushes.Black, -7, 0)
                ' Brackets in the answer image reuse gyou2's geometry: the 50×100 glyph is
                ' stretched to 200 px and its white box covers what lies to its right.
                g3.DrawImage(imgu, xx + poo1 + 5, yy - 12, 50, 200)
                poo1 = poo1 + 11
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gu.DrawString(")", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(imgu, xx + poo1 + 3, yy - 12, 50, 200)
                poo1 = poo1 + 14 - 5 + 3
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                'グループのカッコ
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gu.DrawString("{", fnt, Brushes.Black, -7, 0)
                g3.DrawImage(imgu, xx + poo1 + 5, yy - 12, 50, 200)
                poo1 = poo1 + 11
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                gu.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gu.DrawString("}", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(imgu, xx + poo1 + 3, yy - 12, 50, 200)

                poo1 = poo1 + 14 - 5 + 3
                poo2 = poo2 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                '角つみ
                st = st.Remove(0, 1) & "   "
                spos = st.IndexOf("&")
                buf21 = Microsoft.VisualBasic.Left(st, spos)
                buf22 = ""
                For k = 1 To buf21.Length + 2
                    buf22 = buf22 & " "
                Next
                st = st.Remove(0, spos) & buf22

                g3.DrawString("√", fnt, Brushes.Black, xx + poo1 + 3, yy)
                g3.DrawString(buf21, fnt, Brushes.Black, xx + poo1 + 3 + 19, yy)
                poo1 = poo1 + (buf21.Length * 16) + 24
                poo2 = poo2 + buf21.Length + 1

                g3.DrawLine(pen1b, xx + poo1 - (buf21.Length * 16), yy + 1, xx + poo1, yy + 1)

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                '外角
                st = st.Remove(0, 1) & "   "
                spos = st.IndexOf("@")
                buf21 = Microsoft.VisualBasic.Left(st, spos)
                buf22 = ""
                For k = 1 To buf21.Length + 2
                    buf22 = buf22 & " "
                Next
                st = st.Remove(0, spos) & buf22
                g3.DrawString(buf21, fnt, Brushes.Black, xx + poo1 + 3, yy)
                poo1 = poo1 + (buf21.Length * 16)
                poo2 = poo2 + buf21.Length

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                '角度の弧
                st = st.Remove(0, 1) & "   "
                spos = st.IndexOf("¢")
                buf21 = Microsoft.VisualBasic.Left(st, spos)
                buf22 = ""
                For k = 1 To buf21.Length + 2
                    buf22 = buf22 & " "
                Next
                st = st.Remove(0, spos) & buf22
                g3.DrawString(buf21, fnt, Brushes.Black, xx + poo1 + 3, yy)
                poo1 = poo1 + (buf21.Length * 16)
                poo2 = poo2 + buf21.Length


                g3.DrawArc(pen1b, xx + (poo1 - (buf21.Length * 8)) - 8, (yy - 2), 24, 10, 185, 170)

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                '－
                g3.DrawString("+", fnt, Brushes.Black, xx + poo1 + 3, yy - 2)
                g3.DrawString("-", fnt, Brushes.Black, xx + poo1 + 3, yy + 8)
                poo1 = poo1 + 17
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                '２乗
                g3.DrawString("2", fntt, Brushes.Black, xx + poo1 + 3, yy)
                poo1 = poo1 + 12
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                'スーパー2
                g3.DrawString("2", fntt, Brushes.Black, xx + poo1 + 3, yy - 12)
                poo1 = poo1 + 12
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                'スーパー3
                g3.DrawString("3", fntt, Brushes.Black, xx + poo1 + 3, yy - 12)
                poo1 = poo1 + 12
                poo2 = poo2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                'p/q
                st = st.Remove(0, 1) & "  "
                spos = st.IndexOf("/")
                p = Microsoft.VisualBasic.Left(st, spos)

                ' The same padding rule as gyou2: each # needs a "/" and a closing "#", and the
                ' trailing spaces cover the iterations still to run.
                st = st.Remove(0, spos + 1) & "                                       　  "
                spos = st.IndexOf("#")
                q = Microsoft.VisualBasic.Left(st, spos)

                st = st.Remove(0, spos) & "                                    　 "

                poo1 = poo1 + 2
                If p = "0" Then
                    g3.DrawString(p, fnt, Brushes.Black, xx + poo1, yy)
                    poo1 = poo1 + 15
                    poo2 = poo2 + 1

                ElseIf q = "1" Then
                    g3.DrawString(p, fnt, Brushes.Black, xx + poo1, yy)

                    poo1 = poo1 + ((p.Length) * 15)
                    poo2 = poo2 + p.ToString.Length

                Else
                    If p.ToString.Length < q.ToString.Length Then
                        poo22 = (q.ToString.Length - p.ToString.Length) * 7
                        sokukaijo = xx + poo1 + 5

                        ks = 0
                        akr = 0
                        taka = 0
                        oks = 0
                        sokurp = 0

                        For j = 0 To p.Length - 1
                            If p.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fnt, Brushes.Black, sokukaijo + poo22, yy - 12)
                                akr = sokukaijo + 15 + 5
                                sokukaijo = sokukaijo + 15 + 2

                                ks = 6
                                oks = 2


                            ElseIf p.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fnt, Brushes.Black, sokukaijo + poo22, yy - 14)
                                g3.DrawString("-", fnt, Brushes.Black, sokukaijo + poo22, yy - 4)
                                sokukaijo = sokukaijo + 14
                            ElseIf p.Substring(j, 1) = "^" Then
                                '２乗
                                g3.DrawString("2", fntt, Brushes.Black, sokukaijo + poo22 + 4, yy - 12 + 2)
                                sokukaijo = sokukaijo + 10
                            Else
                                If p.Substring(j, 1) >= "a" And p.Substring(j, 1) <= "z" Then
                                    If p.Substring(j, 1) = "y" Then
                                        g3.DrawString(p.Substring(j, 1), fntcc, Brushes.Black, sokukaijo + poo22, yy - 12 - 5 - 3)
                                    Else
                                        g3.DrawString(p.Substring(j, 1), fntcc, Brushes.Black, sokukaijo + poo22, yy - 12 - 5 + 2)
                                    End If


                                Else
                                    g3.DrawString(p.Substring(j, 1), fnt, Brushes.Black, sokukaijo + poo22, yy - 12)
                                End If
                                sokukaijo = sokukaijo + 14
                            End If

                            'ルート有りのみ
                            If ks = 6 Then
                                '関係ない
                                If p.Substring(j, 1) = "+" Or p.Substring(j, 1) = "-" Then
                                    sokurp = sokukaijo + 5 - 14

                                End If
                            End If
                        Next
                        ' Unlike gyou2, which sizes this overline from putx and lenp, the
                        ' shorter-numerator branch here uses the same akr, sokurp and taka rule as
                        ' the longer-numerator branch, shifted right by poo22.
                        If ks = 6 Then
                            taka = sokukaijo + 5
                            If taka > sokurp And sokurp > 0 Then
                                g3.DrawLine(pen1b, akr + poo22, yy - 11, sokurp + poo22, yy - 11)
                            Else
                                g3.DrawLine(pen1b, akr + poo22, yy - 11, taka + poo22, yy - 11)
                            End If
                        End If


                        For j = 0 To q.Length - 1
                            If q.Substring(j, 1) >= "a" And q.Substring(j, 1) <= "z" Then
                                g3.DrawString(q.Substring(j, 1), fntcc, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 12 - 5 + 2)

                            ElseIf q.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 12 + 2)
                            Else
                                ' Denominator digits here always sit at yy + 11; there is no
                                ' lowered mode, and ß or á are drawn as plain characters.
                                g3.DrawString(q.Substring(j, 1), fnt, Brushes.Black, xx + poo1 + 5 + (15 * j), 23 + yy - 12)
                            End If
                        Next

                        ny = (q.ToString.Length * 13) + 5
                        g3.DrawLine(pen1b, xx + poo1 + 5, 25 + yy - 12, xx + poo1 + ny + 13, 25 + yy - 12)
                        poo1 = poo1 + ny + 7 + 5
                        poo2 = poo2 + q.ToString.Length + 1
                    Else
                        poo22 = (p.ToString.Length - q.ToString.Length) * 7
                        sokukaijo = xx + poo1 + 5

                        ks = 0
                        akr = 0
                        taka = 0
                        oks = 0
                        sokurp = 0

                        For j = 0 To p.Length - 1
                            If p.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fnt, Brushes.Black, sokukaijo, yy - 12)
                                akr = sokukaijo + 15 + 5
                                sokukaijo = sokukaijo + 15 + 2
                                ks = 6
                                oks = 2
                            ElseIf p.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fnt, Brushes.Black, sokukaijo, yy - 14)
                                g3.DrawString("-", fnt, Brushes.Black, sokukaijo, yy - 4)
                                sokukaijo = sokukaijo + 14
                            ElseIf p.Substring(j, 1) = "^" Then
                                '２乗
                                g3.DrawString("2", fntt, Brushes.Black, sokukaijo + 4, yy - 12)
                                sokukaijo = sokukaijo + 10
                            Else
                                If p.Substring(j, 1) >= "a" And p.Substring(j, 1) <= "z" Then
                                    ' Letters in the longer-numerator branch sit at yy - 15 here,
                                    ' 2 px lower than gyou2's yy - 17.
                                    g3.DrawString(p.Substring(j, 1), fntcc, Brushes.Black, sokukaijo, yy - 12 - 5 + 2)

                                Else
                                    g3.DrawString(p.Substring(j, 1), fnt, Brushes.Black, sokukaijo, yy - 12)
                                End If
                                sokukaijo = sokukaijo + 14
                            End If

                            'ルート有りのみ
                            If ks = 6 Then
                                If p.Substring(j, 1) = "+" Or p.Substring(j, 1) = "-" Then
                                    sokurp = sokukaijo + 5 - 14
                                End If
                            End If
                        Next

                        If ks = 6 Then
                            taka = sokukaijo + 5
                            If taka > sokurp And sokurp > 0 Then
                                g3.DrawLine(pen1b, akr, yy - 11, sokurp, yy - 11)
                            Else
                                g3.DrawLine(pen1b, akr, yy - 11, taka, yy - 11)
                            End If
                        End If

                        For j = 0 To q.Length - 1
                            If q.Substring(j, 1) >= "a" And q.Substring(j, 1) <= "z" Then
                                g3.DrawString(q.Substring(j, 1), fntcc, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 12 - 5 + 2)

                            ElseIf q.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fntt, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(q.Substring(j, 1), fnt, Brushes.Black, xx + poo1 + 5 + poo22 + oks + (15 * j), 23 + yy - 12)
                            End If
                        Next

                        ny = (p.ToString.Length * 14) + 5
                        g3.DrawLine(pen1b, xx + poo1 + 5, 25 + yy - 12, xx + poo1 + ny + 7 + ks, 25 + yy - 12)
                        poo1 = poo1 + ny + 7 + 5 + ks - 5
                        poo2 = poo2 + p.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fnt, Brushes.Black, xx + poo1, yy)
                If (Microsoft.VisualBasic.Left(st, 1)).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    poo1 = poo1 + 14
                    poo2 = poo2 + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        poo1 = poo1 + 12
                    Else
                        poo1 = poo1 + 28
                    End If
                    poo2 = poo2 + 2
                End If
            End If

            If poo2 >= su * 2 Or poo1 > 27 * su Then
                If Microsoft.VisualBasic.Mid(st, 2, 1) = "。" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "，" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "," Or Microsoft.VisualBasic.Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Microsoft.VisualBasic.Mid(st, 2, 1), fnt, Brushes.Black, xx + poo1, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                oks = poo1
                poo2 = 0
                yy = yy + haba
                poo1 = 0
            End If

            ' As in gyou2, each pass drops exactly one character after any payload has been
            ' trimmed.
            st = st.Remove(0, 1)
        Next
        gu.Dispose()
        imgu.Dispose()

    End Sub

    ''' <summary>
    ''' Called at the start of every Monq so that each problem starts with blank previews and empty
    ''' text, answer and position fields.
    ''' </summary>
    Public Sub syoki()
        ' Clearing uses the PictureBox sizes, so only the area matching each box is whitened;
        ' parts of img and img3 beyond it keep earlier drawing.
        g.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)
        PictureBox1.Image = img
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        ' monst(5) and higher are not cleared here; every generator sets monst(5) itself.
        For i = 1 To 4
            monst(i) = ""
        Next

        ' mkota 1 to 8 are blanked so that a kind filling fewer fields leaves no text from the
        ' previous problem; only Monq15 fills mkota(6).
        For i = 1 To 8
            mkota(i) = ""
        Next

        ' itist is reset so that any position a generator does not set is copied into moniti as 0.
        For i = 1 To 14
            itist(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Laps problem. B walks at dx in both runs. In the same direction A gains one lap x in t2
    ''' minutes: t2*y - t2*dx = x. In opposite directions they meet after t1 minutes: t1*y + t1*dx =
    ''' x. Together these give y = dx*(t1+t2)/(t2-t1).
    ''' </summary>
    Sub Monq11()
        syoki()
        monnum = 1
        Dim j As Integer
        Dim t1 As Integer
        Dim t2 As Integer
        Dim dx1 As Integer
        Dim dx2 As Integer
        Dim dy As Integer
        Dim dx As Integer
        Dim x As Integer
        Dim resu1 As Integer
        Dim resu2 As Integer
        Dim keisoku As Integer
        Dim WK2 As String

        Dim hani As Integer

        Do
            ' t1 is 3 or 4, and t2 is 1 to 4 more, so t2 - t1 is never zero.
            t1 = rnd.Next(3, 5)

            t2 = t1 + rnd.Next(1, 5)

            ' dx, the speed of B, is 100, 120 or 150 m/min, chosen by hani.
            hani = rnd.Next(0, 3)
            Select Case hani
                Case 0
                    dx = 100
                Case 1
                    dx = 120
                Case 2
                    dx = 150
            End Select


            ' Redraws until A's speed is a whole number strictly between 150 and 400. Only seven
            ' (t1, t2, dx) combinations pass. For example t1 = 3, t2 = 7, dx = 100 gives y =
            ' 1000/4 = 250.
            resu1 = ((((t2 + t1) * dx) Mod (t2 - t1)))
            ' resu2 is Integer, so the Double quotient is rounded on assignment; resu1 is what
            ' rejects quotients that are not whole.
            resu2 = (((dx * (t2 + t1)) / (t2 - t1)))

        Loop While resu1 <> 0 Or resu2 <= 150 Or resu2 >= 400

        ' keisoku holds A's speed for the answer text.
        keisoku = resu2
        ' The lap length is t1*(dx + y). With the numbers above, 3*(100 + 250) = 1050 m.
        j = dx * t1 + resu2 * t1

        ' Units are wrapped in @ markers, so gyou2 draws m in the upright font as a 16 px payload
        ' instead of an italic letter.
        mkota(3) = "距離 " & j.ToString & "@m@"
        mkota(4) = "速さ 分速" & keisoku.ToString & "@m@"

        ' Checks with the same example: 7*250 - 1050 = 700 = dx*t2, and 1050 = 300 + 3*250.
        mkota(1) = t2.ToString & "y-x=" & (dx * t2).ToString
        mkota(2) = "x=" & (dx * t1).ToString & "+" & t1.ToString & "y"

        ' x and y appear bare in the statement, so gyou2 draws them in the italic letter font,
        ' while units stay upright inside @ markers.
        WK2 = "　ある公園の右回りも左回りも可能なランニングと散歩ができる周回コースで，午前中同じ地点からＡ君は右回りに進み，Ｂ君も右回りに分速" & dx.ToString & "@m@で進んだ。Ａ君が1周した後走り始めてから" & t2.ToString & "分後Ｂ君はＡ君に追いついた。午後はＡ君は同じ速さで左回り進み，Ｂ君はそのまま右回りに分速" & dx.ToString & "@m@で進み，同じ地点から進み始めてから" & t1.ToString & "分後に二人は出会った。このとき，周回コースの1周の距離をx@m@，Ａ君の速さを分速y@m@として方程式をつくり，コースの１周の距離とＡ君の速さをそれぞれ求めなさい。"

        monst(1) = WK2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        ' itist(1) = 0 puts the statement at the top of the preview, with its number drawn at y =
        ' 13.
        itist(1) = 0

        ' itist(4) differs by kind (240 here, 260, 460 or 280 elsewhere) and is only copied into
        ' moniti by this form.
        itist(4) = 240

    End Sub

    ''' <summary>
    ''' Walk-then-run problem solved for the two times. Walking speed dx is 60 to 90 m/min, running
    ''' speed dy is 110 to 190 m/min, both in steps of 10.
    ''' </summary>
    Sub Monq12()
        syoki()
        monnum = 2
        Dim dx As Integer
        Dim dy As Integer
        Dim resu As Integer
        Dim budy As Integer
        Dim juunxw As Integer
        Dim komxw As Integer
        Dim keisan As Integer
        Dim WK1 As String
        Dim WK2 As String

        ' dx is 60 to 90 and dy is 110 to 190, so dy - dx lies between 20 and 130 and is never
        ' zero for the Mod below.
        dx = rnd.Next(6, 10) * 10
        dy = rnd.Next(11, 20) * 10

        WK1 = ""
        ' resu leaves the inner loop at 12 or more, so the outer test resu <= 5 does not repeat
        ' the loop.
        Do
            resu = 12
            ' Counts the total minutes up from 13 until both dx*resu and dy*resu are multiples of
            ' dy - dx. Past 60 it draws new speeds and starts over. Example: dx = 60, dy = 110
            ' gives resu = 15.
            Do
                resu = resu + 1

                juunxw = ((dx * resu) Mod (dy - dx))
                komxw = (((dy * resu) Mod (dy - dx)))

                If resu > 60 Then
                    dx = rnd.Next(6, 10) * 10
                    dy = rnd.Next(11, 20) * 10
                    resu = 12
                End If
            Loop While juunxw <> 0 Or komxw <> 0

        Loop While resu <= 5

        ' Walking time is 3 to resu - 2, so running time is at least 2 minutes. resu is at least
        ' 13 here, so the range is never empty.
        budy = rnd.Next(3, resu - 1)
        ' juunxw is reused: first as a remainder in the search, here as the running minutes.
        juunxw = resu - budy

        keisan = (dx * budy + dy * juunxw)
        WK1 = ""

        ' Exactly 1000 stays in metres. Larger distances are shown in km, e.g. 60*5 + 110*10 =
        ' 1400 becomes "1.4@km@".
        If keisan > 1000 Then
            ' keisan / 1000 is Double division, so 1400 gives "1.4"; the km unit is wrapped in @
            ' for gyou2, while the metres branch appends a bare m, which gyou2 draws as an italic
            ' letter.
            WK1 = (keisan / 1000).ToString & "@km@"
        Else
            WK1 = keisan.ToString & "m"
        End If


        ' The answers are the two times, with walking minutes first.
        mkota(3) = "歩いた時間 " & budy.ToString & "分"
        mkota(4) = "走った時間 " & juunxw.ToString & "分"

        ' Example: "x+y=15" and "60x+110y=1400", with answers 5 and 10 minutes.
        mkota(1) = "x+y=" & (resu).ToString
        ' The distance equation uses the speeds as coefficients and keisan as the total.
        mkota(2) = dx.ToString & "x+" & (dy).ToString & "y=" & keisan.ToString

        WK2 = "　Ａさんは，家から" & WK1 & "離れた友達の家まで行くのに，はじめは分速" & dx.ToString & "@m@で歩き，途中から分速" & dy.ToString & "@m@で走ったところ" & resu.ToString & "分かかった。歩いた道のりの時間をx分，走った道のりの時間をy分としたときの連立方程式をつくり，xとyの値を求めなさい。"

        monst(1) = WK2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0

        itist(4) = 260

    End Sub

    ''' <summary>
    ''' The same numbers as Monq12, but the unknowns are the two distances, so the time equation
    ''' uses fractions: "#x/60#+#y/110#=15" with answers 300 m and 1100 m.
    ''' </summary>
    Sub Monq13()
        syoki()
        monnum = 3
        Dim dx As Integer
        Dim dy As Integer
        Dim resu As Integer
        Dim budy As Integer
        Dim juunxw As Integer
        Dim komxw As Integer
        Dim keisan As Integer
        Dim WK1 As String
        Dim WK2 As String

        dx = rnd.Next(6, 10) * 10
        dy = rnd.Next(11, 20) * 10

        WK1 = ""
        Do
            resu = 12
            ' Same speed and total-time search as Monq12, so dy - dx is never zero here either.
            Do
                resu = resu + 1

                juunxw = ((dx * resu) Mod (dy - dx))
                komxw = (((dy * resu) Mod (dy - dx)))

                If resu > 60 Then
                    dx = rnd.Next(6, 10) * 10
                    dy = rnd.Next(11, 20) * 10
                    resu = 12
                End If
            Loop While juunxw <> 0 Or komxw <> 0

        Loop While resu <= 5

        budy = rnd.Next(3, resu - 1)
        juunxw = resu - budy

        keisan = (dx * budy + dy * juunxw)
        WK1 = ""

        If keisan > 1000 Then
            WK1 = (keisan / 1000).ToString & "@km@"
        Else
            WK1 = keisan.ToString & "m"
        End If

        ' The answers are distances: budy*dx metres walked and juunxw*dy metres run.
        mkota(3) = "歩いた道" & (budy * dx).ToString & "@m@"
        mkota(4) = "走った道" & (juunxw * dy).ToString & "@m@"

        ' The distance equation totals keisan; the time equation uses gyou2's #p/q# fraction
        ' markup with the speeds as denominators.
        mkota(1) = "x+y=" & (keisan).ToString
        mkota(2) = "#x/" & dx.ToString & "#+#y/" & dy.ToString & "#=" & resu.ToString

        WK2 = "　Ａさんは，家から" & WK1 & "離れた友達の家まで行くのに，はじめは分速" & dx.ToString & "@m@で歩き，途中から分速" & dy.ToString & "@m@で走ったところ" & resu.ToString & "分かかった。歩いた道のりをx@m@，走った道のりをy@m@としたときの連立方程式をつくり，xとyの値を求めなさい。"

        monst(1) = WK2
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0

        itist(4) = 260

    End Sub

    ''' <summary>
    ''' Newspaper survey. Last year 1/dy of x boys and 1/hy of y girls read one. This year the
    ''' counts rise by 10% and 5% and both fractions double.
    ''' </summary>
    Sub Monq14()
        syoki()
        monnum = 4

        Dim moji1, moji2, moji3, moji4 As String
        Dim d2xheiji, h2xheiji As Integer
        Dim dx, hx As Integer
        Dim resu As Integer
        Dim dy As Integer
        Dim hy As Integer
        Dim s1d, s1h, s2d, s2h As String
        Dim d2yheiji, h2yheiji As Integer
        Dim d2ymoji, h2ymoji As String

        moji1 = ""
        moji2 = ""
        moji3 = ""
        moji4 = ""


        ' Each boy count divides by its denominator, and moji3 is 2/dy in lowest terms, so every
        ' reader count stays whole.
        Select Case rnd.Next(0, 6)
            Case 0
                dx = 150
                dy = 5
                moji1 = "５分の１"
                moji3 = "５分の２"
            Case 1
                dx = 160
                dy = 8
                moji1 = "８分の１"
                moji3 = "４分の１"
            Case 2
                dx = 180
                dy = 6
                moji1 = "６分の１"
                moji3 = "３分の１"
            Case 3
                dx = 200
                dy = 5
                moji1 = "５分の１"
                moji3 = "５分の２"
            Case 4
                dx = 210
                dy = 7
                moji1 = "７分の１"
                moji3 = "７分の２"
            Case 5
                dx = 240
                dy = 8
                moji1 = "８分の１"
                moji3 = "４分の１"
        End Select

        ' The table keeps dx*1.1 whole (150 → 165, 240 → 264); assigning to Integer only rounds
        ' away floating error.
        d2xheiji = dx * 1.1

        ' Girls use a different denominator from boys. hx*1.05 is also whole for every row (140 →
        ' 147, 180 → 189).
        Do
            Select Case rnd.Next(0, 5)
                Case 0
                    hx = 140
                    hy = 7
                    moji2 = "７分の１"
                    moji4 = "７分の２"
                Case 1
                    hx = 160
                    hy = 8
                    moji2 = "８分の１"
                    moji4 = "４分の１"
                Case 2
                    hx = 180
                    hy = 3
                    moji2 = "３分の１"
                    moji4 = "３分の２"
                Case 3
                    hx = 200
                    hy = 5
                    moji2 = "５分の１"
                    moji4 = "５分の２"
                Case 4
                    hx = 240
                    hy = 6
                    moji2 = "６分の１"
                    moji4 = "３分の１"
            End Select
        Loop While dy = hy

        h2xheiji = hx * 1.05

        ' Example: dx = 150, dy = 5, hx = 140, hy = 7 gives 30 + 20 = 50 readers last year.
        resu = CInt(dx / dy + hx / hy)

        mkota(3) = "男子" & dx.ToString & "人"
        mkota(4) = "女子" & hx.ToString & "人"

        ' Example: dx = 150, dy = 5, hx = 140, hy = 7 gives "#1/5#x+#1/7#y=50".
        mkota(1) = "#1/" & dy.ToString & "#x+#1/" & hy.ToString & "#y=" & resu.ToString

        ' Writes 2/dy in lowest terms: dy = 8 becomes "#1/4#", dy = 5 stays "#2/5#".
        If dy Mod 2 = 0 Then
            ' dy / 2 is Double division, but dy is even in this branch, so the text is a whole
            ' number such as 4.
            s1d = "#1/" & (dy / 2).ToString & "#"
        Else
            s1d = "#2/" & (dy).ToString & "#"
        End If

        ' The girls' fraction is reduced by the same rule, so hy = 6 gives "#1/3#" and hy = 7
        ' stays "#2/7#".
        If hy Mod 2 = 0 Then
            s1h = "#1/" & (hy / 2).ToString & "#"
        Else
            s1h = "#2/" & (hy).ToString & "#"
        End If

        ' Continuing the example: 165/5*2 + 147/7*2 = 66 + 42 = 108 readers this year.
        mkota(2) = s1d & "×1.1x+" & s1h & "×1.05y=" & CInt(d2xheiji / dy * 2 + h2xheiji / hy * 2).ToString

        ' The right side reads moji4's fraction before the whole problem text replaces it.
        moji4 = "　ある中学校の全校生徒に新聞を読んでいるかアンケートをとったところ，昨年は男子の" & moji1 & "，女子の" & moji2 & "が読んでおり，新聞を読んでいる人数の合計は" & resu.ToString & "人だった。今年は男子の人数が昨年より10％増え新聞を読んでいる割合も" & moji3 & "となった。女子は昨年より人数が5％増え新聞を読んでいる割合も" & moji4 & "となり，新聞を読んでいる人数の合計は" & CInt(d2xheiji / dy * 2 + h2xheiji / hy * 2).ToString & "人となった。昨年度の男子をx人，女子をy人として連立方程式をつくり，それぞれの人数を求めなさい。"

        monst(1) = moji4
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0

        ' This kind stores 460 in itist(4), the largest value among the generators.
        itist(4) = 460

    End Sub

    ''' <summary>
    ''' Staff problem solved for last year's counts. Men rise by x1per% and women fall by y1per%.
    ''' </summary>
    Sub Monq15()
        syoki()
        monnum = 5
        Dim x1, x2, y1, y2 As Integer
        Dim ans1, ans2 As Integer
        Dim x1per, y1per As Integer
        Dim gen1, gen2 As Integer
        Dim ans1k, ans2k As Integer
        Dim jinzou1, jinzou2 As String
        Dim moji4, resu As String

        moji4 = ""

        ' Each percentage is paired with a multiple that makes the change a whole number of people
        ' (4% of a multiple of 25, 5% of a multiple of 20). Staff counts fall between 800 and
        ' 1080.
        Select Case rnd.Next(0, 10)
            Case 0
                x1per = 1
                x1 = 100 * rnd.Next(8, 11)
            Case 1
                x1per = 2
                x1 = 50 * rnd.Next(16, 21)
            Case 2
                x1per = 3
                x1 = 100 * rnd.Next(8, 11)
            Case 3
                x1per = 4
                x1 = 25 * rnd.Next(32, 41)
            Case 4
                x1per = 5
                x1 = 20 * rnd.Next(40, 55)
            Case 5
                x1per = 6
                x1 = 50 * rnd.Next(16, 21)
            Case 6
                x1per = 7
                x1 = 100 * rnd.Next(8, 11)
            Case 7
                x1per = 8
                x1 = 25 * rnd.Next(32, 41)
            Case 8
                x1per = 9
                x1 = 100 * rnd.Next(8, 11)
            Case 9
                x1per = 10
                x1 = 10 * rnd.Next(80, 101)
        End Select


        ' ans1 is this year's number of men, x1 raised by x1per percent; the pairing above makes
        ' it whole, e.g. 4% of 900 is 36.
        ans1 = CInt(x1 * (100 + x1per) / 100)
        ' Redraws the women's row until the two percentages differ.
        Do
            Select Case rnd.Next(0, 10)
                Case 0
                    y1per = 1
                    y1 = 100 * rnd.Next(8, 11)
                Case 1
                    y1per = 2
                    y1 = 50 * rnd.Next(16, 21)
                Case 2
                    y1per = 3
                    y1 = 100 * rnd.Next(8, 11)
                Case 3
                    y1per = 4
                    y1 = 25 * rnd.Next(32, 41)
                Case 4
                    y1per = 5
                    y1 = 20 * rnd.Next(40, 55)
                Case 5
                    y1per = 6
                    y1 = 50 * rnd.Next(16, 21)
                Case 6
                    y1per = 7
                    y1 = 100 * rnd.Next(8, 11)
                Case 7
                    y1per = 8
                    y1 = 25 * rnd.Next(32, 41)
                Case 8
                    y1per = 9
                    y1 = 100 * rnd.Next(8, 11)
                Case 9
                    y1per = 10
                    y1 = 10 * rnd.Next(80, 101)
            End Select

            ' ans2 is this year's number of women, y1 lowered by y1per percent, also whole by the
            ' same pairing.
            ans2 = CInt((100 - y1per) * y1 / 100)
        Loop While x1per = y1per
        ' gen1 is last year's total and gen2 this year's; their difference signs the sentence
        ' ending and the right side of mkota(2).
        gen1 = (x1 + y1)
        gen2 = (ans1 + ans2)

        resu = ""
        ' The ending states no change, an increase or a decrease, always with a positive count in
        ' the text.
        If gen2 - gen1 = 0 Then
            resu = "人数の増減はありませんでした。"
        ElseIf gen2 - gen1 > 0 Then
            resu = (gen2 - gen1).ToString & "人増加しました。"
        Else
            resu = (gen1 - gen2).ToString & "人減少しました。"
        End If

        mkota(3) = "昨年度男子 " & x1.ToString & "人"
        mkota(4) = "女子 " & y1.ToString & "人"

        'でる
        mkota(1) = "x+y=" & gen1.ToString

        ' Example: x1 = 900 at 3% and y1 = 850 at 8% give 927 + 782 = 1709 against 1750, so
        ' "0.03x-0.08y=-41".
        mkota(2) = (x1per / 100).ToString & "x-" & (y1per / 100).ToString & "y=" & (gen2 - gen1).ToString

        ' An alternative equation for this year's total, "1.03x+0.92y=1709", stored with a
        ' position in itist(6) 100 below itist(4).
        mkota(6) = ((100 + x1per) / 100).ToString & "x+" & ((100 - y1per) / 100).ToString & "y=" & (gen2).ToString

        ' resu supplies the sentence ending, so the question follows it directly in the same
        ' string.
        moji4 = "　ある会社の昨年の社員数は" & gen1.ToString & "人だった。今年は昨年より男子社員が" & x1per.ToString & "％増加し，女子社員が" & y1per.ToString & "％減少し，全部で" & resu & "昨年度の男子社員の人数をx人，女子社員の人数をy人として連立方程式をつくり，それぞれの人数を求めなさい。"

        monst(1) = moji4
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0

        itist(4) = 260
        itist(6) = itist(4) + 100

    End Sub

    ''' <summary>
    ''' The same draw as Monq15, but the unknowns are this year's counts. Dividing by the rates
    ''' recovers last year's total, e.g. "#x/1.03#+#y/0.92#=1750".
    ''' </summary>
    Sub Monq16()
        syoki()
        monnum = 6
        Dim x1, x2, y1, y2 As Integer
        Dim ans1, ans2 As Integer
        Dim x1per, y1per As Integer
        Dim gen1, gen2 As Integer
        Dim ans1k, ans2k As Integer
        Dim jinzou1, jinzou2, moji6 As String
        Dim moji4, resu As String

        moji4 = ""

        Select Case rnd.Next(0, 10)
            Case 0
                x1per = 1
                x1 = 100 * rnd.Next(8, 11)
            Case 1
                x1per = 2
                x1 = 50 * rnd.Next(16, 21)
            Case 2
                x1per = 3
                x1 = 100 * rnd.Next(8, 11)
            Case 3
                x1per = 4
                x1 = 25 * rnd.Next(32, 41)
            Case 4
                x1per = 5
                x1 = 20 * rnd.Next(40, 55)
            Case 5
                x1per = 6
                x1 = 50 * rnd.Next(16, 21)
            Case 6
                x1per = 7
                x1 = 100 * rnd.Next(8, 11)
            Case 7
                x1per = 8
                x1 = 25 * rnd.Next(32, 41)
            Case 8
                x1per = 9
                x1 = 100 * rnd.Next(8, 11)
            Case 9
                x1per = 10
                x1 = 10 * rnd.Next(80, 101)
        End Select


        ans1 = CInt(x1 * (100 + x1per) / 100)
        Do
            Select Case rnd.Next(0, 10)
                Case 0
                    y1per = 1
                    y1 = 100 * rnd.Next(8, 11)
                Case 1
                    y1per = 2
                    y1 = 50 * rnd.Next(16, 21)
                Case 2
                    y1per = 3
                    y1 = 100 * rnd.Next(8, 11)
                Case 3
                    y1per = 4
                    y1 = 25 * rnd.Next(32, 41)
                Case 4
                    y1per = 5
                    y1 = 20 * rnd.Next(40, 55)
                Case 5
                    y1per = 6
                    y1 = 50 * rnd.Next(16, 21)
                Case 6
                    y1per = 7
                    y1 = 100 * rnd.Next(8, 11)
                Case 7
                    y1per = 8
                    y1 = 25 * rnd.Next(32, 41)
                Case 8
                    y1per = 9
                    y1 = 100 * rnd.Next(8, 11)
                Case 9
                    y1per = 10
                    y1 = 10 * rnd.Next(80, 101)
            End Select

            ans2 = CInt((100 - y1per) * y1 / 100)
        Loop While x1per = y1per
        gen1 = (x1 + y1)
        gen2 = (ans1 + ans2)

        resu = ""
        If gen2 - gen1 = 0 Then
            resu = "人数の増減はありませんでした。"
        ElseIf gen2 - gen1 > 0 Then
            resu = (gen2 - gen1).ToString & "人増加しました。"
        Else
            resu = (gen1 - gen2).ToString & "人減少しました。"
        End If

        ' The answers here are this year's counts ans1 and ans2, not last year's as in Monq15.
        mkota(3) = "今年度男子 " & ans1.ToString & "人"
        mkota(4) = "女子 " & ans2.ToString & "人"

        'でる
        mkota(1) = "x+y=" & gen2.ToString

        ' The rates come from Double ToString, so a 10% rise prints as 1.1 and a 3% fall as 0.97
        ' in the fraction denominators.
        mkota(2) = "#x/" & ((100 + x1per) / 100).ToString & "#+#y/" & ((100 - y1per) / 100).ToString & "#=" & (gen1).ToString

        moji4 = "　ある会社の昨年の社員数は" & gen1.ToString & "人だった。今年は昨年より男子社員が" & x1per.ToString & "％増加し，女子社員が" & y1per.ToString & "％減少し，全部で" & resu & "今年度の男子社員の人数をx人，女子社員の人数をy人として連立方程式をつくり，それぞれの人数を求めなさい。"

        monst(1) = moji4
        monst(2) = "連立方程式"
        monst(3) = " "
        monst(4) = " "
        monst(5) = " "

        itist(1) = 0

        ' Only itist(4) is set among the layout positions, to 280 for this kind.
        itist(4) = 280

    End Sub


    ''' <summary>
    ''' Builds a set of six problems of one kind into mondai, monkotas and moniti. The preview then
    ''' shows the last one generated, which is still in monst.
    ''' </summary>
    Sub mon1()
        monnum = 1
        ' Clears the first 600 px of img and 300 px of img3 before the set is built; the img area
        ' is cleared again before the final draw.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3


        Const MON_MAX As Integer = 6
        Dim rmon As Integer
        Dim mes As String
        Dim WK55 As String
        Dim WK1 As String
        Dim WK2 As String
        Dim ck1 As Boolean

        ' Only monkotas 1 to 6 are blanked here; every field of each problem is overwritten in the
        ' loop below.
        For i = 1 To MON_MAX
            monkotas(i) = ""
        Next

        For i = 1 To 14
            moniti(i) = itist(i)
        Next

        rmon = 0

        ' rmon always equals i and numbers the problem within the set, choosing its slots in the
        ' tables.
        For i = 1 To MON_MAX
            rmon = rmon + 1

            ' A new problem is retried while its text matches any of mondai(1) to mondai(5),
            ' including slots still holding the previous set.
            Do
                WK55 = ""
                WK2 = ""
                WK1 = ""

                ck1 = False


                ' Each call starts with syoki, so monst, mkota and itist hold only this problem's
                ' values when they are copied below.
                Monq11()

                WK1 = monst(1)

                For j = 1 To MON_MAX - 1
                    If WK1 = mondai(j) Then
                        ck1 = True
                    End If
                Next

            Loop While ck1 = True

            ' Every problem in the set copies all eight text fields and fourteen itist values, so
            ' unused fields are copied as well.
            mondai(rmon) = monst(1)
            mondai(rmon + 10) = monst(2)
            mondai(rmon + 20) = monst(3)
            mondai(rmon + 30) = monst(4)
            mondai(rmon + 40) = monst(5)
            mondai(rmon + 50) = monst(6)
            mondai(rmon + 60) = monst(7)
            mondai(rmon + 70) = monst(8)

            monkotas(rmon) = mkota(1)
            monkotas(rmon + 10) = mkota(2)
            monkotas(rmon + 20) = mkota(3)
            monkotas(rmon + 30) = mkota(4)
            monkotas(rmon + 40) = mkota(5)
            monkotas(rmon + 50) = mkota(6)
            monkotas(rmon + 60) = mkota(7)
            monkotas(rmon + 70) = mkota(8)

            moniti(rmon) = itist(1)
            moniti(rmon + 10) = itist(2)
            moniti(rmon + 20) = itist(3)
            moniti(rmon + 30) = itist(4)
            moniti(rmon + 40) = itist(5)
            moniti(rmon + 50) = itist(6)
            moniti(rmon + 60) = itist(7)
            moniti(rmon + 70) = itist(8)
            moniti(rmon + 80) = itist(9)
            moniti(rmon + 90) = itist(10)
            moniti(rmon + 100) = itist(11)
            moniti(rmon + 110) = itist(12)
            moniti(rmon + 120) = itist(13)
            moniti(rmon + 130) = itist(14)

        Next


        g.FillRectangle(Brushes.White, 0, 0, 600, 600)

        ' +13 lines the number up with gyou2's first line, which is drawn 12 px below itist(1).
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)
        ' The statement starts at x = 20, leaving room for the two-character number drawn at x =
        ' 0.
        gyou2(20, itist(1), monst(1), 20)

        PictureBox1.Image = img

    End Sub


    ''' <summary>
    ''' Builds a set of walk-then-run problems from Monq12, the same way as mon1, and previews the
    ''' last one numbered ２.
    ''' </summary>
    Sub mon2()
        monnum = 2
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3


        Const MON_MAX As Integer = 6
        Dim rmon As Integer
        Dim mes As String
        Dim WK55 As String
        Dim WK1 As String
        Dim WK2 As String
        Dim ck1 As Boolean

        For i = 1 To MON_MAX
            monkotas(i) = ""
        Next

        For i = 1 To 14
            moniti(i) = itist(i)
        Next

        rmon = 0

        For i = 1 To MON_MAX
            rmon = rmon + 1

            Do
                WK55 = ""
                WK2 = ""
                WK1 = ""

                ck1 = False


                Monq12()

                WK1 = monst(1)

                For j = 1 To MON_MAX - 1
                    If WK1 = mondai(j) Then
                        ck1 = True
                    End If
                Next

            Loop While ck1 = True

            mondai(rmon) = monst(1)
            mondai(rmon + 10) = monst(2)
            mondai(rmon + 20) = monst(3)
            mondai(rmon + 30) = monst(4)
            mondai(rmon + 40) = monst(5)
            mondai(rmon + 50) = monst(6)
            mondai(rmon + 60) = monst(7)
            mondai(rmon + 70) = monst(8)

            monkotas(rmon) = mkota(1)
            monkotas(rmon + 10) = mkota(2)
            monkotas(rmon + 20) = mkota(3)
            monkotas(rmon + 30) = mkota(4)
            monkotas(rmon + 40) = mkota(5)
            monkotas(rmon + 50) = mkota(6)
            monkotas(rmon + 60) = mkota(7)
            monkotas(rmon + 70) = mkota(8)

            moniti(rmon) = itist(1)
            moniti(rmon + 10) = itist(2)
            moniti(rmon + 20) = itist(3)
            moniti(rmon + 30) = itist(4)
            moniti(rmon + 40) = itist(5)
            moniti(rmon + 50) = itist(6)
            moniti(rmon + 60) = itist(7)
            moniti(rmon + 70) = itist(8)
            moniti(rmon + 80) = itist(9)
            moniti(rmon + 90) = itist(10)
            moniti(rmon + 100) = itist(11)
            moniti(rmon + 110) = itist(12)
            moniti(rmon + 120) = itist(13)
            moniti(rmon + 130) = itist(14)

        Next


        g.FillRectangle(Brushes.White, 0, 0, 600, 600)

        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)

        PictureBox1.Image = img

    End Sub


    ''' <summary>
    ''' Builds a set of Monq13 problems, with distances as unknowns, and previews the last one
    ''' numbered ３.
    ''' </summary>
    Sub mon3()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3


        Const MON_MAX As Integer = 6
        Dim rmon As Integer
        Dim mes As String
        Dim WK55 As String
        Dim WK1 As String
        Dim WK2 As String
        Dim ck1 As Boolean

        For i = 1 To MON_MAX
            monkotas(i) = ""
        Next

        For i = 1 To 14
            moniti(i) = itist(i)
        Next

        rmon = 0

        For i = 1 To MON_MAX
            rmon = rmon + 1

            Do
                WK55 = ""
                WK2 = ""
                WK1 = ""

                ck1 = False


                Monq13()

                WK1 = monst(1)

                For j = 1 To MON_MAX - 1
                    If WK1 = mondai(j) Then
                        ck1 = True
                    End If
                Next

            Loop While ck1 = True

            mondai(rmon) = monst(1)
            mondai(rmon + 10) = monst(2)
            mondai(rmon + 20) = monst(3)
            mondai(rmon + 30) = monst(4)
            mondai(rmon + 40) = monst(5)
            mondai(rmon + 50) = monst(6)
            mondai(rmon + 60) = monst(7)
            mondai(rmon + 70) = monst(8)

            monkotas(rmon) = mkota(1)
            monkotas(rmon + 10) = mkota(2)
            monkotas(rmon + 20) = mkota(3)
            monkotas(rmon + 30) = mkota(4)
            monkotas(rmon + 40) = mkota(5)
            monkotas(rmon + 50) = mkota(6)
            monkotas(rmon + 60) = mkota(7)
            monkotas(rmon + 70) = mkota(8)

            moniti(rmon) = itist(1)
            moniti(rmon + 10) = itist(2)
            moniti(rmon + 20) = itist(3)
            moniti(rmon + 30) = itist(4)
            moniti(rmon + 40) = itist(5)
            moniti(rmon + 50) = itist(6)
            moniti(rmon + 60) = itist(7)
            moniti(rmon + 70) = itist(8)
            moniti(rmon + 80) = itist(9)
            moniti(rmon + 90) = itist(10)
            moniti(rmon + 100) = itist(11)
            moniti(rmon + 110) = itist(12)
            moniti(rmon + 120) = itist(13)
            moniti(rmon + 130) = itist(14)

        Next


        g.FillRectangle(Brushes.White, 0, 0, 600, 600)

        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)

        PictureBox1.Image = img

    End Sub

    ''' <summary>
    ''' Builds a set of Monq14 newspaper-survey problems and previews the last one numbered ４.
    ''' </summary>
    Sub mon4()
        ' The Monq14 call in the loop sets monnum to 4, so Button8 later rebuilds this same kind.
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3


        Const MON_MAX As Integer = 6
        Dim rmon As Integer
        Dim mes As String
        Dim WK55 As String
        Dim WK1 As String
        Dim WK2 As String
        Dim ck1 As Boolean

        For i = 1 To MON_MAX
            monkotas(i) = ""
        Next

        For i = 1 To 14
            moniti(i) = itist(i)
        Next

        rmon = 0

        For i = 1 To MON_MAX
            rmon = rmon + 1

            Do
                WK55 = ""
                WK2 = ""
                WK1 = ""

                ck1 = False


                Monq14()

                WK1 = monst(1)

                For j = 1 To MON_MAX - 1
                    If WK1 = mondai(j) Then
                        ck1 = True
                    End If
                Next

            Loop While ck1 = True

            mondai(rmon) = monst(1)
            mondai(rmon + 10) = monst(2)
            mondai(rmon + 20) = monst(3)
            mondai(rmon + 30) = monst(4)
            mondai(rmon + 40) = monst(5)
            mondai(rmon + 50) = monst(6)
            mondai(rmon + 60) = monst(7)
            mondai(rmon + 70) = monst(8)

            monkotas(rmon) = mkota(1)
            monkotas(rmon + 10) = mkota(2)
            monkotas(rmon + 20) = mkota(3)
            monkotas(rmon + 30) = mkota(4)
            monkotas(rmon + 40) = mkota(5)
            monkotas(rmon + 50) = mkota(6)
            monkotas(rmon + 60) = mkota(7)
            monkotas(rmon + 70) = mkota(8)

            moniti(rmon) = itist(1)
            moniti(rmon + 10) = itist(2)
            moniti(rmon + 20) = itist(3)
            moniti(rmon + 30) = itist(4)
            moniti(rmon + 40) = itist(5)
            moniti(rmon + 50) = itist(6)
            moniti(rmon + 60) = itist(7)
            moniti(rmon + 70) = itist(8)
            moniti(rmon + 80) = itist(9)
            moniti(rmon + 90) = itist(10)
            moniti(rmon + 100) = itist(11)
            moniti(rmon + 110) = itist(12)
            moniti(rmon + 120) = itist(13)
            moniti(rmon + 130) = itist(14)

        Next


        g.FillRectangle(Brushes.White, 0, 0, 600, 600)

        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)

        PictureBox1.Image = img

    End Sub

    ''' <summary>
    ''' Builds a set of Monq15 staff problems, solved for last year's counts, numbered ５.
    ''' </summary>
    Sub mon5()
        ' Monq15 in the loop sets monnum to 5 before the set is finished.
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3


        Const MON_MAX As Integer = 6
        Dim rmon As Integer
        Dim mes As String
        Dim WK55 As String
        Dim WK1 As String
        Dim WK2 As String
        Dim ck1 As Boolean

        For i = 1 To MON_MAX
            monkotas(i) = ""
        Next

        For i = 1 To 14
            moniti(i) = itist(i)
        Next

        rmon = 0

        For i = 1 To MON_MAX
            rmon = rmon + 1

            Do
                WK55 = ""
                WK2 = ""
                WK1 = ""

                ck1 = False


                Monq15()

                WK1 = monst(1)

                For j = 1 To MON_MAX - 1
                    If WK1 = mondai(j) Then
                        ck1 = True
                    End If
                Next

            Loop While ck1 = True

            mondai(rmon) = monst(1)
            mondai(rmon + 10) = monst(2)
            mondai(rmon + 20) = monst(3)
            mondai(rmon + 30) = monst(4)
            mondai(rmon + 40) = monst(5)
            mondai(rmon + 50) = monst(6)
            mondai(rmon + 60) = monst(7)
            mondai(rmon + 70) = monst(8)

            monkotas(rmon) = mkota(1)
            monkotas(rmon + 10) = mkota(2)
            monkotas(rmon + 20) = mkota(3)
            monkotas(rmon + 30) = mkota(4)
            monkotas(rmon + 40) = mkota(5)
            monkotas(rmon + 50) = mkota(6)
            monkotas(rmon + 60) = mkota(7)
            monkotas(rmon + 70) = mkota(8)

            moniti(rmon) = itist(1)
            moniti(rmon + 10) = itist(2)
            moniti(rmon + 20) = itist(3)
            moniti(rmon + 30) = itist(4)
            moniti(rmon + 40) = itist(5)
            moniti(rmon + 50) = itist(6)
            moniti(rmon + 60) = itist(7)
            moniti(rmon + 70) = itist(8)
            moniti(rmon + 80) = itist(9)
            moniti(rmon + 90) = itist(10)
            moniti(rmon + 100) = itist(11)
            moniti(rmon + 110) = itist(12)
            moniti(rmon + 120) = itist(13)
            moniti(rmon + 130) = itist(14)

        Next


        g.FillRectangle(Brushes.White, 0, 0, 600, 600)

        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)

        PictureBox1.Image = img

    End Sub


    ''' <summary>
    ''' Builds a set of Monq16 staff problems, solved for this year's counts, numbered ６.
    ''' </summary>
    Sub mon6()
        ' Monq16 in the loop sets monnum to 6 before the set is finished.
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3


        Const MON_MAX As Integer = 6
        Dim rmon As Integer
        Dim mes As String
        Dim WK55 As String
        Dim WK1 As String
        Dim WK2 As String
        Dim ck1 As Boolean

        For i = 1 To MON_MAX
            monkotas(i) = ""
        Next

        For i = 1 To 14
            moniti(i) = itist(i)
        Next

        rmon = 0

        For i = 1 To MON_MAX
            rmon = rmon + 1

            Do
                WK55 = ""
                WK2 = ""
                WK1 = ""

                ck1 = False


                Monq16()

                WK1 = monst(1)

                For j = 1 To MON_MAX - 1
                    If WK1 = mondai(j) Then
                        ck1 = True
                    End If
                Next

            Loop While ck1 = True

            mondai(rmon) = monst(1)
            mondai(rmon + 10) = monst(2)
            mondai(rmon + 20) = monst(3)
            mondai(rmon + 30) = monst(4)
            mondai(rmon + 40) = monst(5)
            mondai(rmon + 50) = monst(6)
            mondai(rmon + 60) = monst(7)
            mondai(rmon + 70) = monst(8)

            monkotas(rmon) = mkota(1)
            monkotas(rmon + 10) = mkota(2)
            monkotas(rmon + 20) = mkota(3)
            monkotas(rmon + 30) = mkota(4)
            monkotas(rmon + 40) = mkota(5)
            monkotas(rmon + 50) = mkota(6)
            monkotas(rmon + 60) = mkota(7)
            monkotas(rmon + 70) = mkota(8)

            moniti(rmon) = itist(1)
            moniti(rmon + 10) = itist(2)
            moniti(rmon + 20) = itist(3)
            moniti(rmon + 30) = itist(4)
            moniti(rmon + 40) = itist(5)
            moniti(rmon + 50) = itist(6)
            moniti(rmon + 60) = itist(7)
            moniti(rmon + 70) = itist(8)
            moniti(rmon + 80) = itist(9)
            moniti(rmon + 90) = itist(10)
            moniti(rmon + 100) = itist(11)
            moniti(rmon + 110) = itist(12)
            moniti(rmon + 120) = itist(13)
            moniti(rmon + 130) = itist(14)

        Next


        g.FillRectangle(Brushes.White, 0, 0, 600, 600)

        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)
        gyou2(20, itist(1), monst(1), 20)

        PictureBox1.Image = img

    End Sub


    ''' <summary>
    ''' Each of Button1 to Button6 builds a fresh set of one kind, replacing the previous set in the
    ''' shared tables.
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
    ''' monnum stays 0 until some problem has been generated.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Rebuilding runs the whole six-problem generation again, replacing the set in mondai,
            ' monkotas and moniti before the companion forms reopen.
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
            ' Closing a default form instance before Show makes VB create a new instance on next
            ' access, so its Load runs again after the set is rebuilt.
            Form52.Close()
            Form52.Show()
            Form53.Close()
            Form53.Show()

        End If
    End Sub


    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click

        ' Only the left 230 px are cleared here, against 300 px in the monN routines.
        g3.FillRectangle(Brushes.White, 0, 0, 230, 600)
        ' Before the first generator run the slot is Nothing; after that, syoki and the generators
        ' keep it a string.
        If monst(2) Is Nothing Then Exit Sub
        ' The heading goes on the top row with su = 18, a shorter line limit of 36 cells or 486 px
        ' than the preview's.
        gyou23(0, 10, monst(2), 18)

        ' syoki empties monst(3) and monst(4) and every Monq sets them to a space, so the
        ' equations and answers are drawn only for a generated problem.
        If monst(3) <> "" Then
            ' The brace starts at y = 60 and is stretched to 150 px, spanning both equation rows
            ' at 60 and 120.
            kakko(7, 73, 150)
            ' Equations are drawn at rows 60 and 120 inside the brace, and the answers below at
            ' 200 and 240.
            gyou23(20, 60, mkota(1), 18)
            gyou23(20, 120, mkota(2), 18)

        End If
        If monst(4) <> "" Then
            gyou23(20, 200, mkota(3), 18)
            gyou23(20, 240, mkota(4), 18)
        End If

        PictureBox3.Image = img3
    End Sub


    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        '何が選択されたか調べる 
        If (result = DialogResult.Yes) Then
            With PictureBox1
                ' Image is Nothing until syoki or a monN routine assigns img, and in that case
                ' nothing is copied.
                If Not (.Image Is Nothing) Then
                    ' Passing True keeps the image on the clipboard after the application exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    Private Sub PictureBox3_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox3.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        '何が選択されたか調べる 
        If (result = DialogResult.Yes) Then
            With PictureBox3
                If Not (.Image Is Nothing) Then
                    ' The copy takes the whole 500×600 img3, including the area Button7 does not
                    ' clear.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Closes the companion forms along with this one.
    ''' </summary>
    Private Sub Form51_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Form52.Close()
        Form53.Close()
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click

        ' Close followed by Show reopens Form55 through its default instance, the same pattern
        ' Button8 uses for Form52 and Form53.
        Form55.Close()
        Form55.Show()
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        ' Form54 is reopened the same way, so each click shows it again.
        Form54.Close()
        Form54.Show()
    End Sub


End Class
