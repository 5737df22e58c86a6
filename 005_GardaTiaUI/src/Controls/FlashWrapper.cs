/*
 * Builds one fixed 186 by 40 tile from a folder, a style name and a suffix. The constructor
 * composes the display text and loads the first picture file it finds. Clicks on the tile, its
 * picture or its label all raise one SelectedValueChanged, so the owner reads Style from the
 * sender. Hover on the picture or label turns the tile yellow.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// One style tile of SuperCombo: the style's picture (root\name.jpg or .png, when present)
    /// and its name. A click picks the style and raises SelectedValueChanged.
    /// </summary>
    public class FlashWrapper : UserControl
    {
        private PictureBox picStyle;
        private Label lblStyle;
        private string _style = string.Empty;
        private IContainer components = null;

        public FlashWrapper(string root, string name, string suffix)
        {
            InitializeComponent();
            // The style reads as shown in SuperCombo's box, e.g. "Blue Theme" for suffix "Theme".
            _style = (name + " " + suffix).Trim();
            lblStyle.Text = _style;

            // A .jpg wins over a .png when both exist; with neither, the picture stays empty.
            foreach (string ext in new string[] { ".jpg", ".png" })
                if (File.Exists(root + @"\" + name + ext))
                {
                    // Image.FromFile keeps the file open for as long as the image lives.
                    picStyle.Image = Image.FromFile(root + @"\" + name + ext);
                    break;
                }
        }

        [Category("Brilanix Control")]
        public event EventHandler SelectedValueChanged;

        public string Style
        {
            get { return _style; }
        }

        private void Tile_Click(object sender, EventArgs e)
        {
            if (SelectedValueChanged != null)
                SelectedValueChanged(this, e);
        }

        private void Tile_MouseEnter(object sender, EventArgs e)
        {
            // Only the two children are hooked, so the tile's own margins do not change colour.
            this.BackColor = Color.Yellow;
        }

        private void Tile_MouseLeave(object sender, EventArgs e)
        {
            // Moving from the picture to the label fires leave and then enter, so the tile ends
            // yellow again.
            this.BackColor = SystemColors.Control;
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
            this.picStyle = new PictureBox();
            this.lblStyle = new Label();
            ((ISupportInitialize)(this.picStyle)).BeginInit();
            this.SuspendLayout();
            // 
            // picStyle
            // 
            this.picStyle.Location = new Point(2, 2);
            this.picStyle.Name = "picStyle";
            this.picStyle.Size = new Size(48, 36);
            this.picStyle.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picStyle.TabStop = false;
            this.picStyle.Click += new EventHandler(this.Tile_Click);
            this.picStyle.MouseEnter += new EventHandler(this.Tile_MouseEnter);
            this.picStyle.MouseLeave += new EventHandler(this.Tile_MouseLeave);
            // 
            // lblStyle
            // 
            this.lblStyle.Location = new Point(54, 2);
            this.lblStyle.Name = "lblStyle";
            this.lblStyle.Size = new Size(130, 36);
            this.lblStyle.TextAlign = ContentAlignment.MiddleLeft;
            this.lblStyle.Click += new EventHandler(this.Tile_Click);
            this.lblStyle.MouseEnter += new EventHandler(this.Tile_MouseEnter);
            this.lblStyle.MouseLeave += new EventHandler(this.Tile_MouseLeave);
            // 
            // FlashWrapper
            // 
            this.Controls.Add(this.picStyle);
            this.Controls.Add(this.lblStyle);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "FlashWrapper";
            this.Size = new Size(186, 40);
            this.Click += new EventHandler(this.Tile_Click);
            ((ISupportInitialize)(this.picStyle)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
