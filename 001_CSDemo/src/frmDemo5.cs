/*
 * Builds a telephone-expenditure table and three charts (line, column and bar) that plot the same
 * cell range in a FlexCell grid, and redraws them when the table is edited. The Load handler fills
 * rows 1–4 and merges three bordered blocks below the table, each holding one chart. CellChange
 * and LeaveCell share the mblnChanged flag. An edit in the top rows sets the flag, and leaving a
 * cell re-colours the value and refreshes the grid once. The File menu opens page setup and print
 * preview, and reports any exception in a message box.
 */
using System;
using System.Drawing;

namespace CSDemo
{
	/// <summary>
	/// Summary description for frmDemo5.
	/// </summary>
	public class frmDemo5 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuQuit;
		private System.Windows.Forms.MenuItem mnuAbout;
		private FlexCell.Grid grid1;
		private System.Windows.Forms.MenuItem mnuPageSetup;
		private System.Windows.Forms.MenuItem mnuPrintPreview;
		private System.Windows.Forms.MenuItem menuItem3;

        private System.ComponentModel.Container components = null;

		/// <summary>
		/// Set by grid1_CellChange for an edit in row 4 or above, and cleared by grid1_LeaveCell
		/// once it has refreshed the grid. This way a change to the charted rows causes one
		/// repaint, not one per event.
		/// </summary>
		private bool mblnChanged;
		public frmDemo5()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null ) {
				components.Dispose();
			}
			
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
		System.Resources.ResourceManager resources = 
			new System.Resources.ResourceManager(typeof(frmDemo5)); 

			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuPageSetup = new System.Windows.Forms.MenuItem();
			this.mnuPrintPreview = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuQuit = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.grid1 = new FlexCell.Grid();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuAbout});
			// 
			// mnuFile
			// 
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                    this.mnuPageSetup,
                                    this.mnuPrintPreview,
                                    this.menuItem3,
                                    this.mnuQuit});
			this.mnuFile.Text = "&File";
			// 
			// mnuPageSetup
			// 
			this.mnuPageSetup.Index = 0;
			this.mnuPageSetup.Text = "Page Setup";
			this.mnuPageSetup.Click += new System.EventHandler(this.mnuPageSetup_Click);
			// 
			// mnuPrintPreview
			// 
			this.mnuPrintPreview.Index = 1;
			this.mnuPrintPreview.Text = "Print Preview";
			this.mnuPrintPreview.Click += new System.EventHandler(this.mnuPrintPreview_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 2;
			this.menuItem3.Text = "-";
			// 
			// mnuQuit
			// 
			this.mnuQuit.Index = 3;
			this.mnuQuit.Text = "Quit";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			// 
			// mnuAbout
			// 
			this.mnuAbout.Index = 1;
			this.mnuAbout.Text = "&About";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			// 
			// grid1
			// 
			this.grid1.CheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.CheckedImage")));
			this.grid1.DateFormat = FlexCell.Grid.DateFormatEnum.yymmdd;
			this.grid1.Location = new System.Drawing.Point(0, 0);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(240, 168);
			this.grid1.TabIndex = 0;
			this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
			this.grid1.CellChange += new FlexCell.Grid.CellChangeEventHandler(this.grid1_CellChange);
			this.grid1.LeaveCell += new FlexCell.Grid.LeaveCellEventHandler(this.grid1_LeaveCell);
			// 
			// frmDemo5
			// 
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 455);
			this.Controls.Add(this.grid1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.Name = "frmDemo5";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo5 - Chart";
			this.Resize += new System.EventHandler(this.frmDemo5_Resize);
			this.Load += new System.EventHandler(this.frmDemo5_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void mnuQuit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			string strMsg;
			strMsg = "This example program shows how to create Chart by using FlexCell. For detailed information about the Chart object please refer to the relevant topics on the Chart object in the Help document."; 
			System.Windows.Forms.MessageBox.Show(strMsg, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
		}

		private void frmDemo5_Load(object sender, System.EventArgs e)
		{
			// Turning redraw off stops the grid from repainting after each of the many cell, range
			// and chart changes below. It is turned back on and followed by an explicit Refresh at
			// the end of this method.
			grid1.AutoRedraw = false;

			grid1.ExtendLastCol = true;

			// Forty rows hold the table in rows 1–4 and the chart blocks, the last of which ends
			// at row 37.
			grid1.Rows = 40;
			grid1.Cols = 9;

			grid1.Row(1).Height = 30;

			int i; 
			for (i = 1; i <= 7; i++) { 
				grid1.Column(i).Width = 70;
			}

			grid1.Cell(1, 1).Text = "Telephone Expenditure Statistics"; 
 
			grid1.Cell(2, 1).Text = "Month"; 
			grid1.Cell(3, 1).Text = "Call Fee"; 
			grid1.Cell(4, 1).Text = "Internet Charge"; 

			grid1.Cell(2, 2).Text = "Jan"; 
			grid1.Cell(2, 3).Text = "Feb"; 
			grid1.Cell(2, 4).Text = "Mar"; 
			grid1.Cell(2, 5).Text = "Apr"; 
			grid1.Cell(2, 6).Text = "May"; 
			grid1.Cell(2, 7).Text = "Jun"; 
 
			grid1.Cell(3, 2).Text = "198"; 
			grid1.Cell(3, 3).Text = "128"; 
			grid1.Cell(3, 4).Text = "156"; 
			grid1.Cell(3, 5).Text = "156"; 
			grid1.Cell(3, 6).Text = "98"; 
			grid1.Cell(3, 7).Text = "100"; 
 
			grid1.Cell(4, 2).Text = "50"; 
			grid1.Cell(4, 3).Text = "86"; 
			grid1.Cell(4, 4).Text = "160"; 
			grid1.Cell(4, 5).Text = "136"; 
			grid1.Cell(4, 6).Text = "190"; 
			grid1.Cell(4, 7).Text = "196"; 
 
			int j;
			// Rows 6–15 across columns 1–7 become one merged, outlined cell. The chart is anchored
			// at its top-left cell (6, 1), so AddChart and Chart must use those same coordinates.
			FlexCell.Range rg = grid1.Range(6, 1, 15, 7);
			rg.Merge();
			rg.set_Borders(FlexCell.Grid.EdgeEnum.Outline, FlexCell.Grid.LineStyleEnum.Thin);

			grid1.AddChart(6, 1);
			FlexCell.Chart cht = grid1.Chart(6, 1); 
			// Only this first chart sets PlotBy to rows. The column and bar charts below keep
			// whatever the chart's default is.
			cht.PlotBy = FlexCell.Chart.PlotTypeEnum.flexPlotByRow; 

			// Set the source of plot data by specifying the coordinates of first row, 
			// first column, last row and last column 
			cht.SetDataSource(2, 1, 4, 7); 
	
			// Specify chart type 
			cht.ChartType = FlexCell.Chart.ChartTypeEnum.Line; 
			// Data labels are turned on for the line and bar charts but not for the column chart.
			cht.DisplayDataLabels = true; 
			cht.ScaleFont = false;
 
			// The second block, rows 17–26, holds a column chart over the same source range 2,1 to
			// 4,7.
			rg = grid1.Range(17, 1, 26, 7);
			rg.Merge();
			rg.set_Borders(FlexCell.Grid.EdgeEnum.Outline, FlexCell.Grid.LineStyleEnum.Thin);

			grid1.AddChart(17, 1);
			cht = grid1.Chart(17, 1); 
			// Set the source of plot data by specifying the coordinates of first row, 
			// first column, last row and last column 
			cht.SetDataSource(2, 1, 4, 7); 
	
			// Specify chart type 
			cht.ChartType = FlexCell.Chart.ChartTypeEnum.Column; 

			cht.ScaleFont = false;
		
			// The third block, rows 28–37, holds a bar chart over the same data.
			rg = grid1.Range(28, 1, 37, 7);
			rg.Merge();
			rg.set_Borders(FlexCell.Grid.EdgeEnum.Outline, FlexCell.Grid.LineStyleEnum.Thin);

			grid1.AddChart(28, 1);
			cht = grid1.Chart(28, 1); 

			// Set the source of plot data by specifying the coordinates of first row, 
			// first column, last row and last column 
			cht.SetDataSource(2, 1, 4, 7); 
	
			// Specify chart type 
			cht.ChartType = FlexCell.Chart.ChartTypeEnum.Bar; 
			cht.DisplayDataLabels = true; 
			cht.ScaleFont = false;

			// The title stays in cell (1, 1), and merging row 1 across columns 1–7 lets it span
			// the whole table.
			grid1.Cell(1, 1).FontSize = 11; 
			grid1.Range(1, 1, 1, 7).Merge();

			// Month headings and the title are centred, the row labels in column 1 are centred,
			// and the amounts are right-aligned.
			grid1.Range(1, 1, 2, 7).Alignment = FlexCell.Grid.AlignmentEnum.Center; 
			grid1.Range(3, 1, 4, 1).Alignment = FlexCell.Grid.AlignmentEnum.Center; 
			grid1.Range(3, 2, 4, 7).Alignment = FlexCell.Grid.AlignmentEnum.RightGeneral; 
			grid1.Range(2, 1, 2, 7).BackColor = Color.Yellow; 

			rg = grid1.Range(1, 1, 4, 7);
			rg.set_Borders(FlexCell.Grid.EdgeEnum.Outline | FlexCell.Grid.EdgeEnum.Inside, FlexCell.Grid.LineStyleEnum.Thin);

			// This is the initial colouring of the amounts in rows 3–4, columns 2–7. For example,
			// 198 and 156 turn blue while 128 and 98 keep the default colour. grid1_LeaveCell
			// repeats the same test after each edit.
			for (i = 3; i <= 4; i++) {
				for (j = 2; j <= 7; j++) {						
					if (grid1.Cell(i, j).IntegerValue >= 150) {
						grid1.Cell(i, j).ForeColor = Color.Blue;
					}
				}
			}

			grid1.PageSetup.CenterHorizontally = true;
			// Printing stops at row 37, the last row of the bar chart, and at column 7. The extra
			// rows and column 8 are left off the page.
			grid1.PageSetup.PrintRows = 37;
			grid1.PageSetup.PrintColumns = 7;
 
			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		private void frmDemo5_Resize(object sender, System.EventArgs e)
		{
			// Keeps the grid filling the whole client area.
			grid1.Size = this.ClientSize;	
		}

		private void grid1_LeaveCell(object Sender, FlexCell.Grid.LeaveCellEventArgs e)
		{
			// Only the numeric block is re-coloured, and black is set explicitly so a value edited
			// below the threshold loses its blue. For example, changing (3, 3) from 128 to 150
			// turns it blue, and changing it back to 149 turns it black.
			if (e.Row >= 3 && e.Row <= 4 && e.Col >= 2 && e.Col <= 7) {
				if (grid1.Cell(e.Row, e.Col).IntegerValue >= 150) {
					grid1.Cell(e.Row, e.Col).ForeColor = Color.Blue;
				} else {
					grid1.Cell(e.Row, e.Col).ForeColor = Color.Black;
				}
			}
			// The row tested is the row being left. An edit that set the flag is therefore
			// refreshed when the user leaves a cell in row 4 or above.
			if (mblnChanged && e.Row <= 4) {
				mblnChanged = false;
				grid1.Refresh();
			}
		}

		private void grid1_CellChange(object Sender, FlexCell.Grid.CellChangeEventArgs e)
		{
			// Any edit in rows 0–4 counts, including the title and month rows that the charts
			// read.
			if (e.Row <= 4) {
				mblnChanged = true;
			}
		}

		private void mnuPageSetup_Click(object sender, System.EventArgs e)
		{
			// An exception from the dialog is shown as a Stop message instead of escaping the menu
			// handler.
			try {
				grid1.ShowPageSetupDialog(); 
			} catch (System.Exception exc) {
				System.Windows.Forms.MessageBox.Show(exc.Message, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
			}
		}

		private void mnuPrintPreview_Click(object sender, System.EventArgs e)
		{
			try {
				// Preview failures are reported in the same way as page setup failures.
				grid1.PrintPreview(); 
			} catch (System.Exception exc) {
				System.Windows.Forms.MessageBox.Show(exc.Message, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
			}
		}
	}
}
