''' <summary>
''' Drives the designer's main form end to end through its menus, toolbars, palettes and dialogs,
''' then checks grid state, message-box texts, pixel snapshots and files written to fresh temporary
''' paths. Each in-process test runs inside Ui.Run, opens a shown frmMain through Open and hides it
''' at the end. Before any action that shows a modal dialog, the test sets Ui.Answer to a callback
''' that fills or inspects the dialog and returns its result, and Ui.Messages is read as the list of
''' messages shown during that run. Toolbar 1 buttons are hit by pixel position through ClickItem
''' and the Widths table, and visual effects are compared with Differs on Ui.Snapshot bitmaps. The
''' printing and quitting tests also check output outside the process: a PDF file and the exit code
''' of a separately started program.
''' </summary>
Public Class DesignerTests

    ''' <summary>
    ''' Show followed by DoEvents lets the form load and lay out before tests read its values or
    ''' click by pixel position.
    ''' </summary>
    Private Shared Function Open() As Designer.frmMain
        Dim form As New Designer.frmMain
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub StartShowsA50By9GridWithToolbarsCombosAndStatus()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   ' 51 rows and 10 columns are 50 by 9 data cells plus the fixed row 0 and column
                   ' 0; row 0 holds the column titles.
                   Assert.Equal(51, form.Grid1.Rows)
                   Assert.Equal(10, form.Grid1.Cols)
                   Assert.Equal("R1:C1", form.StatusBarPanel2.Text)
                   Assert.Equal(17, form.cboFontSize.Items.Count)
                   Assert.Equal(form.Grid1.DefaultFont.Name, form.cboFontName.Text)
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub ToolbarItemsRunTheirMenuActions()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   form.Grid1.Cell(1, 1).Text = "a"
                   ' Item 14 is Insert Rows; item 13 before it is a separator.
                   ClickItem(form, 14)
                   ' Insert Rows acts on the default selection at cell 1,1, so "a" moves down to
                   ' row 2 and the count goes from 51 to 52.
                   Assert.Equal("a", form.Grid1.Cell(2, 1).Text)
                   Assert.Equal(52, form.Grid1.Rows)
                   ' A click on the separator must do nothing, so the count stays 52.
                   ClickItem(form, 13)
                   Assert.Equal(52, form.Grid1.Rows)
                   ' Item 21 (About) shows the library's name and version.
                   ClickItem(form, 21)
                   Assert.Equal("FlexCell 1.0.0.0", Ui.Messages(0))
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub ColumnPropertiesRefusesLengthsOutOfRangeAndAppliesValidOnes()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   form.Grid1.Range(1, 2, 1, 2).SelectCells()
                   ' The first OK has a max length out of range, the second a decimal length, the third passes.
                   ' The fourth and fifth make it a combo column: the list typed at the fourth, its lines
                   ' ending in a line feed as a typed TextBox gives them, stays as it is.
                   Dim maxLength() As String = {"40000", "12", "12", "12", "12"}, decimals() As String = {"2", "9", "2", "2", "2"}
                   ' tries counts calls of the callback and picks each call's values by index: the
                   ' first menu click takes three calls (two refused, one accepted) and the next
                   ' two clicks take one call each.
                   Dim tries As Integer
                   Ui.Answer = Function(f)
                                   Ui.Get(Of TextBox)(f, "txtMaxLength").Text = maxLength(tries)
                                   Ui.Get(Of TextBox)(f, "txtDecimalLength").Text = decimals(tries)
                                   ' Index 6 of cboMask is the entry that the later assertion
                                   ' expects to become MaskEnum.Numeric.
                                   Ui.Get(Of ComboBox)(f, "cboMask").SelectedIndex = 6
                                   Ui.Get(Of TextBox)(f, "txtColTitle").Text = "Price"
                                   ' From the fourth call on, cell type index 1 is chosen, which
                                   ' the final assertion treats as a combo column with its own
                                   ' list.
                                   If tries >= 3 Then Ui.Get(Of ComboBox)(f, "cboCellType").SelectedIndex = 1
                                   ' Only the fourth call types the list; the fifth leaves txtList
                                   ' as the dialog fills it, so a match afterwards shows the list
                                   ' survives reopening unchanged.
                                   If tries = 3 Then Ui.Get(Of TextBox)(f, "txtList").Text = "A" & vbLf & "B"
                                   Dim ok As Button = Ui.Get(Of Button)(f, "cmdOK")
                                   ' BeginInvoke queues the OK click until after the callback
                                   ' returns; returning None leaves the closing to that click, so
                                   ' a refused value keeps the dialog open.
                                   f.BeginInvoke(New MethodInvoker(AddressOf ok.PerformClick))
                                   tries += 1
                                   Return DialogResult.None
                               End Function
                   form.mnuColumnProperties.PerformClick()
                   Assert.Equal("Maximal character length, limited to number, ranging from 0 to 32767.", Ui.Messages(0))
                   Assert.Equal("Decimal length, limited to number, ranging from 0 to 5.", Ui.Messages(1))
                   Assert.Equal(2, form.Grid1.Column(2).DecimalLength)
                   Assert.Equal(12, form.Grid1.Column(2).MaxLength)
                   Assert.Equal(FlexCell.Grid.MaskEnum.Numeric, form.Grid1.Column(2).Mask)
                   ' Row 0 holds column titles, so the title lands in Cell(0, 2).
                   Assert.Equal("Price", form.Grid1.Cell(0, 2).Text)
                   form.mnuColumnProperties.PerformClick()
                   form.mnuColumnProperties.PerformClick()
                   Assert.Equal(New Object() {"A", "B"}, New ArrayList(form.Grid1.ComboBox(2).Items).ToArray())
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpContentSaysWhenTheHelpFileIsMissing()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   form.mnuHTMLHelp.PerformClick()
                   ' The test relies on no help file being where the form looks for it.
                   Assert.Equal("Help file doesn't exist.", Ui.Messages(0))
                   form.Hide()
               End Sub)
    End Sub

    ''' <summary>
    ''' Pixel widths of toolbar 1's items in order: 23 for a button and 5 for a separator, so item
    ''' 13, a separator, is 5 wide.
    ''' </summary>
    Private Shared ReadOnly Widths() As Integer = {23, 23, 23, 5, 23, 23, 5, 23, 23, 23, 5, 23, 23, 5, 23, 23, 23, 23, 5, 23, 23, 23}

    ''' <summary>Clicks the middle of item n of toolbar 1 (items start at x 6).</summary>
    Private Shared Sub ClickItem(ByVal form As Designer.frmMain, ByVal n As Integer)
        ' Sums the widths of the items before n, then adds half of item n's own width. For item 2:
        ' 6 + 23 + 23 = 52, plus 23 \ 2 = 11, gives x 63. The y of 10 falls inside the toolbar's
        ' button row.
        Dim x As Integer = 6
        For i As Integer = 0 To n - 1
            x += Widths(i)
        Next
        Ui.ClickAt(form.ToolBar1, x + Widths(n) \ 2, 10)
    End Sub

    ''' <summary>
    ''' Right and Bottom are exclusive, and the first mismatch returns at once; GetPixel throws if
    ''' either bitmap is smaller than the area.
    ''' </summary>
    Private Shared Function Differs(ByVal a As Bitmap, ByVal b As Bitmap, ByVal area As Rectangle) As Boolean
        For x As Integer = area.Left To area.Right - 1
            For y As Integer = area.Top To area.Bottom - 1
                If a.GetPixel(x, y) <> b.GetPixel(x, y) Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Function TempFile(ByVal extension As String) As String
        ' A GUID gives a new path on every call; with an empty extension the path serves as a new
        ' folder name.
        Return IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & extension)
    End Function

    <Fact>
    Public Sub SaveAsksForANameOnlyWhileNoneIsKnownAndOpenReadsItBack()
        ' broken holds text that is not a grid file, for checking that a failed open leaves the
        ' grid as it was.
        Dim path As String = TempFile(".flx"), broken As String = TempFile(".flx")
        IO.File.WriteAllText(broken, "no grid here")
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Ui.ClickCell(form.Grid1, 1, 1)
                   Ui.Type(form.Grid1, "Tom")
                   ' Item 2 is Save; while no file name is known it asks for one, and
                   ' Ui.File(path) answers that dialog.
                   Ui.Answer = Ui.File(path)
                   ClickItem(form, 2)
                   ' With no answer set, Save As yields no success message, so exactly two
                   ' messages remain: one for the toolbar Save and one for the menu Save, which
                   ' reuses the known name.
                   Ui.Answer = Nothing
                   Ui.ClickCell(form.Grid1, 1, 1)
                   Ui.Type(form.Grid1, "Ann")
                   form.mnuSaveFile.PerformClick()
                   form.mnuSaveAs.PerformClick()
                   Assert.Equal({"Save successful.", "Save successful."}, Ui.Messages.ToArray())
                   ' Item 0 is New, which empties the grid and restores 51 rows.
                   ClickItem(form, 0)
                   Assert.Equal("", form.Grid1.Cell(1, 1).Text)
                   Assert.Equal(51, form.Grid1.Rows)
                   Ui.Answer = Ui.File(path)
                   ' Item 1 is Open; reading "Ann" shows that the second save overwrote the first.
                   ClickItem(form, 1)
                   Assert.Equal("Ann", form.Grid1.Cell(1, 1).Text)
                   Ui.Answer = Ui.File(broken)
                   form.mnuOpenFile.PerformClick()
                   ' The broken file adds exactly one message, and the grid keeps what it had.
                   Assert.Equal(3, Ui.Messages.Count)
                   Assert.Equal("Ann", form.Grid1.Cell(1, 1).Text)
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportsSaySuccessfulAndLoadFromXMLReadsBack()
        Dim folder As String = TempFile("")
        IO.Directory.CreateDirectory(folder)
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Ui.ClickCell(form.Grid1, 1, 1)
                   Ui.Type(form.Grid1, "Tom")
                   ' Menu items and file names pair by index, so each export dialog is answered
                   ' with its own file.
                   Dim items() As MenuItem = {form.mnuExportToExcel, form.mnuExportToCSV, form.mnuExportToHTML, form.mnuExportToXML}
                   Dim names() As String = {"doc.xls", "doc.csv", "doc.html", "doc.xml"}
                   For i As Integer = 0 To 3
                       Ui.Answer = Ui.File(IO.Path.Combine(folder, names(i)))
                       items(i).PerformClick()
                   Next
                   Assert.Equal(4, Ui.Messages.FindAll(Function(m) m = "Export successful.").Count)
                   ' New clears the grid, so only the XML load can bring "Tom" back.
                   form.mnuNewFile.PerformClick()
                   Ui.Answer = Ui.File(IO.Path.Combine(folder, "doc.xml"))
                   form.mnuLoadFromXML.PerformClick()
                   Assert.Equal("Tom", form.Grid1.Cell(1, 1).Text)
                   form.Hide()
               End Sub)
        ' The files are checked after Ui.Run returns. The CSV's first line starts with the cell
        ' 1,1 text, and the .xls, read with NPOI, holds it at sheet row 0, cell 0, so the fixed
        ' row and column are not exported.
        Assert.StartsWith("Tom,", IO.File.ReadAllLines(IO.Path.Combine(folder, "doc.csv"))(0))
        Assert.Contains(">Tom<", IO.File.ReadAllText(IO.Path.Combine(folder, "doc.html")))
        Using fs As IO.FileStream = IO.File.OpenRead(IO.Path.Combine(folder, "doc.xls"))
            Assert.Equal("Tom", New NPOI.HSSF.UserModel.HSSFWorkbook(fs).GetSheetAt(0).GetRow(0).GetCell(0).StringCellValue)
        End Using
    End Sub

    <Fact>
    Public Sub PrintsThroughPageSetupPreviewAndThePdfPrinter()
        ' The PDF printer's output is searched for under $HOME/PDF. start is set one second back,
        ' so a file written during the run passes the time check despite timestamp rounding.
        Dim folder As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim start As Date = Now.AddSeconds(-1)
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Ui.ClickCell(form.Grid1, 1, 1)
                   Ui.Type(form.Grid1, "Designed")
                   Dim shown As New List(Of Object)
                   ' For a preview the callback records its Document; for any other dialog it
                   ' records the non-public instance field "owner", read by reflection, which the
                   ' assertion expects to be the PageSetupDialog. Every dialog is cancelled.
                   Ui.Answer = Function(f)
                                   If TypeOf f Is PrintPreviewDialog Then
                                       shown.Add(CType(f, PrintPreviewDialog).Document)
                                   Else
                                       shown.Add(f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                   End If
                                   Return DialogResult.Cancel
                               End Function
                   form.mnuPageSetup.PerformClick()
                   ' Item 5 opens the print preview, so shown(1) is its PrintDocument; item 4 then
                   ' prints with no dialog answered and must show no message.
                   ClickItem(form, 5)
                   Assert.IsType(Of PageSetupDialog)(shown(0))
                   Assert.IsType(Of Printing.PrintDocument)(shown(1))
                   ClickItem(form, 4)
                   Assert.Empty(Ui.Messages)
                   form.Hide()
               End Sub)
        Dim pdf As String = Nothing
        ' Polls up to 100 times at 200 ms, about 20 seconds, for a non-empty PDF newer than start,
        ' because the file may appear only after Ui.Run has returned.
        For i As Integer = 0 To 99
            If pdf IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
            If Not IO.Directory.Exists(folder) Then Continue For
            For Each f As IO.FileInfo In New IO.DirectoryInfo(folder).GetFiles("*.pdf")
                If f.LastWriteTime >= start AndAlso f.Length > 0 Then pdf = f.FullName
            Next
        Next
        Assert.NotNull(pdf)
        ' With "-" as its output, pdftotext writes the text to standard output, which is read
        ' whole and searched for the typed word.
        Dim text As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.RedirectStandardOutput = True, .UseShellExecute = False})
        Assert.Contains("Designed", text.StandardOutput.ReadToEnd())
    End Sub

    <Fact>
    Public Sub EditMenuCopiesPastesClearsMergesInsertsDeletesAndHides()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Dim g As FlexCell.Grid = form.Grid1
                   Ui.ClickCell(g, 1, 1)
                   Ui.Type(g, "a")
                   g.Range(1, 1, 1, 1).SelectCells()
                   form.mnuCopy.PerformClick()
                   g.Range(2, 2, 2, 2).SelectCells()
                   form.mnuPaste.PerformClick()
                   Assert.Equal("a", g.Cell(2, 2).Text)
                   g.Range(1, 1, 1, 1).SelectCells()
                   form.mnuCut.PerformClick()
                   Assert.Equal("", g.Cell(1, 1).Text)
                   g.Cell(2, 2).BackColor = Color.Red
                   g.Range(2, 2, 3, 3).SelectCells()
                   ' Clearing the background colour of 2,2 to 3,3 must keep the text.
                   form.mnuClearBackColor.PerformClick()
                   Assert.NotEqual(Color.Red, g.Cell(2, 2).BackColor)
                   Assert.Equal("a", g.Cell(2, 2).Text)
                   form.mnuMerge.PerformClick()
                   Assert.True(g.Range(2, 2, 3, 3).MergeCells)
                   form.mnuUnmerge.PerformClick()
                   Assert.False(g.Range(2, 2, 3, 3).MergeCells)
                   ' With 2,2 to 3,3 selected, two rows and two columns are inserted before the
                   ' selection, moving "a" from 2,2 to 4,4.
                   form.mnuInsertRows.PerformClick()
                   form.mnuInsertCols.PerformClick()
                   Assert.Equal("a", g.Cell(4, 4).Text)
                   ' Deleting the two selected rows moves "a" from row 4 back to row 2, while its
                   ' column stays 4.
                   form.mnuDeleteRows.PerformClick()
                   Assert.Equal("a", g.Cell(2, 4).Text)
                   g.Range(2, 2, 3, 3).SelectCells()
                   form.mnuDeleteCols.PerformClick()
                   Assert.Equal("a", g.Cell(2, 2).Text)
                   form.mnuClearText.PerformClick()
                   Assert.Equal("", g.Cell(2, 2).Text)
                   ' With 2,2 to 3,3 still selected, row 2 and column 2 are among those hidden.
                   form.mnuHideRows.PerformClick()
                   form.mnuHideCols.PerformClick()
                   Assert.False(g.Row(2).Visible)
                   Assert.False(g.Column(2).Visible)
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub FormatMenuSetsMaskTypeLockWrapAndPrintable()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Dim g As FlexCell.Grid = form.Grid1
                   ' The Digital mask applies to the default selection at 1,1, so typing "1a2"
                   ' keeps only the digits, "12".
                   form.mnuCellMask_Digital.PerformClick()
                   Ui.ClickCell(g, 1, 1)
                   Ui.Type(g, "1a2")
                   Assert.Equal("12", g.Cell(1, 1).Text)
                   g.Range(1, 1, 1, 1).SelectCells()
                   form.mnuLock.PerformClick()
                   Ui.ClickCell(g, 1, 1)
                   Ui.Type(g, "9")
                   Assert.Equal("12", g.Cell(1, 1).Text)
                   form.mnuUnlock.PerformClick()
                   Ui.ClickCell(g, 1, 1)
                   Ui.Type(g, "9")
                   Assert.Equal("9", g.Cell(1, 1).Text)
                   g.Range(1, 2, 1, 2).SelectCells()
                   ' On an empty checkbox cell, one click sets the text to "1".
                   form.mnuCellType_CheckBox.PerformClick()
                   Ui.ClickCell(g, 1, 2)
                   Assert.Equal("1", g.Cell(1, 2).Text)
                   Ui.ClickCell(g, 1, 3)
                   Ui.Type(g, "aaa bbb ccc ddd eee fff")
                   g.Range(1, 3, 1, 3).SelectCells()
                   ' before is taken with the long text unwrapped. area is cell 1,3: x is the sum
                   ' of the widths of columns 0 to 2, and y is the height of row 0.
                   Dim before As Bitmap = Ui.Snapshot(g)
                   form.mnuWrapText.PerformClick()
                   Dim area As New Rectangle(g.Column(0).Width + g.Column(1).Width + g.Column(2).Width, g.Row(0).Height, g.Column(3).Width, g.Row(1).Height)
                   Assert.True(Differs(before, Ui.Snapshot(g), area))
                   form.mnuCancelWrapText.PerformClick()
                   ' Cancelling the wrap must restore the exact pixels of the first snapshot.
                   Assert.False(Differs(before, Ui.Snapshot(g), area))
                   g.Range(1, 1, 1, 3).SelectCells()
                   ' Row 1, columns 1 to 3, holds all the typed text, so marking it unprintable
                   ' should leave nothing dark on the page.
                   form.mnuUnprintable.PerformClick()
                   Dim pages As Integer = -1
                   ' Prints the preview's document into a PreviewPrintController, then counts dark
                   ' pixels (brightness under 0.5) on every second pixel of the top quarter of
                   ' page one; despite its name, pages holds that count.
                   Ui.Answer = Function(f)
                                   Dim doc As Printing.PrintDocument = CType(f, PrintPreviewDialog).Document
                                   Dim preview As New Printing.PreviewPrintController()
                                   doc.PrintController = preview
                                   doc.Print()
                                   Dim page As New Bitmap(preview.GetPreviewPageInfo()(0).Image)
                                   pages = 0
                                   For x As Integer = 0 To page.Width - 1 Step 2
                                       For y As Integer = 0 To page.Height \ 4 Step 2
                                           If page.GetPixel(x, y).GetBrightness() < 0.5F Then pages += 1
                                       Next
                                   Next
                                   Return DialogResult.Cancel
                               End Function
                   form.mnuPrintPreview.PerformClick()
                   Assert.Equal(0, pages)
                   form.mnuPrintable.PerformClick()
                   form.mnuPrintPreview.PerformClick()
                   Assert.NotEqual(0, pages)
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub SetCellImageAndStretchChangeOnlyCellsWithAnImage()
        ' An 8 by 8 bitmap is written to a temp file with a .bmp name.
        Dim file As String = TempFile(".bmp")
        Using bmp As New Bitmap(8, 8)
            bmp.Save(file)
        End Using
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Dim g As FlexCell.Grid = form.Grid1
                   Ui.Answer = Function(f)
                                   Dim dlg As Designer.frmIImage = CType(f, Designer.frmIImage)
                                   dlg.txtFile.Text = file
                                   f.BeginInvoke(New MethodInvoker(AddressOf dlg.cmdOK.PerformClick))
                                   Return DialogResult.None
                               End Function
                   ' Item 19 is Set Cell Image; the default selection is 1,1, whose ImageKey
                   ' becomes the bare file name.
                   ClickItem(form, 19)
                   Assert.Equal(IO.Path.GetFileName(file), g.Cell(1, 1).ImageKey)
                   g.Range(1, 1, 1, 2).SelectCells()
                   g.Selection.Alignment = FlexCell.Grid.AlignmentEnum.RightBottom
                   ' Only the cell with an image changes: 1,1 goes from RightBottom to
                   ' RightGeneral, while 1,2 keeps RightBottom.
                   form.mnuStretchPicture_Hor.PerformClick()
                   Assert.Equal(FlexCell.Grid.AlignmentEnum.RightGeneral, g.Cell(1, 1).Alignment)
                   Assert.Equal(FlexCell.Grid.AlignmentEnum.RightBottom, g.Cell(1, 2).Alignment)
                   g.Cell(1, 1).Alignment = FlexCell.Grid.AlignmentEnum.LeftTop
                   ' From LeftTop, the vertical stretch gives GeneralTop, and the stretch for both
                   ' directions then gives GeneralGeneral.
                   form.mnuStretchPicture_Ver.PerformClick()
                   Assert.Equal(FlexCell.Grid.AlignmentEnum.GeneralTop, g.Cell(1, 1).Alignment)
                   form.mnuStretchPicture_Both.PerformClick()
                   Assert.Equal(FlexCell.Grid.AlignmentEnum.GeneralGeneral, g.Cell(1, 1).Alignment)
                   Assert.Equal(FlexCell.Grid.AlignmentEnum.RightBottom, g.Cell(1, 2).Alignment)
                   ' A missing file shows its error and keeps the dialog open, which is then cancelled.
                   Dim tries As Integer
                   ' The first call types a missing path and queues OK, which shows one error and
                   ' keeps the dialog open. The second call cancels, so tries ends at 2.
                   Ui.Answer = Function(f)
                                   tries += 1
                                   If tries > 1 Then Return DialogResult.Cancel
                                   CType(f, Designer.frmIImage).txtFile.Text = file & ".missing"
                                   f.BeginInvoke(New MethodInvoker(AddressOf CType(f, Designer.frmIImage).cmdOK.PerformClick))
                                   Return DialogResult.None
                               End Function
                   form.mnuSetCellImage.PerformClick()
                   Assert.Single(Ui.Messages)
                   Assert.Equal(2, tries)
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub Toolbar2FontCombosAndStatusFollowTheActiveCell()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Dim g As FlexCell.Grid = form.Grid1
                   g.Range(1, 1, 2, 2).SelectCells()
                   ' Toolbar 2 buttons are clicked at their centres, 11 px in, starting 6 + 232 px
                   ' from the left and 23 px apart; the first three set bold, italic and underline
                   ' on the selection.
                   Ui.ClickAt(form.ToolBar2, 6 + 232 + 11, 10)
                   Ui.ClickAt(form.ToolBar2, 6 + 232 + 23 + 11, 10)
                   Ui.ClickAt(form.ToolBar2, 6 + 232 + 46 + 11, 10)
                   Dim f As Font = g.Cell(2, 2).Font
                   Assert.True(f.Bold AndAlso f.Italic AndAlso f.Underline)
                   Ui.ClickAt(form.ToolBar2, 6 + 232 + 11, 10)
                   Assert.False(g.Cell(2, 2).Font.Bold)
                   form.cboFontSize.SelectedItem = "14"
                   Assert.Equal(14.0F, g.Cell(2, 2).Font.Size)
                   ' Moving to 3,2 updates the status panel, and the size combo follows that cell
                   ' rather than keeping 14; back at 2,2 it shows 14 again.
                   Ui.ClickCell(g, 3, 2)
                   Assert.Equal("R3:C2", form.StatusBarPanel2.Text)
                   Assert.NotEqual("14", form.cboFontSize.Text)
                   Ui.ClickCell(g, 2, 2)
                   Assert.Equal("14", form.cboFontSize.Text)
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub BorderAlignAndColourButtonsApplyToTheSelection()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Dim g As FlexCell.Grid = form.Grid1
                   g.Range(2, 2, 3, 3).SelectCells()
                   Dim plain As Bitmap = Ui.Snapshot(g)
                   ' edge is a strip 3 px wide and 10 px tall across the left edge of column 2
                   ' (columns 0 and 1 summed, minus 1), 5 px below the top of row 2.
                   Dim edge As New Rectangle(g.Column(0).Width + g.Column(1).Width - 1, g.Row(0).Height + g.Row(1).Height + 5, 3, 10)
                   ' Border palette: style = column + row * 4, cells 25 px apart from 8; style 9 is a thick outline.
                   Dim palette As PictureBox = form.btnBorder.PictureBox1
                   ' x 8 + 25 + 6 falls in column 1 and y 8 + 50 + 6 in row 2, so style 1 + 2 * 4
                   ' = 9.
                   Ui.Raise(palette, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 8 + 25 + 6, 8 + 50 + 6, 0))
                   Assert.True(Differs(plain, Ui.Snapshot(g), edge))
                   ' Point (14, 14) is column 0, row 0, style 0, which must bring the edge back to
                   ' its plain pixels.
                   Ui.Raise(palette, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 8 + 6, 8 + 6, 0))
                   Assert.False(Differs(plain, Ui.Snapshot(g), edge))
                   ' Align palette: style = column + row * 3 (28 and 27 px apart); 5 is CenterBottom.
                   Ui.Raise(form.btnAlign.PictureBox1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 8 + 56 + 6, 8 + 27 + 6, 0))
                   Assert.Equal(FlexCell.Grid.AlignmentEnum.CenterBottom, g.Cell(3, 3).Alignment)
                   ' Colour palettes: swatches 18 px apart from (8, 32); column 0 of row 2 is red.
                   Dim swatch As New MouseEventArgs(MouseButtons.Left, 1, 8 + 6, 32 + 36 + 6, 0)
                   Ui.Raise(form.btnBackColor.PictureBox1, "OnMouseDown", swatch)
                   Ui.Raise(form.btnBackColor.PictureBox1, "OnMouseUp", swatch)
                   Assert.Equal(Color.Red.ToArgb(), g.Cell(3, 3).BackColor.ToArgb())
                   g.Range(4, 4, 4, 4).SelectCells()
                   ' The apply part (x up to 23) applies the colour last picked.
                   Ui.ClickAt(form.btnBackColor, 5, 5)
                   Assert.Equal(Color.Red.ToArgb(), g.Cell(4, 4).BackColor.ToArgb())
                   Ui.Raise(form.btnForeColor.PictureBox1, "OnMouseDown", swatch)
                   Ui.Raise(form.btnForeColor.PictureBox1, "OnMouseUp", swatch)
                   Assert.Equal(Color.Red.ToArgb(), g.Cell(4, 4).ForeColor.ToArgb())
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub GridPropertiesShowsTheDesignersGrid()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   Dim shown As Object = Nothing
                   ' Scans the dialog's controls for a PropertyGrid and records the object it
                   ' shows.
                   Ui.Answer = Function(f)
                                   For Each c As Control In f.Controls
                                       If TypeOf c Is PropertyGrid Then shown = CType(c, PropertyGrid).SelectedObject
                                   Next
                                   Return DialogResult.Cancel
                               End Function
                   ClickItem(form, 20)
                   Assert.Same(form.Grid1, shown)
                   form.Hide()
               End Sub)
    End Sub

    ' Quit ends the whole process, so the program runs by itself in its own virtual display, and
    ' File, Quit (the last item) is picked with the keyboard.
    <Fact>
    Public Sub QuitClosesTheWindowAndEndsTheProgram()
        ' xdotool waits for the window titled 'Grid Control Designer' and focuses it. Alt+F opens
        ' File, Up moves to its last item and Return picks it, and wait makes the program's exit
        ' code the script's.
        Dim script As String = "mono Designer.exe & p=$!; xdotool search --sync --name 'Grid Control Designer' windowfocus --sync sleep 1 key alt+f sleep 1 key Up Return; wait $p"
        ' xvfb-run -a picks a free display number, so the program needs no real screen.
        Dim run As Process = Process.Start(New ProcessStartInfo("xvfb-run", "-a bash -c """ & script & """") With {.UseShellExecute = False})
        Try
            ' The run gets 60 seconds and must exit with code 0; Finally kills it if it is still
            ' running.
            Assert.True(run.WaitForExit(60000))
            Assert.Equal(0, run.ExitCode)
        Finally
            If Not run.HasExited Then run.Kill()
        End Try
    End Sub
End Class
