/*
 * Makes a fixed 126 by 96 tile around a stretched 120 by 90 picture. Hover on the picture turns
 * the tile yellow and leaving turns it back, and both a click on the tile and Return raise the
 * single Clicked event. The tile's BackColor is shared with the owner, which sets Red on it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Gallery tile of one category, the sibling of ActivityControl: its first child is the
    /// category's picture. A click on the tile outside the picture, or Return, raises Clicked.
    /// </summary>
    public class CategoryControl : UserControl
    {
        private PictureBox picCategory;
        private IContainer components = null;

        public CategoryControl()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public event EventHandler Clicked;

        private void picCategory_MouseEnter(object sender, EventArgs e)
        {
            // Red marks the selected category, which hover must not overwrite.
            if (this.BackColor != Color.Red)
            {
                this.BackColor = Color.Yellow;
            }
        }

        private void picCategory_MouseLeave(object sender, EventArgs e)
        {
            // Restores SystemColors.Control, not the colour before the hover, so any custom colour
            // other than Red is lost after one hover.
            if (this.BackColor != Color.Red)
            {
                this.BackColor = SystemColors.Control;
            }
        }

        private void CategoryControl_Click(object sender, EventArgs e)
        {
            if (Clicked != null)
            {
                Clicked(this, e);
            }
        }

        private void CategoryControl_KeyDown(object sender, KeyEventArgs e)
        {
            // Listens on the tile itself, so it only fires while the tile has focus; handlers can
            // tell a key from a click by checking whether e is a KeyEventArgs.
            if (e.KeyCode == Keys.Return)
            {
                if (Clicked != null)
                {
                    Clicked(this, e);
                }
            }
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
            this.picCategory = new PictureBox();
            ((ISupportInitialize)(this.picCategory)).BeginInit();
            this.SuspendLayout();
            // 
            // picCategory
            // 
            this.picCategory.Location = new Point(3, 3);
            this.picCategory.Name = "picCategory";
            this.picCategory.Size = new Size(120, 90);
            this.picCategory.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picCategory.TabIndex = 0;
            this.picCategory.TabStop = false;
            this.picCategory.MouseLeave += new EventHandler(this.picCategory_MouseLeave);
            this.picCategory.MouseEnter += new EventHandler(this.picCategory_MouseEnter);
            // 
            // CategoryControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.picCategory);
            this.Name = "CategoryControl";
            this.Size = new Size(126, 96);
            this.Click += new EventHandler(this.CategoryControl_Click);
            this.KeyDown += new KeyEventHandler(this.CategoryControl_KeyDown);
            ((ISupportInitialize)(this.picCategory)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
