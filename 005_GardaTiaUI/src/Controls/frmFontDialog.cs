/*
 * Lets the user change the font of the label lblDispFont on a FontDlg, which the caller must put
 * in Tag before the form loads. On load, the label's current font is shown in the embedded
 * StaticFontDialog. OK copies the selection back to the label, and Cancel leaves the label
 * unchanged.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    public class frmFontDialog : System.Windows.Forms.Form
    {
		private StaticFontDialog staticFontDialog1;

		#region "Handle Dispose of Window"
		
		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			
			base.Dispose(disposing);
		}
		#endregion
		#region "Construct Controls"

		private void InitializeComponent()
		{
			
			//
			//	Instantiate Font Dialog
			//
			staticFontDialog1 = new StaticFontDialog();
			SuspendLayout();
			//
			//	staticFontDialog1
			//
			staticFontDialog1.Location = new Point(10, 5);
			staticFontDialog1.Name = "staticFontDialog1";
			staticFontDialog1.SelectedFont = null;
			staticFontDialog1.Size = new Size(390, 154);
			staticFontDialog1.TabIndex = 0;
			staticFontDialog1.CancelClick += new EventHandler(staticFontDialog1_CancelClick);
			staticFontDialog1.OkClick += new EventHandler(staticFontDialog1_OkClick);
			//
			//	frmFontDialog
			//
			AutoScaleDimensions = new SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			ClientSize = new Size(410, 165);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Controls.Add(staticFontDialog1);
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "frmFontDialog";
			Text = "Font Dialog";
			Load += new EventHandler(frmFontDialog_Load);
			ResumeLayout(false);
		}
		#endregion
		/// <summary>
		/// Required designer variable.
		/// </summary>
		System.ComponentModel.IContainer components = null;
        
		public frmFontDialog()
		{
			InitializeComponent();
		}

        private void staticFontDialog1_OkClick(object sender, EventArgs e)
		{
			// A Tag that is not a FontDlg makes the cast throw, and a null Tag fails on the next
			// line.
			FontDlg fontDlg = (FontDlg)this.Tag;
			fontDlg.lblDispFont.Font = staticFontDialog1.SelectedFont;
			Close();
		}

		private void staticFontDialog1_CancelClick(object sender, EventArgs e)
		{
			Close();
		}

		private void frmFontDialog_Load(object sender, EventArgs e)
		{
			FontDlg fontDlg = (FontDlg)this.Tag;
			// Starts the picker with the label's current font instead of the null set in
			// InitializeComponent.
			staticFontDialog1.SelectedFont = fontDlg.lblDispFont.Font;
		}
    }
}
