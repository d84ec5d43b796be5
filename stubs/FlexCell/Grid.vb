' Working replacement of the grid control library (namespace FlexCell) that the CSDemo forms and the
' Designer use: the library itself is not part of these sources and no registry serves it. Written
' from what its callers use, with only the members they call: a Windows Forms control that keeps a
' table of cells (text and format), draws it with merged blocks, borders, images and charts, edits
' it with mouse and keyboard, sorts, binds to a DataTable, prints, and reads and writes files
' (Files.vb, Print.vb, Chart.vb).

Imports System.ComponentModel
Imports System.Data

Partial Public Class Grid
    Inherits Control

    Friend Class CellData
        Public Text As String = ""
        Public Align As Integer = -1
        Public Fore As Color, Back As Color
        Public Font As Font
        Public Wrap As Boolean, Locked As Boolean
        Public Printable As Boolean = True
        Public CellType As Integer = CellTypeEnum.DefaultType
        Public Mask As Integer = MaskEnum.DefaultMask
        Public ImageKey As String
        ''' <summary>Line styles of the Left, Top, Right, Bottom, DiagonalDown and DiagonalUp edges.</summary>
        Public Edges(5) As Byte
        Public Sub ClearFormat()
            Align = -1 : Fore = Color.Empty : Back = Color.Empty : Font = Nothing : Wrap = False : Locked = False
            Printable = True : CellType = CellTypeEnum.DefaultType : Mask = MaskEnum.DefaultMask : ImageKey = Nothing
            Edges = New Byte(5) {}
        End Sub
    End Class

    Friend Class RowData
        Public Height As Integer = 20, Visible As Boolean = True
        Public Cells As New List(Of CellData)
        Public Bound As DataRow
    End Class

    Friend Class ColData
        Public Width As Integer = 75, Visible As Boolean = True, Align As Integer
        Public CellType As Integer, Mask As Integer, DecimalLength As Integer, MaxLength As Integer
        Public Locked As Boolean, TabStop As Boolean = True, FormatString As String = ""
        Public SortIndicator As Integer
        Public Combo As ComboBox
    End Class

    Friend Class MergeArea
        Public R1, C1, R2, C2 As Integer
        Public Sub New(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
        End Sub
        Public Function Contains(ByVal r As Integer, ByVal c As Integer) As Boolean
            Return r >= R1 AndAlso r <= R2 AndAlso c >= C1 AndAlso c <= C2
        End Function
    End Class

    Public Event CellChange(ByVal Sender As Object, ByVal e As CellChangeEventArgs)
    Public Event LeaveCell(ByVal Sender As Object, ByVal e As LeaveCellEventArgs)
    Public Event LeaveRow(ByVal Sender As Object, ByVal e As LeaveRowEventArgs)
    Public Event RowColChange(ByVal Sender As Object, ByVal e As RowColChangeEventArgs)
    Public Event GetCellText(ByVal Sender As Object, ByVal e As GetCellTextEventArgs)
    Public Event OwnerDrawCell(ByVal Sender As Object, ByVal e As OwnerDrawCellEventArgs)
    Public Event ButtonClick(ByVal Sender As Object, ByVal e As ButtonClickEventArgs)
    Public Event MaskError(ByVal Sender As Object, ByVal e As MaskErrorEventArgs)

    Friend ReadOnly RowList As New List(Of RowData)
    Friend ReadOnly ColList As New List(Of ColData)
    Friend ReadOnly Merges As New List(Of MergeArea)
    Friend ReadOnly Charts As New Dictionary(Of Long, Chart)
    Private m_FixedRows As Integer = 1, m_FixedCols As Integer = 1
    Private m_TopRow As Integer = 1, m_LeftCol As Integer = 1
    Private m_Row As Integer = 1, m_Col As Integer = 1, m_AnchorRow As Integer = 1, m_AnchorCol As Integer = 1
    Private m_AutoRedraw As Boolean = True, m_Locked As Boolean
    Private m_SortCol As Integer = -1, m_SortAscending As Boolean
    Private m_Dragging As Boolean, m_ResizeCol As Integer = -1
    Private ReadOnly m_VScroll As New VScrollBar(), m_HScroll As New HScrollBar()
    Private m_Editor As Control, m_EditRow As Integer, m_EditCol As Integer
    Private m_Table As DataTable, m_BindSource As Object, m_BindMember As String
    Private m_DefaultFont As Font = New Font("Tahoma", 8.25!)
    Private ReadOnly m_Images As New ImageCollection(), m_PageSetup As New PageSetup()

    Public ExtendLastCol As Boolean, DisplayFocusRect As Boolean = True, BoldFixedCell As Boolean = True
    Public AllowUserResizing As Boolean = True, AllowUserSort As Boolean
    Public DisplayRowNumber As Boolean
    Public FixedRowColStyle As FixedRowColStyleEnum, SelectionMode As SelectionModeEnum
    Public ReadonlyFocusRect As FocusRectEnum = FocusRectEnum.Solid, DrawMode As DrawModeEnum
    Public BorderStyle As BorderStyleEnum = BorderStyleEnum.FixedSingle, DateFormat As DateFormatEnum
    Public CheckedImage As Bitmap, UncheckedImage As Bitmap
    Public BackColorFixed As Color = SystemColors.Control, BackColorFixedSel As Color = Color.FromArgb(200, 210, 230)
    Public BackColorBkg As Color = SystemColors.AppWorkspace, BackColor1 As Color = Color.White, BackColor2 As Color = Color.White
    Public CellBorderColorFixed As Color = Color.Gray, GridColor As Color = Color.Silver
    Public LastErrorMessage As String, Filename As String = ""

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.Selectable, True)
        m_VScroll.Dock = DockStyle.Right : m_HScroll.Dock = DockStyle.Bottom
        Controls.Add(m_VScroll) : Controls.Add(m_HScroll)
        AddHandler m_VScroll.ValueChanged, Sub() TopRow = m_VScroll.Value
        AddHandler m_HScroll.ValueChanged, Sub()
                                               m_LeftCol = m_HScroll.Value : Invalidate()
                                           End Sub
        SetSize(50, 10)
    End Sub

#Region " Size and data "
    Private Sub SetSize(ByVal rowCount As Integer, ByVal colCount As Integer)
        While RowList.Count > rowCount : RowList.RemoveAt(RowList.Count - 1) : End While
        While RowList.Count < rowCount : RowList.Add(New RowData()) : End While
        While ColList.Count > colCount : ColList.RemoveAt(ColList.Count - 1) : End While
        While ColList.Count < colCount : ColList.Add(New ColData()) : End While
        For Each rd As RowData In RowList
            If rd.Cells.Count > colCount Then rd.Cells.RemoveRange(colCount, rd.Cells.Count - colCount)
        Next
        Merges.RemoveAll(Function(m) m.R2 >= rowCount OrElse m.C2 >= colCount)
        m_Row = Clamp(m_Row, m_FixedRows, rowCount - 1) : m_Col = Clamp(m_Col, m_FixedCols, colCount - 1)
        m_AnchorRow = m_Row : m_AnchorCol = m_Col
        m_TopRow = Clamp(m_TopRow, m_FixedRows, rowCount - 1) : m_LeftCol = Clamp(m_LeftCol, m_FixedCols, colCount - 1)
        Redraw()
    End Sub

    Private Shared Function Clamp(ByVal v As Integer, ByVal lo As Integer, ByVal hi As Integer) As Integer
        Return Math.Max(lo, Math.Min(hi, v))
    End Function

    Public Property Rows() As Integer
        Get
            Return RowList.Count
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then Throw New ArgumentOutOfRangeException("Rows")
            SetSize(value, ColList.Count)
        End Set
    End Property

    Public Property Cols() As Integer
        Get
            Return ColList.Count
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then Throw New ArgumentOutOfRangeException("Cols")
            SetSize(RowList.Count, value)
        End Set
    End Property

    Public Property FixedRows() As Integer
        Get
            Return m_FixedRows
        End Get
        Set(ByVal value As Integer)
            m_FixedRows = value : SetSize(Math.Max(RowList.Count, value + 1), ColList.Count)
        End Set
    End Property

    Public Property FixedCols() As Integer
        Get
            Return m_FixedCols
        End Get
        Set(ByVal value As Integer)
            m_FixedCols = value : SetSize(RowList.Count, Math.Max(ColList.Count, value + 1))
        End Set
    End Property

    Public Property DefaultFont() As Font
        Get
            Return m_DefaultFont
        End Get
        Set(ByVal value As Font)
            m_DefaultFont = value : Redraw()
        End Set
    End Property

    ''' <summary>False holds every redraw until it is True again and Refresh is called.</summary>
    Public Property AutoRedraw() As Boolean
        Get
            Return m_AutoRedraw
        End Get
        Set(ByVal value As Boolean)
            m_AutoRedraw = value
        End Set
    End Property

    ''' <summary>True makes every cell read-only.</summary>
    Public Property Locked() As Boolean
        Get
            Return m_Locked
        End Get
        Set(ByVal value As Boolean)
            m_Locked = value
        End Set
    End Property

    Public Property TopRow() As Integer
        Get
            Return m_TopRow
        End Get
        Set(ByVal value As Integer)
            m_TopRow = Clamp(value, m_FixedRows, RowList.Count - 1)
            Invalidate()
        End Set
    End Property

    Public ReadOnly Property Images() As ImageCollection
        Get
            Return m_Images
        End Get
    End Property

    Public ReadOnly Property PageSetup() As PageSetup
        Get
            Return m_PageSetup
        End Get
    End Property

    Friend Function GetData(ByVal r As Integer, ByVal c As Integer, ByVal create As Boolean) As CellData
        If r < 0 OrElse r >= RowList.Count OrElse c < 0 OrElse c >= ColList.Count Then
            If create Then Throw New ArgumentOutOfRangeException("Cell", "Cell (" & r & ", " & c & ") is outside the grid.")
            Return Nothing
        End If
        Dim cells As List(Of CellData) = RowList(r).Cells
        If c < cells.Count AndAlso cells(c) IsNot Nothing Then Return cells(c)
        If Not create Then Return Nothing
        While cells.Count <= c : cells.Add(Nothing) : End While
        cells(c) = New CellData()
        Return cells(c)
    End Function

    Friend Sub Redraw()
        If m_AutoRedraw Then UpdateScrollBars() : Invalidate()
    End Sub

    Public Overrides Sub Refresh()
        UpdateScrollBars()
        MyBase.Refresh()
    End Sub

    Public Function Cell(ByVal row As Integer, ByVal col As Integer) As Global.FlexCell.Cell
        GetData(row, col, True)
        Return New Global.FlexCell.Cell(Me, row, col)
    End Function

    Public Function Column(ByVal col As Integer) As Global.FlexCell.Column
        Return New Global.FlexCell.Column(Me, ColList(col))
    End Function

    Public Function Row(ByVal r As Integer) As Global.FlexCell.Row
        Return New Global.FlexCell.Row(Me, RowList(r))
    End Function

    Public Function Range(ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer) As Global.FlexCell.Range
        Return New Global.FlexCell.Range(Me, firstRow, firstCol, lastRow, lastCol)
    End Function

    Public Function ComboBox(ByVal col As Integer) As Global.FlexCell.ComboBox
        If ColList(col).Combo Is Nothing Then ColList(col).Combo = New Global.FlexCell.ComboBox()
        Return ColList(col).Combo
    End Function

    Public ReadOnly Property ActiveCell() As Global.FlexCell.Cell
        Get
            Return New Global.FlexCell.Cell(Me, m_Row, m_Col)
        End Get
    End Property

    Public ReadOnly Property Selection() As Global.FlexCell.Range
        Get
            If SelectionMode = SelectionModeEnum.ByRow Then Return Range(m_AnchorRow, m_FixedCols, m_Row, ColList.Count - 1)
            Return Range(m_AnchorRow, m_AnchorCol, m_Row, m_Col)
        End Get
    End Property

    Friend Sub SetSelection(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
        CommitEdit()
        m_AnchorRow = r2 : m_AnchorCol = c2 : m_Row = r1 : m_Col = c1
        Redraw()
    End Sub

    Friend Function FindMerge(ByVal r As Integer, ByVal c As Integer) As MergeArea
        For Each m As MergeArea In Merges
            If m.Contains(r, c) Then Return m
        Next
        Return Nothing
    End Function

    Friend Sub Unmerge(ByVal rg As Global.FlexCell.Range)
        Merges.RemoveAll(Function(m) m.R1 <= rg.LastRow AndAlso m.R2 >= rg.FirstRow AndAlso m.C1 <= rg.LastCol AndAlso m.C2 >= rg.FirstCol)
    End Sub

    Friend Sub InsertRows(ByVal at As Integer, ByVal n As Integer)
        For i As Integer = 1 To n : RowList.Insert(at, New RowData()) : Next
        ShiftMerges(True, at, n)
        Redraw()
    End Sub

    ''' <summary>Deletes up to n rows from at; one row below the fixed rows always stays.</summary>
    Friend Sub DeleteRows(ByVal at As Integer, ByVal n As Integer)
        n = Math.Min(n, Math.Min(RowList.Count - at, RowList.Count - m_FixedRows - 1))
        If n <= 0 Then Return
        RowList.RemoveRange(at, n)
        ShiftMerges(True, at, -n)
        SetSize(RowList.Count, ColList.Count)
    End Sub

    Friend Sub InsertCols(ByVal at As Integer, ByVal n As Integer)
        For i As Integer = 1 To n : ColList.Insert(at, New ColData()) : Next
        For Each rd As RowData In RowList
            If rd.Cells.Count > at Then rd.Cells.InsertRange(at, New CellData(n - 1) {})
        Next
        ShiftMerges(False, at, n)
        Redraw()
    End Sub

    ''' <summary>Deletes up to n columns from at; one column right of the fixed columns always stays.</summary>
    Friend Sub DeleteCols(ByVal at As Integer, ByVal n As Integer)
        n = Math.Min(n, Math.Min(ColList.Count - at, ColList.Count - m_FixedCols - 1))
        If n <= 0 Then Return
        ColList.RemoveRange(at, n)
        For Each rd As RowData In RowList
            If rd.Cells.Count > at Then rd.Cells.RemoveRange(at, Math.Min(n, rd.Cells.Count - at))
        Next
        ShiftMerges(False, at, -n)
        SetSize(RowList.Count, ColList.Count)
    End Sub

    ''' <summary>Moves the merges at or past at by n rows (or columns): n inserted, or -n deleted,
    ''' which first drops the merges that reach into the deleted ones.</summary>
    Private Sub ShiftMerges(ByVal byRow As Boolean, ByVal at As Integer, ByVal n As Integer)
        If n < 0 Then Merges.RemoveAll(Function(m) If(byRow, m.R2 >= at AndAlso m.R1 < at - n, m.C2 >= at AndAlso m.C1 < at - n))
        For Each m As MergeArea In Merges
            If byRow Then
                If m.R1 >= at Then m.R1 += n
                If m.R2 >= at Then m.R2 += n
            Else
                If m.C1 >= at Then m.C1 += n
                If m.C2 >= at Then m.C2 += n
            End If
        Next
    End Sub

    ''' <summary>Stored text, or what a GetCellText handler supplies for the cell.</summary>
    Friend Function DisplayText(ByVal r As Integer, ByVal c As Integer) As String
        Dim d As CellData = GetData(r, c, False)
        Dim e As New GetCellTextEventArgs(r, c, If(d Is Nothing, "", d.Text))
        RaiseEvent GetCellText(Me, e)
        Return e.Text
    End Function

    ''' <summary>Writes a cell's text; a user's edit is refused on a locked cell, goes to the bound
    ''' row and raises CellChange.</summary>
    Friend Function SetText(ByVal r As Integer, ByVal c As Integer, ByVal text As String, ByVal user As Boolean) As Boolean
        If user AndAlso IsLocked(r, c) Then Return False
        If user AndAlso m_Table IsNot Nothing AndAlso r >= m_FixedRows AndAlso c >= m_FixedCols AndAlso Not WriteBound(r, c, text) Then Return False
        GetData(r, c, True).Text = If(text, "")
        If user Then RaiseEvent CellChange(Me, New CellChangeEventArgs(r, c))
        Redraw()
        Return True
    End Function

    Friend Function IsLocked(ByVal r As Integer, ByVal c As Integer) As Boolean
        Dim d As CellData = GetData(r, c, False)
        Return m_Locked OrElse ColList(c).Locked OrElse (d IsNot Nothing AndAlso d.Locked) OrElse r < m_FixedRows OrElse c < m_FixedCols
    End Function

    Friend Function EffAlign(ByVal r As Integer, ByVal c As Integer) As AlignmentEnum
        Dim d As CellData = GetData(r, c, False)
        If d IsNot Nothing AndAlso d.Align >= 0 Then Return CType(d.Align, AlignmentEnum)
        Return CType(ColList(c).Align, AlignmentEnum)
    End Function

    Friend Function EffFont(ByVal r As Integer, ByVal c As Integer) As Font
        Dim d As CellData = GetData(r, c, False)
        If d IsNot Nothing AndAlso d.Font IsNot Nothing Then Return d.Font
        Return m_DefaultFont
    End Function

    Friend Function EffType(ByVal r As Integer, ByVal c As Integer) As CellTypeEnum
        Dim d As CellData = GetData(r, c, False)
        Dim t As Integer = If(d Is Nothing OrElse d.CellType = CellTypeEnum.DefaultType, ColList(c).CellType, d.CellType)
        Return CType(If(t = CellTypeEnum.DefaultType, CellTypeEnum.TextBox, t), CellTypeEnum)
    End Function

    Friend Function EffMask(ByVal r As Integer, ByVal c As Integer) As MaskEnum
        Dim d As CellData = GetData(r, c, False)
        Return CType(If(d Is Nothing OrElse d.Mask = MaskEnum.DefaultMask, ColList(c).Mask, d.Mask), MaskEnum)
    End Function

    Friend Function RowBackColor(ByVal r As Integer) As Color
        Return If((r - m_FixedRows) Mod 2 = 0, BackColor1, BackColor2)
    End Function
