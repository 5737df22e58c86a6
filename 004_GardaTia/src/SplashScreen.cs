/*
 * Builds a borderless, top-most, 200 by 60 form centred on the screen whose only content is a
 * label filling it. It has no logic of its own, so showing and closing it is left to the caller.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia
{
    /// <summary>
    /// The wait screen that ResourceHandler shows while a long task runs.
    /// </summary>
    public class SplashScreen : Form
    {
        public SplashScreen()
        {
            Label lblWait = new Label();
            lblWait.Dock = DockStyle.Fill;
            lblWait.TextAlign = ContentAlignment.MiddleCenter;
            lblWait.Text = "Please wait...";
            this.Controls.Add(lblWait);
            this.FormBorderStyle = FormBorderStyle.None;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ShowInTaskbar = false;
            // TopMost keeps the wait text above other windows while it is up.
            this.TopMost = true;
            this.Size = new Size(200, 60);
        }
    }
}
