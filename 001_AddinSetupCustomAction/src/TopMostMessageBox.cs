using System.Drawing;
using System.Windows.Forms;

namespace Resources
{
    /// <summary>
    /// A message box shown above every other window, so that it is not hidden behind the
    /// installer's window: its owner is a small top-most form made for it.
    /// </summary>
    public static class TopMostMessageBox
    {
        public static DialogResult Show(string message, string title, MessageBoxButtons buttons)
        {
            using (Form topmostForm = new Form())
            {
                topmostForm.Size = new Size(1, 1);
                topmostForm.StartPosition = FormStartPosition.Manual;
                topmostForm.ShowInTaskbar = false;
                topmostForm.TopMost = true;
                topmostForm.Show();
                topmostForm.BringToFront();
                return MessageBox.Show(topmostForm, message, title, buttons);
            }
        }
    }
}
