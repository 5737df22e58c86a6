/*
 * Lets the user pick a font from a sorted list of installed families, a fixed list of point sizes,
 * and bold and italic boxes, with the result shown on a sample label. Any change in the lists or
 * boxes rebuilds the sample's font, and that font is what SelectedFont returns. OK and Cancel only
 * raise events, and the host decides what to do with the choice.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Font picker laid out on a panel (family, size, bold, italic and a sample), hosted by
    /// frmFontDialog. SelectedFont is the font the lists show; OK and Cancel are passed on as
    /// events.
    /// </summary>
    public class StaticFontDialog : UserControl
    {
        private ListBox lstFamily;
        private ListBox lstSize;
        private CheckBox chkBold;
        private CheckBox chkItalic;
        private Label lblSample;
        private Button btnOk;
        private Button btnCancel;
        private IContainer components = null;

        public StaticFontDialog()
        {
            InitializeComponent();
            foreach (FontFamily family in FontFamily.Families)
                lstFamily.Items.Add(family.Name);
            foreach (int size in new int[] { 8, 9, 10, 11, 12, 14, 16, 18, 20, 24, 28, 36, 48, 72 })
                lstSize.Items.Add(size.ToString());
        }

        [Category("Brilanix Control")]
        public event EventHandler OkClick;

        [Category("Brilanix Control")]
        public event EventHandler CancelClick;

        /// <summary>
        /// Setting a font selects its family, size and style in the lists; null leaves them as
        /// they are.
        /// </summary>
        [Category("Brilanix Control")]
        public Font SelectedFont
        {
            get { return lblSample.Font; }
            set
            {
                if (value == null)
                    return;

                // A family or size missing from the lists is added first, so the SelectedItem
                // assignments below find a match.
                if (!lstFamily.Items.Contains(value.Name))
                    lstFamily.Items.Add(value.Name);
                // SizeInPoints is rounded to a whole number: 8.25 gives 8, and 10.5 gives 10,
                // because Math.Round rounds halves to even.
                string size = ((int)Math.Round(value.SizeInPoints)).ToString();
                if (!lstSize.Items.Contains(size))
                    lstSize.Items.Add(size);
                // Each of these assignments can fire Selection_Changed and build a sample from a
                // half-updated mix of old and new settings.
                lstFamily.SelectedItem = value.Name;
                lstSize.SelectedItem = size;
                chkBold.Checked = value.Bold;
                chkItalic.Checked = value.Italic;
                // This is set last so that the sample ends up as exactly the given font, replacing
                // whatever the earlier events built.
                lblSample.Font = value;
            }
        }

        private void Selection_Changed(object sender, EventArgs e)
        {
            // Until both a family and a size are selected, the sample keeps its current font.
            if (lstFamily.SelectedItem == null || lstSize.SelectedItem == null)
                return;

            FontStyle style = FontStyle.Regular;
            if (chkBold.Checked) style |= FontStyle.Bold;
            if (chkItalic.Checked) style |= FontStyle.Italic;
            // The sizes are whole-number strings from the list or from the setter, so they parse
            // as floats, e.g. "12" gives 12 points.
            lblSample.Font = new Font(lstFamily.SelectedItem.ToString(), float.Parse(lstSize.SelectedItem.ToString()), style);
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            if (OkClick != null)
                OkClick(this, e);
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (CancelClick != null)
                CancelClick(this, e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lstFamily = new ListBox();
            this.lstSize = new ListBox();
            this.chkBold = new CheckBox();
            this.chkItalic = new CheckBox();
            this.lblSample = new Label();
            this.btnOk = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            // 
            // lstFamily
            // 
            this.lstFamily.Location = new Point(0, 0);
            this.lstFamily.Name = "lstFamily";
            this.lstFamily.Size = new Size(170, 121);
            this.lstFamily.Sorted = true;
            this.lstFamily.TabIndex = 0;
            this.lstFamily.SelectedIndexChanged += new EventHandler(this.Selection_Changed);
            // 
            // lstSize
            // 
            this.lstSize.Location = new Point(176, 0);
            this.lstSize.Name = "lstSize";
            this.lstSize.Size = new Size(50, 121);
            this.lstSize.TabIndex = 1;
            this.lstSize.SelectedIndexChanged += new EventHandler(this.Selection_Changed);
            // 
            // chkBold
            // 
            this.chkBold.Location = new Point(232, 0);
            this.chkBold.Name = "chkBold";
            this.chkBold.Size = new Size(75, 18);
            this.chkBold.TabIndex = 2;
            this.chkBold.Text = "Bold";
            this.chkBold.CheckedChanged += new EventHandler(this.Selection_Changed);
            // 
            // chkItalic
            // 
            this.chkItalic.Location = new Point(232, 22);
            this.chkItalic.Name = "chkItalic";
            this.chkItalic.Size = new Size(75, 18);
            this.chkItalic.TabIndex = 3;
            this.chkItalic.Text = "Italic";
            this.chkItalic.CheckedChanged += new EventHandler(this.Selection_Changed);
            // 
            // lblSample
            // 
            this.lblSample.BorderStyle = BorderStyle.FixedSingle;
            this.lblSample.Location = new Point(232, 46);
            this.lblSample.Name = "lblSample";
            this.lblSample.Size = new Size(155, 75);
            this.lblSample.TabIndex = 4;
            this.lblSample.Text = "AaBbYyZz";
            this.lblSample.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // btnOk
            // 
            this.btnOk.Location = new Point(232, 127);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new Size(75, 23);
            this.btnOk.TabIndex = 5;
            this.btnOk.Text = "&OK";
            this.btnOk.Click += new EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new Point(312, 127);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // StaticFontDialog
            // 
            this.Controls.Add(this.lstFamily);
            this.Controls.Add(this.lstSize);
            this.Controls.Add(this.chkBold);
            this.Controls.Add(this.chkItalic);
            this.Controls.Add(this.lblSample);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Name = "StaticFontDialog";
            this.Size = new Size(390, 154);
            this.ResumeLayout(false);
        }
    }
}
