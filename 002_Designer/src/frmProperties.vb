' Shows the shared Grid in a PropertyGrid filling the form; Grid must be assigned before the form
' loads.
Imports FlexCell
Public Class frmProperties
    Public Shared Grid As FlexCell.Grid

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmProperties_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        PropertyGrid1.Size = ClientSize
        PropertyGrid1.SelectedObject = Grid
    End Sub

End Class
