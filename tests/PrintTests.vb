Imports System.Drawing.Printing
Imports System.Reflection

Public Class PrintTests
    Inherits UiTest

    <Fact>
    Public Sub PrintPageDrawsTheSheetIntoTheMarginBox()
        Dim f = Forms.Form11
        f.Show()
        ' Button1 and then Button8 fill the topic's problems and open the sheet Form12 whose page
        ' handler is tested.
        f.Button1.PerformClick()
        f.Button8.PerformClick()
        Dim sheet = Forms.Form12

        ' As Button1_Click sets the document up, with a preview controller in place of the dialogs.
        Dim pd As New PrintDocument
        ' pd_PrintPage is non-public, so reflection finds it and binds it to the sheet's default
        ' instance.
        Dim handler = GetType(_2年連立文章印刷.Form12).GetMethod("pd_PrintPage", BindingFlags.NonPublic Or BindingFlags.Instance)
        AddHandler pd.PrintPage, CType([Delegate].CreateDelegate(GetType(PrintPageEventHandler), sheet, handler), PrintPageEventHandler)
        pd.DefaultPageSettings.Margins = New Margins(150, 150, 150, 150)
        ' The preview controller renders each page into an image, so no printer or dialog is
        ' involved.
        Dim preview As New PreviewPrintController
        pd.PrintController = preview
        pd.Print()

        Dim pages = preview.GetPreviewPageInfo()
        Assert.Single(pages)
        Dim page = pages(0).Image
        Dim box = pd.DefaultPageSettings.PaperSize
        ' PaperSize is in hundredths of an inch, and these ratios turn those units into pixels of
        ' the page image.
        Dim sx = page.Width / box.Width, sy = page.Height / box.Height
        ' This is the margin box shrunk by two units on each side, and it must hold drawing.
        Dim inner As New Rectangle(CInt(152 * sx), CInt(152 * sy), CInt((box.Width - 304) * sx), CInt((box.Height - 304) * sy))
        Assert.True(Ink(page, inner) > 0)
        ' Ink outside the margin box grown by two units must be zero. The two-unit slack on either
        ' side absorbs rounding of the scale.
        Dim outside = Ink(page) - Ink(page, New Rectangle(CInt(148 * sx), CInt(148 * sy), CInt((box.Width - 296) * sx), CInt((box.Height - 296) * sy)))
        Assert.Equal(0, outside)
    End Sub
End Class
