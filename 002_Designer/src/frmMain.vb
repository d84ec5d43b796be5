' Runs a spreadsheet-style designer window built around a FlexCell grid (Grid1). The menus, two
' toolbars, pop-up buttons and font combo boxes each act on the grid's current selection or on the
' whole grid. Toolbar clicks are dispatched by item index to the same handlers the menus use, so
' both routes behave the same. The constructor must insert toolbar items in a fixed order and
' place every control before the first explicit resize, because later handlers rely on those
' positions and indices. LFileName carries the current document path between open, save and new.
Imports FlexCell

Partial Public Class frmMain

    ''' <summary>
    ''' Path of the current document, taken from Grid1.Filename after a successful open or save and
    ''' passed back to SaveFile. It is cleared to an empty string by New and is not assigned in the
    ''' constructor.
    ''' </summary>
    Private LFileName As String
    ''' <summary>
    ''' One ToolTip shared by the formatting buttons, the combo boxes and both toolbars; the toolbar
    ''' entries are rewritten on every hover and cleared on click.
    ''' </summary>
    Private tooltip1 As ToolTip

    ''' <summary>
    ''' STAThread is required for Windows Forms, which relies on a single-threaded apartment for the
    ''' clipboard, common dialogs and OLE.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New frmMain)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Grid1 starts with 51 rows and 10 columns. MenuItemNew_Click repeats these values after
        ' NewFile, so change both places together.
        Grid1.DisplayRowNumber = True
        Grid1.Rows = 51
        Grid1.Cols = 10

        tooltip1 = New ToolTip()
        tooltip1.ShowAlways = True
        tooltip1.SetToolTip(btnBorder, "Border")
        tooltip1.SetToolTip(btnAlign, "Alignment")
        tooltip1.SetToolTip(btnBackColor, "Fill Color")
        tooltip1.SetToolTip(btnForeColor, "Text Color")
        tooltip1.SetToolTip(cboFontName, "Font Name")
        tooltip1.SetToolTip(cboFontSize, "Font Size")

        ' Each icon is read from an embedded resource by its exact manifest name. A name that does
        ' not match an embedded resource yields no stream, and the Icon constructor then fails.
        ' Item insertion order sets the indices that ToolBar1_ItemClick dispatches on.
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.new.ico")), "New", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.open.ico")), "Open", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.save.ico")), "Save", 23, False)
        ' An item with no icon, width 5 and True as the last argument is a separator. It still
        ' takes an index.
        ToolBar1.InsertItem(Nothing, "", 5, True)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.print.ico")), "Print", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.printpreview.ico")), "Print Preview", 23, False)
        ToolBar1.InsertItem(Nothing, "", 5, True)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.cut.ico")), "Cut", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.copy.ico")), "Copy", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.paste.ico")), "Paste", 23, False)
        ToolBar1.InsertItem(Nothing, "", 5, True)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.merge.ico")), "Merge", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.unmerge.ico")), "Unmerge", 23, False)
        ToolBar1.InsertItem(Nothing, "", 5, True)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.insertrow.ico")), "Insert Rows", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.insertcol.ico")), "Insert Cols", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.deleterow.ico")), "Delete Rows", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.deletecol.ico")), "Delete Cols", 23, False)
        ToolBar1.InsertItem(Nothing, "", 5, True)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.image.ico")), "Set Cell Image", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.property.ico")), "Properties", 23, False)
        ToolBar1.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.help.ico")), "About", 23, False)
        ToolBar1.Refresh()

        ' A blank 232-pixel non-separator item at index 0 reserves room for the font combo boxes
        ' laid over it below. cboFontName spans x 8 to 178 and cboFontSize spans x 180 to 235.
        ' This item also pushes Bold to index 1, which ToolBar2_ItemClick expects.
        ToolBar2.InsertItem(Nothing, "", 232, False)
        ToolBar2.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.b.ico")), "Bold", 23, False)
        ToolBar2.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.i.ico")), "Italic", 23, False)
        ToolBar2.InsertItem(New System.Drawing.Icon(Me.GetType().Assembly.GetManifestResourceStream("Designer.u.ico")), "Underline", 23, False)
        ' After the spacer, the three 23-pixel buttons and this separator end near x = 232 + 69 +
        ' 5 = 306. That is why btnBorder is placed at x 312.
        ToolBar2.InsertItem(Nothing, "", 5, True)
        ToolBar2.Refresh()

        ' The color buttons hold colors as Win32 integers, so white is converted with ToWin32.
        ' FromWin32 reverses this in the change handlers.
        btnBackColor.SelectedColor = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.White)

        ' The Date value is converted to text implicitly. RowColChange refreshes it on every cell
        ' move.
        StatusBarPanel1.Text = Now.Date
        StatusBarPanel2.Text = "R1:C1"
        StatusBarPanel3.Text = ""

        ' The initial selection is row 1, column 1, matching the "R1:C1" shown in the status bar
        ' above.
        Grid1.Range(1, 1, 1, 1).SelectCells()

        Dim family As FontFamily
        For Each family In FontFamily.Families()
            cboFontName.Items.Add(family.Name)
        Next
        ' Shows the grid's default font name so the combo matches an untouched cell.
        cboFontName.Text = Grid1.DefaultFont.Name

        With cboFontSize.Items
            .Add("6")
            .Add("8")
            .Add("9")
            .Add("10")
            .Add("11")
            .Add("12")
            .Add("14")
            .Add("16")
            .Add("18")
            .Add("20")
            .Add("22")
            .Add("24")
            .Add("26")
            .Add("28")
            .Add("36")
            .Add("48")
            .Add("72")
        End With
        ' The font size is a number turned into text implicitly, so 9 becomes "9". A fractional
        ' size such as 10.5 would appear as "10.5", which is not in the preset list.
        cboFontSize.Text = Grid1.DefaultFont.Size

        Dim toolbar_top As Integer
        ' When the theme check is true, Label1 is shown and every control below moves down 2
        ' pixels. Otherwise the offset is 0.
        If IsXpThemeActive() Then
            Label1.Visible = True
            toolbar_top = 2
        Else
            Label1.Visible = False
            toolbar_top = 0
        End If

        ToolBar1.Top = toolbar_top
        ToolBar1.Size = New System.Drawing.Size(423, 24)
        ToolBar2.Size = New System.Drawing.Size(453, 24)
        ' With no offset, ToolBar1 spans y 0 to 24 and ToolBar2 starts at 25. With the theme
        ' offset, ToolBar2 starts at 27.
        ToolBar2.Top = ToolBar1.Top + ToolBar1.Height + 1

        ' The combo boxes sit at y 28 (or 30) and the four pop-up buttons at y 26 (or 28). These
        ' positions overlay the blank spacer region of ToolBar2.
        cboFontName.Location = New System.Drawing.Point(8, 28 + toolbar_top)
        cboFontName.Size = New System.Drawing.Size(170, 18)
        cboFontSize.Location = New System.Drawing.Point(180, 28 + toolbar_top)
        cboFontSize.Size = New System.Drawing.Size(55, 18)

        btnBorder.Location = New System.Drawing.Point(312, 26 + toolbar_top)
        btnAlign.Location = New System.Drawing.Point(347, 26 + toolbar_top)
        btnBackColor.Location = New System.Drawing.Point(382, 26 + toolbar_top)
        btnForeColor.Location = New System.Drawing.Point(417, 26 + toolbar_top)

        ' The grid starts directly under ToolBar2: y 49, or 51 with the theme offset.
        ' frmMain_Resize reads this Top to compute the grid's height.
        Grid1.Top = ToolBar2.Top + ToolBar2.Height

        ' Called explicitly because Grid1.Top was only just set. Any Resize raised earlier used
        ' the designer position, so the grid is sized again for the final layout.
        Me.frmMain_Resize(Me, New System.EventArgs)
    End Sub

