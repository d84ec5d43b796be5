Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs a test's form code on its own STA thread, as the program's Main does, and answers the modal
''' dialogs it opens: message boxes are recorded and closed, other dialogs go to Answer.
''' </summary>
Module Ui
    ''' <summary>
    ''' Texts of the message boxes closed during the current Run, in the order they were answered.
    ''' Run clears the list first. The test thread fills it and has ended before Run returns.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Chooses the result for each modal dialog that is not a message box. While it is Nothing,
    ''' such dialogs get Cancel. Run resets it to Nothing on return, so a test sets it again before
    ''' each Run.
    ''' </summary>
    Public Answer As Func(Of Form, DialogResult)

    Public Sub Run(ByVal test As Action)
        Dim err As Exception = Nothing
        Messages.Clear()
        Dim t As New Thread(Sub()
                                ' A Windows Forms timer ticks on the thread that created it, and
                                ' only while that thread pumps messages. The modal loop of
                                ' ShowDialog does pump them, so CloseDialogs runs beside an open
                                ' dialog every 100 ms.
                                Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                AddHandler timer.Tick, Sub() CloseDialogs()
                                timer.Start()
                                Try
                                    test()
                                Catch e As Exception
                                    ' The exception is kept here because an unhandled exception on
                                    ' this thread would end the process instead of failing the
                                    ' test. It is thrown again on the caller's thread after Join,
                                    ' with the original as InnerException.
                                    err = e
                                End Try
                                timer.Dispose()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        Answer = Nothing
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    Private Sub CloseDialogs()
        Dim open As New List(Of Form)
        For Each f As Form In Application.OpenForms : open.Add(f) : Next
        ' While a message box is up, only message boxes are answered.
        Dim boxUp As Boolean = open.Exists(Function(f) f.Visible AndAlso f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance) IsNot Nothing)
        ' A form counts as a message box when its type has a non-public instance field named
        ' msgbox_text; that field's value is what gets recorded.
        For Each f As Form In open
            ' A dialog under an open message box is skipped now. It is reached on a later tick,
            ' once the box has closed and boxUp is False.
            If boxUp AndAlso f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing Then Continue For
            If Not f.Modal OrElse Not f.Visible Then Continue For
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(f)))
                f.DialogResult = DialogResult.OK
            ElseIf Answer IsNot Nothing Then
                ' Answer may return None, which leaves the dialog open; File does so and closes
                ' the dialog through its button instead.
                f.DialogResult = Answer(f)
            Else
                f.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads an instance field, public or not and in any case, trying the name with a leading
    ''' underscore first: Get(Of Grid)(form, "grid") takes _grid if it exists, else grid. When
    ''' neither exists, the second GetField gives Nothing and the read throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function [Get](Of T)(ByVal owner As Object, ByVal name As String) As T
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
        Dim f As FieldInfo = owner.GetType().GetField("_" & name, flags)
        If f IsNot Nothing Then Return CType(f.GetValue(owner), T)
        Return CType(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

    Public Sub Raise(ByVal c As Control, ByVal handler As String, ByVal e As EventArgs)
        ' Calls a protected On... method by name, then DoEvents, so that work the handler posted,
        ' such as a BeginInvoke, runs before the test goes on.
        c.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
        Application.DoEvents()
    End Sub

    Public Sub ClickAt(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
        Raise(c, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Raise(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ''' <summary>Answers a file dialog as a user does: types the path and presses Open or Save.</summary>
    Public Function File(ByVal path As String) As Func(Of Form, DialogResult)
        ' Only direct child controls are looked at. BeginInvoke queues the click to run after
        ' CloseDialogs has returned, and returning None keeps CloseDialogs from closing the dialog
        ' itself.
        Return Function(f)
                   For Each c As Control In f.Controls
                       Dim box As ComboBox = TryCast(c, ComboBox)
                       If box IsNot Nothing AndAlso box.GetType() Is GetType(ComboBox) AndAlso box.DropDownStyle = ComboBoxStyle.DropDown Then box.Text = path
                       If TypeOf c Is Button AndAlso (c.Text = "Open" OrElse c.Text = "Save") Then f.BeginInvoke(New MethodInvoker(AddressOf CType(c, Button).PerformClick))
                   Next
                   Return DialogResult.None
               End Function
    End Function

    ''' <summary>Clicks the middle of a cell, counting the visible rows and columns before it.</summary>
    Public Sub ClickCell(ByVal grid As FlexCell.Grid, ByVal row As Integer, ByVal col As Integer)
        ' Offsets start at row 0 and column 0 and take no scroll position into account. Example:
        ' columns of width 30, 60 (hidden) and 100, with col = 2, give x = 30 + 100 \ 2 = 80.
        Dim x, y As Integer
        For c As Integer = 0 To col - 1
            If grid.Column(c).Visible Then x += grid.Column(c).Width
        Next
        For r As Integer = 0 To row - 1
            If grid.Row(r).Visible Then y += grid.Row(r).Height
        Next
        ClickAt(grid, x + grid.Column(col).Width \ 2, y + grid.Row(row).Height \ 2)
    End Sub

    ''' <summary>Types text into the grid's active cell and presses Enter, as a user does.</summary>
    Public Sub Type(ByVal grid As FlexCell.Grid, ByVal text As String)
        For Each ch As Char In text
            ' Editor is checked before every character, so the key that opens the editor goes to
            ' the grid and the keys after it go to the editor.
            If grid.Editor Is Nothing Then
                Raise(grid, "OnKeyPress", New KeyPressEventArgs(ch))
            Else
                Dim k As New KeyPressEventArgs(ch)
                Raise(grid.Editor, "OnKeyPress", k)
                ' Raising OnKeyPress does not put text into a TextBox, so a character the editor
                ' leaves unhandled is appended here. The editor must be a TextBox, or the cast
                ' throws.
                If Not k.Handled Then CType(grid.Editor, TextBox).AppendText(k.KeyChar.ToString())
            End If
        Next
        If grid.Editor IsNot Nothing Then Raise(grid.Editor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
    End Sub

    ''' <summary>Paints the control into a bitmap through its own OnPaint.</summary>
    Public Function Snapshot(ByVal c As Control) As Bitmap
        ' The bitmap has the control's outer size, but OnPaint is given ClientRectangle. The
        ' caller owns the returned bitmap and disposes it.
        Dim bmp As New Bitmap(c.Width, c.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            Raise(c, "OnPaint", New PaintEventArgs(g, c.ClientRectangle))
        End Using
        Return bmp
    End Function
End Module