#End Region

#Region " Layout "
    Friend Function ColW(ByVal c As Integer) As Integer
        Return If(ColList(c).Visible, ColList(c).Width, 0)
    End Function

    Friend Function RowH(ByVal r As Integer) As Integer
        Return If(RowList(r).Visible, RowList(r).Height, 0)
    End Function

    Private Function FixedWidth() As Integer
        Return Span(0, m_FixedCols, AddressOf ColW)
    End Function

    Private Function FixedHeight() As Integer
        Return Span(0, m_FixedRows, AddressOf RowH)
    End Function

    ''' <summary>From the start of item first to the start of item i, in the given sizes; negative
    ''' when i comes before first.</summary>
    Friend Shared Function Span(ByVal first As Integer, ByVal i As Integer, ByVal size As Func(Of Integer, Integer)) As Integer
        Dim d As Integer
        For k As Integer = first To i - 1 : d += size(k) : Next
        For k As Integer = i To first - 1 : d -= size(k) : Next
        Return d
    End Function

    ''' <summary>Left of a column on the screen; scrolled columns count from LeftCol.</summary>
    Friend Function ColX(ByVal c As Integer) As Integer
        If c < m_FixedCols Then Return Span(0, c, AddressOf ColW)
        Return FixedWidth() + Span(m_LeftCol, c, AddressOf ColW)
    End Function

    Friend Function RowY(ByVal r As Integer) As Integer
        If r < m_FixedRows Then Return Span(0, r, AddressOf RowH)
        Return FixedHeight() + Span(m_TopRow, r, AddressOf RowH)
    End Function

    ''' <summary>The last visible column stretches to the right edge when ExtendLastCol is set.</summary>
    Private Function ScreenColW(ByVal c As Integer) As Integer
        If ExtendLastCol AndAlso c = LastVisibleCol() Then Return Math.Max(ColW(c), ViewWidth() - ColX(c))
        Return ColW(c)
    End Function

    Private Function LastVisibleCol() As Integer
        For c As Integer = ColList.Count - 1 To 0 Step -1
            If ColList(c).Visible Then Return c
        Next
        Return -1
    End Function

    Private Function ViewWidth() As Integer
        Return ClientSize.Width - If(m_VScroll.Visible, m_VScroll.Width, 0)
    End Function

    Private Function ViewHeight() As Integer
        Return ClientSize.Height - If(m_HScroll.Visible, m_HScroll.Height, 0)
    End Function

    ''' <summary>Screen rectangle of a cell, or of the merged block it belongs to.</summary>
    Friend Function CellRect(ByVal r As Integer, ByVal c As Integer) As Rectangle
        Dim m As MergeArea = FindMerge(r, c)
        If m Is Nothing Then Return New Rectangle(ColX(c), RowY(r), ScreenColW(c), RowH(r))
        Return Rectangle.FromLTRB(ColX(m.C1), RowY(m.R1), ColX(m.C2) + ScreenColW(m.C2), RowY(m.R2) + RowH(m.R2))
    End Function

    Private Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef r As Integer, ByRef c As Integer) As Boolean
        r = -1 : c = -1
        Dim fw As Integer = FixedWidth(), fh As Integer = FixedHeight()
        For i As Integer = If(y < fh, 0, m_TopRow) To RowList.Count - 1
            If y >= RowY(i) AndAlso y < RowY(i) + RowH(i) Then r = i : Exit For
            If RowY(i) > y Then Exit For
        Next
        For i As Integer = If(x < fw, 0, m_LeftCol) To ColList.Count - 1
            If x >= ColX(i) AndAlso x < ColX(i) + ScreenColW(i) Then c = i : Exit For
            If ColX(i) > x Then Exit For
        Next
        Return r >= 0 AndAlso c >= 0
    End Function

    Private Sub UpdateScrollBars()
        Dim h As Integer = FixedHeight(), w As Integer = FixedWidth()
        For r As Integer = m_FixedRows To RowList.Count - 1 : h += RowH(r) : Next
        For c As Integer = m_FixedCols To ColList.Count - 1 : w += ColW(c) : Next
        m_VScroll.Visible = h > ClientSize.Height AndAlso RowList.Count > m_FixedRows
        m_HScroll.Visible = w > ClientSize.Width AndAlso ColList.Count > m_FixedCols
        m_VScroll.Minimum = m_FixedRows : m_VScroll.Maximum = Math.Max(m_FixedRows, RowList.Count - 1) : m_VScroll.LargeChange = 1
        m_HScroll.Minimum = m_FixedCols : m_HScroll.Maximum = Math.Max(m_FixedCols, ColList.Count - 1) : m_HScroll.LargeChange = 1
        m_VScroll.Value = Clamp(m_TopRow, m_VScroll.Minimum, m_VScroll.Maximum)
        m_HScroll.Value = Clamp(m_LeftCol, m_HScroll.Minimum, m_HScroll.Maximum)
    End Sub

    ''' <summary>Scrolls so that the cell is in view.</summary>
    Friend Sub ScrollTo(ByVal r As Integer, ByVal c As Integer)
        If r >= m_FixedRows Then
            If r < m_TopRow Then m_TopRow = r
            While m_TopRow < r AndAlso RowY(r) + RowH(r) > ViewHeight() : m_TopRow += 1 : End While
        End If
        If c >= m_FixedCols Then
            If c < m_LeftCol Then m_LeftCol = c
            While m_LeftCol < c AndAlso ColX(c) + ColW(c) > ViewWidth() : m_LeftCol += 1 : End While
        End If
        Redraw()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        UpdateScrollBars()
        Invalidate()
    End Sub
