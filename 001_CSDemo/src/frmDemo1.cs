/*
 * Shows a grid whose columns 1 to 6 each use a different cell type: text box, combo box, check
 * box, calendar, button and hyperlink. The Load handler sets the column count, colours, header
 * labels, cell types and widths, and fills the combo list. Add Data clears the grid and fills
 * 5,000 rows with redraw suspended, then repaints once. Clicking a button cell opens a file dialog
 * and writes the chosen path into the active cell. Resize keeps the grid filling the client area.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using FlexCell;


namespace CSDemo
{
	public class frmDemo1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuQuit;
		private System.Windows.Forms.MenuItem mnuAbout;
		private FlexCell.Grid grid1;
		private System.Windows.Forms.MenuItem mnuAddData;
		/// <summary>
		/// Owned by components, as the designer builds it with this.components; Load hands it to
		/// the column 2 combo box, and the number passed with each combo item picks an image from
		/// this list by position.
		/// </summary>
		internal System.Windows.Forms.ImageList imageList1;
		private System.ComponentModel.IContainer components;


		public frmDemo1()
		{
			// Required for Windows Form Designer support
			InitializeComponent();
		}

		/// <summary>
		/// Disposing components also releases imageList1, since the designer registered the list
		/// with that container.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmDemo1));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuAddData = new System.Windows.Forms.MenuItem();
			this.mnuQuit = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.grid1 = new FlexCell.Grid();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuAbout});
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuAddData,
																					this.mnuQuit});
			this.mnuFile.Text = "&File";
			this.mnuAddData.Index = 0;
			this.mnuAddData.Text = "&Add Data";
			this.mnuAddData.Click += new System.EventHandler(this.mnuAddData_Click);
			this.mnuQuit.Index = 1;
			this.mnuQuit.Text = "&Quit";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			this.mnuAbout.Index = 1;
			this.mnuAbout.Text = "&About";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			this.grid1.CheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.CheckedImage")));
			this.grid1.DateFormat = FlexCell.Grid.DateFormatEnum.MMDDYYYY;
			this.grid1.Location = new System.Drawing.Point(0, 0);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(232, 160);
			this.grid1.TabIndex = 0;
			this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
			this.grid1.ButtonClick += new FlexCell.Grid.ButtonClickEventHandler(this.grid1_ButtonClick);
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Magenta;
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 435);
			this.Controls.Add(this.grid1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.Name = "frmDemo1";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo1 - Cell Types";
			this.Resize += new System.EventHandler(this.frmDemo1_Resize);
			this.Load += new System.EventHandler(this.frmDemo1_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void mnuQuit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			string s;
			s = "This example program demonstrates the different cell types for columns. These are of great use in creating a smart and appropriate data input interface and in adding data quickly. Click ADD DATA for a vivid demonstration.";
			MessageBox.Show(s, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}


		/// <summary>
		/// Runs after InitializeComponent, so the grid settings here replace the designer's values.
		/// Seven columns gives the hidden column 0 plus the six typed columns.
		/// </summary>
		private void frmDemo1_Load(object sender, System.EventArgs e)
		{
			grid1.Cols = 7;
			grid1.DisplayFocusRect = false;
			grid1.ExtendLastCol = true;
			grid1.FixedRowColStyle = FlexCell.Grid.FixedRowColStyleEnum.ThreeD;

			grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8);
			grid1.BorderStyle = Grid.BorderStyleEnum.FixedSingle;
			// Replaces the designer's checked image with the embedded Checked.bmp resource and
			// clears the unchecked image.
			grid1.CheckedImage = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("CSDemo.Images.Checked.bmp"));
			grid1.UncheckedImage = null;
			// Year-month-day order matches the "2004-12-25" text that mnuAddData_Click writes into
			// the Calendar column.
			grid1.DateFormat = FlexCell.Grid.DateFormatEnum.YYYYMMDD; 
			grid1.BackColorFixed = Color.FromArgb(90, 158, 214);
			grid1.BackColorFixedSel = Color.FromArgb(110, 180, 230);
			grid1.BackColorBkg = Color.FromArgb(90, 158, 214);
			grid1.BackColor1 = Color.FromArgb(231,235,247);
			grid1.BackColor2 = Color.FromArgb(239,243,255);
			grid1.CellBorderColorFixed = Color.Black;
			grid1.GridColor = Color.FromArgb(148, 190, 231);

			// Row 0 is the fixed header row, so its text labels each typed column.
			grid1.Cell(0, 1).Text = "TextBox";
			grid1.Cell(0, 2).Text = "ComboBox";
			grid1.Cell(0, 3).Text = "CheckBox";
			grid1.Cell(0, 4).Text = "Calendar";
			grid1.Cell(0, 5).Text = "Button";
			grid1.Cell(0, 6).Text = "HyperLink";

			grid1.Column(1).CellType = FlexCell.Grid.CellTypeEnum.TextBox;
			grid1.Column(2).CellType = FlexCell.Grid.CellTypeEnum.ComboBox;
			grid1.Column(3).CellType = FlexCell.Grid.CellTypeEnum.CheckBox;
			grid1.Column(4).CellType = FlexCell.Grid.CellTypeEnum.Calendar;
			grid1.Column(5).CellType = FlexCell.Grid.CellTypeEnum.Button;
			grid1.Column(6).CellType = FlexCell.Grid.CellTypeEnum.HyperLink;

			grid1.Column(1).Width = 100;
			grid1.Column(2).Width = 90;
			grid1.Column(3).Width = 70;
			grid1.Column(4).Width = 90;
			grid1.Column(5).Width = 100;
			grid1.Column(6).Width = 160;
			// Column 0 is hidden, so the visible grid starts at the TextBox column.
			grid1.Column(0).Visible = false;

			// Add image list into the ComboBox and Set DropDown Style.
			FlexCell.ComboBox comboBox = grid1.ComboBox(2);
			comboBox.Images = imageList1;
			comboBox.Items.Add(new FlexCell.ImageComboBoxItem("Wheel", 0));
			comboBox.Items.Add(new FlexCell.ImageComboBoxItem("Key", 1));
			comboBox.Items.Add(new FlexCell.ImageComboBoxItem("Face", 2));
			comboBox.Items.Add(new FlexCell.ImageComboBoxItem("People", 3));
			comboBox.Items.Add(new FlexCell.ImageComboBoxItem("Picture", 4));
			comboBox.Items.Add(new FlexCell.ImageComboBoxItem("Note", 5));
		}

		private void frmDemo1_Resize(object sender, System.EventArgs e)
		{
			// The grid sits at (0, 0), so giving it the client size makes it fill the form
			// exactly.
			grid1.Size = ClientSize;
		}

		private void mnuAddData_Click(object sender, System.EventArgs e)
		{	
			// Shrinking to the header row first drops any rows from an earlier click, so repeated
			// clicks rebuild rather than append.
			grid1.Rows = 1;
			// Redraw stays off for the 30,000 cell writes (5,000 rows × 6 columns), so the grid
			// repaints once at the end rather than during the loop.
			grid1.AutoRedraw = false;
			grid1.Refresh();
			// 5001 rows means header row 0 plus data rows 1 to 5000, which matches the loop
			// bounds.
			grid1.Rows = 5001;
			for (int i = 1; i < 5001; i++)
			{
				grid1.Cell(i, 1).Text = "Row " + i;
				// "Wheel" is one of the items added to the column 2 combo box in Load.
				grid1.Cell(i, 2).Text = "Wheel" ;
				grid1.Cell(i, 3).Text = "1";
				grid1.Cell(i, 4).Text = "2004-12-25";
				grid1.Cell(i, 5).Text = "C:\\Readme.txt";
				grid1.Cell(i, 6).Text = "http://www.sample.example/cn";
			}
			// Turning redraw back on and refreshing paints all of the new rows in a single pass.
			grid1.AutoRedraw = true;
			grid1.Refresh();

			MessageBox.Show("OK.", "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}

		/// <summary>
		/// Only column 5 has the Button cell type, so this handler writes into that column. If the
		/// dialog is cancelled, the cell keeps its old text.
		/// </summary>
		private void grid1_ButtonClick(object Sender, FlexCell.Grid.ButtonClickEventArgs e)
		{
			// Set Open File dialog when clicks the button.
			System.Windows.Forms.OpenFileDialog fd = new OpenFileDialog();
			fd.Title = "Open File";
			fd.Filter = "All Files(*.*)|*.*";
			if (fd.ShowDialog() == DialogResult.OK)
			{
				// set the value of file name into cell.
				grid1.ActiveCell.Text = fd.FileName;
			}
			fd.Dispose();
		}
	}
}
