/*
 * Gives a picture tile a hover and focus highlight and raises Clicked when Return is pressed. The
 * handlers wired in InitializeComponent turn the back colour yellow on hover and back to the
 * system control colour on mouse leave or focus loss. A red back colour is never changed by them.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    public partial class ActivityControl : UserControl
    {
        public ActivityControl()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public event EventHandler Clicked;

        private void picActivity_MouseEnter(object sender, EventArgs e)
        {
            // Red is left alone, so hovering never overwrites it.
            if (this.BackColor != Color.Red)
            {
                this.BackColor = Color.Yellow;
            }
        }

        private void picActivity_MouseLeave(object sender, EventArgs e)
        {
            if (this.BackColor != Color.Red)
            {
                this.BackColor = SystemColors.Control;
            }
        }

        private void ActivityControl_Leave(object sender, EventArgs e)
        {
            // Leave is wired on this control, so sender is the control itself.
            if ((sender as Control).BackColor != Color.Red)
            {
                (sender as Control).BackColor = SystemColors.Control;
            }
        }

        private void ActivityControl_KeyDown(object sender, KeyEventArgs e)
        {
            // Clicked is raised here on Return, not by a mouse click.
            if (e.KeyCode == Keys.Return)
            {
                if (Clicked != null)
                {
                    Clicked(this, e);
                }
            }
        }
    }
}
