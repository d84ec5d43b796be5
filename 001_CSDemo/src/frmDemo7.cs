/*
 * Shows a sortable order table in a FlexCell grid, with two merged header rows and a Total column
 * that is never stored. The Load handler sets up sorting, masks and locks, and fills rows 2–9 with
 * names, companies, unit prices and quantities. GetCellText supplies the Total text for column 5
 * each time the grid asks for it, by multiplying price by quantity. CellChange repaints that Total
 * cell when a price or quantity is edited, so the new product appears at once.
 */
using System;

namespace CSDemo
{
	/// <summary>
	/// Summary description for frmDemo7.
	/// </summary>
	public class frmDemo7 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuQuit;
		private System.Windows.Forms.MenuItem mnuAbout;
		private FlexCell.Grid grid1;

        private System.ComponentModel.Container components = null;

		public frmDemo7()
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
			new System.Resources.ResourceManager(typeof(frmDemo7)); 

			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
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
																					this.mnuQuit});
			this.mnuFile.Text = "&File";
			// 
			// mnuQuit
			// 
			this.mnuQuit.Index = 0;
			this.mnuQuit.Text = "&Quit";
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
			this.grid1.Size = new System.Drawing.Size(232, 160);
			this.grid1.TabIndex = 0;
			this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
			this.grid1.GetCellText += new FlexCell.Grid.GetCellTextEventHandler(this.grid1_GetCellText);
			this.grid1.CellChange += new FlexCell.Grid.CellChangeEventHandler(this.grid1_CellChange);
			// 
			// frmDemo7
			// 
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 435);
			this.Controls.Add(this.grid1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.Name = "frmDemo7";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo7 - Sort";
			this.Resize += new System.EventHandler(this.frmDemo7_Resize);
			this.Load += new System.EventHandler(this.frmDemo7_Load);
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
			strMsg = "This example demonstrates the use the Sort method and its associated properties.\nDoubleclick the little triangle in the column heading and see the sort sequence reverse."; 
			System.Windows.Forms.MessageBox.Show(strMsg, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
		}

		private void frmDemo7_Load(object sender, System.EventArgs e)
		{
			grid1.AutoRedraw = false; 
			// User sorting is enabled here. Each column's UserSortIndicator below decides what
			// click starts a sort.
			grid1.AllowUserResizing = false;
			grid1.AllowUserSort = true; 
			grid1.DisplayFocusRect = false;
			grid1.ExtendLastCol = true; 
			grid1.SelectionMode = FlexCell.Grid.SelectionModeEnum.ByRow; 
			grid1.FixedRowColStyle = FlexCell.Grid.FixedRowColStyleEnum.XP;
			grid1.Cols = 6; 
			// Rows 0 and 1 are both fixed headers. Columns 0–2 merge down through both rows, and
			// row 0 columns 3–5 merge into the "Order" group above Unit Price, Quantity and Total.
			grid1.FixedRows = 2;
			grid1.Range(0, 0, 1, 0).Merge();
			grid1.Range(0, 1, 1, 1).Merge();
			grid1.Range(0, 2, 1, 2).Merge(); 
			grid1.Range(0, 3, 0, 5).Merge(); 
			grid1.Range(0, 1, 1, 5).Alignment = FlexCell.Grid.AlignmentEnum.Center; 

			// Columns 1–4 sort only when the triangle is clicked. The Total column sorts on any
			// click of its heading.
			grid1.Column(1).UserSortIndicator = FlexCell.Grid.SortIndicatorEnum.flexSortOnTriangleClick;
			grid1.Column(2).UserSortIndicator = FlexCell.Grid.SortIndicatorEnum.flexSortOnTriangleClick;
			grid1.Column(3).UserSortIndicator = FlexCell.Grid.SortIndicatorEnum.flexSortOnTriangleClick;
			grid1.Column(4).UserSortIndicator = FlexCell.Grid.SortIndicatorEnum.flexSortOnTriangleClick;
			grid1.Column(5).UserSortIndicator = FlexCell.Grid.SortIndicatorEnum.flexSortOnAnyClick;
			
			grid1.Column(0).Width = 18; 
			grid1.Column(1).Width = 190; 
			grid1.Column(2).Width = 160; 
			grid1.Column(3).Width = 80; 
			grid1.Column(4).Width = 80; 
			grid1.Column(5).Width = 70; 
			grid1.Column(3).Alignment = FlexCell.Grid.AlignmentEnum.RightGeneral; 
			grid1.Column(4).Alignment = FlexCell.Grid.AlignmentEnum.RightGeneral; 
			grid1.Column(5).Alignment = FlexCell.Grid.AlignmentEnum.RightGeneral; 
			// All three number columns take decimal input. Unit price and total show two decimals,
			// while quantity has no DecimalLength set.
			grid1.Column(3).Mask = FlexCell.Grid.MaskEnum.MaskDecimal; 
			grid1.Column(4).Mask = FlexCell.Grid.MaskEnum.MaskDecimal; 
			grid1.Column(5).Mask = FlexCell.Grid.MaskEnum.MaskDecimal; 
			grid1.Column(3).DecimalLength = 2; 
			grid1.Column(5).DecimalLength = 2; 
			// Name, company and Total cannot be edited. Total's shown text comes from
			// grid1_GetCellText, not from the cell itself.
			grid1.Column(1).Locked = true;
			grid1.Column(2).Locked = true;
			grid1.Column(5).Locked = true;
			grid1.Cell(0, 1).Text = "Component Name"; 
			grid1.Cell(0, 2).Text = "Company"; 
			grid1.Cell(0, 3).Text = "Order"; 
			grid1.Cell(1, 3).Text = "Unit Price"; 
			grid1.Cell(1, 4).Text = "Quantity"; 
			grid1.Cell(1, 5).Text = "Total"; 
			// Data rows 2–9 store only price and quantity. Column 5 is left empty and filled in at
			// display time.
			grid1.Cell(2, 1).Text = "FlexCell Grid Control for .NET"; 
			grid1.Cell(2, 2).Text = "FlexCell Technologies"; 
			grid1.Cell(2, 3).Text = "159"; 
			grid1.Cell(2, 4).Text = "9"; 
			grid1.Cell(3, 1).Text = "Spread V6.0"; 
			grid1.Cell(3, 2).Text = "FarPoint Technologies"; 
			grid1.Cell(3, 3).Text = "592"; 
			grid1.Cell(3, 4).Text = "5"; 
			grid1.Cell(4, 1).Text = "VSFlexGrid Pro V8.0 Q4 2003"; 
			grid1.Cell(4, 2).Text = "ComponentOne"; 
			grid1.Cell(4, 3).Text = "389"; 
			grid1.Cell(4, 4).Text = "10"; 
			grid1.Cell(5, 1).Text = "itGrid" ;
			grid1.Cell(5, 2).Text = "it-partners.com" ;
			grid1.Cell(5, 3).Text = "579" ;
			grid1.Cell(5, 4).Text = "3" ;
			grid1.Cell(6, 1).Text = "Janus GridEX";
			grid1.Cell(6, 2).Text = "Janus Systems";
			grid1.Cell(6, 3).Text = "320";
			grid1.Cell(6, 4).Text = "8";
			grid1.Cell(7, 1).Text = "#Grid V2.0";
			grid1.Cell(7, 2).Text = "Data Dynamics";
			grid1.Cell(7, 3).Text = "291";
			grid1.Cell(7, 4).Text = "1";
			grid1.Cell(8, 1).Text = "ExpressQuantumGrid Suite V4.5.1"; 
			grid1.Cell(8, 2).Text = "Developer Express"; 
			grid1.Cell(8, 3).Text = "341"; 
			grid1.Cell(8, 4).Text = "3"; 
			grid1.Cell(9, 1).Text = "True DBGrid Pro"; 
			grid1.Cell(9, 2).Text = "ComponentOne"; 
			grid1.Cell(9, 3).Text = "389";
			grid1.Cell(9, 4).Text = "1";
			grid1.AutoRedraw = true;
			grid1.Refresh();

		}

		private void frmDemo7_Resize(object sender, System.EventArgs e)
		{
			grid1.Size = this.ClientSize;
		}

		private void grid1_CellChange(object Sender, FlexCell.Grid.CellChangeEventArgs e)
		{
			if (e.Row >= 2 && e.Row <= 9) {
				if (e.Col == 3 || e.Col == 4) {
					// Repainting the Total cell of the edited row makes the grid ask
					// grid1_GetCellText again. For example, changing (2, 4) from 9 to 10 makes (2,
					// 5) show 159 × 10.
					grid1.Cell(e.Row, 5).Refresh();
				}
			}
		}

		private void grid1_GetCellText(object Sender, FlexCell.Grid.GetCellTextEventArgs e)
		{
			// Only rows 2–9 of column 5 are computed, so any row beyond 9 would show no total. Row
			// 2 gives 159 × 9 = 1431. Setting Changed tells the grid to use e.Text. Because the
			// value is computed from the row at display time, totals stay matched to their rows
			// after a sort.
			if (e.Row >= 2 && e.Row <= 9 && e.Col == 5) {
				e.Text = Convert.ToString(grid1.Cell(e.Row, 3).SingleValue * grid1.Cell(e.Row, 4).LongValue);
				e.Changed = true;
			}
		}
	}
}
