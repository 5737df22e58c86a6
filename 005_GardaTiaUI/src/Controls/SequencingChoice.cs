/*
 * Wraps one editable sequencing choice, a text box with a delete button. Both report through
 * ChoiceChanged, so a container can re-read its choices after an edit or a removal.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;
using GardaTia.UI.Controls.Properties;

namespace GardaTia.UI.Controls
{
    public partial class SequencingChoice : UserControl, IBrilanixControl
    {
        string _choice = string.Empty;
        bool _blankchoice = false;

        public SequencingChoice()
        {
            InitializeComponent();
        }  

        [Category("Brilanix Control")]
        public event EventHandler ChoiceChanged;

        public string Choice
        {
            get { return txtChoice.Text; }
            set { txtChoice.Text = value; }
        }

        public bool BlankChoice
        {
            get { return _blankchoice; }
            set { _blankchoice = value; }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            // The control leaves its parent before ChoiceChanged fires, so handlers that walk the
            // parent's Controls no longer see it.
            this.Parent.Controls.Remove(this);

            if (ChoiceChanged != null)
                ChoiceChanged(this, e);
        }

        private void txtChoice_Leave(object sender, EventArgs e)
        {
            if (ChoiceChanged != null)
                ChoiceChanged(this, e);
        }

        public void SetFocus()
        {
            // Focus is taken first and the text is cleared after, which leaves an empty box ready
            // for typing.
            txtChoice.Focus();
            txtChoice.Text = "";
        }


        public XmlNode XmlData
        {
            get {return null;}
            set {}
        }
    }
}
