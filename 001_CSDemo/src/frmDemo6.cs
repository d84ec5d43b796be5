/*
 * Lays out a read-only FlexCell document that mixes pictures and text. The document has a merged
 * title, a large image beside a wrapped paragraph, and a table that lists image-related members
 * with a small icon for each. Three bitmaps are loaded from embedded resources into the grid's
 * Images collection under string keys, and cells then show them by key through SetImage. The Load
 * handler does all the building with redraw suspended. After that, resizing and print preview are
 * the only behaviour.
 */
using System;
using System.Drawing;

namespace CSDemo
{
	/// <summary>
	/// Summary description for frmDemo6.
	/// </summary>
	public class frmDemo6 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuQuit;
		private System.Windows.Forms.MenuItem mnuAbout;
		private FlexCell.Grid grid1;
		private System.Windows.Forms.MenuItem mnuPrintPreview;

        private System.ComponentModel.Container components = null;

		public frmDemo6()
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
			new System.Resources.ResourceManager(typeof(frmDemo6)); 

			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuPrintPreview = new System.Windows.Forms.MenuItem();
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
																					this.mnuPrintPreview,
																					this.mnuQuit});
			this.mnuFile.Text = "&File";
			// 
			// mnuPrintPreview
			// 
			this.mnuPrintPreview.Index = 0;
			this.mnuPrintPreview.Text = "&Print Preview";
			this.mnuPrintPreview.Click += new System.EventHandler(this.mnuPrintPreview_Click);
			// 
			// mnuQuit
			// 
			this.mnuQuit.Index = 1;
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
			// 
			// frmDemo6
			// 
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 435);
			this.Controls.Add(this.grid1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.Name = "frmDemo6";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo6 - Image Object & Images Collection";
			this.Resize += new System.EventHandler(this.frmDemo6_Resize);
			this.Load += new System.EventHandler(this.frmDemo6_Load);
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
			strMsg = "This example program demonstrates how to create a grid document with picture and text."; 
			System.Windows.Forms.MessageBox.Show(strMsg, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
		}

		private void frmDemo6_Load(object sender, System.EventArgs e)
		{
			// Redraw stays off while the content is built and is restored with Refresh at the end
			// of Load.
			grid1.AutoRedraw = false; 
			grid1.Cols = 4;
			// No focus rectangle is drawn on read-only cells, and the grid lines are drawn in
			// white. The only visible lines are the borders set explicitly near the end of Load.
			grid1.ReadonlyFocusRect = FlexCell.Grid.FocusRectEnum.None; 
			grid1.DisplayRowNumber = true;
			grid1.GridColor = Color.White;
			grid1.PageSetup.CenterHorizontally = true;
			grid1.PageSetup.LeftMargin = 1;
			grid1.PageSetup.RightMargin = 1;
			// Column 2 is narrow at 18 so it fits the small icons in the table rows. Column 3 is
			// wide for the paragraph and member names.
			grid1.Row(1).Height = 40;
			grid1.Column(1).Width = 150; 
			grid1.Column(2).Width = 18; 
			grid1.Column(3).Width = 400; 
			// Only the three used columns get headings in the fixed row 0.
			grid1.Cell(0, 1).Text = "A";
			grid1.Cell(0, 2).Text = "B";
			grid1.Cell(0, 3).Text = "C";
			FlexCell.Cell c = grid1.Cell(1, 1);
			c.Text = "Image object & Images collection";
			c.Alignment = FlexCell.Grid.AlignmentEnum.Center;
			// The text and font are set on cell (1, 1) before merging, because the merged range
			// shows its top-left cell.
			c.Font = new Font("Tahoma", 16);
			grid1.Range(1, 1, 1, 3).Merge();

			Bitmap bmp;
			// GetManifestResourceStream looks up the embedded resource by name and returns null
			// when no resource has that name. Each key passed to Images.Add ("sample", "property",
			// "method") must match the keys used by the SetImage calls below.
			bmp = new System.Drawing.Bitmap(this.GetType().Assembly.GetManifestResourceStream("CSDemo.Images.sample.gif"));
			grid1.Images.Add(bmp, "sample");

			bmp = new System.Drawing.Bitmap(this.GetType().Assembly.GetManifestResourceStream("CSDemo.Images.property.gif"));
			grid1.Images.Add(bmp, "property");

			bmp = new System.Drawing.Bitmap(this.GetType().Assembly.GetManifestResourceStream("CSDemo.Images.method.gif"));
			grid1.Images.Add(bmp, "method");
			bmp.Dispose();
			bmp = null ;
			// The picture goes in (3, 1), and merging rows 3–10 across columns 1–2 gives it the
			// whole block to draw in.
			grid1.Cell(3, 1).SetImage("sample");
			grid1.Range(3, 1, 10, 2).Merge();
			c = grid1.Cell(3, 3);
			
			// Wrapping with left-top alignment lets the long paragraph flow down the merged block
			// in rows 3–10 of column 3. The leading newline leaves a blank line at the top.
			c.WrapText = true;
			c.Alignment = FlexCell.Grid.AlignmentEnum.LeftTop;			
			c.Text = "\nThe alignment of the image in a cell can be changed by setting Alignment Property of the cell. If the horizontal alignment type of the cell is General, the image will zoom automatically according to the cell width to fill up the cell horizontally. If the vertical alignment type of the cell is General, the image will zoom automatically according to the cell height to fill up the cell vertically.";
			grid1.Range(3, 3, 10, 3).Merge();

			// A bold heading is merged across columns 1–3 to introduce the table.
			c = grid1.Cell(12, 1);
			c.FontBold = true;
			c.Text = "Related programming interfaces";
			grid1.Range(12, 1, 12, 3).Merge();
		
			grid1.Cell(13, 1).Text = "Object";
			grid1.Cell(13, 2).Text = "Programming Interface";
			// In header row 13, "Programming Interface" spans columns 2–3 so it sits over both the
			// icon and the member name. The whole row gets a grey background.
			grid1.Range(13, 2, 13, 3).Merge();
			grid1.Range(13, 1, 13, 3).BackColor = Color.LightGray; 

			// Rows 14–23 each hold an object name, an icon chosen by key (property or method) in
			// the narrow column 2, and a member name in column 3.
			grid1.Cell(14, 1).Text = "Grid";
			grid1.Cell(14, 2).SetImage("property");
			grid1.Cell(14, 3).Text = "Images";

			grid1.Cell(15, 1).Text = "Images";
			grid1.Cell(15, 2).SetImage("method");
			grid1.Cell(15, 3).Text = "Add";

			grid1.Cell(16, 1).Text = "Images";
			grid1.Cell(16, 2).SetImage("method");
			grid1.Cell(16, 3).Text = "Count";

			grid1.Cell(17, 1).Text = "Images";
			grid1.Cell(17, 2).SetImage("method");
			grid1.Cell(17, 3).Text = "Item";

			grid1.Cell(18, 1).Text = "Images";
			grid1.Cell(18, 2).SetImage("method");
			grid1.Cell(18, 3).Text = "Remove";

			grid1.Cell(19, 1).Text = "Image";
			grid1.Cell(19, 2).SetImage("property");
			grid1.Cell(19, 3).Text = "Key";

			grid1.Cell(20, 1).Text = "Image";
			grid1.Cell(20, 2).SetImage("property");
			grid1.Cell(20, 3).Text = "Picture";

			grid1.Cell(21, 1).Text = "Image";
			grid1.Cell(21, 2).SetImage("method");
			grid1.Cell(21, 3).Text = "SaveAs";

			grid1.Cell(22, 1).Text = "Cell";
			grid1.Cell(22, 2).SetImage("method");
			grid1.Cell(22, 3).Text = "SetImage";

			grid1.Cell(23, 1).Text = "Cell";
			grid1.Cell(23, 2).SetImage("property");
			grid1.Cell(23, 3).Text = "ImageKey";

			// The icons are centred in column 2. Only the top, bottom and inner horizontal lines,
			// plus one vertical line right of column 1, are drawn, so each icon and its member
			// name read as one cell.
			grid1.Range(14, 2, 23, 2).Alignment = FlexCell.Grid.AlignmentEnum.Center; 
			grid1.Range(13, 1, 23, 3).set_Borders(FlexCell.Grid.EdgeEnum.Top | FlexCell.Grid.EdgeEnum.Bottom | FlexCell.Grid.EdgeEnum.InsideHorizontal, FlexCell.Grid.LineStyleEnum.Thin); 
			grid1.Range(13, 1, 23, 1).set_Borders(FlexCell.Grid.EdgeEnum.Right, FlexCell.Grid.LineStyleEnum.Thin); 
			// The finished document is locked against editing before redraw resumes.
			grid1.Locked = true;
			grid1.AutoRedraw = true;
			grid1.Refresh();

		}

		private void frmDemo6_Resize(object sender, System.EventArgs e)
		{
			// Keeps the grid sized to the form's client area.
			grid1.Size = this.ClientSize;
		}
		/******************************************************************************************
		Click event process code for mnuPrintPreview menu item.
		******************************************************************************************/
		private void mnuPrintPreview_Click(object sender, System.EventArgs e)
		{
			// A failing preview is reported in a Stop message box instead of escaping the handler.
			try {
				grid1.PrintPreview(); 
			} catch (System.Exception exc) {
				System.Windows.Forms.MessageBox.Show(exc.Message, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
			}
		}
	}
}
