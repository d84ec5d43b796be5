using System;
using System.Reflection;
using System.Windows.Forms;

namespace CSDemo
{
	/// <summary>
	/// Starts the demo form named by the first argument: 1, 2, 5, 6, 7, 10 or 11.
	/// </summary>
	public class Program
	{
		[STAThread]
		public static int Main(string[] args)
		{
			Form form = CreateForm(args.Length > 0 ? args[0] : "");
			if (form == null)
			{
				Console.Error.WriteLine("Usage: CSDemo.exe N   (N = 1, 2, 5, 6, 7, 10 or 11)");
				return 1;
			}
			Application.Run(form);
			return 0;
		}

		/// <summary>
		/// Each form fits its grid to the window in its Resize handler. Mono raises no Resize when
		/// a form first shows, so it is raised once after the form has loaded.
		/// </summary>
		public static Form CreateForm(string demo)
		{
			Form form = NewForm(demo);
			if (form != null)
				form.Load += delegate { typeof(Control).GetMethod("OnResize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { EventArgs.Empty }); };
			return form;
		}

		private static Form NewForm(string demo)
		{
			switch (demo)
			{
				case "1": return new frmDemo1();
				case "2": return new frmDemo2();
				case "5": return new frmDemo5();
				case "6": return new frmDemo6();
				case "7": return new frmDemo7();
				case "10": return new frmDemo10();
				case "11": return new frmDemo11();
			}
			return null;
		}
	}
}
