/*
 * Exercises the numbered demo forms under xUnit. Each test, inside Ui.Run, passes a demo number to
 * Ui.Open and acts on the form's FlexCell grid and menu items. It then asserts on cell texts,
 * colours, editors, snapshot pixels, preview page counts and the messages collected in
 * Ui.Messages. Pixel positions are worked out from the demos' fixed column widths and row heights,
 * so those layouts must not change. Some checks leave the process: environment variables steer
 * xdg-open, headless Chromium and pdftotext read exported files, and a SQLite file is queried
 * after a save.
 */
using System.Windows.Forms;
using Mono.Data.Sqlite;
using Xunit;

namespace CSDemo.Tests
{
	public class DemoTests
	{
		/// <summary>
		/// Each row pairs a demo number with its expected column count. Every listed demo must also
		/// size its grid to the form's client area, show an About text starting with "This", and
		/// hide on Quit.
		/// </summary>
		[Theory]
		[InlineData("1", 7)]
		[InlineData("2", 10)]
		[InlineData("5", 9)]
		[InlineData("6", 4)]
		[InlineData("7", 6)]
		[InlineData("10", 6)]
		[InlineData("11", 5)]
		public void StartOpensTheNamedDemoWithItsGridAboutAndQuit(string demo, int cols)
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open(demo);
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Assert.True(form.Visible);
				Assert.Equal(cols, grid.Cols);
				Assert.Equal(form.ClientSize, grid.Size);
				Ui.Click(form, "mnuAbout");
				Assert.StartsWith("This", Ui.Messages[0]);
				Ui.Click(form, "mnuQuit");
				Assert.False(form.Visible);
			});
			// Demo "3" must give no form at all; this is checked outside Ui.Run.
			Assert.Null(Program.CreateForm("3"));
		}

		[Fact]
		public void Demo1AddDataEndsWith5000RowsAfterRepeatedClicks()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("1");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				// AddData runs twice around an edit. Rows of 5001 (5000 data rows plus fixed row
				// 0) and the restored "Row 7" show that the second click rebuilds the rows rather
				// than appending to them.
				Ui.Click(form, "mnuAddData");
				grid.Cell(7, 1).Text = "edited";
				Ui.Click(form, "mnuAddData");
				Assert.Equal(5001, grid.Rows);
				Assert.Equal("Row 7", grid.Cell(7, 1).Text);
				// The Calendar column takes its dates in the grid's year-first DateFormat.
				Assert.Equal("2004-12-25", grid.Cell(5000, 4).Text);
				// One "OK." per AddData click, and nothing else.
				Assert.Equal(new[] { "OK.", "OK." }, Ui.Messages.ToArray());
			});
		}

		// Demo1 hides column 0, so column 1 starts at x 0; the columns are 100, 90, 70, 90, 100 wide.
		[Fact]
		public void Demo1ComboCheckBoxAndCalendarCellsTakeAUsersPick()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("1");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.Click(form, "mnuAddData");
				// From the widths above, column 2 spans x 100 to 190, so x 150 lands in it.
				// Likewise x 220 is in column 3 (190 to 260), x 300 in column 4 (260 to 350) and x
				// 445 in column 5 (350 to 450).
				Ui.ClickAt(grid, 150, 30);
				var combo = (ComboBox)grid.Editor;
				Assert.Equal(6, combo.Items.Count);
				combo.SelectedIndex = 2;
				// Setting SelectedIndex in code does not raise SelectionChangeCommitted, so the
				// event is raised here for the grid to take the pick.
				Ui.Raise(combo, "OnSelectionChangeCommitted", System.EventArgs.Empty);
				Assert.Equal("Face", grid.Cell(1, 2).Text);
				Ui.ClickAt(grid, 220, 30);
				Assert.Equal("0", grid.Cell(1, 3).Text);
				// Space toggles the check box cell from "0" to "1".
				Ui.Raise(grid, "OnKeyDown", new KeyEventArgs(Keys.Space));
				Assert.Equal("1", grid.Cell(1, 3).Text);
				Ui.ClickAt(grid, 300, 30);
				var picker = (DateTimePicker)grid.Editor;
				Assert.Equal(new System.DateTime(2004, 12, 25), picker.Value.Date);
				picker.Value = new System.DateTime(2005, 1, 31);
				Ui.Raise(picker, "OnCloseUp", System.EventArgs.Empty);
				Assert.Equal("2005-01-31", grid.Cell(1, 4).Text);
			});
		}

		[Fact]
		public void Demo1ButtonCellTakesTheChosenFileAndCancelLeavesIt()
		{
			string chosen = typeof(DemoTests).Assembly.Location;
			Ui.Run(() =>
			{
				Form form = Ui.Open("1");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.Click(form, "mnuAddData");
				Ui.ClickAt(grid, 445, 30);
				// The first click, before Ui.Answer is set, must leave the preset path in place.
				Assert.Equal("C:\\Readme.txt", grid.Cell(1, 5).Text);
				Ui.Answer = Ui.File(chosen);
				Ui.ClickAt(grid, 445, 30);
				Assert.Equal(chosen, grid.Cell(1, 5).Text);
			});
		}

		[Fact]
		public void Demo1HyperLinkCellOpensItsAddress()
		{
			// BROWSER points at a program under the stubs folder. BROWSER_LOG points at a fresh,
			// empty temp file that is read afterwards.
			string log = System.IO.Path.GetTempFileName();
			string browser = System.IO.Path.GetFullPath("../../../../../stubs/bin/browser");
			System.Environment.SetEnvironmentVariable("BROWSER", browser);
			System.Environment.SetEnvironmentVariable("BROWSER_LOG", log);
			// No desktop handler for web links is to be found, so xdg-open hands the address to $BROWSER.
			string[] xdg = { "XDG_DATA_HOME", "XDG_DATA_DIRS", "XDG_CONFIG_HOME", "XDG_CONFIG_DIRS" };
			// The four XDG variables are saved, then aimed at a directory under the temp path that
			// the test never creates.
			string[] saved = System.Array.ConvertAll(xdg, System.Environment.GetEnvironmentVariable);
			foreach (string name in xdg) System.Environment.SetEnvironmentVariable(name, System.IO.Path.GetTempPath() + "none");
			try
			{
				Ui.Run(() =>
				{
					Form form = Ui.Open("1");
					var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
					Ui.Click(form, "mnuAddData");
					// x 500 lies past column 5's right edge at 450, in the last column.
					Ui.ClickAt(grid, 500, 50);
				});
			}
			finally
			{
				// Restored in finally because environment variables are process-wide and would
				// otherwise leak into later tests.
				for (int i = 0; i < xdg.Length; i++) System.Environment.SetEnvironmentVariable(xdg[i], saved[i]);
			}
			// The address arrives from another process, so the log is polled for up to 50 × 100 ms
			// = 5 s.
			for (int i = 0; i < 50 && System.IO.File.ReadAllText(log) == ""; i++) System.Threading.Thread.Sleep(100);
			Assert.Equal("http://www.sample.example/cn\n", System.IO.File.ReadAllText(log));
		}

		/// <summary>
		/// Scans the area column by column and stops at the first pixel that passes. The area must
		/// lie inside the bitmap, or GetPixel throws.
		/// </summary>
		static bool Any(System.Drawing.Bitmap b, System.Drawing.Rectangle area, System.Func<System.Drawing.Color, bool> test)
		{
			for (int x = area.Left; x < area.Right; x++)
				for (int y = area.Top; y < area.Bottom; y++)
					if (test(b.GetPixel(x, y))) return true;
			return false;
		}

		/// <summary>
		/// Returns the first x, left to right, holding a pixel that is both darker than 0.9
		/// brightness and not fully transparent. Returns -1 for a blank bitmap.
		/// </summary>
		static int LeftmostInk(System.Drawing.Bitmap b)
		{
			for (int x = 0; x < b.Width; x++)
				for (int y = 0; y < b.Height; y++)
					if (b.GetPixel(x, y).GetBrightness() < 0.9f && b.GetPixel(x, y).A > 0) return x;
			return -1;
		}

		[Fact]
		public void Demo11DrawsGradientTextAndProgressBarsItselfAndColumn1ThroughTheGrid()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("11");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				var shot = Ui.Snapshot(grid);
				int x0 = grid.Column(0).Width, y = grid.Row(0).Height, h = grid.Row(1).Height;
				// Columns 1 to 3 are taken as 120 px wide, inset 1 px on each side to skip grid
				// lines. Column 4 fills the rest. For example, c = 2 gives x0 + 121 with width
				// 118, and c = 4 gives x0 + 361 with width shot.Width - x0 - 362.
				System.Func<int, System.Drawing.Rectangle> cell = c => new System.Drawing.Rectangle(x0 + 120 * (c - 1) + 1, y + 1, c < 4 ? 118 : shot.Width - x0 - 362, h - 2);
				System.Func<System.Drawing.Color, bool> black = p => p.R < 60 && p.G < 60 && p.B < 60;
				Assert.True(Any(shot, cell(1), black));
				// Cell 2 must hold a reddish gradient pixel but no black text; cell 3 must hold no
				// black either.
				Assert.True(Any(shot, cell(2), p => p.R > 200 && p.G < 200 && p.B < 60));
				Assert.False(Any(shot, cell(2), black));
				Assert.False(Any(shot, cell(3), black));
				// The column 4 bar is drawn in Gold with black text over it.
				Assert.True(Any(shot, cell(4), p => p.ToArgb() == System.Drawing.Color.Gold.ToArgb()));
				Assert.True(Any(shot, cell(4), black));
			});
		}

		[Fact]
		public void Demo5EditRecoloursTheValueAndRedrawsTheCharts()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("5");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				// Demo5 colours values by their size: 3,2 starts blue and 3,3 does not. Typing 300
				// makes 3,3 blue, and typing 10 turns 3,2 black.
				Assert.Equal(System.Drawing.Color.Blue, grid.Cell(3, 2).ForeColor);
				Assert.NotEqual(System.Drawing.Color.Blue, grid.Cell(3, 3).ForeColor);
				int top = 0;
				// Summing rows 0 to 5 places the 490 by 200 chart area just below row 5.
				for (int r = 0; r < 6; r++) top += grid.Row(r).Height;
				var chart = new System.Drawing.Rectangle(grid.Column(0).Width, top, 490, 200);
				var before = Ui.Snapshot(grid);
				Assert.True(Any(before, chart, p => p.GetBrightness() < 0.9f));
				Ui.ClickCell(grid, 3, 3);
				Ui.Type(grid, "300");
				Assert.Equal(System.Drawing.Color.Blue, grid.Cell(3, 3).ForeColor);
				Ui.ClickCell(grid, 3, 2);
				Ui.Type(grid, "10");
				Assert.Equal(System.Drawing.Color.Black, grid.Cell(3, 2).ForeColor);
				var after = Ui.Snapshot(grid);
				Assert.True(Differs(before, after, chart));
			});
		}

		/// <summary>
		/// True at the first pixel whose colour differs between the two bitmaps. Both bitmaps must
		/// cover the area.
		/// </summary>
		static bool Differs(System.Drawing.Bitmap a, System.Drawing.Bitmap b, System.Drawing.Rectangle area)
		{
			for (int x = area.Left; x < area.Right; x++)
				for (int y = area.Top; y < area.Bottom; y++)
					if (a.GetPixel(x, y) != b.GetPixel(x, y)) return true;
			return false;
		}

		[Fact]
		public void Demo5PreviewHoldsRows1To37CentredOnOnePage()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("5");
				var pages = Ui.PreviewPages(form, "mnuPrintPreview");
				Assert.Single(pages);
				// Centring is checked to ±2 px. A page 850 px wide must put its first ink between
				// 178 and 182, that is (850 - 490) / 2 ± 2.
				Assert.InRange(LeftmostInk(pages[0]), (pages[0].Width - 490) / 2 - 2, (pages[0].Width - 490) / 2 + 2);
			});
		}

		[Fact]
		public void Demo6DocumentIsLockedAndItsPreviewCentred()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("6");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.ClickCell(grid, 14, 3);
				Ui.Type(grid, "x");
				// Typing into the locked document leaves "Images" unchanged.
				Assert.Equal("Images", grid.Cell(14, 3).Text);
				var pages = Ui.PreviewPages(form, "mnuPrintPreview");
				Assert.InRange(LeftmostInk(pages[0]), (pages[0].Width - 568) / 2 - 2, (pages[0].Width - 568) / 2 + 2);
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
				// A quantity of 2 gives a total of 318, so the total is quantity times unit price
				// (159).
				Assert.Equal("318", grid.Cell(2, 5).Text);
				// Unit price keeps two decimals.
				Ui.ClickCell(grid, 2, 3);
				Ui.Type(grid, "1.234");
				Assert.Equal("1.23", grid.Cell(2, 3).Text);
				// 1.234 is kept as 1.23, and the total follows as 1.23 × 2 = 2.46.
				Assert.Equal("2.46", grid.Cell(2, 5).Text);
				// A locked Total takes no typing.
				Ui.ClickAt(grid, 540, 50);
				Ui.Type(grid, "5");
				Assert.Equal("2.46", grid.Cell(2, 5).Text);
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
				// Discontinued (the last column, from 30 + 80 + 200 + 120 + 80 = 510 to the grid's edge): Chocolade's box is ticked, Aniseed Syrup's is empty.
				var boxes = Ui.Snapshot(grid);
				// middle is 2 px left of the Discontinued column's centre; with a grid 610 px wide
				// it is (510 + 610) / 2 - 2 = 558. row2 and row3 are the tops of rows 2 and 3, and
				// each probe is a 5 by 5 square at the row's vertical centre.
				int middle = (510 + grid.ClientSize.Width) / 2 - 2, row2 = grid.Row(0).Height + grid.Row(1).Height, row3 = row2 + grid.Row(2).Height;
				System.Func<System.Drawing.Color, bool> ink = p => p.GetBrightness() < 0.3f;
				Assert.True(Any(boxes, new System.Drawing.Rectangle(middle, row3 + grid.Row(3).Height / 2 - 2, 5, 5), ink));
				Assert.False(Any(boxes, new System.Drawing.Rectangle(middle, row2 + grid.Row(2).Height / 2 - 2, 5, 5), ink));
				// ProductName of row 1 (column 2 starts at 30 + 80 = 110).
				Ui.ClickAt(grid, 150, 30);
				Ui.Type(grid, "Green Tea");
				// Category offers its eight names in a list that takes no typing.
				Ui.ClickCell(grid, 1, 3);
				var category = (ComboBox)grid.Editor;
				Assert.Equal(ComboBoxStyle.DropDownList, category.DropDownStyle);
				Assert.Equal(8, category.Items.Count);
				category.SelectedItem = "Seafood";
				Ui.Raise(category, "OnSelectionChangeCommitted", System.EventArgs.Empty);
				// Saving reports "OK" and keeps the new name in the grid.
				Ui.Click(form, "mnuSave");
				Assert.Equal("OK", Ui.Messages[0]);
				Assert.Equal("Green Tea", grid.Cell(1, 2).Text);
				// An emptied ProductName keeps the user on the row.
				Ui.ClickAt(grid, 150, 50);
				// Delete empties ProductName of row 2. Down must then be refused with the message
				// while the active cell stays on row 2.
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
			// The database file is opened through SQLite from the test output folder once the form
			// is closed. The query checks that the name and category were both written for
			// ProductID 1.
			using (var db = new SqliteConnection("Data Source=" + System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Products.mdb")))
			{
				db.Open();
				var cmd = new SqliteCommand("SELECT ProductName || '/' || Category FROM products WHERE ProductID = @id", db);
				cmd.Parameters.AddWithValue("@id", 1);
				Assert.Equal("Green Tea/Seafood", cmd.ExecuteScalar());
			}
		}

		[Fact]
		public void Demo10FailedSaveShowsTheErrorAndKeepsTheChange()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("10");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				// ProductID 2 is already taken: the update breaks the primary key.
				Ui.ClickCell(grid, 1, 1);
				Ui.Type(grid, "2");
				Ui.Click(form, "mnuSave");
				// The save error text carries SQLite's UNIQUE constraint wording, and the cell
				// keeps the typed "2".
				Assert.Contains("UNIQUE", Ui.Messages[0]);
				Assert.Equal("2", grid.Cell(1, 1).Text);
				form.Close();
			});
		}

		[Fact]
		public void Demo2PropertiesMenuFormatsTheSelection()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				grid.Range(2, 2, 3, 3).SelectCells();
				var plain = Ui.Snapshot(grid);
				Ui.Click(form, "mnuBorder_OutsideThick");
				var framed = Ui.Snapshot(grid);
				// x and y are the left edge of column 2 and the top of row 2. The probe is a 3 px
				// wide strip over that edge, 10 px tall, starting 5 px down.
				int x = grid.Column(0).Width + grid.Column(1).Width, y = grid.Row(0).Height + grid.Row(1).Height;
				var edge = new System.Drawing.Rectangle(x - 1, y + 5, 3, 10);
				Assert.True(Any(framed, edge, p => p.GetBrightness() < 0.2f));
				Ui.Click(form, "mnuBorder_None");
				// Removing the border must give back exactly the pixels from before the thick
				// frame.
				Assert.False(Differs(plain, Ui.Snapshot(grid), edge));
				Ui.Click(form, "mnuAlign_RightBottom");
				Assert.Equal(FlexCell.Grid.AlignmentEnum.RightBottom, grid.Cell(3, 3).Alignment);
				Ui.Answer = Ui.Pick<ColorDialog>(d => d.Color = System.Drawing.Color.Red);
				Ui.Click(form, "mnuBackColor");
				Assert.Equal(System.Drawing.Color.Red.ToArgb(), grid.Cell(3, 3).BackColor.ToArgb());
				Ui.Answer = Ui.Pick<FontDialog>(d => d.Font = new System.Drawing.Font(d.Font.FontFamily, 14));
				Ui.Click(form, "mnuFont");
				Assert.Equal(14, grid.Cell(2, 2).Font.Size);
				Ui.Click(form, "mnuMask_Digital");
				Ui.ClickCell(grid, 2, 2);
				Ui.Type(grid, "1a2");
				// The digital mask drops the letter from "1a2".
				Assert.Equal("12", grid.Cell(2, 2).Text);
				grid.Range(2, 2, 3, 3).SelectCells();
				Ui.Click(form, "mnuLock");
				Ui.ClickCell(grid, 2, 3);
				Ui.Type(grid, "7");
				// A locked cell ignores typing and stays empty.
				Assert.Equal("", grid.Cell(2, 3).Text);
				grid.Range(2, 2, 3, 3).SelectCells();
				// The type is changed while the range is locked. After unlocking, a click on the
				// check box cell sets it to "1".
				Ui.Click(form, "mnuType_CheckBox");
				Ui.Click(form, "mnuUnlock");
				Ui.ClickCell(grid, 2, 3);
				Assert.Equal("1", grid.Cell(2, 3).Text);
			});
		}

		[Fact]
		public void Demo2MaskMenuFiltersTypedKeys()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				// These are parallel arrays: mask i goes to cell (1, i + 1) with typed[i], and
				// kept[i] is what must remain. Numeric keeps the leading minus and the digits but
				// drops the dot and the second minus, so "-1.5-" becomes "-15".
				string[] masks = { "mnuMask_Letter", "mnuMask_Upper", "mnuMask_Lower", "mnuMask_Numeric", "mnuMask_None" };
				string[] typed = { "a1b", "ab", "AB", "-1.5-", "a1" };
				string[] kept = { "ab", "AB", "ab", "-15", "a1" };
				for (int i = 0; i < masks.Length; i++)
				{
					Ui.ClickCell(grid, 1, i + 1);
					Ui.Click(form, masks[i]);
					Ui.ClickCell(grid, 1, i + 1);
					Ui.Type(grid, typed[i]);
					Assert.Equal(kept[i], grid.Cell(1, i + 1).Text);
				}
			});
		}

		[Fact]
		public void Demo2EditMenuMovesClearsAndHidesCells()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.ClickCell(grid, 1, 1);
				Ui.Type(grid, "a");
				grid.Range(1, 1, 2, 1).SelectCells();
				// Copying (1,1) to (2,1) and pasting at (1,2) puts "a" in (1,2).
				Ui.Click(form, "mnuCopyData");
				grid.Range(1, 2, 1, 2).SelectCells();
				Ui.Click(form, "mnuPasteData");
				Assert.Equal("a", grid.Cell(1, 2).Text);
				grid.Range(1, 1, 1, 1).SelectCells();
				Ui.Click(form, "mnuCutData");
				Assert.Equal("", grid.Cell(1, 1).Text);
				grid.Range(3, 3, 3, 3).SelectCells();
				// A paste after the cut still gives "a", so the cut text remains on the clipboard
				// after the source is cleared.
				Ui.Click(form, "mnuPasteData");
				Assert.Equal("a", grid.Cell(3, 3).Text);
				grid.Cell(3, 3).BackColor = System.Drawing.Color.Red;
				// Clear Text keeps the formatting; only Clear Format removes the red back colour.
				Ui.Click(form, "mnuClearText");
				Assert.Equal("", grid.Cell(3, 3).Text);
				Assert.Equal(System.Drawing.Color.Red, grid.Cell(3, 3).BackColor);
				Ui.Click(form, "mnuClearFormat");
				Assert.NotEqual(System.Drawing.Color.Red, grid.Cell(3, 3).BackColor);
				grid.Range(1, 1, 1, 1).SelectCells();
				// Inserting a column at column 1 moves the "a" from column 2 to column 3.
				Ui.Click(form, "mnuInsertCol");
				Assert.Equal("a", grid.Cell(1, 3).Text);
				Ui.Click(form, "mnuDeleteCol");
				Ui.Click(form, "mnuDeleteRow");
				Assert.Equal("", grid.Cell(1, 2).Text);
				Ui.ClickCell(grid, 2, 2);
				Ui.Type(grid, "z");
				grid.Range(2, 2, 3, 3).SelectCells();
				// Hiding with rows 2 to 3 and columns 2 to 3 selected must hide row 3 and column
				// 2.
				Ui.Click(form, "mnuHideRow");
				Ui.Click(form, "mnuHideCol");
				Assert.False(grid.Row(3).Visible);
				Assert.False(grid.Column(2).Visible);
				Ui.Click(form, "mnuClearAll");
				Assert.Equal("", grid.Cell(2, 2).Text);
			});
		}

		/// <summary>Types a small document into Demo2 and writes it with a File menu item, the dialog
		/// answered with a new file of the given extension.</summary>
		static string Demo2Writes(string menuItem, string extension)
		{
			// A GUID file name keeps runs from colliding. The file is left in the temp folder.
			string path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid() + extension);
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.ClickCell(grid, 1, 1);
				Ui.Type(grid, "Tom");
				Ui.ClickCell(grid, 1, 2);
				Ui.Type(grid, "a,b");
				// Row 2, columns 1 and 2, are merged so that every export carries a merge.
				grid.Range(2, 1, 2, 2).SelectCells();
				Ui.Click(form, "mnuMerge");
				Ui.Answer = Ui.File(path);
				Ui.Click(form, menuItem);
			});
			return path;
		}

		[Fact]
		public void Demo2SaveNewAndOpenGiveBackTheDocument()
		{
			string path = Demo2Writes("mnuSaveFile", ".flx");
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.Click(form, "mnuOpenFile");
				// Open with no file answered leaves the grid empty.
				Assert.Equal("", grid.Cell(1, 1).Text);
				Ui.Answer = Ui.File(path);
				Ui.Click(form, "mnuOpenFile");
				Assert.Equal("Tom", grid.Cell(1, 1).Text);
				Assert.True(grid.Range(2, 1, 2, 2).MergeCells);
				// New clears both the text and the merge.
				Ui.Click(form, "mnuNewFile");
				Assert.Equal("", grid.Cell(1, 1).Text);
				Assert.False(grid.Range(2, 1, 2, 2).MergeCells);
			});
		}

		[Fact]
		public void Demo2ExportToExcelWritesAWorkbookWithTheFixedCells()
		{
			string path = Demo2Writes("mnuExportToExcel", ".xls");
			using (var file = System.IO.File.OpenRead(path))
			{
				// NPOI reads the .xls as HSSF. Rows and cells are 0-based and the export includes
				// fixed row 0 and column 0, so grid cell (1,1) is GetRow(1).GetCell(1), and the
				// merge of grid row 2, columns 1 to 2, is B3:C3.
				var sheet = new NPOI.HSSF.UserModel.HSSFWorkbook(file).GetSheetAt(0);
				Assert.Equal("Tom", sheet.GetRow(1).GetCell(1).StringCellValue);
				Assert.Equal("a,b", sheet.GetRow(1).GetCell(2).StringCellValue);
				Assert.Equal("B3:C3", sheet.GetMergedRegion(0).FormatAsString());
			}
		}

		[Fact]
		public void Demo2ExportToCSVQuotesTextsWithCommas()
		{
			string path = Demo2Writes("mnuExportToCSV", ".csv");
			// The first CSV line starts at grid cell (1,1), and "a,b" is quoted because it
			// contains a comma.
			Assert.StartsWith("Tom,\"a,b\",", System.IO.File.ReadAllLines(path)[0]);
		}

		[Fact]
		public void Demo2ExportToHTMLWritesATableWithTheMerge()
		{
			// Read back the way a browser sees it: the document as headless Chromium parsed it.
			var chromium = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --dump-dom \"file://" + Demo2Writes("mnuExportToHTML", ".html") + "\"") { RedirectStandardOutput = true, RedirectStandardError = true, UseShellExecute = false });
			string dom = chromium.StandardOutput.ReadToEnd();
			// Chromium's parser adds tbody, and the merge must come out as colspan="2".
			Assert.Contains("<tbody><tr", dom);
			Assert.Contains(">Tom</td>", dom);
			Assert.Contains("<td colspan=\"2\"", dom);
		}

		[Fact]
		public void Demo2ExportToXMLLoadsBack()
		{
			string path = Demo2Writes("mnuExportToXML", ".xml");
			Assert.Contains("Tom", System.IO.File.ReadAllText(path));
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.Answer = Ui.File(path);
				Ui.Click(form, "mnuLoadFromXML");
				Assert.Equal("a,b", grid.Cell(1, 2).Text);
			});
		}

		[Fact]
		public void Demo2PrintsThroughPageSetupPreviewAndThePdfPrinter()
		{
			string folder = System.IO.Path.Combine(System.Environment.GetEnvironmentVariable("HOME"), "PDF");
			// One second early, so a file stamped within the same second still counts.
			var start = System.DateTime.Now.AddSeconds(-1);
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				Ui.ClickCell(grid, 1, 1);
				Ui.Type(grid, "Printed");
				object dialog = null;
				// The callback reads the private field "owner" from whatever object it is given,
				// then cancels. The assertion below requires that value to be a PageSetupDialog.
				Ui.Answer = f => { dialog = f.GetType().GetField("owner", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(f); return DialogResult.Cancel; };
				Ui.Click(form, "mnuPageSetup");
				Assert.IsType<PageSetupDialog>(dialog);
				// The preview must run to two pages.
				Assert.Equal(2, Ui.PreviewPages(form, "mnuPrintPreview").Count);
				Ui.Click(form, "mnuPrint");
				Assert.Empty(Ui.Messages);
			});
			string pdf = null;
			// Polls for up to 100 × 200 ms = 20 s for a non-empty PDF written since start.
			for (int i = 0; i < 100 && pdf == null; i++)
			{
				System.Threading.Thread.Sleep(200);
				if (System.IO.Directory.Exists(folder))
					foreach (var f in new System.IO.DirectoryInfo(folder).GetFiles("*.pdf"))
						if (f.LastWriteTime >= start && f.Length > 0) pdf = f.FullName;
			}
			Assert.NotNull(pdf);
			// pdftotext with "-" writes the extracted text to standard output.
			var text = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("pdftotext", "\"" + pdf + "\" -") { RedirectStandardOutput = true, UseShellExecute = false });
			Assert.Contains("Printed", text.StandardOutput.ReadToEnd());
		}

		[Fact]
		public void Demo2SetRowsAndColsTakeANumberAndRefuseText()
		{
			Ui.Run(() =>
			{
				Form form = Ui.Open("2");
				var grid = Ui.Get<FlexCell.Grid>(form, "grid1");
				int rows = grid.Rows;
				// Of these inputs only "30" may change Rows; the empty string, "abc" and "0" must
				// leave it as it was.
				foreach (string input in new[] { "", "abc", "0", "30" })
				{
					Ui.Answer = f => { ((frmInputBox)f).txtInput.Text = input; return DialogResult.OK; };
					Ui.Click(form, "mnuSetRows");
					Assert.Equal(input == "30" ? 30 : rows, grid.Rows);
				}
				// Exactly one message must appear across the four inputs.
				Assert.Single(Ui.Messages);
				Ui.Answer = f => { ((frmInputBox)f).txtInput.Text = "4"; return DialogResult.OK; };
				Ui.Click(form, "mnuSetCols");
				Assert.Equal(4, grid.Cols);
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
				// With rows 4 to 5 selected, two rows are inserted, so "North" moves from row 4 to
				// row 6 and row 4 is left empty.
				Ui.Click(form, "mnuInsertRow");
				Assert.Equal("North", grid.Cell(6, 1).Text);
				Assert.Equal("", grid.Cell(4, 1).Text);
				Ui.Click(form, "mnuMerge");
				Assert.True(grid.Range(4, 1, 5, 2).MergeCells);
				Ui.Click(form, "mnuUnmerge");
				Assert.False(grid.Range(4, 1, 5, 2).MergeCells);
				// Loading the XML sample replaces the document and removes the title merge.
				Ui.Click(form, "mnuXMLSample");
				Assert.Equal("Region", grid.Cell(3, 1).Text);
				Assert.False(grid.Range(1, 1, 1, 5).MergeCells);
			});
		}
	}
}
