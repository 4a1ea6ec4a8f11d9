Imports System.Linq
Imports System.Reflection

''' <summary>
''' What the tests read off the forms: ink on a picture, a sheet's font, and the text of a
''' message box that a click raises, which is answered once it is open.
''' </summary>
Module Ui
    Public Function Forms() As _2年連立文章印刷.My.MyProject.MyForms
        Return _2年連立文章印刷.My.MyProject.Forms
    End Function

    ''' <summary>Non-white pixels of bmp inside r.</summary>
    Public Function Ink(bmp As Image, r As Rectangle) As Integer
        Dim b As New Bitmap(bmp)
        Dim n = 0
        For x = r.Left To r.Right - 1
            For y = r.Top To r.Bottom - 1
                Dim c = b.GetPixel(x, y)
                If c.A > 0 AndAlso (c.R < 200 OrElse c.G < 200 OrElse c.B < 200) Then n += 1
            Next
        Next
        Return n
    End Function

    Public Function Ink(bmp As Image) As Integer
        Return Ink(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
    End Function

    ''' <summary>The body font that a sheet's Load chose.</summary>
    Public Function BodyFont(sheet As Form) As Font
        Return CType(sheet.GetType().GetField("fonttype1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(sheet), Font)
    End Function

    ''' <summary>
    ''' Runs click and returns the caption and text of the message box it opened, closing that box;
    ''' Nothing when none opened.
    ''' </summary>
    Public Function MessageOf(click As Action) As String
        Dim seen As String = Nothing
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.GetType().Name.Contains("MessageBox") Then
                                       Dim fld = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       seen = f.Text & ":" & CStr(fld.GetValue(f))
                                       f.Close()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        click()
        t.Stop()
        Return seen
    End Function
End Module

''' <summary>Closes whatever forms a test left open, so the next test starts from the menu's state.</summary>
Public MustInherit Class UiTest
    Implements IDisposable

    ''' <summary>The default instance of FormNj, as the program's own code reaches it.</summary>
    Protected Function FormOf(n As Integer, j As Integer) As Object
        Return CallByName(Forms(), "Form" & n & j, CallType.Get)
    End Function

    ''' <summary>A control of form f by its designer name (the designer declares them Friend).</summary>
    Protected Function Part(f As Object, name As String) As Object
        Return CType(f, Form).Controls(name)
    End Function

    Protected Function IsOpen(name As String) As Boolean
        Return Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Name = name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
    End Sub
End Class
