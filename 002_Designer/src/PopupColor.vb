' A 35 by 22 pixel split button for picking a colour. The left part applies the current colour and
' the right arrow part opens a floating palette in PictureBox1, which holds a "User-Defined Color"
' bar and a 5 by 8 grid of swatches. The mouse handlers set iButton_Down, SelCol, SelRow, Draging
' and LeftButtonDown, then invalidate, and the two Paint routines draw from those fields. While
' the palette is open it holds mouse capture, so a click outside its bounds closes it. A pick sets
' iColor and raises Change, and both surfaces paint into an off-screen buffer before copying the
' clip rectangle to screen.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports FlexCell

#Const IsOCX = True

Public Class PopupColor

    ''' <summary>
    ''' Raised on a left-part click, on a swatch pick and on an accepted ColorDialog; the EventArgs
    ''' carry no colour.
    ''' </summary>
    Public Event Change(ByVal Sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Win32 colour integers used as the gradient ends for the border, hover and pressed looks, set
    ''' once in the constructor.
    ''' </summary>
    Private iBorderColor, iHotColor, iDownColor As Integer
    ''' <summary>
    ''' 0 is normal, 1 is hover, 2 is the left part pressed and 3 is the arrow part pressed; OnPaint
    ''' picks its borders from this value.
    ''' </summary>
    Private iButton_Down As Integer
    ''' <summary>
    ''' Swatch under the pointer in the palette, as column 0 to 7 and row 0 to 4, or -1 for none.
    ''' </summary>
    Private SelCol, SelRow As Integer
    Private IconBackColor, IconTextColor, IconPen As Icon
    Private arrowBmp As Bitmap
    Private iColor As Integer
    ''' <summary>
    ''' Draging makes the highlighted item draw sunken instead of raised, and LeftButtonDown is True
    ''' while the pointer is over the bar rather than a swatch.
    ''' </summary>
    Private Draging, LeftButtonDown As Boolean
    ''' <summary>
    ''' Values 0, 1 and 2 choose which icon OnPaint draws, and any other value draws none.
    ''' </summary>
    Private itemSelected As Integer
    ''' <summary>
    ''' Indexed as (row, column), matching the palette grid's 5 rows and 8 columns.
    ''' </summary>
    Private bColors(,) As Integer

    Public Sub New()
        ' Upper bounds 4 and 7 give 5 rows by 8 columns, 40 entries.
        bColors = New Integer(4, 7) {}
        InitializeComponent()
        ' Each statement fills one palette row with Win32 colour integers, and the paint routine
        ' draws them as given.
        bColors(0, 0) = 0 : bColors(0, 1) = 13209 : bColors(0, 2) = 13107 : bColors(0, 3) = 13056 : bColors(0, 4) = 6697728 : bColors(0, 5) = 8388608 : bColors(0, 6) = 10040115 : bColors(0, 7) = 3355443
        bColors(1, 0) = 128 : bColors(1, 1) = 26367 : bColors(1, 2) = 32896 : bColors(1, 3) = 32768 : bColors(1, 4) = 8421376 : bColors(1, 5) = 16711680 : bColors(1, 6) = 10053222 : bColors(1, 7) = 8421504
        bColors(2, 0) = 255 : bColors(2, 1) = 39423 : bColors(2, 2) = 52377 : bColors(2, 3) = 6723891 : bColors(2, 4) = 13421619 : bColors(2, 5) = 16737843 : bColors(2, 6) = 8388736 : bColors(2, 7) = 9868950
        bColors(3, 0) = 16711935 : bColors(3, 1) = 52479 : bColors(3, 2) = 65535 : bColors(3, 3) = 65280 : bColors(3, 4) = 16776960 : bColors(3, 5) = 16763904 : bColors(3, 6) = 6697881 : bColors(3, 7) = 12632256
        bColors(4, 0) = 13408767 : bColors(4, 1) = 10079487 : bColors(4, 2) = 10092543 : bColors(4, 3) = 13434828 : bColors(4, 4) = 16777164 : bColors(4, 5) = 16764057 : bColors(4, 6) = 16751052 : bColors(4, 7) = 16777215
        iBorderColor = ColorTranslator.ToWin32(Color.FromArgb(8, 36, 107))
        iHotColor = ColorTranslator.ToWin32(Color.FromArgb(181, 190, 214))
        iDownColor = ColorTranslator.ToWin32(Color.FromArgb(132, 146, 181))
        ' The icons and the arrow bitmap come from embedded resources and are released in the
        ' Disposed handler.
        IconBackColor = New Icon([GetType]().Assembly.GetManifestResourceStream("Designer.BackColor.ico"))
        IconTextColor = New Icon([GetType]().Assembly.GetManifestResourceStream("Designer.textcolor.ico"))
        IconPen = New Icon([GetType]().Assembly.GetManifestResourceStream("Designer.Pen.ico"))
        arrowBmp = New Bitmap([GetType]().Assembly.GetManifestResourceStream("Designer.arrow.bmp"))
    End Sub

    ''' <summary>
    ''' The size is forced back to 35 by 22, because the section widths, the icon position and the
    ''' mouse split at x 23 all assume it.
    ''' </summary>
    Private Sub ColorButton_Resize(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Width = 35
        Me.Height = 22
    End Sub
#If IsOCX = True Then
    ''' <summary>
    ''' The background comes from ModifyColor applied to the control colour with 0.97. The left
    ''' section is 23 wide and the right section starts at x 22, so they overlap one column and
    ''' share a border. State 0 draws no border.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim hdcButton As IntPtr
        hdcButton = e.Graphics.GetHdc
        Dim hdcImg As IntPtr
        hdcImg = CreateCompatibleBuffer(hdcButton, Me.ClientSize.Width, Me.ClientSize.Height)
        DrawGradient(hdcImg, 0, 0, Width, Height, ModifyColor(ColorTranslator.ToWin32(SystemColors.Control), 0.97F), ModifyColor(ColorTranslator.ToWin32(SystemColors.Control), 0.97F), False, 1)
        Select Case iButton_Down
            Case 0
            Case 1
                DrawGradient(hdcImg, 0, 0, 23, 22, iBorderColor, iHotColor, False, 1)
                DrawGradient(hdcImg, 22, 0, 13, 22, iBorderColor, iHotColor, False, 1)
            Case 2
                DrawGradient(hdcImg, 0, 0, 23, 22, iBorderColor, iDownColor, False, 1)
                DrawGradient(hdcImg, 22, 0, 13, 22, iBorderColor, iHotColor, False, 1)
            Case 3
                DrawGradient(hdcImg, 0, 0, 23, 22, iBorderColor, iHotColor, False, 1)
                DrawGradient(hdcImg, 22, 0, 13, 22, iBorderColor, iDownColor, False, 1)
        End Select
        Select Case itemSelected
            ' Each icon is drawn 16 by 16 at (3, 1).
            Case 0 : API.DrawIconEx(hdcImg, 3, 1, IconBackColor.Handle.ToInt32, 16, 16, 0, 0, API.DI_NORMAL)
            Case 1 : API.DrawIconEx(hdcImg, 3, 1, IconTextColor.Handle.ToInt32, 16, 16, 0, 0, API.DI_NORMAL)
            Case 2 : API.DrawIconEx(hdcImg, 3, 1, IconPen.Handle.ToInt32, 16, 16, 0, 0, API.DI_NORMAL)
        End Select
        ' SRCAND keeps the bitmap's dark pixels and lets its white pixels show the background.
        DrawBitmapEx(hdcImg, 26, 10, 5, 3, arrowBmp, 0, 0, 5, 3, API.SRCAND)
        ' A flat 16 by 3 strip under the icon shows the current colour, since both gradient ends
        ' are iColor.
        DrawGradient(hdcImg, 3, 15, 16, 3, iColor, iColor, False, 1)
        ' The buffer covers the whole client area, so source and destination use the same clip
        ' coordinates.
        API.BitBlt(hdcButton, e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, hdcImg, e.ClipRectangle.Left, e.ClipRectangle.Top, API.SRCCOPY)
        DeleteCompatibleBuffer(hdcImg)
        ' The HDC must be released before the Graphics object is used again.
        e.Graphics.ReleaseHdc(hdcButton)

    End Sub
#End If
    Private Sub ColorButton_Disposed(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        IconBackColor.Dispose()
        IconTextColor.Dispose()
        IconPen.Dispose()
        arrowBmp.Dispose()
        IconBackColor = Nothing
        IconTextColor = Nothing
        IconPen = Nothing
        arrowBmp = Nothing
    End Sub

    Private Sub ColorButton_MouseLeave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
#If IsOCX = True Then
        ' While the palette is open, leaving the button keeps the hover look, and the palette
        ' handlers reset the state when they close it.
        If PictureBox1.Visible Then Exit Sub
        iButton_Down = 0
        Invalidate()
#End If
    End Sub

    Private Sub ColorButton_MouseEnter(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
#If IsOCX = True Then
        iButton_Down = 1
        Invalidate()
#End If
    End Sub

    Private Sub ColorButton_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
#If IsOCX = True Then
        ' Presses at x 0 to 23 hit the apply part and anything further right hits the arrow.
        If e.X <= 23 Then
            iButton_Down = 2
        Else
            iButton_Down = 3
        End If
        Invalidate()
#End If
    End Sub

    Private Sub ColorButton_MouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
#If IsOCX = True Then
        Dim TmpButton As Integer
        ' The old state is kept because iButton_Down drops back to hover at once, while the
        ' pointer is still over the button.
        TmpButton = iButton_Down
        iButton_Down = 1
        Invalidate()
        Select Case TmpButton
            ' A click on the apply part raises Change without a new colour, so handlers read
            ' SelectedColor.
            Case 2 : RaiseEvent Change(Me, New System.EventArgs)
            Case 3 : ShowColorList()
        End Select
#End If
    End Sub

    ''' <summary>
    ''' The palette holds capture, so a press outside it still arrives here with out-of-range
    ''' coordinates. For example, X = -5 closes the palette without changing the colour.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
#If IsOCX = True Then
        Dim xi, yi As Integer
        Draging = False
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If e.X < 0 Or e.X > PictureBox1.Width Or e.Y < 0 Or e.Y > PictureBox1.Height Then
                API.ReleaseCapture()
                PictureBox1.Visible = False
                iButton_Down = 0
                MyBase.Invalidate()
            Else
                ' This rectangle, x 8 to 146 and y 8 to 26, matches the bar drawn in
                ' PictureBox1_Paint.
                If e.X >= 8 And e.X <= 146 And e.Y >= 8 And e.Y <= 26 Then
                    LeftButtonDown = True
                    Draging = True
                    PictureBox1.Invalidate()
                Else
                    ' A press in the gaps around the grid does nothing.
                    If GetItemSelected(e.X, e.Y, xi, yi) Then
                        SelCol = xi : SelRow = yi
                        Draging = True
                        PictureBox1.Invalidate()
                    End If
                End If
            End If
        End If
#End If
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
#If IsOCX = True Then
        Dim xi, yi As Integer
        ' Hover tracking runs only when no button is held, so during a press the pressed item
        ' stays highlighted.
        If e.Button <> System.Windows.Forms.MouseButtons.None Then Exit Sub
        ' Capture is set again on each move so the palette keeps receiving clicks made outside it.
        API.SetCapture(PictureBox1.Handle.ToInt32)
        If e.X >= 8 And e.X <= 146 And e.Y >= 8 And e.Y <= 26 Then
            LeftButtonDown = True
            SelCol = -1 : SelRow = -1
        Else
            LeftButtonDown = False
            If GetItemSelected(e.X, e.Y, xi, yi) Then
                SelCol = xi : SelRow = yi
            Else
                SelCol = -1 : SelRow = -1
            End If
        End If
        PictureBox1.Invalidate()
#End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
#If IsOCX = True Then
        Dim xi, yi As Integer
        ' A release on the bar closes the palette, then opens ColorDialog seeded with iColor.
        ' Cancel leaves the colour unchanged and raises nothing.
        If LeftButtonDown Then
            API.ReleaseCapture()
            PictureBox1.Visible = False
            iButton_Down = 0
            MyBase.Invalidate()
            Dim cDialog As New ColorDialog
            cDialog.Color = ColorTranslator.FromWin32(iColor)
            If cDialog.ShowDialog = DialogResult.OK Then
                iColor = ColorTranslator.ToWin32(cDialog.Color)
                MyBase.Invalidate()
                RaiseEvent Change(Me, New System.EventArgs)
            End If
            cDialog.Dispose() : cDialog = Nothing
        Else
            ' The hit test uses the release point, so pressing one swatch and releasing on another
            ' picks the second. A release off every swatch leaves the palette open.
            If GetItemSelected(e.X, e.Y, xi, yi) Then
                API.ReleaseCapture()
                PictureBox1.Visible = False
                ' The array is indexed row first, so yi comes before xi.
                iColor = bColors(yi, xi)
                iButton_Down = 0
                MyBase.Invalidate()
                RaiseEvent Change(Me, New System.EventArgs)
            End If
        End If
        Draging = False
#End If
    End Sub
#If IsOCX = True Then
    ''' <summary>
    ''' Paints the background, the bar with its caption, the 40 swatches and a frame around the
    ''' hovered or pressed item, then a raised outer edge.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal Sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim hdcButton As IntPtr
        hdcButton = e.Graphics.GetHdc
        Dim hdcImg As IntPtr
        Dim xrow, xcol As Integer
        Dim hFont, hOldFont As IntPtr
        Dim rct As API.RECT
        hdcImg = CreateCompatibleBuffer(hdcButton, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height)
        DrawGradient(hdcImg, 0, 0, PictureBox1.Width, PictureBox1.Height, ColorTranslator.ToWin32(SystemColors.Control), ColorTranslator.ToWin32(SystemColors.Control), False, 1)
        DrawGradient(hdcImg, 8, 8, 138, 18, 8421504, ColorTranslator.ToWin32(SystemColors.Control), True, 1)
        ' The font size is 8 points scaled by the DPI, which at 96 DPI is about 11 pixels. The
        ' value is negated so GDI matches character height rather than cell height.
        hFont = API.CreateFont(-MulDiv(8, API.GetDeviceCaps(hdcImg, API.LOGPIXELSY), 72), 0, 0, 0, API.FW_NORMAL, 0, 0, 0, API.DEFAULT_CHARSET, API.OUT_DEFAULT_PRECIS, API.CLIP_DEFAULT_PRECIS, API.DEFAULT_QUALITY, API.FF_MODERN, "Tahoma")
        hOldFont = API.SelectObject(hdcImg, hFont)
        API.SetRect(rct, 8, 8, 146, 26)
        ' Mode 1 is TRANSPARENT, so the caption keeps the gradient behind it.
        API.SetBkMode(hdcImg, 1)
        ' 18 is the length of the caption string.
        API.DrawText(hdcImg, "User-Defined Color", 18, rct, API.DT_CENTER Or API.DT_VCENTER Or API.DT_SINGLELINE)
        API.SelectObject(hdcImg, hOldFont)
        API.DeleteObject(hFont)
        For xrow = 0 To 4
            For xcol = 0 To 7
                ' Swatches are 12 by 12 on an 18-pixel pitch. For example, row 4, column 7 sits at
                ' (134, 104) and ends at (146, 116), inside the 154 by 124 palette.
                DrawGradient(hdcImg, 8 + (xcol * 18), 32 + (xrow * 18), 12, 12, 8421504, bColors(xrow, xcol), False, 1)
            Next xcol
        Next xrow
        If LeftButtonDown Then
            API.SetRect(rct, 5, 5, 149, 29)
            If Draging Then
                API.DrawEdge(hdcImg, rct, API.BDR_SUNKENOUTER, API.BF_RECT)
            Else
                API.DrawEdge(hdcImg, rct, API.BDR_RAISEDINNER, API.BF_RECT)
            End If
        Else
            If SelCol >= 0 And SelRow >= 0 Then
                ' The frame extends 3 pixels beyond the swatch on each side. Column 1, row 0 gives
                ' x 23 to 41 and y 29 to 47.
                API.SetRect(rct, 8 + (SelCol * 18) - 3, 32 + (SelRow * 18) - 3, 8 + (SelCol * 18) + 12 + 3, 32 + (SelRow * 18) + 12 + 3)
                If Draging Then
                    API.DrawEdge(hdcImg, rct, API.BDR_SUNKENOUTER, API.BF_RECT)
                Else
                    API.DrawEdge(hdcImg, rct, API.BDR_RAISEDINNER, API.BF_RECT)
                End If
            End If
        End If
        API.SetRect(rct, 0, 0, PictureBox1.Width, PictureBox1.Height)
        API.DrawEdge(hdcImg, rct, API.EDGE_RAISED, API.BF_RECT)
        API.BitBlt(hdcButton, e.ClipRectangle.Left, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height, hdcImg, e.ClipRectangle.Left, e.ClipRectangle.Top, API.SRCCOPY)
        DeleteCompatibleBuffer(hdcImg)
        e.Graphics.ReleaseHdc(hdcButton)

    End Sub
#End If
    ''' <summary>
    ''' SetParent with 0 and the topmost tool-window style let the palette float at screen
    ''' coordinates taken from GetWindowRect. It aligns to the button's left edge if it fits
    ''' horizontally, and otherwise ends at the button's right edge plus 1. For example, with a
    ''' right edge of 1800 on a 1920-wide screen, 1800 is not below 1766, so left = 1801 - 154 =
    ''' 1647.
    ''' </summary>
    Private Sub ShowColorList()
        ' Resetting the selection means no swatch is highlighted when the palette opens.
        SelCol = -1
        SelRow = -1
        API.SetWindowLong(PictureBox1.Handle.ToInt32, API.GWL_EXSTYLE, API.WS_EX_TOPMOST Or API.WS_EX_TOOLWINDOW)
        API.SetParent(PictureBox1.Handle.ToInt32, 0)
        Dim intHeight, intLeft, intWidth As Integer
        Dim rctButton As API.RECT
        API.GetWindowRect(Me.Handle.ToInt32, rctButton)
        intHeight = 124
        intWidth = 154
        If rctButton.Right < (Screen.PrimaryScreen.Bounds.Width - intWidth) Then
            intLeft = rctButton.Left - 1
        Else
            intLeft = rctButton.Right + 1 - intWidth
        End If
        ' The palette aligns to the button's top when it fits vertically, and otherwise its bottom
        ' matches the button's bottom.
        If rctButton.Top < (Screen.PrimaryScreen.Bounds.Height - intHeight) Then
            PictureBox1.SetBounds(intLeft, rctButton.Top, intWidth, intHeight)
        Else
            PictureBox1.SetBounds(intLeft, rctButton.Bottom - intHeight, intWidth, intHeight)
        End If
        PictureBox1.Visible = True
        API.SetCapture(PictureBox1.Handle.ToInt32)
    End Sub

    ''' <summary>
    ''' Each hit box is the swatch plus 3 pixels on each side. Column 0 spans x 5 to 23 and column 1
    ''' spans x 23 to 41, and a shared edge goes to the lower index because the loop exits at the
    ''' first match. A loop that finishes leaves i at 8 or j at 5, which fails, and the ByRef
    ''' outputs are then left untouched.
    ''' </summary>
    Private Function GetItemSelected(ByVal X As Integer, ByVal Y As Integer, ByRef SelX As Integer, ByRef SelY As Integer) As Boolean
        Dim i, j As Integer
        For i = 0 To 7
            If X >= (8 + (i * 18) - 3) And X <= (8 + (i * 18) + 12 + 3) Then Exit For
        Next i
        For j = 0 To 4
            If Y >= (32 + (j * 18) - 3) And Y <= (32 + (j * 18) + 12 + 3) Then Exit For
        Next j
        If i >= 8 Or j >= 5 Then Return False
        SelX = i : SelY = j
        Return True
    End Function
#If IsOCX = True Then
    ''' <summary>
    ''' The selected colour as a Win32 colour integer. Setting it neither repaints
    ''' nor raises Change.
    ''' </summary>
    Public Property SelectedColor() As Integer
        Get
            Return iColor
        End Get
        Set(ByVal Value As Integer)
            iColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Angle reads and writes itemSelected, which picks the icon. Setting it does not repaint.
    ''' </summary>
    Public Property Angle() As Integer
        Get
            Return itemSelected
        End Get
        Set(ByVal Value As Integer)
            itemSelected = Value
        End Set
    End Property
#End If
End Class
