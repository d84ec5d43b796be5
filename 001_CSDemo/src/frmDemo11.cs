/*
 * Builds a 30-row grid in owner-draw mode with four columns. The OwnerDrawCell handler paints
 * three of them itself: gradient text in column 2, star ratings in column 3 and a progress bar in
 * column 4. Load reads the star image once into mStarImage, which every rating cell draws from,
 * and fills the rows with random ratings and percentages. The handler skips cells with empty text.
 * It returns without setting Handled for column 1 and for column 4, so the grid draws text for
 * those columns itself.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using FlexCell;


namespace CSDemo
{
	public class frmDemo11 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuQuit;
		private System.Windows.Forms.MenuItem mnuAbout;
		private FlexCell.Grid grid1;
		/// <summary>
		/// Loaded from the embedded star.gif resource in Load. It must be set before the first
		/// repaint, because column 3 draws it for each star.
		/// </summary>
		private System.Drawing.Image mStarImage;


		private System.ComponentModel.Container components = null;

		public frmDemo11()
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmDemo11));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuQuit = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.grid1 = new FlexCell.Grid();
			this.SuspendLayout();
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuAbout});
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuQuit});
			this.mnuFile.Text = "&File";
			this.mnuQuit.Index = 0;
			this.mnuQuit.Text = "&Quit";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			this.mnuAbout.Index = 1;
			this.mnuAbout.Text = "&About";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			this.grid1.CheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.CheckedImage")));
			this.grid1.Location = new System.Drawing.Point(0, 0);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(232, 160);
			this.grid1.TabIndex = 0;
			this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
			this.grid1.OwnerDrawCell += new FlexCell.Grid.OwnerDrawCellEventHandler(this.grid1_OwnerDrawCell);
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 435);
			this.Controls.Add(this.grid1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.Name = "frmDemo11";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo11 - OwnerDraw Mode";
			this.Resize += new System.EventHandler(this.frmDemo11_Resize);
			this.Load += new System.EventHandler(this.frmDemo11_Load);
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
			s = "This example program demonstrates how to use OwnerDraw mode.";
			MessageBox.Show(s, "Demo", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}

		private void frmDemo11_Load(object sender, System.EventArgs e)
		{
			int i;
			mStarImage = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("CSDemo.Images.star.gif"));

			grid1.AutoRedraw = false;

			// 31 rows is header row 0 plus data rows 1 to 30.
			grid1.Rows = 31;
			grid1.Cols = 5;

			grid1.DisplayRowNumber = true;
			grid1.BoldFixedCell = false;

			// Owner-draw mode makes the grid raise OwnerDrawCell, which the designer wires to
			// grid1_OwnerDrawCell.
			grid1.DrawMode = Grid.DrawModeEnum.OwnerDraw;

			grid1.ExtendLastCol = true;

			// Set Column Width
			grid1.Column(1).Width = 120;
			grid1.Column(2).Width = 120;
			grid1.Column(3).Width = 120;
			grid1.Column(4).Width = 120;

			// Right alignment places the percent text that the grid draws at the cell's right
			// edge, in the 33 pixels that the progress bar leaves free.
			grid1.Column(4).Alignment = Grid.AlignmentEnum.RightTop;

			// Left-aligns the header cells in columns 1 to 4, overriding column 4's right
			// alignment for the header only.
			grid1.Range(0, 1,0, 4).Alignment = Grid.AlignmentEnum.LeftCenter;

			grid1.Cell(0, 1).Text = "Normal Text";
			grid1.Cell(0, 2).Text = "Gradient Text";
			grid1.Cell(0, 3).Text = "Rating";
			grid1.Cell(0, 4).Text = "ProgressBar";

			// Add text
			System.Random r = new System.Random();
			for (i=1; i<=30; i++)
			{
				grid1.Cell(i, 1).Text = "Line " + i.ToString();
				grid1.Cell(i, 2).Text = "Line " + i.ToString();
				// NextDouble()*4 lies in [0, 4), and ToInt32 rounds it to a value from 0 to 4, so
				// ratings run from 1 to 5.
				grid1.Cell(i, 3).Text = Convert.ToString(Convert.ToInt32(r.NextDouble() * 4) + 1);
				// Rounding gives 0 to 80, so the text runs from "21%" to "101%"; the bar width is
				// capped in the draw handler.
				grid1.Cell(i, 4).Text = Convert.ToString(21 + Convert.ToInt32(r.NextDouble() * 80)) + "%";
				
			}
			// Refresh
			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		private void frmDemo11_Resize(object sender, System.EventArgs e)
		{
			grid1.Size = ClientSize;
		}

		/// <summary>
		/// Each case that draws the whole cell sets Handled. The Progress case leaves Handled
		/// unset, so the grid still draws the cell's text over the bar.
		/// </summary>
		private void grid1_OwnerDrawCell(object Sender, FlexCell.Grid.OwnerDrawCellEventArgs e)
		{
			// Text is Empty then Return.
			if (grid1.Cell(e.Row, e.Col).Text == "")
			{
				return;
			}

			// Draw the cell yourself in order.
			int c;
			int x;
			int y;
			switch (e.Col)
			{
				case 2:		// GradientText
					// The string is measured with the form's font and drawn with the cell's font,
					// and the brush's gradient spans the measured width.
					string sDraw = grid1.Cell(e.Row, e.Col).Text;
					System.Drawing.Font aFont = grid1.Cell(e.Row, e.Col).Font;
					SizeF stringSize = e.Graphics.MeasureString(sDraw, this.Font);

					// Set Text Drawing Area.
					RectangleF stringRectangle = new RectangleF(e.Bounds.Left + 1, e.Bounds.Top + 1, stringSize.Width, stringSize.Height);

					// Set Gradient Color
					System.Drawing.Drawing2D.LinearGradientBrush myBrush = new System.Drawing.Drawing2D.LinearGradientBrush(stringRectangle, Color.Red, Color.Gold , System.Drawing.Drawing2D.LinearGradientMode.Horizontal);

					// Adjust the Text Alignment
					x = Convert.ToInt32(stringRectangle.Left);
					// Centres the text vertically. For example, a 20-pixel cell with 14-pixel text
					// gives y = Top + 3.
					y = Convert.ToInt32(e.Bounds.Top + (e.Bounds.Height - stringRectangle.Height) / 2);

					e.Graphics.DrawString(sDraw, aFont, myBrush, x, y);
					myBrush.Dispose();
					e.Handled = true;
					break;

				case 3:  // Rating
					// Centres a 15-pixel-high star vertically, starting 2 pixels in from the left
					// edge.
					y = e.Bounds.Top + Convert.ToInt32((e.Bounds.Height - 15) / 2);
					x = e.Bounds.Left + 2;
					// Draws min(value, 5) stars at 16-pixel steps. For example, a value of 3 puts
					// stars at Left+2, Left+18 and Left+34.
					for (c=0; c <= Math.Min(grid1.Cell(e.Row, e.Col).IntegerValue, 5)-1; c++)
					{
						// Draw Star
						e.Graphics.DrawImage(mStarImage, x, y);
						x += 16;
					}
					e.Handled = true;
					break;

				case 4:	// Progress
					Rectangle myRect = e.Bounds;
					// The bar is inset 2 pixels on each side and leaves 33 pixels free for the
					// text. For example, a 120-pixel cell becomes 116 and then 83 pixels, and a
					// value of 0.5 gives a 42-pixel bar. Values are capped at 1, so the bar never
					// exceeds 83 pixels.
					myRect.Inflate(-2, -2);
					myRect.Width = myRect.Width - 33;
					myRect.Width = Convert.ToInt32(myRect.Width * Math.Min(grid1.Cell(e.Row, e.Col).SingleValue, 1));
					e.Graphics.FillRectangle(Brushes.Gold, myRect);
					// Shrinking the rectangle by 1 pixel and refilling it with a lighter colour
					// leaves a 1-pixel gold border.
					myRect.Inflate(-1, -1);
					e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, myRect);

					// It draw the "Percent" text itself.
					break;
			}
			        
		}
	}
}
