' Part of the working replacement of the grid library (see Grid.vb): a chart anchored at a cell and
' drawn over that cell's merged block from the current values of its source cells.

Public Class Chart
    Public Enum ChartTypeEnum
        Column = 0
        Bar = 1
        Line = 2
    End Enum

    Public Enum PlotTypeEnum
        flexPlotByColumn = 0
        flexPlotByRow = 1
    End Enum

    Public PlotBy As PlotTypeEnum, ChartType As ChartTypeEnum
    Public DisplayDataLabels As Boolean
    ''' <summary>True: the text grows and shrinks with the chart's height.</summary>
    Public ScaleFont As Boolean = True
    Private ReadOnly g As Grid
    Private m_R1, m_C1, m_R2, m_C2 As Integer
    Private Shared ReadOnly Palette() As Color = {Color.RoyalBlue, Color.IndianRed, Color.SeaGreen, Color.Orange, Color.MediumPurple, Color.Teal}

    Friend Sub New(ByVal grid As Grid)
        g = grid
    End Sub

    ''' <summary>The first row and column of the block hold the labels, the rest the values.</summary>
    Public Sub SetDataSource(ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer)
        m_R1 = firstRow : m_C1 = firstCol : m_R2 = lastRow : m_C2 = lastCol
    End Sub

    ''' <summary>Series names, category names and values (series x category) as the cells hold them.</summary>
    Friend Sub GetData(ByRef series() As String, ByRef categories() As String, ByRef values(,) As Double)
        Dim byRow As Boolean = PlotBy = PlotTypeEnum.flexPlotByRow
        Dim ns As Integer = If(byRow, m_R2 - m_R1, m_C2 - m_C1), nc As Integer = If(byRow, m_C2 - m_C1, m_R2 - m_R1)
        ReDim series(ns - 1) : ReDim categories(nc - 1) : ReDim values(ns - 1, nc - 1)
        For s As Integer = 0 To ns - 1
            series(s) = If(byRow, g.DisplayText(m_R1 + 1 + s, m_C1), g.DisplayText(m_R1, m_C1 + 1 + s))
            For k As Integer = 0 To nc - 1
                If s = 0 Then categories(k) = If(byRow, g.DisplayText(m_R1, m_C1 + 1 + k), g.DisplayText(m_R1 + 1 + k, m_C1))
                values(s, k) = Val(If(byRow, g.DisplayText(m_R1 + 1 + s, m_C1 + 1 + k), g.DisplayText(m_R1 + 1 + k, m_C1 + 1 + s)))
            Next
        Next
    End Sub

    Friend Sub Draw(ByVal gr As Graphics, ByVal rc As Rectangle)
        Dim series() As String = Nothing, cats() As String = Nothing, values(,) As Double = Nothing
        GetData(series, cats, values)
        If series.Length = 0 OrElse cats.Length = 0 Then Return
        gr.FillRectangle(Brushes.White, Rectangle.Inflate(rc, -1, -1))
        Dim font As New Font("Tahoma", If(ScaleFont, Math.Max(6.0F, rc.Height / 25.0F), 7.5F))
        Dim maxV As Double = 0
        For Each v As Double In values : maxV = Math.Max(maxV, v) : Next
        If maxV <= 0 Then maxV = 1
        Dim stepV As Double = Math.Pow(10, Math.Floor(Math.Log10(maxV)))
        maxV = Math.Ceiling(maxV / stepV) * stepV
        Dim plot As Rectangle = Rectangle.FromLTRB(rc.Left + 40, rc.Top + 12, rc.Right - 90, rc.Bottom - 20)
        If plot.Width <= 0 OrElse plot.Height <= 0 Then Return
        Dim horizontal As Boolean = ChartType = ChartTypeEnum.Bar
        ' Value axis with five grid lines.
        For i As Integer = 0 To 5
            Dim v As Double = maxV * i / 5
            If horizontal Then
                Dim x As Single = CSng(plot.Left + plot.Width * i / 5)
                gr.DrawLine(Pens.Gainsboro, x, plot.Top, x, plot.Bottom)
                gr.DrawString(v.ToString("0"), font, Brushes.Black, x - 8, plot.Bottom + 2)
            Else
                Dim y As Single = CSng(plot.Bottom - plot.Height * i / 5)
                gr.DrawLine(Pens.Gainsboro, plot.Left, y, plot.Right, y)
                gr.DrawString(v.ToString("0"), font, Brushes.Black, rc.Left + 4, y - 6)
            End If
        Next
        gr.DrawRectangle(Pens.Gray, plot)
        Dim n As Integer = cats.Length, ns As Integer = series.Length
        Dim band As Single = CSng(If(horizontal, plot.Height, plot.Width) / n)
        For k As Integer = 0 To n - 1
            If horizontal Then
                gr.DrawString(cats(k), font, Brushes.Black, rc.Left + 4, plot.Top + band * k + band / 2 - 6)
            Else
                gr.DrawString(cats(k), font, Brushes.Black, plot.Left + band * k + band / 2 - 8, plot.Bottom + 2)
            End If
        Next
        For s As Integer = 0 To ns - 1
            Dim col As Color = Palette(s Mod Palette.Length)
            Dim prev As PointF = PointF.Empty
            For k As Integer = 0 To n - 1
                Dim frac As Single = CSng(values(s, k) / maxV)
                Dim label As String = values(s, k).ToString()
                Dim labelAt As PointF
                Using b As New SolidBrush(col), p As New Pen(col, 2)
                    Select Case ChartType
                        Case ChartTypeEnum.Line
                            Dim pt As New PointF(plot.Left + band * k + band / 2, plot.Bottom - plot.Height * frac)
                            If k > 0 Then gr.DrawLine(p, prev, pt)
                            gr.FillEllipse(b, pt.X - 3, pt.Y - 3, 6, 6)
                            prev = pt : labelAt = New PointF(pt.X - 8, pt.Y - 14)
                        Case ChartTypeEnum.Column
                            Dim w As Single = band * 0.8F / ns
                            Dim bar As New RectangleF(plot.Left + band * k + band * 0.1F + w * s, plot.Bottom - plot.Height * frac, w, plot.Height * frac)
                            gr.FillRectangle(b, bar)
                            labelAt = New PointF(bar.X, bar.Y - 12)
                        Case Else
                            Dim h As Single = band * 0.8F / ns
                            Dim bar As New RectangleF(plot.Left, plot.Top + band * k + band * 0.1F + h * s, plot.Width * frac, h)
                            gr.FillRectangle(b, bar)
                            labelAt = New PointF(bar.Right + 2, bar.Y)
                    End Select
                End Using
                If DisplayDataLabels Then gr.DrawString(label, font, Brushes.Black, labelAt)
            Next
            ' Legend on the right.
            Using b As New SolidBrush(col)
                gr.FillRectangle(b, plot.Right + 8, plot.Top + 16 * s + 3, 10, 8)
            End Using
            gr.DrawString(series(s), font, Brushes.Black, plot.Right + 22, plot.Top + 16 * s)
        Next
        font.Dispose()
    End Sub
End Class

Partial Public Class Grid
    ''' <summary>Anchors a chart at a cell; it is drawn over the cell's merged block.</summary>
    Public Sub AddChart(ByVal row As Integer, ByVal col As Integer)
        Charts(Key(row, col)) = New Global.FlexCell.Chart(Me)
        Redraw()
    End Sub

    Public Function Chart(ByVal row As Integer, ByVal col As Integer) As Global.FlexCell.Chart
        Return Charts(Key(row, col))
    End Function
End Class
