Public Class DesignerTests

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
                   ' Item 14 (Insert Rows) spans x 256 to 279; item 13 before it is a separator.
                   Ui.ClickAt(form.ToolBar1, 265, 10)
                   Assert.Equal("a", form.Grid1.Cell(2, 1).Text)
                   Assert.Equal(52, form.Grid1.Rows)
                   Ui.ClickAt(form.ToolBar1, 253, 10)
                   Assert.Equal(52, form.Grid1.Rows)
                   ' Item 21 (About) shows the library's name and version.
                   Ui.ClickAt(form.ToolBar1, 6 + 23 * 16 + 5 * 5 + 10, 10)
                   Assert.Equal("FlexCell 1.0.0.0", Ui.Messages(0))
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub ColumnPropertiesRefusesLengthsOutOfRangeAndAppliesValidOnes()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   form.Grid1.Range(1, 2, 1, 2).SelectCells()
                   Dim maxLength As String = "40000"
                   Ui.Answer = Function(f)
                                   Ui.Get(Of TextBox)(f, "txtMaxLength").Text = maxLength
                                   Ui.Get(Of ComboBox)(f, "cboMask").SelectedIndex = 6
                                   Ui.Get(Of TextBox)(f, "txtColTitle").Text = "Price"
                                   Dim ok As Button = Ui.Get(Of Button)(f, "cmdOK")
                                   f.BeginInvoke(New MethodInvoker(AddressOf ok.PerformClick))
                                   maxLength = "12"
                                   Return DialogResult.None
                               End Function
                   form.mnuColumnProperties.PerformClick()
                   Assert.Equal("Maximal character length, limited to number, ranging from 0 to 32767.", Ui.Messages(0))
                   Assert.Equal(12, form.Grid1.Column(2).MaxLength)
                   Assert.Equal(FlexCell.Grid.MaskEnum.Numeric, form.Grid1.Column(2).Mask)
                   Assert.Equal("Price", form.Grid1.Cell(0, 2).Text)
                   form.Hide()
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpContentSaysWhenTheHelpFileIsMissing()
        Ui.Run(Sub()
                   Dim form As Designer.frmMain = Open()
                   form.mhuHTMLHelp.PerformClick()
                   Assert.Equal("Help file doesn't exist.", Ui.Messages(0))
                   form.Hide()
               End Sub)
    End Sub
End Class
