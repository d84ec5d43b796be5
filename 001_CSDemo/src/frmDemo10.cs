/*
 * Loads the products table from Products.mdb, found in the application's startup folder, into a
 * DataSet through an OleDb adapter and binds the grid to it. SetDataBinding sets the masks, the
 * combo box and check box columns, and the category list. LeaveRow keeps the user on a row until
 * columns 2 to 4 have values, and MaskError explains rejected input in the two masked columns.
 * Save commits the pending edit, writes the changes through commands built from the adapter's
 * SELECT, and then disposes the adapter and DataSet. It rebuilds them by calling SetDataBinding
 * again and restores the scroll position and active cell.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using FlexCell;

using System.Data;
using System.Data.OleDb;


namespace CSDemo
{
	public class frmDemo10 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuQuit;
		private System.Windows.Forms.MenuItem mnuAbout;
		private FlexCell.Grid grid1;
		private System.Windows.Forms.MenuItem mnuSave;
		/// <summary>
		/// Null until GetDataSet runs; both it and myDataSet are replaced on every rebind, and
		/// mnuSave_Click uses them to write changes back.
		/// </summary>
		private OleDbDataAdapter myDataAdapter = null;
		private DataSet myDataSet = null;

		private System.ComponentModel.Container components = null;

		public frmDemo10()
		{
			// Required for Windows Form Designer support
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmDemo10));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuQuit = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.grid1 = new FlexCell.Grid();
			this.mnuSave = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuAbout});
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuSave,
																					this.mnuQuit});
			this.mnuFile.Text = "&File";
			this.mnuQuit.Index = 1;
			this.mnuQuit.Text = "&Quit";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			this.mnuAbout.Index = 1;
			this.mnuAbout.Text = "&About";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			this.grid1.CheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.CheckedImage")));
			this.grid1.DateFormat = FlexCell.Grid.DateFormatEnum.MMDDYYYY;
			this.grid1.LastErrorMessage = null;
			this.grid1.Location = new System.Drawing.Point(0, 0);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(232, 160);
			this.grid1.TabIndex = 0;
			this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
			this.grid1.MaskError += new FlexCell.Grid.MaskErrorEventHandler(this.grid1_MaskError);
			this.grid1.LeaveRow += new FlexCell.Grid.LeaveRowEventHandler(this.grid1_LeaveRow);
			this.mnuSave.Index = 0;
			this.mnuSave.Text = "&Save";
			this.mnuSave.Click += new System.EventHandler(this.mnuSave_Click);
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 435);
			this.Controls.Add(this.grid1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.Name = "frmDemo10";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo10 - DataSource";
			this.Resize += new System.EventHandler(this.frmDemo10_Resize);
			this.Load += new System.EventHandler(this.frmDemo10_Load);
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
			s = "This example program demonstrates how to bind FlexCell Grid Control to Database.";
			MessageBox.Show(s, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}

		private void frmDemo10_Load(object sender, System.EventArgs e)
		{
			// Redraw stays off while the data is bound and the columns are set up, then the grid
			// is painted once.
			grid1.AutoRedraw = false;
			SetDataBinding();
			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		private void frmDemo10_Resize(object sender, System.EventArgs e)
		{
			grid1.Size = ClientSize;
		}

		private void grid1_LeaveRow(object Sender, FlexCell.Grid.LeaveRowEventArgs e)
		{
			// Row 0 is the header and the last row is exempt, so leaving either one never triggers
			// the checks.
			if (e.Row == 0 || e.Row == grid1.Rows - 1)
			{
				return;
			}
			
			// Columns are checked in the order 2, 3, 4. The first empty one sets Cancel so the row
			// is not left, shows one message and stops there.
			if (grid1.Cell(e.Row, 2).Text == "")
			{
				e.Cancel = true;
				MessageBox.Show("Field ProductName must not be null.", "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if (grid1.Cell(e.Row, 3).Text == "")
			{
				e.Cancel = true;
				MessageBox.Show("Field Category must not be null.", "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if (grid1.Cell(e.Row, 4).Text == "")
			{
				e.Cancel = true;
				MessageBox.Show("Field UnitPrice must not be null.", "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}

		}

		private void grid1_MaskError(object Sender, FlexCell.Grid.MaskErrorEventArgs e)
		{
			// Only columns 1 and 4 get masks in SetDataBinding, so only those two columns have
			// messages here.
			if (e.Col == 1)
			{
				MessageBox.Show("Field ProductID is limited to number only.", "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
			}
			else if (e.Col == 4)
			{
				MessageBox.Show("Field UnitPrice is limited to number only.", "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
			}
		}

		private void mnuSave_Click(object sender, System.EventArgs e)
		{
			int topRow;
			int activeRow;
			int activeCol;
			// Commits the cell edit in progress to the DataSet, so that Update below sees it.
			grid1.ListManager.EndCurrentEdit();

			// The builder derives the delete, update and insert commands from the adapter's
			// "SELECT * FROM products". It can only build update and delete commands when the
			// table has a primary key or unique column.
			System.Data.OleDb.OleDbCommandBuilder myCmdBuilder = new OleDbCommandBuilder(myDataAdapter);
			myDataAdapter.DeleteCommand = myCmdBuilder.GetDeleteCommand();
			myDataAdapter.UpdateCommand = myCmdBuilder.GetUpdateCommand();
			myDataAdapter.InsertCommand = myCmdBuilder.GetInsertCommand();

			try
			{
				// On failure the builder is disposed and the method returns, leaving the DataSet
				// and grid unchanged so that the user can correct the data and save again.
				myDataAdapter.Update(myDataSet.Tables["products"]);
			}
			catch (System.Exception error)
			{
				myCmdBuilder.Dispose();
				MessageBox.Show(error.Message, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}

			// Dispose unnecessary objects
			myCmdBuilder.Dispose();
			// Safe to release here because SetDataBinding calls GetDataSet, which creates a new
			// DataSet and adapter.
			myDataSet.Dispose();
			myDataAdapter.Dispose();

			// The scroll row and active cell are captured before rebinding and restored
			// afterwards. TopRow is set after SetFocus so that the saved scroll position overrides
			// any scrolling caused by moving focus.
			topRow = grid1.TopRow;
			activeRow = grid1.ActiveCell.Row;
			activeCol = grid1.ActiveCell.Col;
			grid1.AutoRedraw = false;
			SetDataBinding();
			grid1.Cell(activeRow, activeCol).SetFocus();
			grid1.TopRow = topRow;
			grid1.AutoRedraw = true;
			grid1.Refresh();

			MessageBox.Show("OK", "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}

      
		/// <summary>
		/// Fills a table named "products", which mnuSave_Click later passes to Update. The adapter
		/// keeps its connection after Close, and Update reopens that connection when it needs it.
		/// </summary>
		private void GetDataSet()
		{
			// Bind to Database file.
			System.Data.OleDb.OleDbConnection myConnection = new OleDbConnection();
			myConnection.ConnectionString = "Provider = Microsoft.Jet.OLEDB.4.0; Data Source = " + Application.StartupPath + "\\Products.mdb";
			myConnection.Open();
			myDataSet = new DataSet();
			myDataAdapter = new OleDbDataAdapter("SELECT * FROM products", myConnection);
			myDataAdapter.Fill(myDataSet, "products");

			myConnection.Close();
		}

		/// <summary>
		/// Called from Load and again after each save. It fetches fresh data first, then reapplies
		/// every column setting to the newly bound grid.
		/// </summary>
		private void SetDataBinding()
		{
			GetDataSet();


			grid1.AllowUserSort = true;
			grid1.DisplayFocusRect = false;
			grid1.BoldFixedCell = false;
			grid1.ExtendLastCol = true;
			grid1.DisplayRowNumber = true;

			// Set Data source
			grid1.SetDataBinding(myDataSet, "products");

			// Set column width
			grid1.Column(0).Width = 30;
			// Column 0 holds row numbers, because DisplayRowNumber is on. The messages elsewhere
			// name columns 1 to 4 as ProductID, ProductName, Category and UnitPrice.
			grid1.Column(1).Width = 80;
			grid1.Column(2).Width = 200;
			grid1.Column(3).Width = 120;
			grid1.Column(4).Width = 80;
			grid1.Column(5).Width = 80;

			// Set column mask
			grid1.Column(1).Mask = Grid.MaskEnum.Number;

			// Structure Column(3) as ComboBox cell
			grid1.Column(3).CellType = Grid.CellTypeEnum.ComboBox;

			// Structure Column(4) as currency cell
			grid1.Column(4).Mask = Grid.MaskEnum.Numeric;
			// Gives the Numeric mask on the UnitPrice column two decimal places.
			grid1.Column(4).DecimalLength = 2;
			grid1.Column(4).Alignment = Grid.AlignmentEnum.RightCenter;

			// Structure Column(5) as checkbox cell
			grid1.Column(5).CellType = Grid.CellTypeEnum.CheckBox;

			// Set Head Text alignment
			grid1.Cell(0, 4).Alignment = Grid.AlignmentEnum.LeftCenter;

			// Set the items in combobox
			grid1.ComboBox(3).Locked = true;
			grid1.ComboBox(3).AutoComplete = true;
			ListBox.ObjectCollection items = grid1.ComboBox(3).Items;
			items.Add("Beverages");
			items.Add("Condiments");
			items.Add("Confections");
			items.Add("Dairy Products");
			items.Add("Grains/Cereals");
			items.Add("Meat/Poultry");
			items.Add("Produce");
			items.Add("Seafood");
		}
	}
}
