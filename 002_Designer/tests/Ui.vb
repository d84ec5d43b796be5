Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs a test's form code on its own STA thread, as the program's Main does, and answers the modal
''' dialogs it opens: message boxes are recorded and closed, other dialogs go to Answer.
''' </summary>
Module Ui
    Public ReadOnly Messages As New List(Of String)
    Public Answer As Func(Of Form, DialogResult)

    Public Sub Run(ByVal test As Action)
        Dim err As Exception = Nothing
        Messages.Clear()
        Dim t As New Thread(Sub()
                                Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                AddHandler timer.Tick, Sub() CloseDialogs()
                                timer.Start()
                                Try
                                    test()
                                Catch e As Exception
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
        For Each f As Form In open
            If boxUp AndAlso f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing Then Continue For
            If Not f.Modal OrElse Not f.Visible Then Continue For
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(f)))
                f.DialogResult = DialogResult.OK
            ElseIf Answer IsNot Nothing Then
                f.DialogResult = Answer(f)
            Else
                f.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    Public Function [Get](Of T)(ByVal owner As Object, ByVal name As String) As T
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
        Dim f As FieldInfo = owner.GetType().GetField("_" & name, flags)
        If f IsNot Nothing Then Return CType(f.GetValue(owner), T)
        Return CType(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

    Public Sub Raise(ByVal c As Control, ByVal handler As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
        Application.DoEvents()
    End Sub

    Public Sub ClickAt(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
        Raise(c, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Raise(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub
End Module
