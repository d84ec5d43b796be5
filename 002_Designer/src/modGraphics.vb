' Wraps GDI drawing on raw device-context handles: rectangles, lines, bitmap copies, and an
' off-screen buffer made and freed as a pair, plus color and version helpers. Each drawing routine
' creates its pen, brush or DC, selects it, draws, then restores the previous object before
' deleting its own, since GDI does not free objects still selected into a DC. Colors are Win32
' COLORREF integers with red in the low byte.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Friend Module modGraphics

    ''' <summary>
    ''' Draws one rectangle outlined by a Thickness-wide ColorStart pen and filled with ColorEnd, or
    ''' left unfilled when Bevel selects the stock null brush. Negative sizes draw nothing.
    ''' </summary>
    Public Sub DrawGradient(ByVal hDC As IntPtr, ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal ColorStart As Integer = 0, Optional ByVal ColorEnd As Integer = &HFFFFFF, Optional ByVal Bevel As Boolean = False, Optional ByVal Thickness As Integer = 1)
        If Width < 0 Or Height < 0 Then Exit Sub
        Dim hPen As IntPtr
        Dim hBrsh As IntPtr
        Dim hOldBrsh As IntPtr
        Dim hOldPen As IntPtr
        hPen = CreatePen(PS_SOLID, Thickness, ColorStart)
        hOldPen = SelectObject(hDC, hPen)
        If Bevel = True Then
            hBrsh = GetStockObject(NULL_BRUSH)
        Else
            hBrsh = CreateSolidBrush(ColorEnd)
        End If
        hOldBrsh = SelectObject(hDC, hBrsh)
        Rectangle(hDC, Left, Top, Left + Width, Top + Height)
        Call SelectObject(hDC, hOldBrsh)
        Call DeleteObject(hBrsh)
        Call SelectObject(hDC, hOldPen)
        Call DeleteObject(hPen)
    End Sub

    Public Sub DrawLines(ByVal hDC As IntPtr, ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer, Optional ByVal ColorEnd As Integer = 0, Optional ByVal Thickness As Integer = 1, Optional ByVal Style As Integer = PS_SOLID)
        Dim hPen As IntPtr
        Dim hOldPen As IntPtr
        hPen = CreatePen(Style, Thickness, ColorEnd)
        hOldPen = SelectObject(hDC, hPen)
        ' GDI's LineTo leaves out the end point, so the line stops one pixel short of Right,
        ' Bottom.
        Call MoveToEx(hDC, Left, Top, Nothing)
        Call LineTo(hDC, Right, Bottom)
        Call SelectObject(hDC, hOldPen)
        Call DeleteObject(hPen)
    End Sub

    Public Sub DrawBitmap(ByVal hDest As IntPtr, ByVal x As Long, ByVal y As Long, ByVal Width As Long, ByVal Height As Long, ByVal Bitmap As Bitmap, ByVal Rop As Long)
        Dim hDC As IntPtr
        Dim img As IntPtr
        Dim hOldImg As IntPtr
        hDC = CreateCompatibleDC(hDest)
        ' GetHbitmap makes a new GDI bitmap on each call, so it is deleted once deselected.
        img = Bitmap.GetHbitmap()
        hOldImg = SelectObject(hDC, img)
        BitBlt(hDest, x, y, Width, Height, hDC, 0, 0, Rop)
        Call SelectObject(hDC, hOldImg)
        Call DeleteObject(img)
        Call DeleteDC(hDC)
    End Sub

    Public Sub DrawBitmapEx(ByVal hDest As IntPtr, ByVal x As Long, ByVal y As Long, ByVal Width As Long, ByVal Height As Long, ByVal Bitmap As Bitmap, ByVal SrcX As Long, ByVal SrcY As Long, ByVal SrcWidth As Long, ByVal SrcHeight As Long, ByVal Rop As Long)
        Dim hDC As IntPtr
        Dim img As IntPtr
        Dim hOldImg As IntPtr
        Dim OldStretchMode As Integer
        hDC = CreateCompatibleDC(hDest)
        img = Bitmap.GetHbitmap()
        hOldImg = SelectObject(hDC, img)
        ' HALFTONE smooths scaled output; the old mode is restored to leave the caller's DC
        ' unchanged.
        OldStretchMode = SetStretchBltMode(hDest, HALFTONE)
        StretchBlt(hDest, x, y, Width, Height, hDC, SrcX, SrcY, SrcWidth, SrcHeight, Rop)
        Call SetStretchBltMode(hDest, OldStretchMode)
        Call SelectObject(hDC, hOldImg)
        Call DeleteObject(img)
        Call DeleteDC(hDC)
    End Sub

    ''' <summary>
    ''' Divides each channel by Dark: below 1 lightens and above 1 darkens. RGB caps at 255 and the
    ''' conversion rounds, e.g. 200 with 0.97 gives 206.
    ''' </summary>
    Public Function ModifyColor(ByVal Color As Integer, ByVal Dark As Single) As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        r = (Color And 255)
        g = (Color And 65280L) \ 256L
        b = (Color And 16711680) \ 65536
        ModifyColor = RGB(r / Dark, g / Dark, b / Dark)
    End Function

    Public Function SetTrackbarPosition(ByVal Position As Single, ByVal Max As Single, ByVal Min As Single) As Integer
        ' Returns Position times Max over Min, rounded to Integer, e.g. 5, 100 and 10 give 50.
        SetTrackbarPosition = Position * Max / Min
    End Function

    ''' <summary>
    ''' Returns a memory DC holding a Width x Height bitmap. The bitmap is made compatible with hDC
    ''' because a fresh memory DC is monochrome. The caller frees both with DeleteCompatibleBuffer.
    ''' </summary>
    Public Function CreateCompatibleBuffer(ByVal hDC As IntPtr, ByVal Width As Integer, ByVal Height As Integer) As IntPtr
        Dim TheBuffer As IntPtr
        Dim BufferImage As IntPtr
        TheBuffer = CreateCompatibleDC(hDC)
        BufferImage = CreateCompatibleBitmap(hDC, Width, Height)
        Call SelectObject(TheBuffer, BufferImage)
        CreateCompatibleBuffer = TheBuffer
    End Function

    ''' <summary>
    ''' Deletes a DC made by CreateCompatibleBuffer, then its bitmap, which GDI frees only once no
    ''' DC holds it.
    ''' </summary>
    Public Sub DeleteCompatibleBuffer(ByVal hDC As IntPtr)
        Dim BufferImage As IntPtr
        ' The bitmap handle is read while the DC still exists, since it cannot be looked up
        ' afterwards.
        BufferImage = GetCurrentObject(hDC, OBJ_BITMAP)
        Call DeleteDC(hDC)
        Call DeleteObject(BufferImage)
    End Sub

    Public Function IsXpThemeActive() As Boolean
        ' Major and minor are combined, so 5.1 gives 51 and 6.0 gives 60. Only the NT platform at
        ' 5.1 or later returns True; otherwise the default False is returned.
        If System.Environment.OSVersion.Platform = System.PlatformID.Win32NT And ((System.Environment.OSVersion.Version.Major * 10) + (System.Environment.OSVersion.Version.Minor)) >= 51 Then IsXpThemeActive = True
    End Function

End Module
