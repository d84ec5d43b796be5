''' <summary>
''' Edit > Set Cell Image: picks an image file and sets it on every selected cell of pGrid.
''' </summary>
Public Class frmIImage
    Inherits System.Windows.Forms.Form

    ''' <summary>Set before the form is shown.</summary>
    Public Shared pGrid As FlexCell.Grid
    ''' <summary>
    ''' The four controls are built as fields, so they exist before New positions them, and the
    ''' tests set txtFile and click cmdOK on them directly.
    ''' </summary>
    Friend WithEvents txtFile As New TextBox
    Friend WithEvents cmdBrowse As New Button
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button

    Public Sub New()
        MyBase.New()
        txtFile.SetBounds(12, 12, 250, 20)
        cmdBrowse.SetBounds(268, 11, 75, 23) : cmdBrowse.Text = "Browse..."
        cmdOK.SetBounds(187, 44, 75, 23) : cmdOK.Text = "OK"
        ' Only Cancel carries a DialogResult; OK closes the dialog solely by setting DialogResult
        ' after the image is applied.
        cmdCancel.SetBounds(268, 44, 75, 23) : cmdCancel.Text = "Cancel" : cmdCancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {txtFile, cmdBrowse, cmdOK, cmdCancel})
        AcceptButton = cmdOK : CancelButton = cmdCancel
        ClientSize = New Size(355, 78)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Set Cell Image"
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Images (*.bmp;*.gif;*.jpg;*.png;*.ico)|*.bmp;*.gif;*.jpg;*.png;*.ico|All Files (*.*)|*.*"
        ' A cancelled browse leaves any typed path as it was.
        If dlg.ShowDialog() = DialogResult.OK Then txtFile.Text = dlg.FileName
        dlg.Dispose()
    End Sub

    ''' <summary>The image is added under its file name and set on each cell of the selection.</summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' The key is the bare file name, e.g. "C:\pics\a.bmp" gives "a.bmp", so files of the same
        ' name in different folders give the same key.
        Dim key As String = System.IO.Path.GetFileName(txtFile.Text)
        Try
            ' Image.FromFile throws on a missing or unreadable file; Using disposes the loaded
            ' image once Add returns.
            Using img As Image = Image.FromFile(txtFile.Text)
                pGrid.Images.Add(img, key)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ' Leaving before DialogResult is set keeps the dialog open for another path.
            Exit Sub
        End Try
        Dim Row, Col As Integer
        ' Both bounds are inclusive: rows 1 to 2 by columns 1 to 3 makes six SetImage calls.
        For Row = pGrid.Selection.FirstRow To pGrid.Selection.LastRow
            For Col = pGrid.Selection.FirstCol To pGrid.Selection.LastCol
                pGrid.Cell(Row, Col).SetImage(key)
            Next
        Next
        pGrid.Refresh()
        DialogResult = DialogResult.OK
    End Sub
End Class
