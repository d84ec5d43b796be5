/* Stand-in for the Windows drawing libraries gdi32 and user32, which this machine does not have.
 * The Designer's owner-drawn toolbars and popup buttons paint through them; with this library
 * (mapped in Designer.exe.config) every such call returns 0 and draws nothing, so their paint
 * ends normally and leaves them blank. Their events and everything else run as written. */
#define STUB(name) long name(void) { return 0; }
STUB(CreateCompatibleDC) STUB(CreateCompatibleBitmap) STUB(DeleteDC) STUB(DeleteObject)
STUB(BitBlt) STUB(CreateSolidBrush) STUB(SelectObject) STUB(CreatePen) STUB(Rectangle)
STUB(LineTo) STUB(SetBkMode) STUB(StretchBlt) STUB(MoveToEx) STUB(ReleaseDC) STUB(DrawTextA)
STUB(CreateFontA) STUB(ReleaseCapture) STUB(DrawStateA) STUB(DrawEdge) STUB(DrawFocusRect)
STUB(DrawIconEx) STUB(FillRect) STUB(GetCapture) STUB(GetClientRect) STUB(GetCursorPos)
STUB(GetDeviceCaps) STUB(GetWindowRect) STUB(GetStockObject) STUB(ScreenToClient)
STUB(SendMessageA) STUB(SetCapture) STUB(SetParent) STUB(SetRect) STUB(SetStretchBltMode)
STUB(SetWindowLongA) STUB(GetCurrentObject)
