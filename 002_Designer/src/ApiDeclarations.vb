''' <summary>
''' Win32 constants, Declare-based P/Invoke signatures and the two structures that owner-drawn
''' controls such as PopupBorder use to paint through raw GDI device contexts, draw bevelled edges
''' and text, capture the mouse and turn a child control into a floating top-level window. The RECT
''' and POINTAPI structures are passed ByRef so the API can fill them in or read them. The string
''' functions are bound to their ANSI "A" entry points, and Declare marshals strings as ANSI to
''' match.
''' </summary>
Friend Module ApiDeclarations
    ' DrawText flags
    Public Const DT_BOTTOM As Short = 8
    ''' <summary>
    ''' The DT values are bits that are combined with Or into the wFormat argument of DrawText.
    ''' DT_LEFT and DT_TOP are zero, so they apply whenever no other horizontal or vertical flag is
    ''' set. For example, DT_CENTER Or DT_VCENTER Or DT_SINGLELINE gives 1 + 4 + 32 = 37.
    ''' </summary>
    Public Const DT_CENTER As Short = 1
    Public Const DT_LEFT As Short = 0
    Public Const DT_RIGHT As Short = 2
    Public Const DT_SINGLELINE As Short = 32
    Public Const DT_TOP As Short = 0
    Public Const DT_VCENTER As Short = 4
    Public Const DT_NOPREFIX As Short = &H800
    Public Const DT_CALCRECT As Short = &H400
    Public Const DT_WORDBREAK As Short = 16
    ''' <summary>
    ''' These values are declared Integer because they are above 32767 and do not fit in a Short.
    ''' </summary>
    Public Const DT_END_ELLIPSIS As Integer = &H8000
    Public Const DT_MODIFYSTRING As Integer = &H10000
    Public Const DT_WORD_ELLIPSIS As Integer = &H40000
    Public Const DT_EDITCONTROL As Short = &H2000

    ' DrawEdge edges
    Public Const BDR_SUNKENOUTER As Short = 2
    Public Const BDR_RAISEDOUTER As Short = 1
    Public Const BDR_RAISEDINNER As Short = 4
    Public Const BDR_SUNKENINNER As Short = 8

    ' DrawEdge sides
    Public Const BF_RECT As Short = 15
    ''' <summary>
    ''' The side bits add up: BF_TOPLEFT is 1 + 2 = 3, BF_BOTTOMRIGHT is 4 + 8 = 12, and BF_RECT is
    ''' all four sides, 15.
    ''' </summary>
    Public Const BF_BOTTOMRIGHT As Short = 12
    Public Const BF_TOPLEFT As Short = 3
    Public Const BF_RIGHT As Short = 4
    Public Const BF_LEFT As Short = 1
    Public Const BF_BOTTOM As Short = 8
    Public Const BF_TOP As Short = 2
    ''' <summary>
    ''' The EDGE values combine an outer and an inner border: EDGE_SUNKEN is 2 Or 8 = 10 and
    ''' EDGE_RAISED is 1 Or 4 = 5.
    ''' </summary>
    Public Const EDGE_SUNKEN As Short = 10
    Public Const EDGE_RAISED As Short = 5

    ' Window styles
    Public Const GWL_EXSTYLE As Short = (-20)
    Public Const GWL_STYLE As Short = (-16)
    ''' <summary>
    ''' GWL indices are negative because they select a window attribute rather than a byte offset
    ''' into extra window memory. PopupBorder writes WS_EX_TOOLWINDOW Or WS_EX_TOPMOST (128 Or 8 =
    ''' 136) to GWL_EXSTYLE, which replaces the whole extended style.
    ''' </summary>
    Public Const WS_EX_TOPMOST As Short = 8
    Public Const WS_EX_TOOLWINDOW As Short = 128 'The window is intended to be used as a floating toolbar. A tool window has a title bar that is shorter than a normal title bar, and the window title is drawn using a smaller font. A tool window does not appear in the taskbar or in the dialog that appears when the user presses ALT+TAB. If a tool window has a system menu, its icon is not displayed on the title bar. However, you can display the system menu by right-clicking or by typing ALT+SPACE.

    ' Font creation
    Public Const ANSI_CHARSET As Short = 0
    Public Const DEFAULT_CHARSET As Short = 1
    Public Const GB2312_CHARSET As Short = 134
    Public Const OEM_CHARSET As Short = 255
    Public Const OUT_DEFAULT_PRECIS As Short = 0
    Public Const CLIP_DEFAULT_PRECIS As Short = 0
    Public Const DEFAULT_QUALITY As Short = 0
    Public Const DEFAULT_PITCH As Short = 0
    Public Const FF_MODERN As Short = 48
    Public Const FW_NORMAL As Short = 400
    Public Const FW_BOLD As Short = 700
    ''' <summary>
    ''' These are indices for GetDeviceCaps, which returns the pixels per logical inch of the
    ''' device.
    ''' </summary>
    Public Const LOGPIXELSX As Short = 88
    Public Const LOGPIXELSY As Short = 90

    ''' <summary>
    ''' SRCAND ANDs source and destination pixels, so white areas of a glyph leave the gradient
    ''' underneath unchanged and dark areas show through. SRCCOPY overwrites the destination, which
    ''' suits the final copy from the memory buffer to the screen.
    ''' </summary>
    Public Const SRCAND As Integer = &H8800C6
    Public Const SRCCOPY As Integer = &HCC0020 'BitBlt Constant

    Public Const DRAWSTATE_FLAGS As Short = 417
    Public Const COLORONCOLOR As Short = 3
    Public Const SW_SHOW As Integer = 5
    Public Const PS_SOLID As Integer = 0
    ''' <summary>
    ''' This is a GetStockObject index. Selecting this brush makes Rectangle draw only the outline.
    ''' </summary>
    Public Const NULL_BRUSH As Integer = 5
    Public Const HALFTONE As Integer = 4
    Public Const DI_NORMAL As Integer = 3
    Public Const DST_ICON As Integer = 3
    Public Const DSS_MONO As Integer = &H80
    Public Const OBJ_BITMAP As Integer = 7


    Public Declare Function GetVersion Lib "kernel32" () As Integer

    ''' <summary>
    ''' MulDiv multiplies into a 64-bit intermediate before dividing and rounds the result, so a
    ''' large product does not overflow. It returns -1 when nDenominator is 0.
    ''' </summary>
    Public Declare Function MulDiv Lib "kernel32" (ByVal nNumber As Integer, ByVal nNumerator As Integer, ByVal nDenominator As Integer) As Integer

    ''' <summary>
    ''' The memory DC starts with a 1x1 monochrome bitmap. A bitmap from CreateCompatibleBitmap,
    ''' created from the screen DC rather than the memory DC, must be selected into it to get colour
    ''' output.
    ''' </summary>
    Public Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr

    Public Declare Function CreateCompatibleBitmap Lib "gdi32" (ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr

    Public Declare Function DeleteDC Lib "gdi32" (ByVal hdc As IntPtr) As Boolean

    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Boolean

    Public Declare Function GetCurrentObject Lib "gdi32" (ByVal hdc As IntPtr, ByVal uObjectType As Integer) As IntPtr

    Public Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As IntPtr, ByVal X As Integer, ByVal Y As Integer, _
        ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, _
        ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Boolean

    Public Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As IntPtr

    ''' <summary>
    ''' SelectObject returns the object it displaced. That object should be selected back in before
    ''' DeleteObject frees the new one, because GDI objects still selected into a DC are not freed.
    ''' </summary>
    Public Declare Function SelectObject Lib "gdi32" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As IntPtr

    Public Declare Function CreatePen Lib "gdi32" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As IntPtr

    Public Declare Function Rectangle Lib "gdi32" (ByVal hdc As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, _
    ByVal X2 As Integer, ByVal Y2 As Integer) As Boolean

    Public Declare Function LineTo Lib "gdi32" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer) As Boolean

    Public Declare Function SetBkMode Lib "gdi32" (ByVal hdc As IntPtr, ByVal nBkMode As Integer) As Integer

    Public Declare Function StretchBlt Lib "gdi32" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, _
    ByVal nWidth As Integer, ByVal nHeight As Integer, _
    ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, _
    ByVal nSrcWidth As Integer, ByVal nSrcHeight As Integer, _
    ByVal dwRop As Integer) As Boolean

    ''' <summary>
    ''' MoveToEx sets the current position that LineTo starts from, and writes the previous position
    ''' into lpPoint.
    ''' </summary>
    Public Declare Function MoveToEx Lib "gdi32" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByRef lpPoint As POINTAPI) As Boolean

    Public Declare Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hdc As Integer) As Integer

    Public Declare Function lStrLen Lib "kernel32" Alias "lstrlenA" (ByVal lpString As String) As Integer

    ''' <summary>
    ''' With DT_CALCRECT, DrawText draws nothing and only writes the measured size back into lpRect,
    ''' which is why the RECT is passed ByRef.
    ''' </summary>
    Public Declare Function DrawText Lib "user32" Alias "DrawTextA" (ByVal hdc As IntPtr, ByVal lpStr As String, ByVal nCount As Integer, ByRef lpRect As RECT, ByVal wFormat As Integer) As Integer

    Public Declare Function CreateFont Lib "gdi32" Alias "CreateFontA" (ByVal nHeight As Integer, ByVal nWidth As Integer, ByVal nEscapement As Integer, ByVal nOrientation As Integer, ByVal fnWeight As Integer, ByVal fdwItalic As Integer, ByVal fdwUnderline As Integer, ByVal fdwStrikeOut As Integer, ByVal fdwCharSet As Integer, ByVal fdwOutputPrecision As Integer, ByVal fdwClipPrecision As Integer, ByVal fdwQuality As Integer, ByVal fdwPitchAndFamily As Integer, ByVal lpszFace As String) As IntPtr
    Public Declare Function ReleaseCapture Lib "user32" () As Boolean

    Public Declare Function DrawState Lib "user32" Alias "DrawStateA" (ByVal hdc As IntPtr, ByVal hBrush As IntPtr, ByVal lpDrawStateProc As Integer, ByVal lParam As Integer, ByVal wParam As Integer, ByVal n1 As Integer, ByVal n2 As Integer, ByVal n3 As Integer, ByVal n4 As Integer, ByVal un As Integer) As Boolean

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Boolean

    ''' <summary>
    ''' Edge takes BDR or EDGE values and grfFlags takes BF bits. PopupBorder passes BDR_SUNKENOUTER
    ''' for a pressed palette cell and BDR_RAISEDINNER for a hovered one.
    ''' </summary>
    Public Declare Function DrawEdge Lib "user32" (ByVal hdc As IntPtr, ByRef qrc As RECT, ByVal Edge As Integer, ByVal grfFlags As Integer) As Boolean

    Public Declare Function DrawFocusRect Lib "user32" (ByVal hdc As IntPtr, ByRef lpRect As RECT) As Boolean

    Public Declare Function DrawIconEx Lib "user32" (ByVal hdc As IntPtr, ByVal xLeft As Integer, ByVal yTop As Integer, ByVal hIcon As Integer, ByVal cxWidth As Integer, ByVal cyWidth As Integer, ByVal istepIfAniCur As Integer, ByVal hbrFlickerFreeDraw As Integer, ByVal diFlags As Integer) As Boolean

    Public Declare Function FillRect Lib "user32" (ByVal hdc As IntPtr, ByRef lpRect As RECT, ByVal hBrush As Integer) As Integer

    Public Declare Function GetCapture Lib "user32" () As Integer

    Public Declare Function GetClientRect Lib "user32" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Boolean

    Public Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Boolean

    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer

    Public Declare Function GetWindowRect Lib "user32" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer

    Public Declare Function GetStockObject Lib "gdi32" (ByVal nIndex As Integer) As IntPtr

    Public Declare Function ScreenToClient Lib "user32" (ByVal hWnd As IntPtr, ByRef lpPoint As POINTAPI) As Boolean

    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer

    ''' <summary>
    ''' Until ReleaseCapture is called, every mouse message goes to this window, including clicks
    ''' outside it. That is how the palette sees out-of-range coordinates and hides itself.
    ''' </summary>
    Public Declare Function SetCapture Lib "user32" (ByVal hWnd As Integer) As Integer

    ''' <summary>
    ''' A new parent handle of 0 makes the child a top-level window, so its SetBounds coordinates
    ''' become screen coordinates.
    ''' </summary>
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    Public Declare Function SetRect Lib "user32" (ByRef lpRect As RECT, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer

    ''' <summary>
    ''' Call this before StretchBlt. HALFTONE averages pixels when an image is shrunk, while
    ''' COLORONCOLOR drops them.
    ''' </summary>
    Public Declare Function SetStretchBltMode Lib "gdi32" (ByVal hdc As IntPtr, ByVal nStretchMode As Integer) As Integer

    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

#Region "Structures"

    ''' <summary>
    ''' The fields are 32-bit Integer values laid out in declaration order, which matches the Win32
    ''' LONG-based POINT and RECT.
    ''' </summary>
    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

#End Region

End Module
