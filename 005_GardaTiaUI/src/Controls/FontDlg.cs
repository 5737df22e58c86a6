/*
 * Binds a font item node to a sample label. The XmlData setter parses the value into the label's
 * font, and frmFontDialog changes that font. The label's FontChanged handler then rewrites both
 * the caption and the node, so the font is the state shared between the dialog and this control.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Font sample with a button that opens frmFontDialog. The item's "value" holds the font as
    /// "family*size*style" (e.g. "Tahoma*10*Bold"); the dialog sets the sample's font, which is
    /// written back and raises Changed.
    /// </summary>
    public class FontDlg : UserControl, IBrilanixControl
    {
        private Label lblFont;
        public Label lblDispFont;
        private Button btnFont;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public FontDlg()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public event EventHandler Changed;

        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                if (value != null)
                {
                    lblFont.Text = value.Attributes["name"].Value;
                    // Needs at least three "*"-separated parts; fewer throw
                    // IndexOutOfRangeException, and extra parts are ignored.
                    string[] parts = value.Attributes["value"].Value.Split("*".ToCharArray());
                    // The invariant culture reads "10.5" as 10.5 on any locale, and Enum.Parse
                    // accepts combined styles such as "Bold, Italic". Setting the font raises
                    // FontChanged before _xmlData is assigned, so the first bind writes nothing.
                    lblDispFont.Font = new Font(parts[0], float.Parse(parts[1], System.Globalization.CultureInfo.InvariantCulture),
                        (FontStyle)Enum.Parse(typeof(FontStyle), parts[2]));
                    lblDispFont.Text = parts[0] + ", " + parts[1];
                    _xmlData = value;
                }
            }
        }

        private void btnFont_Click(object sender, EventArgs e)
        {
            frmFontDialog frm = new frmFontDialog();
            // frmFontDialog reads and sets lblDispFont through its Tag.
            frm.Tag = this;
            frm.StartPosition = FormStartPosition.CenterParent;
            // Modal. The node is updated through FontChanged while the dialog is open, and the
            // dialog's result is not used.
            frm.ShowDialog(this);
        }

        private void lblDispFont_FontChanged(object sender, EventArgs e)
        {
            if (_xmlData == null)
                return;

            Font f = lblDispFont.Font;
            // Invariant formatting writes 10.5 pt as "10.5", never "10,5", so the setter can parse
            // it back.
            string size = f.SizeInPoints.ToString(System.Globalization.CultureInfo.InvariantCulture);
            lblDispFont.Text = f.Name + ", " + size;
            // Style.ToString gives forms like "Regular" or "Bold, Italic", which Enum.Parse reads
            // back, so Arial 12 bold italic round-trips as "Arial*12*Bold, Italic".
            _xmlData.Attributes["value"].Value = f.Name + "*" + size + "*" + f.Style.ToString();
            if (Changed != null)
                Changed(this, e);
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
            this.lblFont = new Label();
            this.lblDispFont = new Label();
            this.btnFont = new Button();
            this.SuspendLayout();
            // 
            // lblFont
            // 
            this.lblFont.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.lblFont.Location = new Point(0, 4);
            this.lblFont.Name = "lblFont";
            this.lblFont.Size = new Size(149, 13);
            this.lblFont.TabIndex = 0;
            this.lblFont.Text = "Font";
            // 
            // lblDispFont
            // 
            this.lblDispFont.BorderStyle = BorderStyle.FixedSingle;
            this.lblDispFont.Location = new Point(161, 0);
            this.lblDispFont.Name = "lblDispFont";
            this.lblDispFont.Size = new Size(180, 24);
            this.lblDispFont.TabIndex = 1;
            this.lblDispFont.TextAlign = ContentAlignment.MiddleLeft;
            this.lblDispFont.FontChanged += new EventHandler(this.lblDispFont_FontChanged);
            // 
            // btnFont
            // 
            this.btnFont.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.btnFont.Location = new Point(346, 0);
            this.btnFont.Name = "btnFont";
            this.btnFont.Size = new Size(30, 24);
            this.btnFont.TabIndex = 2;
            this.btnFont.Text = "...";
            this.btnFont.UseVisualStyleBackColor = true;
            this.btnFont.Click += new EventHandler(this.btnFont_Click);
            // 
            // FontDlg
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblFont);
            this.Controls.Add(this.lblDispFont);
            this.Controls.Add(this.btnFont);
            this.Name = "FontDlg";
            this.Size = new Size(380, 26);
            this.ResumeLayout(false);
        }
    }
}