#End Region

#Region " Drawing "
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.Clear(BackColorBkg)
        Dim fw As Integer = FixedWidth(), fh As Integer = FixedHeight()
        Dim vw As Integer = ViewWidth(), vh As Integer = ViewHeight()
        Dim fixedR As New List(Of Integer), fixedC As New List(Of Integer), scrollR As New List(Of Integer), scrollC As New List(Of Integer)
        For r As Integer = 0 To m_FixedRows - 1 : fixedR.Add(r) : Next
        For c As Integer = 0 To m_FixedCols - 1 : fixedC.Add(c) : Next
        Dim y As Integer = fh
        For r As Integer = m_TopRow To RowList.Count - 1
            If y > vh Then Exit For
            If RowList(r).Visible Then scrollR.Add(r) : y += RowH(r)
        Next
        Dim x As Integer = fw
        For c As Integer = m_LeftCol To ColList.Count - 1
            If x > vw Then Exit For
            If ColList(c).Visible Then scrollC.Add(c) : x += ColW(c)
        Next
        Dim px As Func(Of Integer, Integer) = AddressOf ColX, py As Func(Of Integer, Integer) = AddressOf RowY
        Dim pw As Func(Of Integer, Integer) = AddressOf ScreenColW
        g.SetClip(Rectangle.FromLTRB(fw, fh, vw, vh)) : Render(g, scrollR, scrollC, px, py, pw, False)
        g.SetClip(Rectangle.FromLTRB(0, fh, fw, vh)) : Render(g, scrollR, fixedC, px, py, pw, False)
        g.SetClip(Rectangle.FromLTRB(fw, 0, vw, fh)) : Render(g, fixedR, scrollC, px, py, pw, False)
        g.SetClip(Rectangle.FromLTRB(0, 0, fw, fh)) : Render(g, fixedR, fixedC, px, py, pw, False)
        g.SetClip(Rectangle.FromLTRB(fw, fh, vw, vh))
        If DisplayFocusRect AndAlso Not (ReadonlyFocusRect = FocusRectEnum.None AndAlso IsLocked(m_Row, m_Col)) Then
            Dim rc As Rectangle = CellRect(m_Row, m_Col)
            Using p As New Pen(Color.Black, 2)
                g.DrawRectangle(p, rc.X + 1, rc.Y + 1, rc.Width - 2, rc.Height - 2)
            End Using
        End If
        g.ResetClip()
    End Sub

    ''' <summary>Draws the given rows and columns, each merged block once, at the positions the
    ''' functions give (the screen's or a printed page's).</summary>
    Friend Sub Render(ByVal g As Graphics, ByVal rows As List(Of Integer), ByVal cols As List(Of Integer), ByVal colX As Func(Of Integer, Integer), ByVal rowY As Func(Of Integer, Integer), ByVal colW As Func(Of Integer, Integer), ByVal printing As Boolean)
        Dim drawn As New HashSet(Of MergeArea)
        Dim sel As Global.FlexCell.Range = Selection
        For Each r As Integer In rows
            For Each c As Integer In cols
                Dim m As MergeArea = FindMerge(r, c)
                If m Is Nothing Then m = New MergeArea(r, c, r, c) Else If Not drawn.Add(m) Then Continue For
                Dim rc As Rectangle = Rectangle.FromLTRB(colX(m.C1), rowY(m.R1), colX(m.C2) + colW(m.C2), rowY(m.R2) + RowH(m.R2))
                DrawCell(g, m.R1, m.C1, rc, printing, sel)
                DrawBorders(g, m, rc, colX, rowY, colW)
            Next
        Next
    End Sub

    Private Sub DrawCell(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal rc As Rectangle, ByVal printing As Boolean, ByVal s As Global.FlexCell.Range)
        Dim d As CellData = GetData(r, c, False)
        If printing AndAlso d IsNot Nothing AndAlso Not d.Printable Then Return
        Dim isFixed As Boolean = r < m_FixedRows OrElse c < m_FixedCols
        Dim back As Color
        If isFixed Then
            back = If(Not printing AndAlso ((r >= s.FirstRow AndAlso r <= s.LastRow) OrElse (c >= s.FirstCol AndAlso c <= s.LastCol)), BackColorFixedSel, BackColorFixed)
            If d IsNot Nothing AndAlso Not d.Back.IsEmpty Then back = d.Back
        Else
            back = If(d Is Nothing OrElse d.Back.IsEmpty, RowBackColor(r), d.Back)
            If Not printing AndAlso r >= s.FirstRow AndAlso r <= s.LastRow AndAlso c >= s.FirstCol AndAlso c <= s.LastCol AndAlso Not (r = m_Row AndAlso c = m_Col) Then back = Blend(back, SystemColors.Highlight)
        End If
        Using b As New SolidBrush(back)
            g.FillRectangle(b, rc)
        End Using
        If isFixed AndAlso Not printing AndAlso FixedRowColStyle = FixedRowColStyleEnum.ThreeD Then
            ControlPaint.DrawBorder3D(g, rc, Border3DStyle.RaisedInner)
        ElseIf Not printing Then
            Using p As New Pen(If(isFixed, CellBorderColorFixed, GridColor))
                g.DrawLine(p, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1)
                g.DrawLine(p, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
            End Using
        End If
        If Not isFixed AndAlso DrawMode = DrawModeEnum.OwnerDraw AndAlso Not printing Then
            Dim e As New OwnerDrawCellEventArgs(r, c, g, rc)
            RaiseEvent OwnerDrawCell(Me, e)
            If e.Handled Then Return
        End If
        Dim inner As Rectangle = Rectangle.Inflate(rc, -2, -1)
        Dim align As AlignmentEnum = EffAlign(r, c)
        Dim img As Image = If(d Is Nothing, Nothing, m_Images.Find(d.ImageKey))
        If img IsNot Nothing Then DrawPicture(g, img, inner, align)
        Dim text As String = DisplayText(r, c)
        If isFixed AndAlso DisplayRowNumber AndAlso c = 0 AndAlso r >= m_FixedRows AndAlso text = "" Then text = r.ToString()
        Dim font As Font = EffFont(r, c)
        If isFixed AndAlso BoldFixedCell AndAlso Not font.Bold Then font = New Font(font, font.Style Or FontStyle.Bold)
        Dim fore As Color = If(d Is Nothing OrElse d.Fore.IsEmpty, ForeColor, d.Fore)
        If Not isFixed Then
            Select Case EffType(r, c)
                Case CellTypeEnum.CheckBox
                    Dim box As New Rectangle(rc.X + (rc.Width - 13) \ 2, rc.Y + (rc.Height - 13) \ 2, 13, 13)
                    Dim pic As Image = If(text = "1", CheckedImage, UncheckedImage)
                    If pic IsNot Nothing Then g.DrawImage(pic, box) Else ControlPaint.DrawCheckBox(g, box, If(text = "1", ButtonState.Checked Or ButtonState.Flat, ButtonState.Flat))
                    Return
                Case CellTypeEnum.Button
                    If Not printing Then
                        Dim btn As New Rectangle(rc.Right - 18, rc.Y + 1, 17, rc.Height - 3)
                        ControlPaint.DrawButton(g, btn, ButtonState.Normal)
                        TextRenderer.DrawText(g, "...", m_DefaultFont, btn, Color.Black)
                        inner.Width -= 18
                    End If
                Case CellTypeEnum.HyperLink
                    fore = Color.Blue : font = New Font(font, font.Style Or FontStyle.Underline)
                Case CellTypeEnum.ComboBox
                    If Not printing AndAlso r = m_Row AndAlso c = m_Col Then
                        ControlPaint.DrawComboButton(g, New Rectangle(rc.Right - 17, rc.Y + 1, 16, rc.Height - 3), ButtonState.Normal)
                        inner.Width -= 17
                    End If
                Case CellTypeEnum.Calendar
                    text = FormatDate(text)
            End Select
            text = FormatNumber(text, ColList(c).FormatString)
        End If
        If text <> "" Then
            Using sf As StringFormat = MakeFormat(align, IsNumeric(text), d IsNot Nothing AndAlso d.Wrap), br As New SolidBrush(fore)
                g.DrawString(text, font, br, inner, sf)
            End Using
        End If
        If Charts.ContainsKey(Key(r, c)) Then Charts(Key(r, c)).Draw(g, rc)
    End Sub

    Friend Shared Function Key(ByVal r As Integer, ByVal c As Integer) As Long
        Return CLng(r) * 100000L + c
    End Function

    Private Shared Function Blend(ByVal a As Color, ByVal b As Color) As Color
        Return Color.FromArgb((a.R * 2 + b.R) \ 3, (a.G * 2 + b.G) \ 3, (a.B * 2 + b.B) \ 3)
    End Function

    Private Shared Function FormatNumber(ByVal text As String, ByVal fmt As String) As String
        Dim v As Double
        If fmt <> "" AndAlso Double.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, v) Then Return v.ToString(fmt)
        Return text
    End Function

    ''' <summary>A date shown in DateFormat; text that is no date stays as it is.</summary>
    Friend Function FormatDate(ByVal text As String) As String
        Dim dt As Date
        Dim formats() As String = {"MM-dd-yyyy", "yyyy-MM-dd", "yy-MM-dd", "M/d/yyyy", "yyyy/M/d"}
        If Not Date.TryParseExact(text, formats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt) AndAlso Not Date.TryParse(text, dt) Then Return text
        Select Case DateFormat
            Case DateFormatEnum.MMDDYYYY : Return dt.ToString("MM-dd-yyyy")
            Case DateFormatEnum.YYYYMMDD : Return dt.ToString("yyyy-MM-dd")
            Case DateFormatEnum.yymmdd : Return dt.ToString("yy-MM-dd")
        End Select
        Return dt.ToShortDateString()
    End Function

    ''' <summary>General puts numbers right and text left, and centres vertically.</summary>
    Friend Shared Function MakeFormat(ByVal align As AlignmentEnum, ByVal number As Boolean, ByVal wrap As Boolean) As StringFormat
        Dim sf As New StringFormat()
        Dim h As Integer = CInt(align) \ 4, v As Integer = CInt(align) Mod 4
        If h = 0 Then h = If(number, 3, 1)
        sf.Alignment = If(h = 1, StringAlignment.Near, If(h = 2, StringAlignment.Center, StringAlignment.Far))
        sf.LineAlignment = If(v = 1, StringAlignment.Near, If(v = 3, StringAlignment.Far, StringAlignment.Center))
        If Not wrap Then sf.FormatFlags = StringFormatFlags.NoWrap
        Return sf
    End Function

    ''' <summary>General in a direction stretches the picture that way; otherwise it keeps its size
    ''' and sits where the alignment says.</summary>
    Private Shared Sub DrawPicture(ByVal g As Graphics, ByVal img As Image, ByVal rc As Rectangle, ByVal align As AlignmentEnum)
        Dim h As Integer = CInt(align) \ 4, v As Integer = CInt(align) Mod 4
        Dim w As Integer = If(h = 0, rc.Width, Math.Min(img.Width, rc.Width))
        Dim ht As Integer = If(v = 0, rc.Height, Math.Min(img.Height, rc.Height))
        Dim x As Integer = If(h = 2, rc.X + (rc.Width - w) \ 2, If(h = 3, rc.Right - w, rc.X))
        Dim y As Integer = If(v = 2, rc.Y + (rc.Height - ht) \ 2, If(v = 3, rc.Bottom - ht, rc.Y))
        g.DrawImage(img, x, y, w, ht)
    End Sub

    ''' <summary>Each cell's own edges; inside a merged block only the edges on its outline. A sort
    ''' triangle on the heading of a sortable column.</summary>
    Private Sub DrawBorders(ByVal g As Graphics, ByVal m As MergeArea, ByVal rc As Rectangle, ByVal colX As Func(Of Integer, Integer), ByVal rowY As Func(Of Integer, Integer), ByVal colW As Func(Of Integer, Integer))
        For r As Integer = m.R1 To m.R2
            For c As Integer = m.C1 To m.C2
                Dim d As CellData = GetData(r, c, False)
                If d Is Nothing Then Continue For
                Dim x1 As Integer = colX(c), x2 As Integer = colX(c) + colW(c) - 1, y1 As Integer = rowY(r), y2 As Integer = rowY(r) + RowH(r) - 1
                If c = m.C1 Then EdgeLine(g, d.Edges(0), x1, y1, x1, y2)
                If r = m.R1 Then EdgeLine(g, d.Edges(1), x1, y1, x2, y1)
                If c = m.C2 Then EdgeLine(g, d.Edges(2), x2, y1, x2, y2)
                If r = m.R2 Then EdgeLine(g, d.Edges(3), x1, y2, x2, y2)
            Next
        Next
        Dim a As CellData = GetData(m.R1, m.C1, False)
        If a IsNot Nothing Then
            EdgeLine(g, a.Edges(4), rc.Left, rc.Top, rc.Right - 1, rc.Bottom - 1)
            EdgeLine(g, a.Edges(5), rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Top)
        End If
        If AllowUserSort AndAlso m.R2 = m_FixedRows - 1 AndAlso m.C1 >= m_FixedCols AndAlso SortableCol(m.C1) Then
            Dim t As Rectangle = SortTriangle(rc)
            Dim pts() As Point
            If m_SortCol = m.C1 AndAlso Not m_SortAscending Then
                pts = {New Point(t.Left, t.Top), New Point(t.Right, t.Top), New Point(t.Left + t.Width \ 2, t.Bottom)}
            Else
                pts = {New Point(t.Left, t.Bottom), New Point(t.Right, t.Bottom), New Point(t.Left + t.Width \ 2, t.Top)}
            End If
            g.FillPolygon(If(m_SortCol = m.C1, Brushes.Black, Brushes.Gray), pts)
        End If
    End Sub

    Private Shared Function SortTriangle(ByVal rc As Rectangle) As Rectangle
        Return New Rectangle(rc.Right - 12, rc.Y + (rc.Height - 5) \ 2, 8, 5)
    End Function

    Private Function SortableCol(ByVal c As Integer) As Boolean
        Return ColList(c).SortIndicator = SortIndicatorEnum.flexSortOnTriangleClick OrElse ColList(c).SortIndicator = SortIndicatorEnum.flexSortOnAnyClick
    End Function

    Private Shared Sub EdgeLine(ByVal g As Graphics, ByVal style As Byte, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        If style = 0 Then Return
        Using p As New Pen(Color.Black, If(style = LineStyleEnum.Thick, 2, 1))
            g.DrawLine(p, x1, y1, x2, y2)
        End Using
    End Sub
#End Region

#Region " Mouse and keyboard "
    ''' <summary>Moves the active cell: LeaveRow (which may cancel), LeaveCell, then RowColChange.</summary>
    Friend Function MoveTo(ByVal r As Integer, ByVal c As Integer, ByVal extend As Boolean) As Boolean
        r = Clamp(r, m_FixedRows, RowList.Count - 1) : c = Clamp(c, m_FixedCols, ColList.Count - 1)
        Dim m As MergeArea = FindMerge(r, c)
        If m IsNot Nothing AndAlso Not extend Then r = m.R1 : c = m.C1
        CommitEdit()
        If r <> m_Row OrElse c <> m_Col Then
            If r <> m_Row Then
                Dim lr As New LeaveRowEventArgs(m_Row)
                RaiseEvent LeaveRow(Me, lr)
                If lr.Cancel Then Return False
            End If
            RaiseEvent LeaveCell(Me, New LeaveCellEventArgs(m_Row, m_Col))
            m_Row = r : m_Col = c
            RaiseEvent RowColChange(Me, New RowColChangeEventArgs(r, c))
        End If
        If Not extend Then m_AnchorRow = r : m_AnchorCol = c
        ScrollTo(r, c)
        Invalidate()
        Return True
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        Dim r, c As Integer
        If e.Button <> MouseButtons.Left OrElse Not HitTest(e.X, e.Y, r, c) Then Return
        Dim rc As Rectangle = CellRect(r, c)
        If r < m_FixedRows AndAlso c >= m_FixedCols Then
            If AllowUserResizing AndAlso Math.Abs(e.X - rc.Right) <= 3 Then m_ResizeCol = c : Return
            If AllowUserSort AndAlso SortableCol(c) AndAlso (ColList(c).SortIndicator = SortIndicatorEnum.flexSortOnAnyClick OrElse Rectangle.Inflate(SortTriangle(rc), 3, 3).Contains(e.Location)) Then Sort(c)
            Return
        End If
        If c < m_FixedCols AndAlso r >= m_FixedRows Then
            If MoveTo(r, m_FixedCols, False) Then m_AnchorCol = ColList.Count - 1 : m_Dragging = True
            Return
        End If
        If r < m_FixedRows Then Return
        Dim wasActive As Boolean = (FindMerge(r, c) Is Nothing AndAlso r = m_Row AndAlso c = m_Col)
        If Not MoveTo(r, c, (ModifierKeys And Keys.Shift) <> 0) Then Return
        m_Dragging = True
        If (ModifierKeys And Keys.Shift) <> 0 Then Return
        Select Case EffType(m_Row, m_Col)
            Case CellTypeEnum.CheckBox
                ToggleCheck()
            Case CellTypeEnum.Button
                If e.X >= rc.Right - 18 OrElse wasActive Then RaiseEvent ButtonClick(Me, New ButtonClickEventArgs(m_Row, m_Col))
            Case CellTypeEnum.HyperLink
                Dim link As String = DisplayText(m_Row, m_Col)
                If link <> "" Then Process.Start("xdg-open", """" & link & """")
            Case CellTypeEnum.ComboBox, CellTypeEnum.Calendar
                BeginEdit(Nothing)
        End Select
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If m_ResizeCol >= 0 Then
            ColList(m_ResizeCol).Width = Math.Max(4, e.X - ColX(m_ResizeCol)) : Redraw()
            Return
        End If
        Dim r, c As Integer
        If m_Dragging AndAlso e.Button = MouseButtons.Left AndAlso HitTest(e.X, e.Y, r, c) AndAlso r >= m_FixedRows AndAlso c >= m_FixedCols Then
            If r <> m_Row OrElse c <> m_Col Then MoveTo(r, c, True)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        m_Dragging = False : m_ResizeCol = -1
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        If EffType(m_Row, m_Col) = CellTypeEnum.TextBox Then BeginEdit(Nothing)
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Dim page As Integer = Math.Max(1, ViewHeight() \ 20)
        Select Case e.KeyCode
            Case Keys.Up : MoveTo(m_Row - 1, m_Col, e.Shift)
            Case Keys.Down, Keys.Enter : MoveTo(m_Row + 1, m_Col, e.Shift)
            Case Keys.Left : MoveTo(m_Row, m_Col - 1, e.Shift)
            Case Keys.Right : MoveTo(m_Row, m_Col + 1, e.Shift)
            Case Keys.PageUp : MoveTo(m_Row - page, m_Col, e.Shift)
            Case Keys.PageDown : MoveTo(m_Row + page, m_Col, e.Shift)
            Case Keys.Home : MoveTo(m_Row, m_FixedCols, e.Shift)
            Case Keys.End : MoveTo(m_Row, ColList.Count - 1, e.Shift)
            Case Keys.F2, Keys.F4 : BeginEdit(Nothing)
            Case Keys.Space
                If EffType(m_Row, m_Col) = CellTypeEnum.CheckBox Then ToggleCheck() : e.Handled = True
            Case Keys.Delete
                If Not IsLocked(m_Row, m_Col) Then SetText(m_Row, m_Col, "", True)
        End Select
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If Char.IsControl(e.KeyChar) OrElse e.KeyChar = " "c AndAlso EffType(m_Row, m_Col) = CellTypeEnum.CheckBox Then Return
        Dim ch As Char = e.KeyChar
        If Not AcceptKey(m_Row, m_Col, ch, "") Then Return
        BeginEdit(ch.ToString())
        e.Handled = True
    End Sub

    Private Sub ToggleCheck()
        If IsLocked(m_Row, m_Col) Then Return
        SetText(m_Row, m_Col, If(DisplayText(m_Row, m_Col) = "1", "0", "1"), True)
    End Sub

    ''' <summary>Applies the cell's mask to a typed character: it may change its case, or refuse it
    ''' and raise MaskError.</summary>
    Friend Function AcceptKey(ByVal r As Integer, ByVal c As Integer, ByRef ch As Char, ByVal current As String) As Boolean
        Dim ok As Boolean = True
        Select Case EffMask(r, c)
            Case MaskEnum.Number : ok = Char.IsDigit(ch)
            Case MaskEnum.LETTER : ok = Char.IsLetter(ch)
            Case MaskEnum.UPPER : ch = Char.ToUpper(ch)
            Case MaskEnum.LOWER : ch = Char.ToLower(ch)
            Case MaskEnum.Numeric
                Dim dot As Integer = current.IndexOf("."c)
                If ch = "."c Then
                    ok = dot < 0 AndAlso ColList(c).DecimalLength > 0
                ElseIf ch = "-"c Then
                    ok = current = ""
                Else
                    ok = Char.IsDigit(ch) AndAlso (dot < 0 OrElse ColList(c).DecimalLength = 0 OrElse current.Length - dot - 1 < ColList(c).DecimalLength)
                End If
        End Select
        If Not ok Then RaiseEvent MaskError(Me, New MaskErrorEventArgs(r, c))
        Return ok
    End Function
#End Region

#Region " Editors "
    ''' <summary>Opens the editor that fits the active cell's type over it; initial is the first
    ''' typed text, or Nothing to edit the current text.</summary>
    Friend Sub BeginEdit(ByVal initial As String)
        If IsLocked(m_Row, m_Col) OrElse m_Editor IsNot Nothing Then Return
        m_EditRow = m_Row : m_EditCol = m_Col
        Dim text As String = DisplayText(m_Row, m_Col)
        Select Case EffType(m_Row, m_Col)
            Case CellTypeEnum.TextBox
                Dim tb As New TextBox() With {.BorderStyle = System.Windows.Forms.BorderStyle.None, .Font = EffFont(m_Row, m_Col)}
                If ColList(m_Col).MaxLength > 0 Then tb.MaxLength = ColList(m_Col).MaxLength
                tb.Text = If(initial, text)
                AddHandler tb.KeyPress, Sub(s, e)
                                            If Char.IsControl(e.KeyChar) Then Return
                                            Dim ch As Char = e.KeyChar
                                            If AcceptKey(m_EditRow, m_EditCol, ch, tb.Text.Remove(tb.SelectionStart, tb.SelectionLength)) Then e.KeyChar = ch Else e.Handled = True
                                        End Sub
                m_Editor = tb
            Case CellTypeEnum.ComboBox
                Dim cb As New System.Windows.Forms.ComboBox() With {.Font = EffFont(m_Row, m_Col)}
                Dim src As Global.FlexCell.ComboBox = ColList(m_Col).Combo
                If src IsNot Nothing Then
                    For Each item As Object In src.Items : cb.Items.Add(item) : Next
                    If src.Locked Then cb.DropDownStyle = ComboBoxStyle.DropDownList
                    If src.AutoComplete Then cb.AutoCompleteMode = AutoCompleteMode.SuggestAppend : cb.AutoCompleteSource = AutoCompleteSource.ListItems
                    If src.Images IsNot Nothing Then
                        cb.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
                        AddHandler cb.DrawItem, Sub(s, e)
                                                    e.DrawBackground()
                                                    If e.Index < 0 Then Return
                                                    Dim it As ImageComboBoxItem = TryCast(cb.Items(e.Index), ImageComboBoxItem)
                                                    If it IsNot Nothing AndAlso it.ImageIndex < src.Images.Images.Count Then e.Graphics.DrawImage(src.Images.Images(it.ImageIndex), e.Bounds.X, e.Bounds.Y)
                                                    TextRenderer.DrawText(e.Graphics, cb.Items(e.Index).ToString(), e.Font, New Point(e.Bounds.X + 18, e.Bounds.Y), e.ForeColor)
                                                End Sub
                    End If
                End If
                For i As Integer = 0 To cb.Items.Count - 1
                    If cb.Items(i).ToString() = text Then cb.SelectedIndex = i
                Next
                If cb.DropDownStyle <> ComboBoxStyle.DropDownList Then cb.Text = If(initial, text)
                AddHandler cb.SelectionChangeCommitted, Sub() BeginInvoke(New MethodInvoker(AddressOf CommitEdit))
                m_Editor = cb
            Case CellTypeEnum.Calendar
                Dim dp As New DateTimePicker() With {.Format = DateTimePickerFormat.Short}
                Dim dt As Date
                If Date.TryParse(FormatDate(text), dt) Then dp.Value = dt
                AddHandler dp.CloseUp, Sub() BeginInvoke(New MethodInvoker(AddressOf CommitEdit))
                m_Editor = dp
            Case Else
                Return
        End Select
        Dim rc As Rectangle = CellRect(m_Row, m_Col)
        m_Editor.SetBounds(rc.X + 2, rc.Y + 2, rc.Width - 4, rc.Height - 3)
        AddHandler m_Editor.KeyDown, AddressOf EditorKeyDown
        AddHandler m_Editor.Leave, Sub() CommitEdit()
        Controls.Add(m_Editor)
        m_Editor.Focus()
        Dim tbox As TextBox = TryCast(m_Editor, TextBox)
        If tbox IsNot Nothing Then tbox.SelectionStart = tbox.Text.Length
    End Sub

    Private Sub EditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                CloseEditor() : e.Handled = True
            Case Keys.Enter, Keys.Tab
                CommitEdit() : MoveTo(m_Row + If(e.KeyCode = Keys.Enter, 1, 0), m_Col + If(e.KeyCode = Keys.Tab, 1, 0), False) : e.Handled = True
            Case Keys.Up, Keys.Down
                If TypeOf m_Editor Is TextBox Then CommitEdit() : MoveTo(m_Row + If(e.KeyCode = Keys.Down, 1, -1), m_Col, False) : e.Handled = True
        End Select
    End Sub

    ''' <summary>Writes the open editor's value into its cell (as a user's edit) and closes it.</summary>
    Friend Sub CommitEdit()
        If m_Editor Is Nothing Then Return
        Dim value As String = m_Editor.Text
        Dim dp As DateTimePicker = TryCast(m_Editor, DateTimePicker)
        If dp IsNot Nothing Then value = FormatDate(dp.Value.ToString("yyyy-MM-dd"))
        Dim r As Integer = m_EditRow, c As Integer = m_EditCol
        CloseEditor()
        If value <> DisplayText(r, c) Then SetText(r, c, value, True)
    End Sub

    Private Sub CloseEditor()
        If m_Editor Is Nothing Then Return
        Dim ed As Control = m_Editor
        m_Editor = Nothing
        Controls.Remove(ed)
        ed.Dispose()
        Focus()
        Invalidate()
    End Sub

    ''' <summary>The editor in use, while a cell is being edited.</summary>
    <Browsable(False)> Public ReadOnly Property Editor() As Control
        Get
            Return m_Editor
        End Get
    End Property
#End Region

#Region " Sorting and data binding "
    ''' <summary>Sorts the rows below the fixed rows by a column's shown text, numbers as numbers
    ''' before text; the same column again reverses the order.</summary>
    Friend Sub Sort(ByVal c As Integer)
        CommitEdit()
        m_SortAscending = Not (m_SortCol = c AndAlso m_SortAscending)
        m_SortCol = c
        Dim first As Integer = m_FixedRows, count As Integer = RowList.Count - m_FixedRows
        Dim keys As New List(Of KeyValuePair(Of String, RowData))
        For r As Integer = first To RowList.Count - 1
            keys.Add(New KeyValuePair(Of String, RowData)(DisplayText(r, c), RowList(r)))
        Next
        ' Rows with an empty cell stay below the others, in their order.
        Dim filled = keys.Where(Function(k) k.Key <> "")
        Dim sorted As List(Of KeyValuePair(Of String, RowData)) = If(m_SortAscending, filled.OrderBy(Function(k) k.Key, New TextComparer()), filled.OrderByDescending(Function(k) k.Key, New TextComparer())).Concat(keys.Where(Function(k) k.Key = "")).ToList()
        For i As Integer = 0 To count - 1 : RowList(first + i) = sorted(i).Value : Next
        Redraw()
    End Sub

    Private Class TextComparer
        Implements IComparer(Of String)
        Public Function Compare(ByVal a As String, ByVal b As String) As Integer Implements IComparer(Of String).Compare
            Dim x, y As Double
            Dim nx As Boolean = Double.TryParse(a, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, x)
            Dim ny As Boolean = Double.TryParse(b, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, y)
            If nx AndAlso ny Then Return x.CompareTo(y)
            If nx <> ny Then Return If(nx, -1, 1)
            Return String.Compare(a, b, StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

    ''' <summary>Shows a table: a column per field under a header row of field names, a row per
    ''' record and an empty last row for a new record. Edits go into the bound rows.</summary>
    Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String)
        Dim ds As DataSet = TryCast(dataSource, DataSet)
        m_Table = If(ds IsNot Nothing, ds.Tables(dataMember), CType(dataSource, DataTable))
        m_BindSource = dataSource : m_BindMember = dataMember
        CloseEditor()
        RowList.Clear() : ColList.Clear() : Merges.Clear() : Charts.Clear()
        m_SortCol = -1
        SetSize(m_Table.Rows.Count + m_FixedRows + 1, m_Table.Columns.Count + m_FixedCols)
        For c As Integer = 0 To m_Table.Columns.Count - 1
            GetData(0, c + m_FixedCols, True).Text = m_Table.Columns(c).ColumnName
        Next
        For i As Integer = 0 To m_Table.Rows.Count - 1
            RowList(i + m_FixedRows).Bound = m_Table.Rows(i)
            For c As Integer = 0 To m_Table.Columns.Count - 1
                GetData(i + m_FixedRows, c + m_FixedCols, True).Text = FieldText(m_Table.Rows(i)(c))
            Next
        Next
        Redraw()
    End Sub

    Private Shared Function FieldText(ByVal v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Writes an edit into the bound record; text in the last row starts a new record.</summary>
    Private Function WriteBound(ByVal r As Integer, ByVal c As Integer, ByVal text As String) As Boolean
        Dim col As DataColumn = m_Table.Columns(c - m_FixedCols)
        Try
            Dim value As Object = DBNull.Value
            If text <> "" Then value = If(col.DataType Is GetType(Boolean), CObj(text = "1" OrElse text.ToLower() = "true"), Convert.ChangeType(text, col.DataType, Globalization.CultureInfo.InvariantCulture))
            Dim dr As DataRow = RowList(r).Bound
            If dr Is Nothing Then
                If text = "" Then Return True
                dr = m_Table.NewRow()
                dr(col) = value
                m_Table.Rows.Add(dr)
                RowList(r).Bound = dr
                If r = RowList.Count - 1 Then RowList.Add(New RowData())
            Else
                dr(col) = value
            End If
            Return True
        Catch ex As Exception
            LastErrorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>The binding's manager; an edit still open in the grid is written first.</summary>
    <Browsable(False)> Public ReadOnly Property ListManager() As BindingManagerBase
        Get
            CommitEdit()
            If m_BindSource Is Nothing Then Return Nothing
            Return BindingContext(m_BindSource, m_BindMember)
        End Get
    End Property
#End Region

    Public Sub AboutBox()
        Dim asm As Reflection.AssemblyName = GetType(Grid).Assembly.GetName()
        MessageBox.Show(asm.Name & " " & asm.Version.ToString(), "About " & asm.Name, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
