' Part of the working replacement of the grid library (see Grid.vb): page setup, print preview and
' printing. The pages hold the cells below the fixed rows and right of the fixed columns, up to
' PageSetup.PrintRows and PrintColumns, with merges, borders, images and charts; cells set
' unprintable are left out.

Imports System.Drawing.Printing

Partial Public Class Grid
    Private m_Pages As List(Of Rectangle), m_Page As Integer, m_ToPrinter As Boolean

    Private Function PrintDocument() As PrintDocument
        Dim doc As PrintDocument = m_PageSetup.Document
        RemoveHandler doc.BeginPrint, AddressOf OnBeginPrint
        RemoveHandler doc.PrintPage, AddressOf OnPrintPage
        AddHandler doc.BeginPrint, AddressOf OnBeginPrint
        AddHandler doc.PrintPage, AddressOf OnPrintPage
        doc.DocumentName = If(Filename = "", "Grid", IO.Path.GetFileName(Filename))
        Return doc
    End Function

    Public Sub ShowPageSetupDialog()
        Using dlg As New PageSetupDialog()
            dlg.Document = PrintDocument()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Public Sub PrintPreview()
        Using dlg As New PrintPreviewDialog()
            dlg.Document = PrintDocument()
            dlg.WindowState = FormWindowState.Maximized
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Public Sub Print()
        Dim doc As PrintDocument = PrintDocument()
        doc.PrintController = New StandardPrintController()
        m_ToPrinter = True
        Try
            doc.Print()
        Finally
            m_ToPrinter = False
        End Try
    End Sub

    Private Sub OnBeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs)
        m_Page = 0
        m_Pages = Nothing
    End Sub

    Private Function Margins(ByVal page As Rectangle) As Rectangle
        Dim cm As Func(Of Single, Integer) = Function(v) CInt(v / 2.54F * 100)
        Return Rectangle.FromLTRB(page.Left + cm(m_PageSetup.LeftMargin), page.Top + cm(m_PageSetup.TopMargin), page.Right - cm(m_PageSetup.RightMargin), page.Bottom - cm(m_PageSetup.BottomMargin))
    End Function

    ''' <summary>Splits the printed block into pages: each rectangle holds first column, first row,
    ''' last column and last row of a page (as Left, Top, Right, Bottom).</summary>
    Private Function Paginate(ByVal area As Rectangle) As List(Of Rectangle)
        Dim lastRow As Integer = If(m_PageSetup.PrintRows > 0, Math.Min(m_PageSetup.PrintRows, Rows - 1), Rows - 1)
        Dim lastCol As Integer = If(m_PageSetup.PrintColumns > 0, Math.Min(m_PageSetup.PrintColumns, Cols - 1), Cols - 1)
        Dim colBreaks As List(Of Integer) = Breaks(m_FixedCols, lastCol, area.Width, AddressOf ColW)
        Dim rowBreaks As List(Of Integer) = Breaks(m_FixedRows, lastRow, area.Height, AddressOf RowH)
        Dim pages As New List(Of Rectangle)
        For i As Integer = 0 To colBreaks.Count - 2
            For j As Integer = 0 To rowBreaks.Count - 2
                pages.Add(Rectangle.FromLTRB(colBreaks(i), rowBreaks(j), colBreaks(i + 1) - 1, rowBreaks(j + 1) - 1))
            Next
        Next
        Return pages
    End Function

    Private Shared Function Breaks(ByVal first As Integer, ByVal last As Integer, ByVal room As Integer, ByVal size As Func(Of Integer, Integer)) As List(Of Integer)
        Dim result As New List(Of Integer) From {first}
        Dim used As Integer
        For i As Integer = first To last
            If used > 0 AndAlso used + size(i) > room Then result.Add(i) : used = 0
            used += size(i)
        Next
        result.Add(last + 1)
        Return result
    End Function

    Private Sub OnPrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' Mono's printer graphics places text in points but shapes in hundredths of an inch, and drops
        ' text laid out in a rectangle; in points scaled to hundredths both agree.
        If m_ToPrinter Then e.Graphics.PageUnit = GraphicsUnit.Point : e.Graphics.PageScale = 0.72F
        Dim area As Rectangle = Margins(e.PageBounds)
        If m_Pages Is Nothing Then m_Pages = Paginate(area)
        If m_Pages.Count = 0 Then Return
        Dim pg As Rectangle = m_Pages(m_Page)
        Dim x0 As Integer = area.Left + If(m_PageSetup.CenterHorizontally, Math.Max(0, (area.Width - Span(pg.Left, pg.Right + 1, AddressOf ColW)) \ 2), 0)
        Dim px As Func(Of Integer, Integer) = Function(c) x0 + Span(pg.Left, c, AddressOf ColW)
        Dim py As Func(Of Integer, Integer) = Function(r) area.Top + Span(pg.Top, r, AddressOf RowH)
        Dim rows As New List(Of Integer), cols As New List(Of Integer)
        For r As Integer = pg.Top To pg.Bottom
            If RowList(r).Visible Then rows.Add(r)
        Next
        For c As Integer = pg.Left To pg.Right
            If ColList(c).Visible Then cols.Add(c)
        Next
        e.Graphics.SetClip(area)
        Render(e.Graphics, rows, cols, px, py, AddressOf ColW, True)
        m_Page += 1
        e.HasMorePages = m_Page < m_Pages.Count
    End Sub
End Class
