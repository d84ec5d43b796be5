using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace CSDemo.Tests
{
	/// <summary>
	/// Runs a test's form code on its own STA thread, as the program's Main does, and answers the
	/// modal dialogs it opens: message boxes are recorded and closed, other dialogs go to Answer.
	/// </summary>
	static class Ui
	{
		public static readonly List<string> Messages = new List<string>();
		public static Func<Form, DialogResult> Answer = f => DialogResult.Cancel;

		public static void Run(Action test)
		{
			Exception error = null;
			Messages.Clear();
			var thread = new Thread(() =>
			{
				var timer = new System.Windows.Forms.Timer { Interval = 100 };
				timer.Tick += delegate { CloseDialogs(); };
				timer.Start();
				try { test(); }
				catch (Exception e) { error = e; }
				timer.Dispose();
			});
			thread.SetApartmentState(ApartmentState.STA);
			thread.Start();
			thread.Join();
			Answer = f => DialogResult.Cancel;
			if (error != null) throw new Exception(error.Message, error);
		}

		static void CloseDialogs()
		{
			foreach (Form f in new List<Form>(Application.OpenForms.Cast()))
			{
				if (!f.Modal || !f.Visible) continue;
				FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
				if (text != null) { Messages.Add((string)text.GetValue(f)); f.DialogResult = DialogResult.OK; }
				else f.DialogResult = Answer(f);
			}
		}

		static IEnumerable<Form> Cast(this FormCollection forms)
		{
			foreach (Form f in forms) yield return f;
		}

		/// <summary>Shows the demo form as its start does, with its Load run.</summary>
		public static Form Open(string demo)
		{
			Form form = Program.CreateForm(demo);
			form.Show();
			Application.DoEvents();
			return form;
		}

		public static T Get<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(owner);
		}

		public static void Click(Form form, string menuItem)
		{
			Get<MenuItem>(form, menuItem).PerformClick();
			Application.DoEvents();
		}

		/// <summary>Raises a control's protected input handler (OnMouseDown, OnKeyPress, ...).</summary>
		public static void Raise(Control c, string handler, EventArgs e)
		{
			c.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { e });
			Application.DoEvents();
		}

		/// <summary>Answers a file dialog as a user does: types the path and presses Open or Save.</summary>
		public static Func<Form, DialogResult> File(string path)
		{
			return f =>
			{
				foreach (Control c in f.Controls)
				{
					var box = c as ComboBox;
					if (box != null && box.GetType() == typeof(ComboBox) && box.DropDownStyle == ComboBoxStyle.DropDown) box.Text = path;
					if (c is Button && (c.Text == "Open" || c.Text == "Save")) f.BeginInvoke(new MethodInvoker(((Button)c).PerformClick));
				}
				return DialogResult.None;
			};
		}

		/// <summary>Clicks the middle of a cell, counting the visible rows and columns before it.</summary>
		public static void ClickCell(FlexCell.Grid grid, int row, int col)
		{
			int x = 0, y = 0;
			for (int c = 0; c < col; c++) if (grid.Column(c).Visible) x += grid.Column(c).Width;
			for (int r = 0; r < row; r++) if (grid.Row(r).Visible) y += grid.Row(r).Height;
			ClickAt(grid, x + grid.Column(col).Width / 2, y + grid.Row(row).Height / 2);
		}

		/// <summary>Pages of the print preview the form opens, drawn again through its document.</summary>
		public static List<System.Drawing.Bitmap> PreviewPages(Form form, string menuItem)
		{
			var pages = new List<System.Drawing.Bitmap>();
			Answer = f =>
			{
				var doc = ((PrintPreviewDialog)f).Document;
				var preview = new System.Drawing.Printing.PreviewPrintController();
				doc.PrintController = preview;
				doc.Print();
				foreach (var page in preview.GetPreviewPageInfo()) pages.Add(new System.Drawing.Bitmap(page.Image));
				return DialogResult.Cancel;
			};
			Click(form, menuItem);
			return pages;
		}

		/// <summary>Answers a colour or font dialog: sets its value and presses OK.</summary>
		public static Func<Form, DialogResult> Pick<T>(Action<T> set) where T : CommonDialog
		{
			return f =>
			{
				set((T)f.GetType().GetField("owner", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
				foreach (Control c in f.Controls)
					if (c is Button && c.Text == "OK") f.BeginInvoke(new MethodInvoker(((Button)c).PerformClick));
				return DialogResult.None;
			};
		}

		/// <summary>Paints the control into a bitmap through its own OnPaint.</summary>
		public static System.Drawing.Bitmap Snapshot(Control c)
		{
			var bmp = new System.Drawing.Bitmap(c.Width, c.Height);
			using (var g = System.Drawing.Graphics.FromImage(bmp))
				Raise(c, "OnPaint", new PaintEventArgs(g, c.ClientRectangle));
			return bmp;
		}

		public static void ClickAt(Control c, int x, int y)
		{
			Raise(c, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
			Raise(c, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
		}

		/// <summary>Types text into the grid's active cell and presses Enter, as a user does.</summary>
		public static void Type(FlexCell.Grid grid, string text)
		{
			foreach (char ch in text)
			{
				if (grid.Editor == null) Raise(grid, "OnKeyPress", new KeyPressEventArgs(ch));
				else
				{
					var k = new KeyPressEventArgs(ch);
					Raise(grid.Editor, "OnKeyPress", k);
					if (!k.Handled) ((TextBox)grid.Editor).AppendText(k.KeyChar.ToString());
				}
			}
			if (grid.Editor != null) Raise(grid.Editor, "OnKeyDown", new KeyEventArgs(Keys.Enter));
		}
	}
}
