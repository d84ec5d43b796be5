''' <summary>
''' A dialog that edits one column of a shared FlexCell grid. On load it takes the column of the
''' grid's active cell and fills the combo boxes, whose item positions match the grid's enum values.
''' It then copies the column's settings, and the title held in row 0, into the controls. The
''' cell-type and mask handlers turn the related inputs on or off as choices change. OK checks the
''' two length fields, writes every setting back, rebuilds the drop-down list for combo columns,
''' repaints the grid and closes; Cancel closes without writing. The shared fg must be assigned
''' before the form loads.
''' </summary>
Public Class frmColumn
    ''' <summary>
    ''' Shared, so every instance of the form edits the same grid, and it has to be set by the
    ''' caller before Load runs.
    ''' </summary>
    Public Shared fg As FlexCell.Grid
    ''' <summary>
    ''' Column index taken once at load, so clicking elsewhere in the grid while the dialog is open
    ''' does not change which column OK writes to.
    ''' </summary>
    Private m_ColId As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmColumn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With Resume Next a failing grid read is skipped, and load continues with that control
        ' left at its default; if fg is Nothing, every grid read is skipped this way.
        On Error Resume Next
        m_ColId = fg.ActiveCell.Col
        Me.Text = "Column Properties - Col" & m_ColId

        ' Item order matters: SelectedIndex is read from and written to the grid properties as the
        ' enum value itself, so position 1 must be the ComboBox type, and so on.
        With cboCellType
            .Items.Add("0 - TextBox")
            .Items.Add("1 - ComboBox")
            .Items.Add("2 - CheckBox")
            .Items.Add("3 - Calendar")
            .Items.Add("4 - Button")
            .Items.Add("5 - HyperLink")
        End With

        With cboMask
            .Items.Add("0 - Default")
            .Items.Add("1 - None")
            .Items.Add("2 - Digital")
            .Items.Add("3 - Letter")
            .Items.Add("4 - Upper")
            .Items.Add("5 - Lower")
            .Items.Add("6 - Numeric")
        End With

        With cboAlign
            .Items.Add("0 - GeneralGeneral")
            .Items.Add("1 - GeneralTop")
            .Items.Add("2 - GeneralCenter")
            .Items.Add("3 - GeneralBottom")
            .Items.Add("4 - LeftGeneral")
            .Items.Add("5 - LeftTop")
            .Items.Add("6 - LeftCenter")
            .Items.Add("7 - LeftBottom")
            .Items.Add("8 - CenterGeneral")
            .Items.Add("9 - CenterTop")
            .Items.Add("10 - CenterCenter")
            .Items.Add("11 - CenterBottom")
            .Items.Add("12 - RightGeneral")
            .Items.Add("13 - RightTop")
            .Items.Add("14 - RightCenter")
            .Items.Add("15 - RightBottom")
        End With

        With cboCellAlign
            .Items.Add("0 - GeneralGeneral")
            .Items.Add("1 - GeneralTop")
            .Items.Add("2 - GeneralCenter")
            .Items.Add("3 - GeneralBottom")
            .Items.Add("4 - LeftGeneral")
            .Items.Add("5 - LeftTop")
            .Items.Add("6 - LeftCenter")
            .Items.Add("7 - LeftBottom")
            .Items.Add("8 - CenterGeneral")
            .Items.Add("9 - CenterTop")
            .Items.Add("10 - CenterCenter")
            .Items.Add("11 - CenterBottom")
            .Items.Add("12 - RightGeneral")
            .Items.Add("13 - RightTop")
            .Items.Add("14 - RightCenter")
            .Items.Add("15 - RightBottom")
        End With

        With cboUserSortIndicator
            .Items.Add("0 - None")
            .Items.Add("1 - Ascending")
            .Items.Add("2 - Descending")
            .Items.Add("3 - Disabled")
        End With

        cboCellType.SelectedIndex = fg.Column(m_ColId).CellType
        cboMask.SelectedIndex = fg.Column(m_ColId).Mask
        cboAlign.SelectedIndex = fg.Column(m_ColId).Alignment
        ' The title cell's alignment is kept apart from the column's own alignment, and it is read
        ' from cell (0, col).
        cboCellAlign.SelectedIndex = fg.Cell(0, m_ColId).Alignment
        cboUserSortIndicator.SelectedIndex = fg.Column(m_ColId).UserSortIndicator
        txtMaxLength.Text = fg.Column(m_ColId).MaxLength
        txtDecimalLength.Text = fg.Column(m_ColId).DecimalLength
        chkLocked.Checked = fg.Column(m_ColId).Locked
        chkTabStop.Checked = fg.Column(m_ColId).TabStop
        txtColTitle.Text = fg.Cell(0, m_ColId).Text
        txtFormatString.Text = fg.Column(m_ColId).FormatString

        ' The list text is built only for combo columns, one item per line, each ending in vbCrLf;
        ' items A and B give "A" & vbCrLf & "B" & vbCrLf. An unset strList joins as empty text.
        If fg.Column(m_ColId).CellType = FlexCell.Grid.CellTypeEnum.ecCbo Then
            If fg.ComboBox(m_ColId).Items.Count > 0 Then
                Dim strList As String
                For i As Integer = 0 To fg.ComboBox(m_ColId).Items.Count - 1
                    strList = strList & fg.ComboBox(m_ColId).Items(i) & vbCrLf
                Next i
                txtList.Text = strList
            End If
        End If
    End Sub

    Private Sub cboCellType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCellType.SelectedIndexChanged
        ' Text box and combo cells keep mask and max length, with decimal length only under mask 6
        ' (Numeric); check box and calendar turn all of them off; button and hyperlink keep max
        ' length only.
        Select Case cboCellType.SelectedIndex
            Case 0
                cboMask.Enabled = True
                txtList.Enabled = False
                If cboMask.SelectedIndex = 6 Then
                    txtMaxLength.Enabled = True
                    txtDecimalLength.Enabled = True
                Else
                    txtMaxLength.Enabled = True
                    txtDecimalLength.Enabled = False
                End If
            Case 1
                cboMask.Enabled = True
                txtList.Enabled = True
                If cboMask.SelectedIndex = 6 Then
                    txtMaxLength.Enabled = True
                    txtDecimalLength.Enabled = True
                Else
                    txtMaxLength.Enabled = True
                    txtDecimalLength.Enabled = False
                End If
            Case 2
                txtList.Enabled = False
                cboMask.Enabled = False
                txtMaxLength.Enabled = False
                txtDecimalLength.Enabled = False
            Case 3
                txtList.Enabled = False
                cboMask.Enabled = False
                txtMaxLength.Enabled = False
                txtDecimalLength.Enabled = False
            Case 4
                txtList.Enabled = False
                cboMask.Enabled = False
                txtMaxLength.Enabled = True
                txtDecimalLength.Enabled = False
            Case 5
                txtList.Enabled = False
                cboMask.Enabled = False
                txtMaxLength.Enabled = True
                txtDecimalLength.Enabled = False
        End Select
    End Sub

    Private Sub cboMask_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMask.SelectedIndexChanged
        ' Only mask 6 (Numeric) uses a decimal length.
        If cboMask.SelectedIndex = 6 Then
            txtDecimalLength.Enabled = True
        Else
            txtDecimalLength.Enabled = False
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Val alone would read "12abc" as 12, so the text is first checked with IsNumeric. A
        ' disabled field still holds its loaded text and is checked the same way.
        If Not IsNumeric(txtMaxLength.Text) Then
            MsgBox("Maximal character length, limited to number", MsgBoxStyle.Critical, Nothing)
            Exit Sub
        End If

        If Val(txtMaxLength.Text) < 0 Or Val(txtMaxLength.Text) > 32767 Then
            MsgBox("Maximal character length, limited to number, ranging from 0 to 32767.", MsgBoxStyle.Critical, Nothing)
            Exit Sub
        End If

        ' The same two checks apply to decimal length, with a range of 0 to 5.
        If Not IsNumeric(txtDecimalLength.Text) Then
            MsgBox("Decimal length, limited to number", MsgBoxStyle.Critical, Nothing)
            Exit Sub
        End If
        If Val(txtDecimalLength.Text) < 0 Or Val(txtDecimalLength.Text) > 5 Then
            MsgBox("Decimal length, limited to number, ranging from 0 to 5.", MsgBoxStyle.Critical, Nothing)
            Exit Sub
        End If

        ' Each SelectedIndex goes back as the enum value, mirroring the reads in Load.
        fg.Column(m_ColId).CellType = cboCellType.SelectedIndex
        fg.Column(m_ColId).Mask = cboMask.SelectedIndex
        fg.Column(m_ColId).Alignment = cboAlign.SelectedIndex
        fg.Column(m_ColId).UserSortIndicator = cboUserSortIndicator.SelectedIndex
        ' Val gives a Double and CInt rounds it to even, so "2.5" is stored as 2 and "3.5" as 4.
        fg.Column(m_ColId).MaxLength = CInt(Val(txtMaxLength.Text))
        fg.Column(m_ColId).DecimalLength = CInt(Val(txtDecimalLength.Text))
        fg.Column(m_ColId).Locked = chkLocked.Checked
        fg.Column(m_ColId).TabStop = chkTabStop.Checked
        fg.Column(m_ColId).FormatString = txtFormatString.Text

        ' The title and its alignment live in header row 0, not on the column object.
        fg.Cell(0, m_ColId).Text = txtColTitle.Text
        fg.Cell(0, m_ColId).Alignment = cboCellAlign.SelectedIndex

        ' The list is rewritten only for combo cells; for other types the grid's stored list is
        ' left unchanged.
        If cboCellType.SelectedIndex = 1 Then
            Dim arrLists As Object
            ' The line breaks that end the text are dropped first, and a line break is vbCrLf as
            ' loaded or vbLf as typed, so "A" & vbLf & "B" & vbCrLf gives the two entries A and B,
            ' and each entry is added.
            arrLists = Split(Replace(txtList.Text, vbCrLf, vbLf).TrimEnd(ControlChars.Cr, ControlChars.Lf), vbLf)

            ' Split always returns at least one element, so this holds even for an empty box,
            ' which clears the list and adds one empty entry.
            If UBound(arrLists) >= 0 Then
                ' Clearing first replaces the list instead of adding to it, so pressing OK twice
                ' does not double the entries.
                fg.ComboBox(m_ColId).Items.Clear()
                Dim i As Integer
                For i = 0 To UBound(arrLists)
                    fg.ComboBox(m_ColId).Items.Add(arrLists(i))
                Next
            End If

        End If
        ' Repaints the grid so the new settings show once the dialog is gone.
        fg.Refresh()
        Me.Close()
    End Sub

End Class
