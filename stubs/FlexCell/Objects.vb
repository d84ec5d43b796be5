' Part of the working replacement of the grid library (see Grid.vb): the handles that Cell(r, c),
' Column(c), Row(r) and Range(r1, c1, r2, c2) return. Each reads and writes the grid's own data.

Public Class Cell
    Private ReadOnly g As Grid
    Public ReadOnly Row As Integer, Col As Integer
    Friend Sub New(ByVal grid As Grid, ByVal row As Integer, ByVal col As Integer)
        g = grid : Me.Row = row : Me.Col = col
    End Sub
    Private ReadOnly Property D() As Grid.CellData
        Get
            Return g.GetData(Row, Col, True)
        End Get
    End Property

    ''' <summary>The text as shown: a GetCellText handler may supply it.</summary>
    Public Property Text() As String
        Get
            Return g.DisplayText(Row, Col)
        End Get
        Set(ByVal value As String)
            g.SetText(Row, Col, value, False)
        End Set
    End Property
    Public Property Alignment() As Grid.AlignmentEnum
        Get
            Return g.EffAlign(Row, Col)
        End Get
        Set(ByVal value As Grid.AlignmentEnum)
            D.Align = value : g.Redraw()
        End Set
    End Property
    Public Property Font() As Font
        Get
            Return g.EffFont(Row, Col)
        End Get
        Set(ByVal value As Font)
            D.Font = value : g.Redraw()
        End Set
    End Property
    Public WriteOnly Property FontSize() As Single
        Set(ByVal value As Single)
            g.Range(Row, Col, Row, Col).FontSize = value
        End Set
    End Property
    Public WriteOnly Property FontBold() As Boolean
        Set(ByVal value As Boolean)
            g.Range(Row, Col, Row, Col).FontBold = value
        End Set
    End Property
    Public Property ForeColor() As Color
        Get
            Return If(D.Fore.IsEmpty, g.ForeColor, D.Fore)
        End Get
        Set(ByVal value As Color)
            D.Fore = value : g.Redraw()
        End Set
    End Property
    Public Property BackColor() As Color
        Get
            Return If(D.Back.IsEmpty, g.RowBackColor(Row), D.Back)
        End Get
        Set(ByVal value As Color)
            D.Back = value : g.Redraw()
        End Set
    End Property
    Public WriteOnly Property WrapText() As Boolean
        Set(ByVal value As Boolean)
            D.Wrap = value : g.Redraw()
        End Set
    End Property
    Public ReadOnly Property ImageKey() As String
        Get
            Dim d0 As Grid.CellData = g.GetData(Row, Col, False)
            Return If(d0 Is Nothing OrElse d0.ImageKey Is Nothing, "", d0.ImageKey)
        End Get
    End Property
    Public Sub SetImage(ByVal key As String)
        D.ImageKey = key : g.Redraw()
    End Sub
    Public ReadOnly Property IntegerValue() As Integer
        Get
            Return CInt(Math.Round(SingleValue))
        End Get
    End Property
    Public ReadOnly Property LongValue() As Long
        Get
            Return CLng(Math.Round(SingleValue))
        End Get
    End Property
    ''' <summary>The text as a number; "80%" gives 0.8 and text that is no number 0.</summary>
    Public ReadOnly Property SingleValue() As Single
        Get
            Dim s As String = Text.Trim()
            Dim scale As Single = 1
            If s.EndsWith("%") Then s = s.Substring(0, s.Length - 1) : scale = 0.01F
            Dim v As Double
            If Double.TryParse(s, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, v) Then Return CSng(v) * scale
            Return 0
        End Get
    End Property
    ''' <summary>Draws the cell again, asking GetCellText afresh.</summary>
    Public Sub Refresh()
        g.Invalidate()
    End Sub
    Public Sub SetFocus()
        g.Range(Row, Col, Row, Col).SelectCells()
        g.ScrollTo(Row, Col)
        g.Focus()
    End Sub
End Class

Public Class Column
    Private ReadOnly c As Grid.ColData, g As Grid
    Friend Sub New(ByVal grid As Grid, ByVal data As Grid.ColData)
        g = grid : c = data
    End Sub
    Public Property Width() As Integer
        Get
            Return c.Width
        End Get
        Set(ByVal value As Integer)
            c.Width = value : g.Redraw()
        End Set
    End Property
    Public Property Visible() As Boolean
        Get
            Return c.Visible
        End Get
        Set(ByVal value As Boolean)
            c.Visible = value : g.Redraw()
        End Set
    End Property
    Public Property Alignment() As Grid.AlignmentEnum
        Get
            Return c.Align
        End Get
        Set(ByVal value As Grid.AlignmentEnum)
            c.Align = value : g.Redraw()
        End Set
    End Property
    Public Property CellType() As Grid.CellTypeEnum
        Get
            Return c.CellType
        End Get
        Set(ByVal value As Grid.CellTypeEnum)
            c.CellType = value : g.Redraw()
        End Set
    End Property
    Public Property Mask() As Grid.MaskEnum
        Get
            Return c.Mask
        End Get
        Set(ByVal value As Grid.MaskEnum)
            c.Mask = value
        End Set
    End Property
    Public Property DecimalLength() As Integer
        Get
            Return c.DecimalLength
        End Get
        Set(ByVal value As Integer)
            c.DecimalLength = value
        End Set
    End Property
    Public Property MaxLength() As Integer
        Get
            Return c.MaxLength
        End Get
        Set(ByVal value As Integer)
            c.MaxLength = value
        End Set
    End Property
    Public Property Locked() As Boolean
        Get
            Return c.Locked
        End Get
        Set(ByVal value As Boolean)
            c.Locked = value
        End Set
    End Property
    Public Property TabStop() As Boolean
        Get
            Return c.TabStop
        End Get
        Set(ByVal value As Boolean)
            c.TabStop = value
        End Set
    End Property
    ''' <summary>A .NET format applied to numbers and dates when shown, such as "0.00" or "yyyy/MM/dd".</summary>
    Public Property FormatString() As String
        Get
            Return c.FormatString
        End Get
        Set(ByVal value As String)
            c.FormatString = value : g.Redraw()
        End Set
    End Property
    Public Property UserSortIndicator() As Grid.SortIndicatorEnum
        Get
            Return c.SortIndicator
        End Get
        Set(ByVal value As Grid.SortIndicatorEnum)
            c.SortIndicator = value : g.Redraw()
        End Set
    End Property
End Class

Public Class Row
    Private ReadOnly r As Grid.RowData, g As Grid
    Friend Sub New(ByVal grid As Grid, ByVal data As Grid.RowData)
        g = grid : r = data
    End Sub
    Public Property Height() As Integer
        Get
            Return r.Height
        End Get
        Set(ByVal value As Integer)
            r.Height = value : g.Redraw()
        End Set
    End Property
    Public Property Visible() As Boolean
        Get
            Return r.Visible
        End Get
        Set(ByVal value As Boolean)
            r.Visible = value : g.Redraw()
        End Set
    End Property
End Class
