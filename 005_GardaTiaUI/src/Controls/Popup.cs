using System;
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Drop-down that shows a content control just below its owner (SuperCombo's style tiles under
    /// its arrow button). Hide closes it.
    /// </summary>
    public class Popup : ToolStripDropDown
    {
        private Control _owner;

        public Popup(Control content, Control owner)
        {
            _owner = owner;
            Margin = Padding.Empty;
            Padding = Padding.Empty;
            ToolStripControlHost host = new ToolStripControlHost(content);
            host.Margin = Padding.Empty;
            host.Padding = Padding.Empty;
            host.AutoSize = false;
            host.Size = content.Size;
            Items.Add(host);
        }

        public new void Show()
        {
            Show(_owner, new Point(0, _owner.Height));
        }
    }
}
