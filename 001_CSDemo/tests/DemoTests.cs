using System.Windows.Forms;
using Mono.Data.Sqlite;
using Xunit;

namespace CSDemo.Tests
{
	public class DemoTests
	{
		[Theory]
		[InlineData("1", 7)]
		[InlineData("2", 10)]
		[InlineData("5", 9)]
		[InlineData("6", 4)]
		[InlineData("7", 6)]
		[InlineData("10", 6)]
		[InlineData("11", 5)]
		public void StartOpensTheNamedDemoWithItsGrid(string demo, int cols)
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open(demo);
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Assert.True(form.Visible);
				Assert.Equal(cols, grid.Cols);
				Assert.Equal(form.ClientSize, grid.Size);
				form.Close();
			});
			Assert.Null(Program.CreateForm("3"));
		}

		[Fact]
		public void Demo1AddDataEndsWith5000RowsAfterRepeatedClicks()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("1");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.Click(form, "mnuAddData");
				grid.Cell(7, 1).Text = "edited";
				Ui.Click(form, "mnuAddData");
				Assert.Equal(5001, grid.Rows);
				Assert.Equal("Row 7", grid.Cell(7, 1).Text);
				Assert.Equal(new[] { "OK.", "OK." }, Ui.Messages.ToArray());
				Ui.Click(form, "mnuAbout");
				Assert.Contains("cell types", Ui.Messages[2]);
				Ui.Click(form, "mnuQuit");
				Assert.False(form.Visible);
			});
		}

		[Fact]
		public void Demo7TotalComesFromGetCellTextAndFollowsAnEdit()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("7");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Assert.Equal("1431", grid.Cell(2, 5).Text);
				// Quantity of row 2 (column 4 starts at 18 + 190 + 160 + 80 = 448; rows are 20 high).
				Ui.ClickAt(grid, 460, 50);
				Ui.Type(grid, "2");
				Assert.Equal("2", grid.Cell(2, 4).Text);
				Assert.Equal("318", grid.Cell(2, 5).Text);
				// A locked Total takes no typing.
				Ui.ClickAt(grid, 540, 50);
				Ui.Type(grid, "5");
				Assert.Equal("318", grid.Cell(2, 5).Text);
			});
		}

		[Fact]
		public void Demo7HeadingClickSortsAndASecondClickReverses()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("7");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				// Column 1 sorts only on its triangle, at the right of its heading (x 18 to 208).
				Ui.ClickAt(grid, 60, 20);
				Assert.Equal("FlexCell Grid Control for .NET", grid.Cell(2, 1).Text);
				Ui.ClickAt(grid, 200, 20);
				Assert.Equal("#Grid V2.0", grid.Cell(2, 1).Text);
				// Total (x 528 on) sorts on any click, by number: 291 first, then 3890 first.
				Ui.ClickAt(grid, 560, 30);
				Assert.Equal("291", grid.Cell(2, 5).Text);
				Assert.Equal("389", grid.Cell(3, 5).Text);
				Ui.ClickAt(grid, 560, 30);
				Assert.Equal("3890", grid.Cell(2, 5).Text);
				Assert.Equal("VSFlexGrid Pro V8.0 Q4 2003", grid.Cell(2, 1).Text);
			});
		}

		[Fact]
		public void Demo10SavesAnEditedProductAndChecksEachRow()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("10");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Assert.Equal("Chai", grid.Cell(1, 2).Text);
				Assert.Equal("ProductName", grid.Cell(0, 2).Text);
				// ProductName of row 1 (column 2 starts at 30 + 80 = 110).
				Ui.ClickAt(grid, 150, 30);
				Ui.Type(grid, "Green Tea");
				Ui.Click(form, "mnuSave");
				Assert.Equal("OK", Ui.Messages[0]);
				Assert.Equal("Green Tea", grid.Cell(1, 2).Text);
				// An emptied ProductName keeps the user on the row.
				Ui.ClickAt(grid, 150, 50);
				Ui.Raise(grid, "OnKeyDown", new KeyEventArgs(Keys.Delete));
				Ui.Raise(grid, "OnKeyDown", new KeyEventArgs(Keys.Down));
				Assert.Equal("Field ProductName must not be null.", Ui.Messages[1]);
				Assert.Equal(2, grid.ActiveCell.Row);
				// A letter in UnitPrice (column 4 starts at 30 + 80 + 200 + 120 = 430) is refused.
				Ui.ClickAt(grid, 450, 50);
				Ui.Type(grid, "a");
				Assert.Equal("Field UnitPrice is limited to number only.", Ui.Messages[2]);
				form.Close();
			});
			using (var db = new SqliteConnection("Data Source=" + System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Products.mdb")))
			{
				db.Open();
				var cmd = new SqliteCommand("SELECT ProductName FROM products WHERE ProductID = @id", db);
				cmd.Parameters.AddWithValue("@id", 1);
				Assert.Equal("Green Tea", cmd.ExecuteScalar());
			}
		}

		[Fact]
		public void Demo2SetRowsTakesANumberAndRefusesText()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				int rows = grid.Rows;
				foreach (string input in new[] { "", "abc", "0", "30" })
				{
					Ui.Answer = f => { ((frmInputBox)f).txtInput.Text = input; return DialogResult.OK; };
					Ui.Click(form, "mnuSetRows");
					Assert.Equal(input == "30" ? 30 : rows, grid.Rows);
				}
				Assert.Single(Ui.Messages);
			});
		}
	
		[Fact]
		public void Demo2SamplesOpenAndEditMenuChangesTheSelection()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.Click(form, "mnuFLXSample");
				Assert.Equal("Quarterly Sales Report", grid.Cell(1, 1).Text);
				Assert.True(grid.Range(1, 1, 1, 5).MergeCells);
				grid.Range(4, 1, 5, 2).SelectCells();
				Ui.Click(form, "mnuInsertRow");
				Assert.Equal("North", grid.Cell(6, 1).Text);
				Assert.Equal("", grid.Cell(4, 1).Text);
				Ui.Click(form, "mnuMerge");
				Assert.True(grid.Range(4, 1, 5, 2).MergeCells);
				Ui.Click(form, "mnuUnmerge");
				Assert.False(grid.Range(4, 1, 5, 2).MergeCells);
				Ui.Click(form, "mnuXMLSample");
				Assert.Equal("Region", grid.Cell(3, 1).Text);
				Assert.False(grid.Range(1, 1, 1, 5).MergeCells);
			});
		}
	}
}
