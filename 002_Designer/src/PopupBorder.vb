Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices


''' <summary>
''' A 35-by-22 toolbar button. The left part shows the chosen border style from a 4-by-3 grid of
''' cells in border.bmp, and the right part shows a drop arrow. PictureBox1 serves as the pop-up
''' palette. Clicked reports a style index from 0 to 11.
''' </summary>
Public Class PopupBorder
    Inherits System.Windows.Forms.PictureBox

#Region "Control Firing Event Declarations"

    <System.Runtime.InteropServices.ProgIdAttribute("BorderButton.ClickEventArgs")> _
    Public NotInheritable Class ClickEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Style index, computed as column + row * 4 over the palette grid; for example column 2,
        ''' row 1 gives 6.
        ''' </summary>
        Public Style As Integer
        Public Sub New(ByVal Value As Integer)
            Style = Value
        End Sub
    End Class

    Public Delegate Sub ClickedEventHandler(ByVal Sender As Object, ByVal e As ClickEventArgs)
    Public Event Clicked As ClickedEventHandler

#End Region

#Region "Class Level Declarations"

    ''' <summary>
    ''' ToWin32 packs a color as &amp;H00BBGGRR, so (8, 36, 107) becomes &amp;H6B2408.
    ''' </summary>
    Private ColorFrame As Integer
    Private ColorHot As Integer
    Private ColorDown As Integer
    ''' <summary>
    ''' 0 = idle, 1 = mouse over, 2 = image part pressed, 3 = arrow part pressed; OnPaint picks the
    ''' gradients from this value.
    ''' </summary>
    Private m_State As Integer
    ''' <summary>
    ''' Palette cell under the mouse; -1 in both means no cell is highlighted.
    ''' </summary>
    Private m_column As Integer
    Private m_row As Integer
    Private picb As Bitmap
    Private arrowbmp As Bitmap
    Private m_val As Integer
    Dim m_IsDown As Boolean

#End Region

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Colors are kept as Win32 color values
        ColorFrame = ColorTranslator.ToWin32(Color.FromArgb(8, 36, 107))
        ColorHot = ColorTranslator.ToWin32(Color.FromArgb(181, 190, 214))
        ColorDown = ColorTranslator.ToWin32(Color.FromArgb(132, 146, 181))
        ' Resource names must match the embedded file names exactly, namespace prefix included, or
        ' there is no stream to build the bitmap from.
        picb = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream("Designer.border.bmp"))
        arrowbmp = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream("Designer.arrow.bmp"))

    End Sub

    Private Sub this_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize


        ' Control size not user modifiable
        Me.Width = 35
        ' 35 = 23 for the image part plus 13 for the arrow part, sharing the column at x = 22.
        Me.Height = 22
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Drawing goes to a memory DC first and only the clip rectangle is copied to the screen,
        ' so the button is never seen half drawn.
        Dim lDC As IntPtr
        Dim hdcMem As IntPtr
        Dim column As Integer
        Dim row As Integer


        ' Outside 0 to 11 neither Select matches, so row and column stay 0 and the first cell is
        ' drawn. Example: 6 gives row 1 and column 2, so the source cell starts at (26, 13).
        Select Case m_val
            Case 0 To 3
                row = 0
            Case 4 To 7
                row = 1
            Case 8 To 11
                row = 2
        End Select
        Select Case m_val
            Case 0, 4, 8
                column = 0
            Case 1, 5, 9
                column = 1
            Case 2, 6, 10
                column = 2
            Case 3, 7, 11
                column = 3
        End Select
        ' Device context calling for painting
        lDC = e.Graphics.GetHdc

        ' Create any bitmaps needed in memory device context
        hdcMem = CreateCompatibleBuffer(lDC, Me.ClientSize.Width, Me.ClientSize.Height)

        '' Draw background
        DrawGradient(hdcMem, 0, 0, Me.Width, Me.Height, ModifyColor(ColorTranslator.ToWin32(SystemColors.Control), 0.97F), ModifyColor(ColorTranslator.ToWin32(SystemColors.Control), 0.97F), False, 1)


        ''''button
        Select Case m_State
            Case 0
                ' Nothing to draw
            Case 1
                ' Mouse over the button
                DrawGradient(hdcMem, 0, 0, 23, 22, ColorFrame, ColorHot, False, 1)
                DrawGradient(hdcMem, 22, 0, 13, 22, ColorFrame, ColorHot, False, 1)
            Case 2
                ' Image part pressed
                DrawGradient(hdcMem, 0, 0, 23, 22, ColorFrame, ColorDown, False, 1)
                DrawGradient(hdcMem, 22, 0, 13, 22, ColorFrame, ColorHot, False, 1)
            Case 3
                ' Arrow part pressed
                DrawGradient(hdcMem, 0, 0, 23, 22, ColorFrame, ColorHot, False, 1)
                DrawGradient(hdcMem, 22, 0, 13, 22, ColorFrame, ColorDown, False, 1)
        End Select


        ' SRCAND ANDs the cell into the gradient, so white bitmap pixels let the background show
        ' through.
        DrawBitmapEx(hdcMem, 4, 4, 13, 13, picb, column * 13, row * 13, 13, 13, SRCAND)

        ''arrow of the button
        DrawBitmapEx(hdcMem, 26, 10, 5, 3, arrowbmp, 0, 0, 5, 3, SRCAND)

        ' Image is drawn to the UserControl
        BitBlt(lDC, e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, hdcMem, e.ClipRectangle.Left, e.ClipRectangle.Top, SRCCOPY)

        ' Delete the compatible device context
        DeleteCompatibleBuffer(hdcMem)

        ' Release the device context after painting
        e.Graphics.ReleaseHdc(lDC)
    End Sub

    Private Sub this_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        picb.Dispose()
        arrowbmp.Dispose()
        picb = Nothing
        arrowbmp = Nothing
    End Sub

    Private Sub this_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave

        ' While the palette is open, leaving the button keeps its current look.
        If (PictureBox1.Visible = True) Then
            Return
        End If
        m_State = 0
        Me.Invalidate()
    End Sub

    Private Sub this_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter

        m_State = 1
        Me.Invalidate()
    End Sub

    Private Sub this_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' x from 0 to 23 is the image part; anything right of it opens the palette.
        If e.X <= 23 Then
            m_State = 2
        Else
            m_State = 3
        End If
        Me.Invalidate()
    End Sub

    Private Sub this_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Dim state As Integer

        ' The old state is read before the reset because it decides which action follows the
        ' release.
        state = m_State
        m_State = 1
        Me.Invalidate()
        If state = 2 Then
            RaiseEvent Clicked(Me, New ClickEventArgs(m_val))
        ElseIf state = 3 Then
            Call ShowPalette()
        End If


    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        '' Will start to follow the mouse until MouseUp
        m_IsDown = False
        Dim column As Integer
        Dim row As Integer

        If e.Button = Windows.Forms.MouseButtons.Left Then

            ' Capture keeps sending mouse events to the palette even when the mouse is outside it.
            ' A press beyond its bounds is therefore a click elsewhere, and it closes the palette
            ' without a choice.
            If e.X < 0 Or e.X > PictureBox1.Width Or e.Y < 0 Or e.Y > PictureBox1.Height Then

                ReleaseCapture()        '' stops trying to catch the mouse
                '' Mark as lost
                PictureBox1.Visible = False


                m_State = 0
                MyBase.Invalidate()

            Else
                If LocateButton(e.X, e.Y, column, row) Then
                    m_column = column
                    m_row = row
                    m_IsDown = True
                    PictureBox1.Invalidate()
                End If
            End If
        End If
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Dim column As Integer
        Dim row As Integer

        '' If not setting the button down, then track for over-effects
        If e.Button = Nothing Then

            ' Capture is taken again on every plain move so that presses outside the palette still
            ' arrive here and can close it.
            SetCapture(PictureBox1.Handle.ToInt32) '' All mouse events go to the palette

            '' Track where mouse is and if mouse over the button, show a border
            If LocateButton(e.X, e.Y, column, row) Then
                m_column = column
                m_row = row
            Else
                m_column = -1
                m_row = -1
            End If

            PictureBox1.Invalidate()
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim column As Integer
        Dim row As Integer

        ' Only a release over a cell picks a value; a release in a gap leaves the palette open.
        If LocateButton(e.X, e.Y, column, row) Then
            ReleaseCapture()

            ' Picture box becomes invisible when a value is selected.
            PictureBox1.Visible = False
            Me.m_val = column + row * 4

            '' No button's pressed
            m_State = 0

            ' Redraw
            MyBase.Invalidate()

            RaiseEvent Clicked(Me, New ClickEventArgs(m_val))

        End If
        ' Cleared on every release so the next highlight is drawn raised.
        m_IsDown = False
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim lDC As IntPtr
        Dim MemDC As IntPtr
        Dim i As Integer
        Dim j As Integer
        Dim rtc As RECT
        ' Device context calling for painting
        lDC = e.Graphics.GetHdc

        With PictureBox1
            ' Create any bitmaps needed in memory device context
            MemDC = CreateCompatibleBuffer(lDC, .ClientSize.Width, .ClientSize.Height)

            ' Blank background to start
            DrawGradient(MemDC, 0, 0, .Width, .Height, ColorTranslator.ToWin32(SystemColors.Control), ColorTranslator.ToWin32(SystemColors.Control), False, 1)
            ' Cells sit 25 pixels apart after an 8-pixel margin. Column 3 spans x 83 to 96, which
            ' with the margin gives the 104-pixel palette width.
            For i = 0 To 2
                For j = 0 To 3
                    '25 pixels is the distance between button starts
                    DrawBitmapEx(MemDC, 8 + (j * 25), 8 + (i * 25), 13, 13, picb, j * 13, i * 13, 13, 13, SRCAND)
                Next j
            Next i

            ' The highlight frame reaches 3 pixels beyond each side of the 13-pixel cell, matching
            ' the hit area in LocateButton.
            If (m_column >= 0 And m_row >= 0) Then 'shows the button under the mouse

                ' Enlarge 3 units around outer edge only
                SetRect(rtc, 8 + (m_column * 25) - 3, _
                             8 + (m_row * 25) - 3, _
                             8 + (m_column * 25) + 13 + 3, _
                             8 + (m_row * 25) + 13 + 3)

                If m_IsDown Then
                    ' Surrounding depressed
                    DrawEdge(MemDC, rtc, BDR_SUNKENOUTER, BF_RECT)
                Else
                    ' Surrounding raised
                    DrawEdge(MemDC, rtc, BDR_RAISEDINNER, BF_RECT)
                End If

            End If

            '' Raised border around the palette
            SetRect(rtc, 0, 0, .Width, .Height) 'left, top, right, bottom
            DrawEdge(MemDC, rtc, EDGE_RAISED, BF_RECT)


            ' Image is drawn to the palette
            BitBlt(lDC, e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, MemDC, e.ClipRectangle.Left, e.ClipRectangle.Top, SRCCOPY)


        End With

        DeleteCompatibleBuffer(MemDC)

        ' Release the device context after painting
        e.Graphics.ReleaseHdc(lDC)
    End Sub

    Private Sub ShowPalette()
        ' Positions the palette below the button, or above it, and captures the mouse.
        Dim height As Integer
        Dim left As Integer
        Dim width As Integer
        Dim rc As RECT

        m_column = -1   ' -1 = Not Set
        m_row = -1

        ' Add toolwindow style to remove it from the Taskbar
        SetWindowLong(PictureBox1.Handle.ToInt32, GWL_EXSTYLE, WS_EX_TOOLWINDOW Or WS_EX_TOPMOST)
        ' Make Parentless
        SetParent(PictureBox1.Handle.ToInt32, 0)

        ' Without a parent the palette is a top-level window, so its bounds are screen
        ' coordinates, taken from the button's screen rectangle.
        GetWindowRect(MyBase.Handle.ToInt32, rc)

        ' Defaults
        height = 79
        ' 79 = 8 + 2 * 25 + 13 + 8, the height of three rows with margins; 104 is the same sum for
        ' four columns.
        width = 104

        ' Pop up under button horizontally 
        If rc.Right < System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - width Then
            ' The palette sits one pixel left of the button when it fits on the primary screen;
            ' otherwise it is right-aligned to the button's right edge.
            left = rc.Left - 1
        Else
            left = rc.Right + 1 - width
        End If

        ' Below the button when the palette fits above the bottom of the screen, else above it
        If rc.Bottom < System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - height Then
            PictureBox1.SetBounds(left, rc.Bottom, width, height)
        Else
            PictureBox1.SetBounds(left, rc.Top - height, width, height)
        End If

        PictureBox1.Visible = True

        Call SetCapture(PictureBox1.Handle.ToInt32)

    End Sub

    ''' <summary>
    ''' Returns True and sets Column (0 to 3) and Row (0 to 2) only when X, Y fall inside a cell's
    ''' hit area. On a miss the ByRef outputs are left unchanged.
    ''' </summary>
    Private Function LocateButton(ByVal X As Integer, ByVal Y As Integer, ByRef Column As Integer, ByRef Row As Integer) As Boolean
        Dim i As Integer
        Dim j As Integer

        ' Find which element index x y is over - set them to i and j
        ' This allows testing if over a button and if over a button to then
        ' set the column and row to be highlighted

        i = 0
        Do
            ' Quit loop when x is within any pixel of column
            ' (3 pixels on either side of a 13 pixel button)
            If X >= (8 + (i * 25)) - 3 And X <= (8 + (i * 25)) + 13 + 3 Then Exit Do
            i = i + 1
        Loop While i <= 4
        j = 0
        Do

            ' Check only 3 rows in visible window
            If Y >= (8 + (j * 25)) - 3 And Y <= (8 + (j * 25)) + 13 + 3 Then Exit Do
            j = j + 1
        Loop While j <= 3

        ' Test if i j definitely point to a visible button = column 0 to 3 and row 0 to 2
        ' if not out of range - return false
        If i >= 4 Or j >= 3 Then
            Return False

            ' returns element of button in the visible window
        Else
            Column = i
            Row = j
            Return True
        End If
    End Function

End Class
