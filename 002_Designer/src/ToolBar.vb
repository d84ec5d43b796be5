' Draws a horizontal toolbar of 16x16 icons and separators with GDI calls and turns mouse input
' into Click and ToolTip events. InsertItem appends items into four parallel arrays, and each item
' takes the next strip of width after the grip. The mouse handlers hit-test only the X coordinate
' against those strips, record the hovered and pressed indices, and call Invalidate, so OnPaint
' redraws from that state. When the button comes up, a Click carrying the pressed index is raised.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Public Class ToolBar
    ''' <summary>
    ''' Shadows the Control events, so handlers receive an item index or tip text.
    ''' </summary>
    Public Shadows Event Click(ByVal Sender As Object, ByVal e As ButtonClickEventArgs)
    Public Shadows Event ToolTip(ByVal Sender As Object, ByVal e As ToolTipEventArgs)

    <System.Runtime.InteropServices.ProgId("ToolBar.ButtonClickEventArgs")> Public NotInheritable Class ButtonClickEventArgs
        Inherits EventArgs
        Public Index As Integer
        Public Sub New(ByVal Index As Integer)
            Me.Index = Index
        End Sub
    End Class

    <System.Runtime.InteropServices.ProgId("ToolBar.ToolTipEventArgs")> Public NotInheritable Class ToolTipEventArgs
        Inherits EventArgs
        Public Text As String
        Public Sub New(ByVal Text As String)
            Me.Text = Text
        End Sub
    End Class

    ''' <summary>
    ''' Entry i of each array describes item i; InsertItem resizes all four together.
    ''' </summary>
    Private IconRegions() As Rectangle
    Private IconImages() As Icon
    Private IconTips() As String
    Private IconSeparators() As Boolean
    ''' <summary>
    ''' X where the next inserted item starts; it begins at 6 so items clear the grip lines drawn at
    ''' x 1 to 4.
    ''' </summary>
    Private Position As Integer
    Private ItemCount As Integer
    ''' <summary>
    ''' Index under a left press, or -1; when painting, it wins over SelectedIcon.
    ''' </summary>
    Private PressedIcon As Integer
    Private SelectedIcon As Integer
    ''' <summary>
    ''' Colors are kept as Win32 COLORREF values because they go straight to GDI pens and brushes.
    ''' </summary>
    Private ColorFore As Integer
    Private ColorBack As Integer
    Private ColorBorderFrame As Integer
    Private ColorSeparator As Integer

    Public Sub New()
        Me.InitializeComponent()
        Me.Position = 6
        Me.PressedIcon = -1
        Me.SelectedIcon = -1
        Me.ColorFore = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.FromArgb(8, 36, 107))
        Me.ColorBack = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.FromArgb(181, 190, 214))
        Me.ColorBorderFrame = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.FromArgb(132, 146, 181))
        Me.ColorSeparator = System.Drawing.ColorTranslator.ToWin32(System.Drawing.SystemColors.GrayText)
    End Sub

    Protected Overloads Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim i As Integer
        Dim c As Integer
        Dim hDCMem As IntPtr
        Dim hDCBuffer As IntPtr
        Dim hBrush As IntPtr

        ' Paints the whole client area into an off-screen DC and then copies only the clip
        ' rectangle to the screen, which avoids flicker.
        hDCBuffer = e.Graphics.GetHdc
        hDCMem = CreateCompatibleBuffer(hDCBuffer, ClientSize.Width, ClientSize.Height)

        ' Start and end colors are equal, so this is a solid fill; dividing by 0.97 lightens the
        ' control color slightly, e.g. 240 becomes 247 per channel.
        DrawGradient(hDCMem, 0, 0, ClientSize.Width, ClientSize.Height, ModifyColor(System.Drawing.ColorTranslator.ToWin32(System.Drawing.SystemColors.Control), 0.97!), ModifyColor(System.Drawing.ColorTranslator.ToWin32(System.Drawing.SystemColors.Control), 0.97!), False, 1)

        ' Grip: eight short horizontal lines at y 4, 6, up to 18.
        For c = 1 To 8
            DrawLines(hDCMem, 1, c * 2 + 2, 4, c * 2 + 2, ColorSeparator, 1, PS_SOLID)
        Next

        For i = 0 To ItemCount - 1
            If IconSeparators(i) = True Then
                DrawLines(hDCMem, IconRegions(i).Left + 2, 1, IconRegions(i).Left + 2, 23, System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Gray), 1, PS_SOLID)
            Else
                If Not IconImages(i) Is Nothing Then
                    If i = Me.PressedIcon Then
                        DrawGradient(hDCMem, IconRegions(i).Left, IconRegions(i).Top, IconRegions(i).Width, IconRegions(i).Height, ColorFore, ColorBorderFrame, False, 1)
                        DrawIconEx(hDCMem, IconRegions(i).Left + 4, 4, IconImages(i).Handle.ToInt32, 16, 16, 0, 0, DI_NORMAL)
                    ElseIf i = Me.SelectedIcon Then
                        ' Hover look: a ColorBack fill, then a one-color shadow of the icon at
                        ' offset 5 and the icon itself at 3, so it appears raised.
                        DrawGradient(hDCMem, IconRegions(i).Left, IconRegions(i).Top, IconRegions(i).Width, IconRegions(i).Height, ColorFore, ColorBack, False, 1)
                        hBrush = CreateSolidBrush(ColorSeparator)
                        DrawState(hDCMem, hBrush, 0, IconImages(i).Handle.ToInt32, 0, IconRegions(i).Left + 5, 5, 16, 16, DST_ICON Or DSS_MONO)
                        Call DeleteObject(hBrush)
                        DrawIconEx(hDCMem, IconRegions(i).Left + 3, 3, IconImages(i).Handle.ToInt32, 16, 16, 0, 0, DI_NORMAL)
                    Else
                        DrawIconEx(hDCMem, IconRegions(i).Left + 4, 4, IconImages(i).Handle.ToInt32, 16, 16, 0, 0, DI_NORMAL)
                    End If
                End If
            End If
        Next

        Call BitBlt(hDCBuffer, e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, hDCMem, e.ClipRectangle.Left, e.ClipRectangle.Top, SRCCOPY)

        Call DeleteCompatibleBuffer(hDCMem)

        e.Graphics.ReleaseHdc(hDCBuffer)
    End Sub

    ''' <summary>
    ''' Appends one item after the last. A separator always takes 5 pixels and ignores Icon, Tip and
    ''' Width. For example, a first 24-wide button spans x 6 to 30, and the next item starts at 30.
    ''' </summary>
    Public Sub InsertItem(ByVal Icon As Icon, ByVal Tip As String, ByVal Width As Integer, ByVal Separator As Boolean)
        Dim c As Integer
        c = Me.ItemCount
        ReDim Preserve Me.IconRegions(c)
        ReDim Preserve Me.IconImages(c)
        ReDim Preserve Me.IconTips(c)
        ReDim Preserve Me.IconSeparators(c)
        If Separator Then
            Me.IconSeparators(c) = True
            Me.IconRegions(c) = New Rectangle(Me.Position, 1, 5, 22)
            Me.Position = Me.Position + 5
        Else
            Me.IconSeparators(c) = False
            Me.IconRegions(c) = New Rectangle(Me.Position, 1, Width, 22)
            Me.IconImages(c) = Icon
            Me.IconTips(c) = Tip
            Me.Position = Me.Position + Width
        End If
        Me.ItemCount = Me.ItemCount + 1
    End Sub

    Private Sub ToolBar_MouseLeave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.MouseLeave
        Me.SelectedIcon = -1
        Me.PressedIcon = -1
        Me.Invalidate()
    End Sub

    Private Sub ToolBar_MouseMove(ByVal eventSender As Object, ByVal eventArgs As MouseEventArgs) Handles MyBase.MouseMove
        Dim c As Integer
        ' Hover tracking stops while any button is held.
        If eventArgs.Button <> MouseButtons.None Then Exit Sub
        For c = 0 To Me.ItemCount - 1
            ' The first match wins, and Right is Left plus Width, so with items at 6-30 and 30-54,
            ' x 30 selects the first.
            If eventArgs.X >= Me.IconRegions(c).Left And eventArgs.X <= Me.IconRegions(c).Right Then
                ' ToolTip fires only when the hovered item changes; for separators the tip is
                ' Nothing.
                If Me.SelectedIcon <> c Then
                    Me.SelectedIcon = c
                    RaiseEvent ToolTip(Me, New ToolTipEventArgs(Me.IconTips(c)))
                End If
                Exit For
            End If
        Next c
        ' When X hits no item, SelectedIcon keeps its previous value, so the empty tip is sent
        ' only if nothing has been hovered since the last MouseLeave or MouseUp.
        If Me.SelectedIcon = -1 Then
            RaiseEvent ToolTip(Me, New ToolTipEventArgs(""))
        End If
        Me.Invalidate()
    End Sub

    Private Sub ToolBar_MouseDown(ByVal eventSender As Object, ByVal eventArgs As MouseEventArgs) Handles MyBase.MouseDown
        If eventArgs.Button = MouseButtons.Left Then
            Dim c As Integer
            For c = 0 To Me.ItemCount - 1
                If eventArgs.X >= Me.IconRegions(c).Left And eventArgs.X <= Me.IconRegions(c).Right Then
                    Me.PressedIcon = c
                    Exit For
                End If
            Next c
            Me.Invalidate()
        End If
    End Sub

    Private Sub ToolBar_MouseUp(ByVal eventSender As Object, ByVal eventArgs As MouseEventArgs) Handles MyBase.MouseUp
        Dim c As Integer
        ' The index is read before the reset, so Click goes to the pressed item wherever the
        ' button is released.
        c = Me.PressedIcon
        Me.PressedIcon = -1
        Me.SelectedIcon = -1
        Me.Invalidate()
        If c >= 0 Then
            ' Separators can be pressed, but they never raise Click.
            If Not Me.IconSeparators(c) Then
                RaiseEvent Click(Me, New ButtonClickEventArgs(c))
            End If
        End If
    End Sub

End Class