#Region " Menu Controls "
    ''' <summary>
    ''' Clears LFileName first, so the next Save passes an empty name to SaveFile, just as Save As
    ''' does.
    ''' </summary>
    Private Sub MenuItemNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewFile.Click
        LFileName = ""

        With Me.Grid1
            .NewFile()
            ' Redrawing is suspended while several properties change, so the grid repaints once at
            ' the final Refresh instead of after each change.
            .AutoRedraw = False
            .DisplayRowNumber = True
            .Rows = 51
            .Cols = 10
            .AutoRedraw = True

            .Refresh()
        End With
    End Sub

    Private Sub MenuItemOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenFile.Click
        Try
            ' The path is recorded only when OpenFile returns True. A False result keeps the
            ' previous LFileName, and an exception is only reported in a message box.
            If Grid1.OpenFile("") = True Then
                LFileName = Grid1.Filename
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub MenuItemSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveFile.Click
        Try
            ' Uses the remembered path. After New it is empty, so this behaves like Save As. After
            ' an open or a save, it reuses that document's path. The stored name is refreshed from
            ' Grid1.Filename in case the grid chose a different one.
            If Grid1.SaveFile(LFileName) = True Then
                LFileName = Grid1.Filename
                MsgBox("Save successful.", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub MenuItemSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        Try
            ' Always passes an empty name, unlike Save. On success it adopts whatever
            ' Grid1.Filename now holds as the current document.
            If Grid1.SaveFile("") = True Then
                LFileName = Grid1.Filename
                MsgBox("Save successful.", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuExportToExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToExcel.Click
        ' The export handlers are not wrapped in Try, and none of them change LFileName. A message
        ' appears only when the export call returns True.
        If Grid1.ExportToExcel("", False, False) = True Then
            MsgBox("Export successful.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub mnuExportToHTML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToHTML.Click
        If Grid1.ExportToHTML("") = True Then
            MsgBox("Export successful.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub mnuExportToXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToXML.Click
        If Grid1.ExportToXML("") = True Then
            MsgBox("Export successful.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub mnuLoadFromXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoadFromXML.Click
        Try
            ' The result of LoadFromXML is ignored and LFileName is not updated. A following Save
            ' still targets the previously remembered path.
            Grid1.LoadFromXML("")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPageSetup.Click
        Try
            Grid1.ShowPageSetupDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        Try
            Grid1.PrintPreview()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
        Try
            Grid1.Print()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    Private Sub mnuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut.Click
        Grid1.Selection.CutData()
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        Grid1.Selection.CopyData()
    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        Grid1.Selection.PasteData()
    End Sub

    Private Sub mnuClearText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearText.Click
        Grid1.Selection.ClearText()
    End Sub

    Private Sub mnuClearFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearFormat.Click
        Grid1.Selection.ClearFormat()
    End Sub

    Private Sub mnuClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearAll.Click
        Grid1.Selection.ClearAll()
    End Sub

    Private Sub mnuClearBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearBackColor.Click
        Grid1.Selection.ClearBackColor()
    End Sub

    Private Sub mnuMerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMerge.Click
        Try
            Grid1.Selection.Merge()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuUnmerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnmerge.Click
        Try
            ' Unmerge clears MergeCells on the selection rather than calling a separate method.
            ' Errors are shown the same way as for Merge.
            Grid1.Selection.MergeCells = False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub mnuInsertRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsertRows.Click
        Grid1.Selection.InsertRows()
    End Sub

    Private Sub mnuInsertCols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsertCols.Click
        Grid1.Selection.InsertCols()
    End Sub

    Private Sub mnuDeleteRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteRows.Click
        Grid1.Selection.DeleteByRow()
    End Sub

    Private Sub mnuDeleteCols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteCols.Click
        Grid1.Selection.DeleteByCol()
    End Sub

    Private Sub mnuHideRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideRows.Click
        ' Hides every row from FirstRow through LastRow inclusive, with redrawing off so the grid
        ' repaints once at the end. mnuHideCols_Click does the same for columns.
        Grid1.AutoRedraw = False
        Dim i As Integer
        For i = Grid1.Selection.FirstRow To Grid1.Selection.LastRow
            Grid1.Row(i).Visible = False
        Next
        Grid1.AutoRedraw = True
        Grid1.Refresh()
    End Sub

    Private Sub mnuHideCols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideCols.Click
        Grid1.AutoRedraw = False
        Dim i As Integer
        For i = Grid1.Selection.FirstCol To Grid1.Selection.LastCol
            Grid1.Column(i).Visible = False
        Next
        Grid1.AutoRedraw = True
        Grid1.Refresh()
    End Sub

    Private Sub mnuSetCellImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetCellImage.Click
        ' The grid is handed to frmIImage through pGrid before the modal dialog opens. This
        ' handler blocks in ShowDialog until the dialog closes, then disposes it.
        Dim dlg As New frmIImage
        frmIImage.pGrid = Grid1
        dlg.ShowDialog()
        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub mnuCellType_TextBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellType_TextBox.Click
        Grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.TextBox
    End Sub

    Private Sub mnuCellType_ComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellType_ComboBox.Click
        Grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.ComboBox
    End Sub

    Private Sub mnuCellType_CheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellType_CheckBox.Click
        Grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.CheckBox
    End Sub

    Private Sub mnuCellType_Calendar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellType_Calendar.Click
        Grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.Calendar
    End Sub

    Private Sub mnuCellType_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellType_Button.Click
        Grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.Button
    End Sub

    Private Sub mnuCellType_HyperLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellType_HyperLink.Click
        Grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.HyperLink
    End Sub

    Private Sub mnuCellType_Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellType_Default.Click
        Grid1.Selection.CellType = FlexCell.Grid.CellTypeEnum.DefaultType
    End Sub

    Private Sub mnuCellMask_Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMask_Default.Click
        Grid1.Selection.Mask = FlexCell.Grid.MaskEnum.DefaultMask
    End Sub

    Private Sub mnuCellMask_None_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMask_None.Click
        Grid1.Selection.Mask = FlexCell.Grid.MaskEnum.NoneMask
    End Sub

    Private Sub mnuCellMask_Digital_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMask_Digital.Click
        Grid1.Selection.Mask = FlexCell.Grid.MaskEnum.ValidDigitMask
    End Sub

    Private Sub mnuCellMask_Letter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMask_Letter.Click
        Grid1.Selection.Mask = FlexCell.Grid.MaskEnum.ValidLetterMask
    End Sub

    Private Sub mnuCellMask_Upper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMask_Upper.Click
        Grid1.Selection.Mask = FlexCell.Grid.MaskEnum.UpperCaseMask
    End Sub

    Private Sub mnuCellMask_Lower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMask_Lower.Click
        Grid1.Selection.Mask = FlexCell.Grid.MaskEnum.LowerCaseMask
    End Sub

    Private Sub mnuCellMask_Numeric_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMask_Numeric.Click
        Grid1.Selection.Mask = FlexCell.Grid.MaskEnum.NumericMask
    End Sub

    Private Sub mnuWrapText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWrapText.Click
        Grid1.Selection.WrapText = True
    End Sub

    Private Sub mnuCancelWrapText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelWrapText.Click
        Grid1.Selection.WrapText = False
    End Sub

    Private Sub mnuLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLock.Click
        Grid1.Selection.Locked = True
    End Sub

    Private Sub mnuUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnlock.Click
        Grid1.Selection.Locked = False
    End Sub

    Private Sub mnuPrintable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintable.Click
        Grid1.Selection.Printable = True
    End Sub

    Private Sub mnuUnprintable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnprintable.Click
        Grid1.Selection.Printable = False
    End Sub

    ''' <summary>
    ''' Only cells with a non-empty ImageKey are changed. Each alignment name reads horizontal part
    ''' then vertical part. This handler keeps the horizontal part and makes the vertical part
    ''' General. For example, CenterBottom becomes CenterGeneral. Cells whose vertical part is
    ''' already General match no case and stay as they are.
    ''' </summary>
    Private Sub mnuStretchPicture_Hor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStretchPicture_Hor.Click
        Dim Row As Int32
        Dim Col As Int32

        For Row = Grid1.Selection.FirstRow To Grid1.Selection.LastRow
            For Col = Grid1.Selection.FirstCol To Grid1.Selection.LastCol
                If Grid1.Cell(Row, Col).ImageKey <> "" Then
                    Select Case Grid1.Cell(Row, Col).Alignment
                        Case Grid.AlignmentEnum.GeneralTop, Grid.AlignmentEnum.GeneralCenter, Grid.AlignmentEnum.GeneralBottom
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.GeneralGeneral

                        Case Grid.AlignmentEnum.LeftTop, Grid.AlignmentEnum.LeftCenter, Grid.AlignmentEnum.LeftBottom
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.LeftGeneral

                        Case Grid.AlignmentEnum.CenterTop, Grid.AlignmentEnum.CenterCenter, Grid.AlignmentEnum.CenterBottom
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.CenterGeneral

                        Case Grid.AlignmentEnum.RightTop, Grid.AlignmentEnum.RightCenter, Grid.AlignmentEnum.RightBottom
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.RightGeneral

                    End Select
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The mirror of the horizontal handler: it keeps the vertical part and makes the horizontal
    ''' part General. For example, LeftTop becomes GeneralTop and RightCenter becomes GeneralCenter.
    ''' Alignments already starting with General match no case and stay as they are.
    ''' </summary>
    Private Sub mnuStretchPicture_Ver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStretchPicture_Ver.Click
        Dim Row As Int32
        Dim Col As Int32

        For Row = Grid1.Selection.FirstRow To Grid1.Selection.LastRow
            For Col = Grid1.Selection.FirstCol To Grid1.Selection.LastCol
                If Grid1.Cell(Row, Col).ImageKey <> "" Then
                    Select Case Grid1.Cell(Row, Col).Alignment
                        Case Grid.AlignmentEnum.LeftGeneral, Grid.AlignmentEnum.CenterGeneral, Grid.AlignmentEnum.RightGeneral
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.GeneralGeneral

                        Case Grid.AlignmentEnum.LeftTop, Grid.AlignmentEnum.CenterTop, Grid.AlignmentEnum.RightTop
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.GeneralTop

                        Case Grid.AlignmentEnum.LeftCenter, Grid.AlignmentEnum.CenterCenter, Grid.AlignmentEnum.RightCenter
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.GeneralCenter

                        Case Grid.AlignmentEnum.LeftBottom, Grid.AlignmentEnum.CenterBottom, Grid.AlignmentEnum.RightBottom
                            Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.GeneralBottom
                    End Select
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every imaged cell in the selection gets GeneralGeneral, whatever it had before. Cells
    ''' without an ImageKey are untouched. Unlike the row and column hiding handlers, redrawing is
    ''' not suspended here.
    ''' </summary>
    Private Sub mnuStretchPicture_Both_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStretchPicture_Both.Click
        Dim Row As Int32
        Dim Col As Int32

        For Row = Grid1.Selection.FirstRow To Grid1.Selection.LastRow
            For Col = Grid1.Selection.FirstCol To Grid1.Selection.LastCol
                If Grid1.Cell(Row, Col).ImageKey <> "" Then
                    Grid1.Cell(Row, Col).Alignment = Grid.AlignmentEnum.GeneralGeneral
                End If
            Next
        Next
    End Sub

    Private Sub mnuProperty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProperties.Click
        ' The same modal pattern as the cell image dialog: the grid is passed through
        ' frmProperties.Grid before the dialog is shown, and the dialog is disposed once it
        ' closes.
        Dim dlg As New frmProperties
        frmProperties.Grid = Grid1
        dlg.ShowDialog()
        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub mnuColumnProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuColumnProperties.Click
        ' A column index below FixedCols means the active cell is in a fixed column. For example,
        ' with FixedCols 1, column 0 is refused with a message and the column dialog is not
        ' opened.
        If Grid1.ActiveCell.Col < Grid1.FixedCols Then
            MsgBox("Please select a column first.", MsgBoxStyle.Exclamation)
        Else
            Dim dlg As New frmColumn
            frmColumn.fg = Grid1
            dlg.ShowDialog()
            dlg.Dispose()
            dlg = Nothing
        End If
    End Sub

    Private Sub mnuHTMLHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHTMLHelp.Click
        Dim HelpFile As String

        ' Avoids a doubled separator. "C:\App" becomes "C:\App\FlexCell.chm", while a path already
        ' ending in "\" gets only the file name appended.
        If Strings.Right(Application.StartupPath, 1) = "\" Then
            HelpFile = Application.StartupPath & "FlexCell.chm"
        Else
            HelpFile = Application.StartupPath & "\FlexCell.chm"
        End If
        ' Dir returns an empty string when the file does not exist, which leads to the message
        ' below.
        If Dir(HelpFile) <> "" Then
            ' Opens the help file through the shell "Open" verb with its associated program. The
            ' final 1 is the Win32 normal-window show command.
            ShellExecute(Me.Handle.ToInt32, "Open", HelpFile, vbNullString, vbNullString, 1)
        Else
            MsgBox("Help file doesn't exist.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Grid1.AboutBox()
    End Sub
#End Region

#Region " ToolBar Controls "

    Private Sub ToolBar1_ItemClick(ByVal tlb As Object, ByVal e As ToolBar.ButtonClickEventArgs) Handles ToolBar1.Click
        ' Clears the toolbar's hover tip so it does not stay on screen after the click.
        tooltip1.SetToolTip(ToolBar1, "")

        ' e.Index is the zero-based insertion index from the constructor, and separators count as
        ' items. Cases 3, 6, 10, 13 and 18 are the separators and do nothing. Adding or removing a
        ' toolbar item shifts every later index, so this table must change with it.
        Select Case e.Index
            Case 0
                Me.MenuItemNew_Click(Me, New EventArgs())
            Case 1
                Me.MenuItemOpen_Click(Me, New EventArgs())
            Case 2
                Me.MenuItemSave_Click(Me, New EventArgs())
            Case 3
            Case 4
                Me.mnuPrint_Click(Me, New EventArgs())
            Case 5
                Me.mnuPrintPreview_Click(Me, New EventArgs())
            Case 6
            Case 7
                Me.mnuCut_Click(Me, New EventArgs())
            Case 8
                Me.mnuCopy_Click(Me, New EventArgs())
            Case 9
                Me.mnuPaste_Click(Me, New EventArgs())
            Case 10
            Case 11
                Me.mnuMerge_Click(Me, New EventArgs())
            Case 12
                Me.mnuUnmerge_Click(Me, New EventArgs())
            Case 13
            Case 14
                Me.mnuInsertRows_Click(Me, New EventArgs())
            Case 15
                Me.mnuInsertCols_Click(Me, New EventArgs())
            Case 16
                Me.mnuDeleteRows_Click(Me, New EventArgs())
            Case 17
                Me.mnuDeleteCols_Click(Me, New EventArgs())
            Case 18
            Case 19
                Me.mnuSetCellImage_Click(Me, New EventArgs())
            Case 20
                Me.mnuProperty_Click(Me, New EventArgs())
            Case 21
                Me.mnuAbout_Click(Me, New EventArgs())
        End Select
    End Sub

    ''' <summary>
    ''' Dispatches the same toolbar click event as ToolBar1. Index 0 is the blank spacer and index 4
    ''' the trailing separator, so only 1 to 3 do anything.
    ''' </summary>
    Private Sub ToolBar2_ItemClick(ByVal tlb As Object, ByVal e As ToolBar.ButtonClickEventArgs) Handles ToolBar2.Click
        tooltip1.SetToolTip(ToolBar2, "")

        Select Case e.Index
            Case 1
                ' Each toggle is decided from the active cell alone and applied to the whole
                ' selection. If the active cell is bold, every selected cell becomes not bold,
                ' even cells that were not bold before. The same holds for italic and underline.
                Grid1.Selection.FontBold = Not Grid1.ActiveCell.Font.Bold
            Case 2
                Grid1.Selection.FontItalic = Not Grid1.ActiveCell.Font.Italic
            Case 3
                Grid1.Selection.FontUnderline = Not Grid1.ActiveCell.Font.Underline
        End Select
    End Sub

#End Region

#Region " Other Controls events "

    Private Sub btnBorder_BorderStyleChanged(ByVal sender As System.Object, ByVal e As PopupBorder.ClickEventArgs) Handles btnBorder.Clicked
        ' The Style codes from the border pop-up map to edge and line-style pairs. Code 0 clears
        ' all eight edges, including the inside lines and both diagonals. Codes 1 to 10 apply a
        ' single assignment. Codes outside 0 to 11 are ignored.
        Select Case e.Style
            Case 0
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Top Or FlexCell.Grid.EdgeEnum.Left Or FlexCell.Grid.EdgeEnum.Right Or FlexCell.Grid.EdgeEnum.Bottom Or FlexCell.Grid.EdgeEnum.InsideHorz Or FlexCell.Grid.EdgeEnum.InsideVert Or FlexCell.Grid.EdgeEnum.DiagonalDown Or FlexCell.Grid.EdgeEnum.DiagonalUp) = FlexCell.Grid.LineStyleEnum.None
            Case 1
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Top) = FlexCell.Grid.LineStyleEnum.Thin
            Case 2
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Bottom) = FlexCell.Grid.LineStyleEnum.Thin
            Case 3
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Left) = FlexCell.Grid.LineStyleEnum.Thin
            Case 4
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Right) = FlexCell.Grid.LineStyleEnum.Thin
            Case 5
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.InsideVert) = FlexCell.Grid.LineStyleEnum.Thin
            Case 6
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.InsideHorz) = FlexCell.Grid.LineStyleEnum.Thin
            Case 7
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.DiagonalDown Or FlexCell.Grid.EdgeEnum.DiagonalUp) = FlexCell.Grid.LineStyleEnum.Thin
            Case 8
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Top Or FlexCell.Grid.EdgeEnum.Left Or FlexCell.Grid.EdgeEnum.Right Or FlexCell.Grid.EdgeEnum.Bottom) = FlexCell.Grid.LineStyleEnum.Thin
            Case 9
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Top Or FlexCell.Grid.EdgeEnum.Left Or FlexCell.Grid.EdgeEnum.Right Or FlexCell.Grid.EdgeEnum.Bottom) = FlexCell.Grid.LineStyleEnum.Thick
            Case 10
                Grid1.Selection.Borders(FlexCell.Grid.EdgeEnum.Top Or FlexCell.Grid.EdgeEnum.Left Or FlexCell.Grid.EdgeEnum.Right Or FlexCell.Grid.EdgeEnum.Bottom Or FlexCell.Grid.EdgeEnum.DiagonalDown Or FlexCell.Grid.EdgeEnum.DiagonalUp) = FlexCell.Grid.LineStyleEnum.Thin
            Case 11
                ' Code 11 needs two border assignments, a thick outline plus thin diagonals.
                ' Redrawing is suspended so the grid repaints once after both.
                Grid1.AutoRedraw = False
                With Grid1.Selection
                    .Borders(FlexCell.Grid.EdgeEnum.Top Or FlexCell.Grid.EdgeEnum.Left Or FlexCell.Grid.EdgeEnum.Right Or FlexCell.Grid.EdgeEnum.Bottom) = FlexCell.Grid.LineStyleEnum.Thick
                    .Borders(FlexCell.Grid.EdgeEnum.DiagonalDown Or FlexCell.Grid.EdgeEnum.DiagonalUp) = FlexCell.Grid.LineStyleEnum.Thin
                End With
                Grid1.AutoRedraw = True
                Grid1.Refresh()
        End Select
    End Sub

    Private Sub btnAlign_AlignStyleChanged(ByVal sender As System.Object, ByVal e As PopupAlign.ClickEventArgs) Handles btnAlign.Click
        ' ClickValue indexes a 3 by 3 layout as horizontal times 3 plus vertical. Horizontal runs
        ' Left, Center, Right and vertical runs Top, Center, Bottom. For example, 5 = 1*3 + 2
        ' gives CenterBottom. Values outside 0 to 8 are ignored.
        Select Case e.ClickValue
            Case 0
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.LeftTop
            Case 1
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.LeftCenter
            Case 2
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.LeftBottom
            Case 3
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.CenterTop
            Case 4
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.CenterCenter
            Case 5
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.CenterBottom
            Case 6
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.RightTop
            Case 7
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.RightCenter
            Case 8
                Grid1.Selection.Alignment = FlexCell.Grid.AlignmentEnum.RightBottom
        End Select
    End Sub

    Private Sub btnBackColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackColor.Change
        ' Converts the button's Win32 color integer back to a Color and applies it to every
        ' selected cell. The foreground handler below works the same way.
        Grid1.Selection.BackColor = System.Drawing.ColorTranslator.FromWin32(btnBackColor.SelectedColor)
    End Sub

    Private Sub btnForeColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForeColor.Change
        Grid1.Selection.ForeColor = System.Drawing.ColorTranslator.FromWin32(btnForeColor.SelectedColor)
    End Sub

    Private Sub Grid1_RowColChange(ByVal sender As Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles Grid1.RowColChange
        ' Keeps the font combos and status bar in step with the newly active cell. For example,
        ' moving to row 3, column 2 shows "R3:C2".
        cboFontName.Text = Grid1.Cell(e.Row, e.Col).Font.Name
        cboFontSize.Text = Grid1.Cell(e.Row, e.Col).Font.Size
        StatusBarPanel1.Text = Now.Date
        StatusBarPanel2.Text = "R" & e.Row & ":C" & e.Col
    End Sub

    Private Sub OnToolBar1Tips(ByVal sender As System.Object, ByVal e As ToolBar.ToolTipEventArgs) Handles ToolBar1.ToolTip
        ' The toolbar reports the hovered item's text through this event, and the shared ToolTip's
        ' text for the whole toolbar control is replaced with it. Item clicks clear it again.
        tooltip1.SetToolTip(ToolBar1, e.Text)
    End Sub

    Private Sub OnToolBar2Tips(ByVal sender As System.Object, ByVal e As ToolBar.ToolTipEventArgs) Handles ToolBar2.ToolTip
        tooltip1.SetToolTip(ToolBar2, e.Text)
    End Sub

    Private Sub cboFontName_SelectIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFontName.SelectedIndexChanged
        Try
            ' Any exception from applying the font name is swallowed, so an unusable name leaves
            ' the selection unchanged without a message.
            Grid1.Selection.FontName = cboFontName.Text
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cboFontSize_SelectIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFontSize.SelectedIndexChanged
        Try
            ' Val reads the leading number of the text, so "12" gives 12 and non-numeric text
            ' gives 0. Any exception from applying the size is swallowed, as for the font name.
            Grid1.Selection.FontSize = Val(cboFontSize.Text)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            ' Ends the whole process once the window has closed, not just the message loop. Any
            ' exception from the call is ignored.
            System.Environment.Exit(0)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' On Error Resume Next makes every failing statement below skip silently, so a layout
        ' error never reaches the user.
        On Error Resume Next
        Dim Height As Integer
        ' The grid fills the space between its Top and the status bar. For example, a client
        ' height of 400, a status bar of 22 and a Top of 49 give 329. The clamp stops a very short
        ' window from producing a negative height.
        Height = Me.ClientSize.Height - StatusBar1.Height - Grid1.Top
        If Height < 0 Then
            Height = 0
        End If
        Grid1.Size = New Size(Me.ClientSize.Width, Height)

        ' The third status panel takes the client width minus 200, so an 800-pixel-wide client
        ' area gives 600. Label1 follows the outer window width rather than the client width.
        StatusBarPanel3.Width = Me.ClientSize.Width - 200
        Label1.Width = Me.Width
    End Sub

    Private Sub mnuExportToCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToCSV.Click
        ' Follows the same pattern as the other exports: no Try block, a message only when the
        ' call returns True, and LFileName left unchanged.
        If Grid1.ExportToCSV("", False, False) = True Then
            MsgBox("Export successful.", MsgBoxStyle.Exclamation)
        End If
    End Sub

#End Region

End Class
