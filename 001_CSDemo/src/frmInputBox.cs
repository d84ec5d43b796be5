/*
 * Builds a fixed-size prompt dialog entirely in code. The constructor creates the four controls,
 * places each by absolute pixel bounds inside a 304 by 100 client area, and gives the buttons
 * dialog results. ShowDialog therefore returns OK or Cancel without any Click handlers.
 */
using System;
using System.Windows.Forms;

namespace CSDemo
{
	/// <summary>
	/// Asks for one line of text: the caller sets lblPrompt.Text and reads txtInput.Text after OK.
	/// </summary>
	public class frmInputBox : System.Windows.Forms.Form
	{
		public System.Windows.Forms.Label lblPrompt;
		public System.Windows.Forms.TextBox txtInput;
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.Button cmdCancel;

		public frmInputBox()
		{
			this.lblPrompt = new System.Windows.Forms.Label();
			this.txtInput = new System.Windows.Forms.TextBox();
			this.cmdOK = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.lblPrompt.SetBounds(12, 12, 280, 20);
			this.txtInput.SetBounds(12, 36, 280, 20);
			this.cmdOK.SetBounds(136, 66, 75, 24);
			this.cmdOK.Text = "OK";
			// A button with a DialogResult closes a modal form with that result when clicked.
			this.cmdOK.DialogResult = DialogResult.OK;
			this.cmdCancel.SetBounds(217, 66, 75, 24);
			this.cmdCancel.Text = "Cancel";
			this.cmdCancel.DialogResult = DialogResult.Cancel;
			// Enter presses OK and Esc presses Cancel, so both keys end the dialog with the
			// matching result.
			this.AcceptButton = this.cmdOK;
			this.CancelButton = this.cmdCancel;
			this.ClientSize = new System.Drawing.Size(304, 100);
			this.Controls.AddRange(new Control[] { this.lblPrompt, this.txtInput, this.cmdOK, this.cmdCancel });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			// CenterParent takes effect when the form is shown modally over an owner.
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Input";
		}
	}
}
