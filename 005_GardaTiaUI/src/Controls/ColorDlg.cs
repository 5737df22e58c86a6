/*
 * Keeps a colour item node and a swatch panel in step. The XmlData setter parses the node's value
 * into the swatch, and the button edits the swatch through a ColorDialog. The swatch's
 * BackColorChanged handler is the one path that writes back to the node.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Colour swatch with a button that opens the colour dialog. The item's "value" holds the
    /// colour as HTML ("#RRGGBB"); a new colour in the swatch is written back and raises Changed.
    /// </summary>
    public class ColorDlg : UserControl, IBrilanixControl
    {
        private Label lblColor;
        public Panel pnlColor;
        private Button btnColor;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public ColorDlg()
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
                    lblColor.Text = value.Attributes["name"].Value;
                    // Runs before _xmlData is assigned, so on the first bind the resulting
                    // BackColorChanged writes nothing. A value that cannot be parsed throws before
                    // the node is kept.
                    pnlColor.BackColor = ColorTranslator.FromHtml(value.Attributes["value"].Value);
                    _xmlData = value;
                }
            }
        }

        private void btnColor_Click(object sender, EventArgs e)
        {
            ColorDialog dlg = new ColorDialog();
            dlg.Color = pnlColor.BackColor;
            // Cancel leaves the swatch as it is. Picking the same colour does not change
            // BackColor, so no event fires and nothing is written.
            if (dlg.ShowDialog(this) == DialogResult.OK)
                pnlColor.BackColor = dlg.Color;
        }

        private void pnlColor_BackColorChanged(object sender, EventArgs e)
        {
            if (_xmlData == null)
                return;

            Color c = pnlColor.BackColor;
            // Alpha is dropped, and each channel becomes two upper-case hex digits: R 255, G 128,
            // B 0 gives "#FF8000". A value loaded as "Red" is stored as "#FF0000" after the next
            // change.
            _xmlData.Attributes["value"].Value = "#" + c.R.ToString("X2") + c.G.ToString("X2") + c.B.ToString("X2");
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
            this.lblColor = new Label();
            this.pnlColor = new Panel();
            this.btnColor = new Button();
            this.SuspendLayout();
            // 
            // lblColor
            // 
            this.lblColor.Location = new Point(0, 4);
            this.lblColor.Name = "lblColor";
            this.lblColor.Size = new Size(149, 13);
            this.lblColor.TabIndex = 0;
            this.lblColor.Text = "Color";
            // 
            // pnlColor
            // 
            this.pnlColor.BorderStyle = BorderStyle.FixedSingle;
            this.pnlColor.Location = new Point(161, 0);
            this.pnlColor.Name = "pnlColor";
            this.pnlColor.Size = new Size(180, 21);
            this.pnlColor.TabIndex = 1;
            this.pnlColor.BackColorChanged += new EventHandler(this.pnlColor_BackColorChanged);
            // 
            // btnColor
            // 
            this.btnColor.Location = new Point(346, 0);
            this.btnColor.Name = "btnColor";
            this.btnColor.Size = new Size(30, 21);
            this.btnColor.TabIndex = 2;
            this.btnColor.Text = "...";
            this.btnColor.UseVisualStyleBackColor = true;
            this.btnColor.Click += new EventHandler(this.btnColor_Click);
            // 
            // ColorDlg
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblColor);
            this.Controls.Add(this.pnlColor);
            this.Controls.Add(this.btnColor);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "ColorDlg";
            this.Size = new Size(380, 24);
            this.ResumeLayout(false);
        }
    }
}
