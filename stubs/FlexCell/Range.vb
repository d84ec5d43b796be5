' Part of the working replacement of the grid library (see Grid.vb): a block of cells, as
' Range(r1, c1, r2, c2) and Selection return it. Every change goes to the grid's own data.

Public Class Range
    Private ReadOnly g As Grid
    Public ReadOnly FirstRow As Integer, FirstCol As Integer, LastRow As Integer, LastCol As Integer

    Friend Sub New(ByVal grid As Grid, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
        g = grid
        FirstRow = Math.Min(r1, r2) : LastRow = Math.Max(r1, r2)
        FirstCol = Math.Min(c1, c2) : LastCol = Math.Max(c1, c2)
    End Sub

    Private Sub ForEach(ByVal action As Action(Of Grid.CellData))
        For r As Integer = FirstRow To LastRow
            For c As Integer = FirstCol To LastCol
                action(g.GetData(r, c, True))
            Next
        Next
        g.Redraw()
    End Sub

    Private Sub SetFont(ByVal change As Func(Of Font, Font))
        For r As Integer = FirstRow To LastRow
            For c As Integer = FirstCol To LastCol
                g.GetData(r, c, True).Font = change(g.EffFont(r, c))
            Next
        Next
        g.Redraw()
    End Sub

    Private Sub SetStyle(ByVal style As FontStyle, ByVal value As Boolean)
        SetFont(Function(f) New Font(f, If(value, f.Style Or style, f.Style And Not style)))
    End Sub

    Public Sub Merge()
        g.Unmerge(Me)
        If LastRow > FirstRow OrElse LastCol > FirstCol Then g.Merges.Add(New Grid.MergeArea(FirstRow, FirstCol, LastRow, LastCol))
        g.Redraw()
    End Sub

    ''' <summary>True when the range is one merged block; False unmerges every block it touches.</summary>
    Public Property MergeCells() As Boolean
        Get
            Return g.Merges.Exists(Function(m) m.R1 = FirstRow AndAlso m.C1 = FirstCol AndAlso m.R2 = LastRow AndAlso m.C2 = LastCol)
        End Get
        Set(ByVal value As Boolean)
            If value Then Merge() Else g.Unmerge(Me) : g.Redraw()
        End Set
    End Property

    Public WriteOnly Property Alignment() As Grid.AlignmentEnum
        Set(ByVal value As Grid.AlignmentEnum)
            ForEach(Sub(d) d.Align = value)
        End Set
    End Property
    Public WriteOnly Property BackColor() As Color
        Set(ByVal value As Color)
            ForEach(Sub(d) d.Back = value)
        End Set
    End Property
    Public WriteOnly Property ForeColor() As Color
        Set(ByVal value As Color)
            ForEach(Sub(d) d.Fore = value)
        End Set
    End Property
    Public WriteOnly Property Font() As Font
        Set(ByVal value As Font)
            SetFont(Function(f) value)
        End Set
    End Property
    Public WriteOnly Property FontName() As String
        Set(ByVal value As String)
            SetFont(Function(f) New Font(value, f.Size, f.Style))
        End Set
    End Property
    Public WriteOnly Property FontSize() As Single
        Set(ByVal value As Single)
            SetFont(Function(f) New Font(f.FontFamily, value, f.Style))
        End Set
    End Property
    Public WriteOnly Property FontBold() As Boolean
        Set(ByVal value As Boolean)
            SetStyle(FontStyle.Bold, value)
        End Set
    End Property
    Public WriteOnly Property FontItalic() As Boolean
        Set(ByVal value As Boolean)
            SetStyle(FontStyle.Italic, value)
        End Set
    End Property
    Public WriteOnly Property FontUnderline() As Boolean
        Set(ByVal value As Boolean)
            SetStyle(FontStyle.Underline, value)
        End Set
    End Property
    Public WriteOnly Property WrapText() As Boolean
        Set(ByVal value As Boolean)
            ForEach(Sub(d) d.Wrap = value)
        End Set
    End Property
    Public WriteOnly Property Locked() As Boolean
        Set(ByVal value As Boolean)
            ForEach(Sub(d) d.Locked = value)
        End Set
    End Property
    Public WriteOnly Property Printable() As Boolean
        Set(ByVal value As Boolean)
            ForEach(Sub(d) d.Printable = value)
        End Set
    End Property
    Public WriteOnly Property CellType() As Grid.CellTypeEnum
        Set(ByVal value As Grid.CellTypeEnum)
            ForEach(Sub(d) d.CellType = value)
        End Set
    End Property
    Public WriteOnly Property Mask() As Grid.MaskEnum
        Set(ByVal value As Grid.MaskEnum)
            ForEach(Sub(d) d.Mask = value)
        End Set
    End Property

    ''' <summary>Sets the line style of the named edges: the outer ones on the block's sides, the
    ''' inside ones between its cells, the diagonals across each cell.</summary>
    Public WriteOnly Property Borders(ByVal edges As Grid.EdgeEnum) As Grid.LineStyleEnum
        Set(ByVal value As Grid.LineStyleEnum)
            Dim v As Byte = CByte(value)
            For r As Integer = FirstRow To LastRow
                For c As Integer = FirstCol To LastCol
                    Dim d As Grid.CellData = g.GetData(r, c, True)
                    If (edges And Grid.EdgeEnum.Left) <> 0 AndAlso c = FirstCol Then d.Edges(0) = v
                    If (edges And Grid.EdgeEnum.Top) <> 0 AndAlso r = FirstRow Then d.Edges(1) = v
                    If (edges And Grid.EdgeEnum.Right) <> 0 AndAlso c = LastCol Then d.Edges(2) = v
                    If (edges And Grid.EdgeEnum.Bottom) <> 0 AndAlso r = LastRow Then d.Edges(3) = v
                    If (edges And Grid.EdgeEnum.InsideVertical) <> 0 AndAlso c < LastCol Then d.Edges(2) = v
                    If (edges And Grid.EdgeEnum.InsideVertical) <> 0 AndAlso c > FirstCol Then d.Edges(0) = v
                    If (edges And Grid.EdgeEnum.InsideHorizontal) <> 0 AndAlso r < LastRow Then d.Edges(3) = v
                    If (edges And Grid.EdgeEnum.InsideHorizontal) <> 0 AndAlso r > FirstRow Then d.Edges(1) = v
                    If (edges And Grid.EdgeEnum.DiagonalDown) <> 0 Then d.Edges(4) = v
                    If (edges And Grid.EdgeEnum.DiagonalUp) <> 0 Then d.Edges(5) = v
                Next
            Next
            g.Redraw()
        End Set
    End Property

    Public Sub SelectCells()
        g.SetSelection(FirstRow, FirstCol, LastRow, LastCol)
    End Sub

    Public Sub CopyData()
        Dim sb As New System.Text.StringBuilder()
        For r As Integer = FirstRow To LastRow
            For c As Integer = FirstCol To LastCol
                If c > FirstCol Then sb.Append(vbTab)
                sb.Append(g.DisplayText(r, c))
            Next
            sb.Append(vbCrLf)
        Next
        Clipboard.SetText(sb.ToString())
    End Sub

    Public Sub CutData()
        CopyData()
        ClearText()
    End Sub

    ''' <summary>Tab-separated lines from the clipboard, from the top-left cell on; what passes the
    ''' grid's last row or column is dropped.</summary>
    Public Sub PasteData()
        If Not Clipboard.ContainsText() Then Return
        Dim lines() As String = Clipboard.GetText().Replace(vbCrLf, vbLf).TrimEnd(ChrW(10)).Split(ChrW(10))
        For i As Integer = 0 To lines.Length - 1
            Dim fields() As String = lines(i).Split(ChrW(9))
            For j As Integer = 0 To fields.Length - 1
                If FirstRow + i < g.Rows AndAlso FirstCol + j < g.Cols Then g.SetText(FirstRow + i, FirstCol + j, fields(j), True)
            Next
        Next
        g.Redraw()
    End Sub

    Public Sub ClearText()
        ForEach(Sub(d) d.Text = "")
    End Sub
    Public Sub ClearFormat()
        ForEach(Sub(d) d.ClearFormat())
    End Sub
    Public Sub ClearAll()
        ForEach(Sub(d)
                    d.ClearFormat()
                    d.Text = ""
                End Sub)
    End Sub
    Public Sub ClearBackColor()
        ForEach(Sub(d) d.Back = Color.Empty)
    End Sub

    ''' <summary>Inserts as many rows as the range has, before its first row.</summary>
    Public Sub InsertRows()
        g.InsertRows(FirstRow, LastRow - FirstRow + 1)
    End Sub
    Public Sub InsertCols()
        g.InsertCols(FirstCol, LastCol - FirstCol + 1)
    End Sub
    Public Sub DeleteByRow()
        g.DeleteRows(FirstRow, LastRow - FirstRow + 1)
    End Sub
    Public Sub DeleteByCol()
        g.DeleteCols(FirstCol, LastCol - FirstCol + 1)
    End Sub
End Class
