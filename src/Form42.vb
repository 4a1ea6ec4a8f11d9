' Builds a printable worksheet image from problem data copied out of Form41 and shows it in
' PictureBox1. On load, Form42_Load picks the fonts, copies the problem texts and their vertical
' positions, and lays out six problems in a two-column, three-row grid on the large bitmap img. It
' draws each text with gyou2, a character-by-character renderer for a small markup that handles
' fractions, radicals, superscripts and tall brackets, and then shrinks img onto canvas for
' display. Button1 prints the full-size img through a print dialog and a page setup dialog, and
' clicking the picture copies the displayed image to the clipboard. The renderers share the
' form-level Graphics objects, fonts and pens, and the fonttype fields must be assigned in
' Form42_Load before any gyou2 or gyou23 call.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports sh = System.Windows.Forms.SendKeys

Public Class Form42
    ''' <summary>
    ''' Counts the bytes the string takes in Shift_JIS, where a half-width character such as "a"
    ''' takes 1 byte and a full-width one such as "あ" takes 2. The renderers compare this count with
    ''' Length to tell the two widths apart.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, e.g. sRight("abcde", 2) gives "de", and a null stTarget
    ''' throws as soon as Length is read.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            ' A negative iLength makes the start index pass the end of the string, so Substring
            ' throws instead of falling to the Else branch.
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            ' 文字列長さをオーバー場合、全体を返す
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, e.g. sLeft("abcde", 2) gives "ab" and sLeft("abc", 5)
    ''' gives the whole "abc"; a negative iLength reaches Substring and throws.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            ' 文字列長さをオーバー場合、全体を返す
            Return stTarget
        End If
    End Function

    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Display copy of the worksheet. Form42_Load scales img into it by about 0.469 on both axes
    ''' (1300 × 0.469 ≈ 610, 1935 × 0.469 ≈ 908), so the proportions stay the same.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' Full-size worksheet bitmap drawn through g by gyou2, gkakko and Form42_Load. pd_PrintPage
    ''' prints this bitmap rather than canvas, so printouts use the full resolution.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Target bitmap for gyou23 and kakko, which draw on it through g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' The 20-point fonts fnt, fntb, fntcc, fntccb and the small fntt/fnttb are the candidates that
    ''' Form42_Load assigns to the fonttype fields. The 16-point fntgb and fntgeb, together with
    ''' fnttb, are used directly by gyou3.
    ''' </summary>
    Dim fntcm As New System.Drawing.Font("Times New Roman", 23)
    Dim fnts As New System.Drawing.Font("ＭＳ Ｐ明朝", 16)

    Dim fnt As New System.Drawing.Font("ＭＳ 明朝", 20)
    Dim fntn As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New System.Drawing.Font("Times New Roman", 26)
    Dim fntcc As New System.Drawing.Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New System.Drawing.Font("Times New Roman", 22, FontStyle.Italic Or FontStyle.Bold)
    Dim fntgb As New System.Drawing.Font("ＭＳ 明朝", 16, FontStyle.Bold)
    Dim fntgeb As New System.Drawing.Font("Times New Roman", 16, FontStyle.Italic Or FontStyle.Bold)

    Dim fnttb As New System.Drawing.Font("ＭＳ Ｐゴシック", 9, FontStyle.Bold)


    Dim fntg As New System.Drawing.Font("ＭＳ 明朝", 16)
    Dim fntgi As New System.Drawing.Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New System.Drawing.Font("Times New Roman", 16, FontStyle.Italic)
    Dim fntb As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Bold)

    Dim fnt1 As New System.Drawing.Font("ＭＳ Ｐゴシック", 20) 'フォントを新規作成し変数に入れる
    Dim fntt As New System.Drawing.Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New System.Drawing.Font("Times New Roman", 32, FontStyle.Italic)


    ''' <summary>
    ''' pen1b draws every fraction bar, radical overbar, arc and column divider in this form.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1) '色と太さを指定し、BASIC
    Dim pen2b As New Pen(Color.Black, 2) '色と太さを指定し、BASIC
    Dim pen3b As New Pen(Color.Black, 3) '色と太さを指定し、BASIC
    Dim pen4b As New Pen(Color.Black, 4) '色と太さを指定し、BASIC
    Dim hpen As New Pen(Color.Black, 1) '色と太さを指定し、ペンの作成　BASIC
    Dim npen As New Pen(Color.Black, 1) '色と太さを指定し、ペンの作成　BASIC
    Dim pen1r As New Pen(Color.Red, 1) '色と太さを指定し、ペンを作成　BASIC
    Dim rnd As New Random
    ''' <summary>
    ''' Form42_Load fills indices 1 to 100 of these arrays from Form41, and index 0 is never
    ''' written. moniti holds vertical offsets, and mondai holds texts plus the "kakko" flag read at
    ''' i + 40.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    ''' <summary>
    ''' mondai is longer than the others, but Form42_Load copies only indices 1 to 100, so entries
    ''' 101 to 121 stay Nothing.
    ''' </summary>
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' fonttype1 draws the main text, fonttype2 the small superscript digits and fonttype3 the a–z
    ''' letters. They remain Nothing until Form42_Load assigns them, and DrawString throws on a
    ''' Nothing font.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font

    Public za(100) As String


    ''' <summary>
    ''' Runs both dialogs against the same PrintDocument, so the chosen printer and the page
    ''' settings apply to the one print job.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim pd As New Drawing.Printing.PrintDocument
        ' Output comes only from pd_PrintPage, which draws a single page.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        ' プリンターを選択する場合
        Dim pdDlg As New Windows.Forms.PrintDialog
        pdDlg.Document = pd

        Dim psDlg As New Windows.Forms.PageSetupDialog
        psDlg.Document = pd
        ' PageSettings margins are in hundredths of an inch, so 150 sets 1.5 inches on each side.
        ' They are set before the dialog opens so the user starts from these values, and
        ' MarginBounds in pd_PrintPage reflects them.
        psDlg.PageSettings.Margins.Top = 150
        psDlg.PageSettings.Margins.Bottom = 150
        psDlg.PageSettings.Margins.Right = 150
        psDlg.PageSettings.Margins.Left = 150

        ' Printing happens only when both dialogs return OK. Cancelling either one skips pd.Print,
        ' and all three objects are disposed in every case.
        If pdDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If psDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                pd.Print()
            End If
        End If
        psDlg.Dispose()
        pdDlg.Dispose()
        pd.Dispose()
    End Sub

    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
        ' MarginBounds is the page area inside the margins. DrawImage stretches the whole of img
        ' to fill it, so the printed proportions follow that rectangle and not img's 1300x1935.
        Dim rc As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(img, rc) ' Button1_Click の API で選択したプリンターに印字
        ' Setting HasMorePages to False ends the job after this page, so the worksheet always
        ' prints on exactly one sheet.
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Renders "{" in fntc into a white 30x60 tile and draws the tile onto img3 at (xx − 10, yy −
    ''' 13), 30 px wide and bai px tall. For example, bai = 150 stretches the glyph 2.5 times
    ''' vertically. The local img4 and g4 hide the same-named fields, so the field bitmaps are left
    ''' untouched.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img4 As New Bitmap(30, 60)
        Dim g4 As Graphics = Graphics.FromImage(img4)
        g4.FillRectangle(Brushes.White, 0, 0, 30, 60)

        g4.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img4, xx - 10, yy - 13, 30, bai)
        g4.Dispose()
        img4.Dispose()
    End Sub
    ''' <summary>
    ''' Same tile and stretch as kakko, but drawn onto img through g. Form42_Load calls it with bai
    ''' = 150 when mondai(i + 40) is "kakko".
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img4 As New Bitmap(30, 60)
        Dim g4 As Graphics = Graphics.FromImage(img4)
        g4.FillRectangle(Brushes.White, 0, 0, 30, 60)

        g4.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img4, xx - 10, yy - 13, 30, bai)
        g4.Dispose()
        img4.Dispose()
    End Sub


    ''' <summary>
    ''' Draws the markup string st onto img with yy shifted down 12 px, one character per loop pass.
    ''' su2 tracks the pixel offset within the current line and sc the width used, counted in
    ''' half-width units. Lines wrap every 40 px. Markers: Þ/Ý toggle sb; ~ ^ Ò Ó draw small digits;
    ''' Í Ì Ú Ù draw tall brackets; &amp;…&amp; draws a radical; @…@ draws a run; ¢…¢ draws a run
    ''' with an arc; Æ draws a stacked plus and minus; #num/den# draws a fraction.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String,
  ByVal su As Integer)
        ' Scratch tile for the tall bracket glyphs, reused by each bracket marker after it is
        ' refilled with white.
        Dim img4 As New Bitmap(50, 100)
        Dim g4 As Graphics = Graphics.FromImage(img4)

        Dim sb As Boolean
        Dim huyu, i, gyo As Integer
        Dim a, ii, sc, se, su2, kk, ll, mm, nn, v, w, vn, rw, ofs As Integer
        Dim sd, sd2, sp As String

        sb = False
        ' gyo is the line pitch, so each wrap moves yy down 40 px while xx stays fixed.
        gyo = 40
        yy = 12 + yy
        su2 = 0
        sc = 0

        ' The bound st.Length is evaluated once on entry, and every pass removes exactly one
        ' character at the end of the loop. Any branch that consumes more than one character must
        ' therefore append spaces so later passes still find characters to remove.
        For ii = 1 To st.Length
            ' Þ and Ý draw nothing and still use one pass. sb is read only when drawing fraction
            ' denominators, so the flag affects later fractions in the same call.
            If Strings.Left(st, 1) = "Þ" Then
                sb = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                sb = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, ii) < "{" Then
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + su2, yy - 6 + 2)
                ' m and w advance 22 px because they are wider; other letters advance 15 px.
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    su2 += 22
                Else
                    su2 += 15
                End If
                sc += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + su2 + 3, yy)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' The bracket is drawn into the white 50x100 tile and then drawn at 50x200, so it
                ' comes out twice as tall and starting 12 px above the line. This lets it reach
                ' past a fraction's denominator, which sits 23 px below.
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img4, xx + su2 + 5, yy - 12, 50, 200)
                su2 += 11
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img4, xx + su2 + 3, yy - 12, 50, 200)
                su2 += 14 - 5 + 3
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img4, xx + su2 + 5, yy - 12, 50, 200)
                su2 += 11
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img4, xx + su2 + 3, yy - 12, 50, 200)
                su2 += 14 - 5 + 3
                sc += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("&")
                sd = Strings.Left(st, huyu)
                sp = ""
                ' The sd.Length + 2 appended spaces keep st long enough for the fixed number of
                ' passes. The passes that would have read the consumed characters instead draw
                ' these spaces at the end, each advancing 14 px and adding 1 to sc.
                For kk = 1 To sd.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, huyu) + sp
                ' The √ goes at +3 and the radicand at +22. After su2 grows by 16 px per character
                ' plus 24, the overbar covers the last 16 × len px. For "2", su2 grows by 40 and
                ' the bar is 16 px long, 1 px below yy.
                g.DrawString("√", fonttype1, Brushes.Black, xx + su2 + 3, yy)
                g.DrawString(sd, fonttype1, Brushes.Black, xx + su2 + 3 + 19, yy)
                su2 += (sd.Length * 16) + 24
                sc += sd.Length + 1

                g.DrawLine(pen1b, xx + su2 - sd.Length * 16, yy + 1, xx + su2, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("@")
                sd = Strings.Left(st, huyu)
                sp = ""
                For kk = 1 To sd.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, huyu) + sp
                g.DrawString(sd, fonttype1, Brushes.Black, xx + su2 + 3, yy)
                su2 += sd.Length * 16
                sc += sd.Length

            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("¢")
                sd = Strings.Left(st, huyu)
                sp = ""
                For kk = 1 To sd.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, huyu) + sp
                g.DrawString(sd, fonttype1, Brushes.Black, xx + su2 + 3, yy)
                su2 += sd.Length * 16
                sc += sd.Length
                g.DrawArc(pen1b, xx + su2 - sd.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, xx + su2 + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + su2 + 3, yy + 8)
                su2 += 17
                sc += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 3, yy)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 3, yy - 12)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + su2 + 3, yy - 12)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "  '#1/3√4x7#
                huyu = st.IndexOf("/")
                sd = Strings.Left(st, huyu)
                ' The long space and full-width space padding serves the same purpose as in the
                ' radical branch: it keeps st long enough for the remaining fixed passes after the
                ' numerator, slash and denominator have been consumed.
                st = st.Remove(0, huyu + 1) + "                   " + "　" + "  " '3√4x7#
                huyu = st.IndexOf("#")
                sd2 = Strings.Left(st, huyu)
                st = st.Remove(0, huyu) + "                    " + "　" + " " '#
                su2 += 2
                ' A numerator of "0" is drawn as a plain 0. A denominator of "1" shows only the
                ' numerator, so "#5/1#" prints as 5 with no bar.
                If sd = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + su2, yy)
                    su2 += 15
                    sc += 1
                ElseIf sd2 = "1" Then
                    g.DrawString(sd, fonttype1, Brushes.Black, xx + su2, yy)
                    su2 = su2 + sd.Length * 15
                    sc = sc + sd.ToString.Length
                ElseIf sd.ToString.Length < sd2.ToString.Length Then
                    i = (sd2.ToString.Length - sd.ToString.Length) * 7
                    ll = xx + su2 + 5
                    rw = 0
                    v = 0
                    mm = 0
                    ofs = 0
                    nn = 0
                    For kk = 0 To sd.Length - 1
                        ' After a √, w marks where the overbar starts, and vn counts the
                        ' characters from the √ to the end of sd. The bar is then 15 × vn − 7 px
                        ' long; for "√3", vn = 2 and the bar is 23 px.
                        If sd.Substring(kk, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, ll + i, yy - 12)
                            v = ll + 15 + 5
                            ll = ll + 15 + 2
                            rw = 6
                            ofs = 2
                            w = ll
                            vn = sd.Length - sd.IndexOf("√")
                        ElseIf sd.Substring(kk, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, ll + i, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, ll + i, yy - 4)
                            ll += 14
                        ElseIf sd.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, ll + i + 4, yy - 12)
                            ll += 10
                        ElseIf sd.Substring(kk, 1) >= "a" And sd.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd.Substring(kk, 1), fonttype3, Brushes.Black, ll + i, yy - 12 - 5 + 2)
                            ll += 14
                        Else
                            g.DrawString(sd.Substring(kk, 1), fonttype1, Brushes.Black, ll + i, yy - 12)
                            ll += 14
                        End If
                        ' rw becomes 6 only once a √ has been seen. After that, nn records a
                        ' position just past each later "+" or "-"; this branch draws its overbar
                        ' from vn instead.
                        If rw = 6 Then
                            If sd.Substring(kk, 1) = "+" Or sd.Substring(kk, 1) = "-" Then
                                nn = ll + 5 - 14
                            End If
                        End If
                    Next
                    If sd.IndexOf("√") >= 0 Then
                        g.DrawLine(pen1b, w + i, yy - 11, w + i + 15 * vn - 7, yy - 11)
                    End If
                    ' Denominator characters step 15 px from the fraction's left edge without the
                    ' numerator's offset i. ß and á draw a √ with a 10 or 25 px overbar and set
                    ' sb, which stays True for the rest of the call and lowers later plain
                    ' characters from yy − 12 to yy − 8.
                    For kk = 0 To sd2.Length - 1
                        If sd2.Substring(kk, 1) >= "a" And sd2.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd2.Substring(kk, 1), fonttype3, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 12 - 5 + 2)
                        ElseIf sd2.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 12 + 2)
                        ElseIf sd2.Substring(kk, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + 15 + 15 * (kk + 1), 25 + yy - 9, xx + su2 + 15 + 15 * (kk + 1) + 10, 25 + yy - 9)
                        ElseIf sd2.Substring(kk, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + 15 + 15 * (kk + 1), 25 + yy - 9, xx + su2 + 15 + 15 * (kk + 1) + 25, 25 + yy - 9)
                        Else
                            If sb = False Then
                                g.DrawString(sd2.Substring(kk, 1), fonttype1, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 12)
                                g.DrawString(sd2.Substring(kk, 1), fonttype1, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 12)
                            Else
                                g.DrawString(sd2.Substring(kk, 1), fonttype1, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' The bar follows the denominator's length. For "12", a = 31, so the bar runs
                    ' from +5 to +44 (39 px), su2 grows by 43 and sc by 3.
                    a = sd2.ToString.Length * 13 + 5
                    g.DrawLine(pen1b, xx + su2 + 5, 25 + yy - 12, xx + su2 + a + 13, 25 + yy - 12)
                    su2 += a + 7 + 5
                    sc += sd2.ToString.Length + 1
                Else
                    ' The numerator is at least as long, so the denominator shifts right by i = 7
                    ' px per extra character. It shifts another 2 px (ofs) when the numerator
                    ' holds a √, because the √ takes extra room.
                    i = (sd.ToString.Length - sd2.ToString.Length) * 7
                    ll = xx + su2 + 5
                    rw = 0
                    v = 0
                    mm = 0
                    ofs = 0
                    nn = 0
                    For kk = 0 To sd.Length - 1
                        ' v is where the overbar starts, 20 px right of the √'s left edge. rw = 6
                        ' also lengthens the fraction bar and su2 by 6 px.
                        If sd.Substring(kk, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, ll, yy - 12)
                            v = ll + 15 + 5
                            ll = ll + 15 + 2
                            rw = 6
                            ofs = 2
                        ElseIf sd.Substring(kk, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, ll, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, ll, yy - 4)
                            ll += 14
                        ElseIf sd.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, ll + 4, yy - 12)
                            ll += 10
                        ElseIf sd.Substring(kk, 1) >= "a" And sd.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd.Substring(kk, 1), fonttype3, Brushes.Black, ll, yy - 12 - 5)
                            ll += 14
                        Else
                            g.DrawString(sd.Substring(kk, 1), fonttype1, Brushes.Black, ll, yy - 12)
                            ll += 14
                        End If
                        If rw = 6 Then
                            If sd.Substring(kk, 1) = "+" Or sd.Substring(kk, 1) = "-" Then
                                nn = ll + 5 - 14
                            End If
                        End If
                    Next
                    ' The overbar stops at the first sign after the radicand if there is one. For
                    ' "√3+1" starting at L, v = L + 20, the "+" sets nn = L + 36 and mm = L + 64,
                    ' so the bar covers only the "3".
                    If rw = 6 Then
                        mm = ll + 5
                        If mm > nn And nn > 0 Then
                            g.DrawLine(pen1b, v, yy - 11, nn, yy - 11)
                        Else
                            g.DrawLine(pen1b, v, yy - 11, mm, yy - 11)
                        End If
                    End If
                    For kk = 0 To sd2.Length - 1
                        If sd2.Substring(kk, 1) >= "a" And sd2.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd2.Substring(kk, 1), fonttype3, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 12 - 5 + 2)
                        ElseIf sd2.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 12 + 2)
                        ElseIf sd2.Substring(kk, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + 15 + i + ofs + 15 * (kk + 1), 25 + yy - 9, xx + su2 + 15 + i + ofs + 15 * (kk + 1) + 10, 25 + yy - 9)
                        ElseIf sd2.Substring(kk, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + 15 + i + ofs + 15 * (kk + 1), 25 + yy - 9, xx + su2 + 15 + i + ofs + 15 * (kk + 1) + 25, 25 + yy - 9)
                        Else
                            If sb = False Then
                                g.DrawString(sd2.Substring(kk, 1), fonttype1, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 12)
                            Else
                                g.DrawString(sd2.Substring(kk, 1), fonttype1, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' Bar and advance follow the numerator. For "#12/3#", a = 33, the bar runs
                    ' from +5 to +40 (35 px), su2 grows by 40 and sc by 3.
                    a = sd.ToString.Length * 14 + 5
                    g.DrawLine(pen1b, xx + su2 + 5, 25 + yy - 12, xx + su2 + a + 7 + rw, 25 + yy - 12)
                    su2 += a + 7 + 5 + rw - 5
                    sc = sc + sd.ToString.Length + 1
                End If
            Else
                ' Any other character is drawn in fonttype1 and classified by LenB. A single-byte
                ' character advances 14 px and counts 1; a double-byte one advances 28 px and
                ' counts 2, except "°", which advances only 12 px.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + su2, yy)

                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    su2 += 14
                    sc += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        su2 += 12
                    Else
                        su2 += 28
                    End If
                    sc += 2
                End If
            End If
            ' Wraps when the count reaches su × 2 or the offset exceeds 27 × su px. With su = 20,
            ' twenty full-width characters give sc = 40 and su2 = 560 > 540, so both limits trip
            ' on the 20th character.
            If sc >= su * 2 Or su2 > 27 * su Then
                ' A period or comma that would begin the next line is drawn at the end of this
                ' one. Appending " " and removing the current character puts the punctuation
                ' first, so the Remove below drops it, while the padding keeps st long enough for
                ' the fixed passes.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" _
                  Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + su2, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                se = su2
                sc = 0
                yy += gyo
                su2 = 0
            End If
            ' Exactly one character leaves st per pass, which the fixed loop count relies on.
            st = st.Remove(0, 1)
        Next
        ' The scratch tile is created per call, so it is disposed here rather than kept in a
        ' field.
        g4.Dispose()
        img4.Dispose()

    End Sub
    ''' <summary>
    ''' Same markup and line breaking as gyou2, drawn onto img at a smaller scale: a 30 px line
    ''' pitch, the fixed 16-point fonts fntgb and fntgeb, and fnttb for superscripts instead of the
    ''' fonttype fields. It adds "¡", which draws a small "4". Spacing comes from the su and ed
    ''' constants rather than literals.
    ''' </summary>
    Sub gyou3(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String,
  ByVal su As Integer)
        Dim img4 As New Bitmap(50, 100)
        Dim g4 As Graphics = Graphics.FromImage(img4)
        Dim huyu, i, su3, su4, su5, gyo, a, ii, sc, se, su2, kk, ll, mm, nn, v, w, vn, rw, ofs As Integer
        Dim sd, sd2, sp As String
        Dim fontgb As Font = fntgb
        Dim fontgeb As Font = fntgeb
        Dim fontttb As Font = fnttb
        Dim sb As Boolean
        ' su3 = 16 px advances m and w. su4 = 12 px advances other letters and steps denominator
        ' characters. su5 = 10 px steps numerator and half-width characters. su7 = 20 px advances
        ' full-width characters.
        su3 = 16
        su4 = 12
        su5 = 10
        Dim su7 = 20
        ' ed drops letters 6 px, ed2 is the per-character advance of "@" runs, ed3 the advance
        ' after a superscript and ed4 the advance after an opening bracket.
        Dim ed As Integer = 6
        Dim ed2 As Integer = 12
        Dim ed3 As Integer = 8
        Dim ed4 As Integer = 7
        sb = False
        gyo = 30
        yy = 12 + yy
        su2 = 0
        sc = 0

        For ii = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                sb = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                sb = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, ii) < "{" Then
                g.DrawString(Strings.Left(st, 1), fontgeb, Brushes.Black, xx + su2, yy - 6 + ed)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    su2 += su3
                Else
                    su2 += su4
                End If
                sc += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fontttb, Brushes.Black, xx + su2 + 3, yy)
                su2 += ed3
                sc += 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fontttb, Brushes.Black, xx + su2 + 3, yy)
                su2 += ed3
                sc += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("(", fontgb, Brushes.Black, -7, 0)
                ' The 50x100 tile is drawn 210 px tall here, slightly more than gyou2's 200.
                g.DrawImage(img4, xx + su2 + 5, yy - 12, 50, 210)
                su2 += ed4
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString(")", fontgb, Brushes.Black, -4, 0)
                g.DrawImage(img4, xx + su2 + 3, yy - 12, 50, 210)
                su2 += su5 - 5 + 3
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("{", fontgb, Brushes.Black, -7, 0)
                g.DrawImage(img4, xx + su2 + 5, yy - 12, 50, 210)
                su2 += ed4
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("}", fontgb, Brushes.Black, -4, 0)
                g.DrawImage(img4, xx + su2 + 3, yy - 12, 50, 210)
                su2 += su5 - 5 + 3
                sc += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("&")
                sd = Strings.Left(st, huyu)
                sp = ""
                For kk = 1 To sd.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, huyu) + sp
                g.DrawString("√", fontgb, Brushes.Black, xx + su2 + 3, yy - 1)
                g.DrawString(sd, fontgb, Brushes.Black, xx + su2 + 3 + 12, yy + 1)
                ' The radicand steps 13 px per character plus 17, so for "2" su2 grows by 30 and
                ' the overbar is 13 px long at yy.
                su2 += (sd.Length * 13) + 17
                sc += sd.Length + 1

                g.DrawLine(pen1b, xx + su2 - sd.Length * 13, yy + 0, xx + su2, yy + 0)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("@")
                sd = Strings.Left(st, huyu)
                sp = ""
                For kk = 1 To sd.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, huyu) + sp
                g.DrawString(sd, fontgb, Brushes.Black, xx + su2 + 3, yy)
                su2 += sd.Length * ed2
                sc += sd.Length

            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("¢")
                sd = Strings.Left(st, huyu)
                sp = ""
                For kk = 1 To sd.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, huyu) + sp
                g.DrawString(sd, fontgb, Brushes.Black, xx + su2 + 3, yy)
                su2 += sd.Length * 16
                sc += sd.Length
                g.DrawArc(pen1b, xx + su2 - sd.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fontgb, Brushes.Black, xx + su2 + 3, yy - 2)
                g.DrawString("-", fontgb, Brushes.Black, xx + su2 + 3, yy + 8)
                su2 += 17
                sc += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fontttb, Brushes.Black, xx + su2 + 3, yy)
                su2 += ed3
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fontttb, Brushes.Black, xx + su2 + 3, yy - 12)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fontttb, Brushes.Black, xx + su2 + 3, yy - 12)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "  '#1/3√4x7#
                huyu = st.IndexOf("/")
                sd = Strings.Left(st, huyu)
                st = st.Remove(0, huyu + 1) + "                   " + "　" + "  " '3√4x7#
                huyu = st.IndexOf("#")
                sd2 = Strings.Left(st, huyu)
                st = st.Remove(0, huyu) + "                    " + "　" + " " '#
                su2 += 2
                If sd = "0" Then
                    g.DrawString("0", fontgb, Brushes.Black, xx + su2, yy)
                    su2 += su4
                    sc += 1
                ElseIf sd2 = "1" Then
                    g.DrawString(sd, fontgb, Brushes.Black, xx + su2, yy)
                    su2 = su2 + sd.Length * su4
                    sc = sc + sd.ToString.Length
                ElseIf sd.ToString.Length < sd2.ToString.Length Then
                    ' The offset is still 7 px per extra denominator character, although
                    ' characters here step only 10–12 px.
                    i = (sd2.ToString.Length - sd.ToString.Length) * 7
                    ll = xx + su2 + 5
                    rw = 0
                    v = 0
                    mm = 0
                    ofs = 0
                    nn = 0
                    For kk = 0 To sd.Length - 1
                        If sd.Substring(kk, 1) = "√" Then
                            g.DrawString("√", fontgb, Brushes.Black, ll + i, yy - 12)
                            v = ll + su4 + 5
                            ll = ll + su4 + 2
                            rw = 6
                            ofs = 2
                            w = ll
                            vn = sd.Length - sd.IndexOf("√")
                        ElseIf sd.Substring(kk, 1) = "Æ" Then
                            g.DrawString("+", fontgb, Brushes.Black, ll + i, yy - su5)
                            g.DrawString("-", fontgb, Brushes.Black, ll + i, yy - 4)
                            ll += su5
                        ElseIf sd.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fontttb, Brushes.Black, ll + i + 4, yy - 12)
                            ll += 10
                        ElseIf sd.Substring(kk, 1) >= "a" And sd.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd.Substring(kk, 1), fontgeb, Brushes.Black, ll + i, yy - 12 - 5 + ed)
                            ll += su5
                        Else
                            g.DrawString(sd.Substring(kk, 1), fontgb, Brushes.Black, ll + i, yy - 12)
                            ll += su5
                        End If
                        If rw = 6 Then
                            If sd.Substring(kk, 1) = "+" Or sd.Substring(kk, 1) = "-" Then
                                nn = ll + 5 - su5
                            End If
                        End If
                    Next
                    If sd.IndexOf("√") >= 0 Then
                        ' The overbar is drawn 2 px higher than in gyou2, with length su4 × vn −
                        ' 7; for "√3" that is 17 px.
                        g.DrawLine(pen1b, w + i, yy - 11 - 2, w + i + su4 * vn - 7, yy - 11 - 2)
                    End If
                    For kk = 0 To sd2.Length - 1
                        If sd2.Substring(kk, 1) >= "a" And sd2.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd2.Substring(kk, 1), fontgeb, Brushes.Black, xx + su2 + 5 + su4 * kk, 23 + yy - 12 - 5 + ed)
                        ElseIf sd2.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fontttb, Brushes.Black, xx + su2 + 5 + su4 * kk, 23 + yy - 12 + 2)
                        ElseIf sd2.Substring(kk, 1) = "ß" Then
                            g.DrawString("√", fontgb, Brushes.Black, xx + su2 + 5 + su4 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + su4 + su4 * (kk + 1), 25 + yy - 9, xx + su2 + su4 + su4 * (kk + 1) + 10, 25 + yy - 9)
                        ElseIf sd2.Substring(kk, 1) = "á" Then
                            g.DrawString("√", fontgb, Brushes.Black, xx + su2 + 5 + su4 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + su4 + su4 * (kk + 1), 25 + yy - 9, xx + su2 + su4 + su4 * (kk + 1) + 25, 25 + yy - 9)
                        Else
                            If sb = False Then
                                g.DrawString(sd2.Substring(kk, 1), fontgb, Brushes.Black, xx + su2 + 5 + su4 * kk, 23 + yy - 10)
                            Else
                                g.DrawString(sd2.Substring(kk, 1), fontgb, Brushes.Black, xx + su2 + 5 + su4 * kk, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' With 9 px per denominator character, "12" gives a = 23 and a 31 px bar drawn
                    ' 4 px higher than gyou2's. su2 grows by 35.
                    a = sd2.ToString.Length * 9 + 5
                    g.DrawLine(pen1b, xx + su2 + 5, 25 + yy - 16, xx + su2 + a + 13, 25 + yy - 16)
                    su2 += a + 7 + 5
                    sc += sd2.ToString.Length + 1
                Else
                    ' In this branch the denominator shifts only 3 px per extra numerator
                    ' character.
                    i = (sd.ToString.Length - sd2.ToString.Length) * 3
                    ll = xx + su2 + 5
                    rw = 0
                    v = 0
                    mm = 0
                    ofs = 0
                    nn = 0
                    For kk = 0 To sd.Length - 1
                        If sd.Substring(kk, 1) = "√" Then
                            g.DrawString("√", fontgb, Brushes.Black, ll, yy - 14)
                            v = ll + su4 + 5
                            ll = ll + su4 + 2
                            rw = 6
                            ofs = 2
                        ElseIf sd.Substring(kk, 1) = "Æ" Then
                            g.DrawString("+", fontgb, Brushes.Black, ll, yy - su5)
                            g.DrawString("-", fontgb, Brushes.Black, ll, yy - 4)
                            ll += su5
                        ElseIf sd.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fontttb, Brushes.Black, ll + 4, yy - 12)
                            ll += 10
                        ElseIf sd.Substring(kk, 1) >= "a" And sd.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd.Substring(kk, 1), fontgeb, Brushes.Black, ll, yy - 12 - 5 + ed)
                            ll += su5
                        Else
                            g.DrawString(sd.Substring(kk, 1), fontgb, Brushes.Black, ll, yy - 12)
                            ll += su5
                        End If
                        If rw = 6 Then
                            If sd.Substring(kk, 1) = "+" Or sd.Substring(kk, 1) = "-" Then
                                nn = ll + 5 - su5
                            End If
                        End If
                    Next
                    If rw = 6 Then
                        mm = ll + 5
                        If mm > nn And nn > 0 Then
                            g.DrawLine(pen1b, v, yy - 11 - 2, nn, yy - 11 - 2)
                        Else
                            g.DrawLine(pen1b, v, yy - 11 - 2, mm, yy - 11 - 2)
                        End If
                    End If
                    For kk = 0 To sd2.Length - 1
                        If sd2.Substring(kk, 1) >= "a" And sd2.Substring(kk, 1) <= "z" Then
                            g.DrawString(sd2.Substring(kk, 1), fontgeb, Brushes.Black, xx + su2 + 5 + i + ofs + su4 * kk, 23 + yy - 12 - 5 + ed)
                        ElseIf sd2.Substring(kk, 1) = "^" Then
                            g.DrawString("2", fontttb, Brushes.Black, xx + su2 + 5 + i + ofs + su4 * kk, 23 + yy - 12 + 2)
                        ElseIf sd2.Substring(kk, 1) = "ß" Then
                            g.DrawString("√", fontgb, Brushes.Black, xx + su2 + 5 + i + ofs + su4 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + su4 + i + ofs + su4 * (kk + 1), 25 + yy - 9, xx + su2 + su4 + i + ofs + su4 * (kk + 1) + 10, 25 + yy - 9)
                        ElseIf sd2.Substring(kk, 1) = "á" Then
                            g.DrawString("√", fontgb, Brushes.Black, xx + su2 + 5 + i + ofs + su4 * kk, 23 + yy - 8)
                            sb = True
                            g.DrawLine(pen1b, xx + su2 + su4 + i + ofs + su4 * (kk + 1), 25 + yy - 9, xx + su2 + su4 + i + ofs + su4 * (kk + 1) + 25, 25 + yy - 9)
                        Else
                            If sb = False Then
                                g.DrawString(sd2.Substring(kk, 1), fontgb, Brushes.Black, xx + su2 + 5 + i + ofs + su4 * kk, 23 + yy - 12)
                            Else
                                g.DrawString(sd2.Substring(kk, 1), fontgb, Brushes.Black, xx + su2 + 5 + i + ofs + su4 * kk, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' For "#12/3#", a = 25, the bar runs from +5 to +32 and su2 grows by 32.
                    a = sd.ToString.Length * su5 + 5
                    g.DrawLine(pen1b, xx + su2 + 5, 25 + yy - 16, xx + su2 + a + 7 + rw, 25 + yy - 16)
                    su2 += a + 7 + 5 + rw - 5
                    sc = sc + sd.ToString.Length + 1
                End If
            Else
                ' A single-byte character advances 10 px and counts 1; a double-byte one advances
                ' 20 px and counts 2, except "°" at 12 px.
                g.DrawString(Strings.Left(st, 1), fontgb, Brushes.Black, xx + su2, yy)

                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    su2 += su5
                    sc += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        su2 += su4
                    Else
                        su2 += su7
                    End If
                    sc += 2
                End If
            End If
            ' Same limits as gyou2. At 20 px per full-width character, su = 20 lets 27 fit by
            ' width, but sc reaches 40 after 20 characters, so the count triggers the wrap.
            If sc >= su * 2 Or su2 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" _
                  Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fontgb, Brushes.Black, xx + su2, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                se = su2
                sc = 0
                yy += gyo
                su2 = 0
            End If
            st = st.Remove(0, 1)
        Next
        g4.Dispose()
        img4.Dispose()

    End Sub
    ''' <summary>
    ''' Same markup as gyou2 with the same metrics and fonttype fonts, but drawn onto img3 through
    ''' g3. It has no Þ/Ý or ß/á handling, and its letter test covers exactly a to z.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String,
  ByVal su As Integer)
        Dim img4 As New Bitmap(50, 100)
        Dim g4 As Graphics = Graphics.FromImage(img4)

        Dim huyu, i, gyo As Integer
        Dim a, ii, sc, se, su2, kk, ll, mm, nn, v, rw, ofs As Integer
        Dim sd, sd2, w As String


        gyo = 40
        yy = 12 + yy
        su2 = 0
        sc = 0

        For ii = 1 To st.Length
            ' Letters are tested with an inclusive a–z range on the first character only.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + su2, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    su2 += 22
                Else
                    su2 += 15
                End If
                sc += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + su2 + 3, yy)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img4, xx + su2 + 5, yy - 12, 50, 200)
                su2 += 11
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img4, xx + su2 + 3, yy - 12, 50, 200)
                su2 += 14 - 5 + 3
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img4, xx + su2 + 5, yy - 12, 50, 200)
                su2 += 11
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img4, xx + su2 + 3, yy - 12, 50, 200)
                su2 += 14 - 5 + 3
                sc += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("&")
                sd = Strings.Left(st, huyu)
                w = ""
                For kk = 1 To sd.Length + 2
                    w = w + " "
                Next
                st = st.Remove(0, huyu) + w
                g3.DrawString("√", fonttype1, Brushes.Black, xx + su2 + 3, yy)
                g3.DrawString(sd, fonttype1, Brushes.Black, xx + su2 + 3 + 19, yy)
                su2 += (sd.Length * 16) + 24
                sc += sd.Length + 1

                ' The overbar covers the last 16 × len px, as in gyou2.
                g3.DrawLine(pen1b, xx + su2 - sd.Length * 16, yy + 1, xx + su2, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("@")
                sd = Strings.Left(st, huyu)
                w = ""
                For kk = 1 To sd.Length + 2
                    w = w + " "
                Next
                st = st.Remove(0, huyu) + w
                g3.DrawString(sd, fonttype1, Brushes.Black, xx + su2 + 3, yy)
                su2 += sd.Length * 16
                sc += sd.Length

            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                huyu = st.IndexOf("¢")
                sd = Strings.Left(st, huyu)
                w = ""
                For kk = 1 To sd.Length + 2
                    w = w + " "
                Next
                st = st.Remove(0, huyu) + w
                g3.DrawString(sd, fonttype1, Brushes.Black, xx + su2 + 3, yy)
                su2 += sd.Length * 16
                sc += sd.Length
                g3.DrawArc(pen1b, xx + su2 - sd.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + su2 + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + su2 + 3, yy + 8)
                su2 += 17
                sc += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 3, yy)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 3, yy - 12)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + su2 + 3, yy - 12)
                su2 += 12
                sc += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "  '#1/3√4x7#
                huyu = st.IndexOf("/")
                sd = Strings.Left(st, huyu)
                st = st.Remove(0, huyu + 1) + "                   " + "　" + "  " '3√4x7#
                huyu = st.IndexOf("#")
                sd2 = Strings.Left(st, huyu)
                st = st.Remove(0, huyu) + "                    " + "　" + " " '#
                su2 += 2
                If sd = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + su2, yy)
                    su2 += 15
                    sc += 1
                ElseIf sd2 = "1" Then
                    g3.DrawString(sd, fonttype1, Brushes.Black, xx + su2, yy)
                    su2 = su2 + sd.Length * 15
                    sc = sc + sd.ToString.Length
                ElseIf sd.ToString.Length < sd2.ToString.Length Then
                    i = (sd2.ToString.Length - sd.ToString.Length) * 7
                    ll = xx + su2 + 5
                    rw = 0
                    v = 0
                    mm = 0
                    ofs = 0
                    nn = 0
                    For kk = 0 To sd.Length - 1
                        If sd.Substring(kk, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, ll + i, yy - 12)
                            v = ll + 15 + 5
                            ll = ll + 15 + 2
                            rw = 6
                            ofs = 2
                        ElseIf sd.Substring(kk, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, ll + i, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, ll + i, yy - 4)
                            ll += 14
                        ElseIf sd.Substring(kk, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, ll + i + 4, yy - 12)
                            ll += 10
                        ElseIf sd.Substring(kk, 1) >= "a" And sd.Substring(kk, 1) <= "z" Then
                            g3.DrawString(sd.Substring(kk, 1), fonttype3, Brushes.Black, ll + i, yy - 12 - 5 + 2)
                            ll += 14
                        Else
                            g3.DrawString(sd.Substring(kk, 1), fonttype1, Brushes.Black, ll + i, yy - 12)
                            ll += 14
                        End If
                        If rw = 6 Then
                            If sd.Substring(kk, 1) = "+" Or sd.Substring(kk, 1) = "-" Then
                                nn = ll + 5 - 14
                            End If
                        End If
                    Next
                    If rw = 6 Then
                        mm = ll + 5
                        If mm > nn And nn > 0 Then
                            ' Here the overbar moves right by i together with the numerator, and
                            ' it is bounded by nn or mm as in the other branch rather than by vn.
                            g3.DrawLine(pen1b, v + i, yy - 11, nn + i, yy - 11)
                        Else
                            g3.DrawLine(pen1b, v + i, yy - 11, mm + i, yy - 11)
                        End If
                    End If

                    ' The denominator has only three cases here: letters, "^" and everything else
                    ' at yy − 12.
                    For kk = 0 To sd2.Length - 1
                        If sd2.Substring(kk, 1) >= "a" And sd2.Substring(kk, 1) <= "z" Then
                            g3.DrawString(sd2.Substring(kk, 1), fonttype3, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 12 - 5 + 2)
                        ElseIf sd2.Substring(kk, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 12 + 2)
                        Else
                            g3.DrawString(sd2.Substring(kk, 1), fonttype1, Brushes.Black, xx + su2 + 5 + 15 * kk, 23 + yy - 12)
                        End If
                    Next
                    a = sd2.ToString.Length * 13 + 5
                    g3.DrawLine(pen1b, xx + su2 + 5, 25 + yy - 12, xx + su2 + a + 13, 25 + yy - 12)
                    su2 += a + 7 + 5
                    sc += sd2.ToString.Length + 1
                Else
                    i = (sd.ToString.Length - sd2.ToString.Length) * 7
                    ll = xx + su2 + 5
                    rw = 0
                    v = 0
                    mm = 0
                    ofs = 0
                    nn = 0
                    For kk = 0 To sd.Length - 1
                        If sd.Substring(kk, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, ll, yy - 12)
                            v = ll + 15 + 5
                            ll = ll + 15 + 2
                            rw = 6
                            ofs = 2
                        ElseIf sd.Substring(kk, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, ll, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, ll, yy - 4)
                            ll += 14
                        ElseIf sd.Substring(kk, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, ll + 4, yy - 12)
                            ll += 10
                        ElseIf sd.Substring(kk, 1) >= "a" And sd.Substring(kk, 1) <= "z" Then
                            g3.DrawString(sd.Substring(kk, 1), fonttype3, Brushes.Black, ll, yy - 12 - 5 + 2)
                            ll += 14
                        Else
                            g3.DrawString(sd.Substring(kk, 1), fonttype1, Brushes.Black, ll, yy - 12)
                            ll += 14
                        End If
                        If rw = 6 Then
                            If sd.Substring(kk, 1) = "+" Or sd.Substring(kk, 1) = "-" Then
                                nn = ll + 5 - 14
                            End If
                        End If
                    Next
                    If rw = 6 Then
                        mm = ll + 5
                        If mm > nn And nn > 0 Then
                            g3.DrawLine(pen1b, v, yy - 11, nn, yy - 11)
                        Else
                            g3.DrawLine(pen1b, v, yy - 11, mm, yy - 11)
                        End If
                    End If
                    For kk = 0 To sd2.Length - 1
                        If sd2.Substring(kk, 1) >= "a" And sd2.Substring(kk, 1) <= "z" Then
                            g3.DrawString(sd2.Substring(kk, 1), fonttype3, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 12 - 5 + 2)
                        ElseIf sd2.Substring(kk, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 12 + 2)
                        Else
                            g3.DrawString(sd2.Substring(kk, 1), fonttype1, Brushes.Black, xx + su2 + 5 + i + ofs + 15 * kk, 23 + yy - 12)
                        End If
                    Next
                    ' Bar and advance match gyou2's numerator-driven branch; for "#12/3#" the bar
                    ' is 35 px and su2 grows by 40.
                    a = sd.ToString.Length * 14 + 5
                    g3.DrawLine(pen1b, xx + su2 + 5, 25 + yy - 12, xx + su2 + a + 7 + rw, 25 + yy - 12)
                    su2 += a + 7 + 5 + rw - 5
                    sc += sd.ToString.Length + 1
                End If
            Else
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + su2, yy)

                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    su2 += 14
                    sc += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        su2 += 12
                    Else
                        su2 += 28
                    End If
                    sc += 2
                End If
            End If
            ' Same wrap limits and trailing-punctuation handling as gyou2, with a 40 px pitch.
            If sc >= su * 2 Or su2 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" _
                  Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + su2, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                se = su2
                sc = 0
                yy += gyo
                su2 = 0
            End If
            st = st.Remove(0, 1)
        Next
        g4.Dispose()
        img4.Dispose()

    End Sub

    ''' <summary>
    ''' After a Yes answer, copies the picture box image, which is canvas as set by Form42_Load, to
    ''' the clipboard. Passing True keeps the data on the clipboard after the program exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "",
                                         MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Information)

        '何が選択されたか調べる 
        If result = Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub


    ''' <summary>
    ''' Order matters here. The fonts are chosen first because gyou2 reads the fonttype fields, and
    ''' the arrays are copied before layout because gyou2 reads mondai and moniti. img is cleared
    ''' before drawing, and canvas is filled last, from the finished img.
    ''' </summary>
    Private Sub Form42_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' When RadioButton1 is checked, all three font roles use the bold variants; otherwise they
        ' use the regular ones.
        If Form41.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        ' Copies element by element from index 1 to 100, so index 0 keeps its default and these
        ' arrays do not share storage with Form41's.
        For i As Integer = 1 To 100
            moniti(i) = Form41.moniti(i)
            monkotas(i) = Form41.monkotas(i)
            za(i) = Form41.za(i)
        Next

        For i As Integer = 1 To 100
            mondai(i) = Form41.mondai(i)
        Next

        ' A new Bitmap starts fully transparent, so it is painted white to give printing and the
        ' clipboard an opaque white page.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        monnum = Form41.monnum
        Dim x, y As Integer
        ' Cells 1 to 3 fill the left column from top to bottom and cells 4 to 6 the right column.
        ' Columns are 653 px apart and rows 645 px, so cell 6 starts at (653, 1290).
        For i As Integer = 1 To 6
            Select Case i
                Case 1
                    x = 0
                    y = 0
                Case 2
                    x = 0
                    y = 645
                Case 3
                    x = 0
                    y = 645 * 2
                Case 4
                    x = 653
                    y = 0
                Case 5
                    x = 653
                    y = 645
                Case 6
                    x = 653
                    y = 645 * 2
            End Select

            ' The problem number is converted to full-width digits, so 1 becomes "１.". It is drawn
            ' 13 px below the problem's moniti offset within the cell.
            g.DrawString(StrConv((i).ToString, VbStrConv.Wide, 0) & ".", fnt, Brushes.Black, 0 + x, moniti(i) + 13 + y)


            ' The "kakko" flag draws a 150 px tall brace 200 px into the cell, regardless of the
            ' problem's text position.
            If mondai(i + 40) = "kakko" Then
                gkakko(200 + x, 10 + y, 150)
            End If
            ' The main text always draws and wraps at su = 20: 40 half-width units or 540 px,
            ' inside the 653 px cell width.
            gyou2(20 + x, moniti(i) + y, mondai(i), 20)
            ' Extra lines draw only when both their text and position are set. In Visual Basic,
            ' Nothing compares equal to "", so entries never filled are skipped as well.
            If mondai(i + 10) <> "" And moniti(i + 10) <> 0 Then
                gyou2(20 + x, moniti(i + 10) + y, mondai(i + 10), 20)
            End If

            If mondai(i + 20) <> "" And moniti(i + 20) <> 0 Then
                gyou2(20 + x, moniti(i + 20) + y, mondai(i + 20), 20)
            End If
            If mondai(i + 30) <> "" And moniti(i + 40) <> 0 Then
                gyou2(20 + x, moniti(i + 40) + y, mondai(i + 30), 20)
            End If
            ' The answer line sits 590 px into every cell.
            gyou2(100 + x, 590 + y, "答え．", 18)
        Next
        ' Divider between the two columns, at x = 650, just left of the second column's 653 start.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Shrinks the whole 1300x1935 sheet into the 610x908 canvas. gc draws into canvas, so
        ' PictureBox1 shows the finished drawing.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas
    End Sub
End Class
