' Draws a fixed 35x22 split button whose left part shows the current one of nine alignments and
' whose right arrow part opens a 3x3 picker, PictureBox1, as a top-level popup below or above the
' button. State holds the button's look (0 idle, 1 hover, 2 left part pressed, 3 arrow pressed)
' and drives OnPaint, while mX, mY and MouseDown hold the picker's hovered cell and drive its
' painting. Mouse-up on the left part raises Click with AlignmentState, and mouse-up on the arrow
' calls ShowAlignMenu, which captures the mouse so the picker's handlers also see clicks outside
' it. Picking a cell through GetCelXY stores its index, closes the picker and raises Click.
Option Strict On
Option Explicit On 
Imports System.Drawing.Drawing2D

Public Class PopupAlign
    Inherits System.Windows.Forms.PictureBox

    Public Event Click(ByVal Sender As Object, ByVal e As ClickEventArgs)

    ''' <summary>
    ''' Win32 color values passed to DrawGradient: BorderColor starts every button gradient,
    ''' BtnShade is the normal end color and HiColor is the end color for the pressed part.
    ''' </summary>
    Private BorderColor As Int32
    Private BtnShade As Int32
    Private HiColor As Int32

    Private State As Integer
    ''' <summary>
    ''' Picker cell under the mouse as column and row 0 to 2, or -1 for none; PictureBox1_Paint
    ''' outlines it only when both are non-negative.
    ''' </summary>
    Private mX As Int32, mY As Int32
    Private BtnImage As System.Drawing.Bitmap, ArrowImage As System.Drawing.Bitmap
    ''' <summary>
    ''' Index 0 to 8 of the chosen alignment, row times 3 plus column, which picks both the button's
    ''' icon and the Click value.
    ''' </summary>
    Private AlignmentState As Integer
    ''' <summary>
    ''' True while the left button is held on a picker cell, so that cell is drawn sunken instead of
    ''' raised.
    ''' </summary>
    Private MouseDown As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call

        BorderColor = ColorTranslator.ToWin32(Color.FromArgb(&H8, &H24, &H6B))
        BtnShade = ColorTranslator.ToWin32(Color.FromArgb(&HB5, &HBE, &HD6))
        HiColor = ColorTranslator.ToWin32(Color.FromArgb(&H84, &H92, &HB5))

        ' Both images come from resources embedded in this assembly; the drawing code reads
        ' align.bmp as a 3x3 sheet of 16x15 icons.
        BtnImage = New Bitmap(Me.GetType().Assembly.GetManifestResourceStream("Designer.align.bmp"))
        ArrowImage = New Bitmap(Me.GetType().Assembly.GetManifestResourceStream("Designer.arrow.bmp"))
    End Sub

    Private Sub AlignButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Any resize is forced back to 35x22, the size all drawing coordinates below assume.
        Me.Width = 35
        Me.Height = 22
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim DC As IntPtr
        Dim hdcMem As IntPtr
        Dim imgy As Integer
        Dim imgx As Integer
        ' Row and column of the icon in the sheet; for AlignmentState 5, imgy is 1 and imgx is 2,
        ' so the icon is read from (32, 15).
        Select Case AlignmentState
            Case 0, 1, 2
                imgy = 0
            Case 3, 4, 5
                imgy = 1
            Case 6, 7, 8
                imgy = 2
        End Select
        Select Case AlignmentState
            Case 0, 3, 6
                imgx = 0
            Case 1, 4, 7
                imgx = 1
            Case 2, 5, 8
                imgx = 2
        End Select


        DC = e.Graphics.GetHdc()


        ' Drawing goes to an off-screen buffer first, then only the clip rectangle is copied to
        ' the screen, which avoids flicker.
        hdcMem = CreateCompatibleBuffer(DC, Me.ClientSize.Width, Me.ClientSize.Height)

        ' Equal start and end colors make this gradient a flat background fill.
        DrawGradient(hdcMem, 0, 0, Me.Width, Me.Height, ModifyColor(ColorTranslator.ToWin32(SystemColors.Control), 0.97F), ModifyColor(ColorTranslator.ToWin32(SystemColors.Control), 0.97F), False, 1)

        Select Case State
            Case 0
            Case 1
                ' The left part spans x 0 to 22 and the arrow part starts at 22, so they share one
                ' column; only the pressed part ends in HiColor.
                DrawGradient(hdcMem, 0, 0, 23, 22, BorderColor, BtnShade, False, 1)
                DrawGradient(hdcMem, 22, 0, 13, 22, BorderColor, BtnShade, False, 1)
            Case 2
                DrawGradient(hdcMem, 0, 0, 23, 22, BorderColor, HiColor, False, 1)
                DrawGradient(hdcMem, 22, 0, 13, 22, BorderColor, BtnShade, False, 1)
            Case 3
                DrawGradient(hdcMem, 0, 0, 23, 22, BorderColor, BtnShade, False, 1)
                DrawGradient(hdcMem, 22, 0, 13, 22, BorderColor, HiColor, False, 1)
        End Select

        DrawBitmapEx(hdcMem, 3, 3, 16, 15, BtnImage, imgx * 16, imgy * 15, 16, 15, SRCCOPY)
        ' SRCAND combines the arrow with the background by AND, so white pixels in the arrow leave
        ' the gradient showing.
        DrawBitmapEx(hdcMem, 26, 10, 5, 3, ArrowImage, 0, 0, 5, 3, SRCAND)
        BitBlt(DC, e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, hdcMem, e.ClipRectangle.Left, e.ClipRectangle.Top, SRCCOPY)


        DeleteCompatibleBuffer(hdcMem)
        e.Graphics.ReleaseHdc(DC)

    End Sub


    ''' <summary>
    ''' Frees the two bitmaps loaded in the constructor.
    ''' </summary>
    Private Sub AlignButton_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        BtnImage.Dispose()
        ArrowImage.Dispose()
        BtnImage = Nothing
        ArrowImage = Nothing
    End Sub

    Private Sub AlignButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        ' While the picker is open the button keeps its hover or pressed look.
        If Me.PictureBox1.Visible Then
            Exit Sub
        End If
        State = 0
        Me.Invalidate()
    End Sub

    Private Sub AlignButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        State = 1
        Me.Invalidate()
    End Sub

    Private Sub AlignButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' x up to 23 counts as the left part, anything right of it as the arrow.
        If e.X <= 23 Then
            State = 2
        Else
            State = 3
        End If
        Me.Invalidate()
    End Sub

    Private Sub AlignButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Dim PressedPart As Integer
        ' The pressed part is read before State is reset to hover because it decides what the
        ' release does; a release in state 0 or 1 does nothing.
        PressedPart = State
        State = 1
        Me.Invalidate()

        If PressedPart = 2 Then
            RaiseEvent Click(Me, New ClickEventArgs(AlignmentState))
        ElseIf PressedPart = 3 Then
            ShowAlignMenu()
        End If
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        MouseDown = False
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Because the picker holds mouse capture, a click anywhere on screen arrives here;
            ' coordinates outside its bounds close it without a choice.
            If e.X < 0 Or e.X > PictureBox1.Width Or e.Y < 0 Or e.Y > PictureBox1.Height Then
                ReleaseCapture()
                PictureBox1.Visible = False
                State = 0
                Me.Invalidate()
            Else
                Dim tx As Integer, ty As Integer
                If GetCelXY(e.X, e.Y, tx, ty) Then
                    mX = tx : mY = ty : MouseDown = True
                    PictureBox1.Invalidate()
                End If
            End If
        End If
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        ' Only when no button is held: capture is taken again and the hovered cell is tracked,
        ' with -1 between or outside cells.
        If e.Button = 0 Then
            SetCapture(PictureBox1.Handle.ToInt32)

            Dim tx As Integer, ty As Integer
            If GetCelXY(e.X, e.Y, tx, ty) Then
                mX = tx : mY = ty
            Else
                mX = -1 : mY = -1
            End If
            PictureBox1.Invalidate()
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim tx As Integer, ty As Integer
        ' Releasing off a cell leaves the picker open; a cell at column 2, row 1 gives
        ' AlignmentState 5.
        If GetCelXY(e.X, e.Y, tx, ty) = True Then
            ReleaseCapture()
            PictureBox1.Visible = False
            AlignmentState = tx + ty * 3
            State = 0
            Me.Invalidate()
            RaiseEvent Click(Me, New ClickEventArgs(AlignmentState))
        End If
        MouseDown = False
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim DC As IntPtr
        Dim hdcMem As IntPtr
        Dim imgy As Integer
        Dim imgx As Integer

        DC = e.Graphics.GetHdc()


        hdcMem = CreateCompatibleBuffer(DC, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height)

        DrawGradient(hdcMem, 0, 0, PictureBox1.Width, PictureBox1.Height, ColorTranslator.ToWin32(SystemColors.Control), ColorTranslator.ToWin32(SystemColors.Control), False, 1)
        For imgy = 0 To 2
            For imgx = 0 To 2
                ' Icons sit 28 pixels apart horizontally and 27 vertically, starting 8 pixels in.
                DrawBitmapEx(hdcMem, 8 + imgx * 28, 8 + imgy * 27, 16, 15, BtnImage, imgx * 16, imgy * 15, 16, 15, SRCCOPY)
            Next
        Next

        If mX >= 0 And mY >= 0 Then
            Dim r As RECT
            ' The outline extends 3 pixels around the 16x15 icon; for cell (1, 2) it runs from
            ' left 33, top 59 to right 55, bottom 80.
            SetRect(r, 8 + mX * 28 - 3, 8 + mY * 27 - 3, 8 + mX * 28 + 16 + 3, 8 + mY * 27 + 15 + 3)

            If MouseDown Then
                DrawEdge(hdcMem, r, BDR_SUNKENOUTER, BF_RECT)
            Else
                DrawEdge(hdcMem, r, BDR_RAISEDINNER, BF_RECT)
            End If
        End If

        Dim rr As RECT
        SetRect(rr, 0, 0, PictureBox1.Width, PictureBox1.Height)
        DrawEdge(hdcMem, rr, EDGE_RAISED, BF_RECT)
        BitBlt(DC, e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, hdcMem, e.ClipRectangle.Left, e.ClipRectangle.Top, SRCCOPY)

        DeleteCompatibleBuffer(hdcMem)
        e.Graphics.ReleaseHdc(DC)
    End Sub

    Private Sub ShowAlignMenu()
        mX = -1 : mY = -1
        ' With parent 0 the picker becomes a top-level window that can extend beyond the 35x22
        ' button.
        SetWindowLong(PictureBox1.Handle.ToInt32, GWL_EXSTYLE, WS_EX_TOPMOST Or WS_EX_TOOLWINDOW)
        SetParent(PictureBox1.Handle.ToInt32, 0)

        Dim rc As RECT, h As Integer, x As Integer, w As Integer
        GetWindowRect(Me.Handle.ToInt32, rc)

        ' h and w are the picker's height and width; x is its left edge in screen coordinates.
        h = 85 : w = 88
        ' The picker's left edge sits one pixel left of the button when it fits on the primary
        ' screen; otherwise its right edge lines up one pixel right of the button's.
        If rc.Right < Screen.PrimaryScreen.Bounds.Width - w Then
            x = rc.Left - 1
        Else
            x = rc.Right + 1 - w
        End If

        ' With no room below, the picker opens above the button.
        If rc.Bottom < Screen.PrimaryScreen.Bounds.Height - h Then
            PictureBox1.SetBounds(x, rc.Bottom, w, h)
        Else
            PictureBox1.SetBounds(x, rc.Top - h, w, h)
        End If

        PictureBox1.Visible = True
        ' Capture sends later mouse events to the picker, including clicks outside it.
        SetCapture(PictureBox1.Handle.ToInt32)
    End Sub


    ''' <summary>
    ''' Hit-tests a picker point: column t matches x from 5 + 28t to 24 + 28t and row i matches y
    ''' from 5 + 27i to 24 + 27i, which is the icon plus a 3-pixel margin. A loop that finds no
    ''' match ends at 3, which returns False and leaves cx and cy unchanged; x = 40 gives column 1,
    ''' and x = 28 matches no column.
    ''' </summary>
    Private Function GetCelXY(ByVal ox As Integer, ByVal oy As Integer, ByRef cx As Integer, ByRef cy As Integer) As Boolean
        Dim i As Integer, t As Integer
        For t = 0 To 2
            If ox >= 8 + t * 28 - 3 And ox <= 8 + t * 28 + 13 + 3 Then
                Exit For
            End If
        Next t
        For i = 0 To 2
            If oy >= 8 + i * 27 - 3 And oy <= 8 + i * 27 + 13 + 3 Then
                Exit For
            End If
        Next i
        If t >= 3 Or i >= 3 Then
            Return False
        Else
            cx = t : cy = i
            Return True
        End If
    End Function

    ''' <summary>
    ''' Carries the alignment index 0 to 8 to Click handlers.
    ''' </summary>
    <System.Runtime.InteropServices.ProgIdAttribute("AlignButton.ClickEventArgs")> Public NotInheritable Class ClickEventArgs
        Inherits EventArgs
        Public ClickValue As Integer
        Public Sub New(ByVal Value As Integer)
            ClickValue = Value
        End Sub
    End Class
End Class
