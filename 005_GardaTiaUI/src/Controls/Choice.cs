/*
 * Builds a radio group from an XML item node. Parse rebuilds the label and one auto-sized button
 * per choice in a flow panel, and the CheckedChanged handler writes the picked text back to the
 * same node.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// One radio button per "|"-separated choice of the item's first CDATA child, in a row under
    /// the item's "name"; picking one writes it into the item's "value" and raises Changed.
    /// </summary>
    public class Choice : UserControl, IBrilanixControl
    {
        private Label lblChoice;
        private FlowLayoutPanel pnlChoices;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public Choice()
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
                    // A null assignment is ignored and leaves the old node and buttons in place.
                    Parse(value);
                    _xmlData = value;
                }
            }
        }

        private void Parse(XmlNode xmlData)
        {
            lblChoice.Text = xmlData.Attributes["name"].Value;
            pnlChoices.Controls.Clear();
            // Splits on every "|" and keeps empty pieces: "A||B" gives three buttons, the middle
            // one blank. There is no CDATA check, so a node without a first child throws.
            foreach (string choice in xmlData.FirstChild.Value.Split("|".ToCharArray()))
            {
                RadioButton rb = new RadioButton();
                rb.AutoSize = true;
                rb.Text = choice;
                // Exact, case-sensitive match: value "b" checks none of "A|B".
                rb.Checked = choice.Equals(xmlData.Attributes["value"].Value);
                // The handler is attached after the initial Checked is set, so building the group
                // writes nothing back.
                rb.CheckedChanged += new EventHandler(rb_CheckedChanged);
                pnlChoices.Controls.Add(rb);
            }
        }

        private void rb_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton rb = sender as RadioButton;
            // Only the newly checked button writes; the one it unchecks is ignored.
            if (_xmlData == null || !rb.Checked)
                return;

            _xmlData.Attributes["value"].Value = rb.Text;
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
            this.lblChoice = new Label();
            this.pnlChoices = new FlowLayoutPanel();
            this.SuspendLayout();
            // 
            // lblChoice
            // 
            this.lblChoice.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.lblChoice.Location = new Point(0, 4);
            this.lblChoice.Name = "lblChoice";
            this.lblChoice.Size = new Size(149, 13);
            this.lblChoice.TabIndex = 0;
            this.lblChoice.Text = "Group Name";
            // 
            // pnlChoices
            // 
            this.pnlChoices.Location = new Point(161, 0);
            this.pnlChoices.Name = "pnlChoices";
            this.pnlChoices.Size = new Size(215, 24);
            this.pnlChoices.TabIndex = 1;
            // 
            // Choice
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblChoice);
            this.Controls.Add(this.pnlChoices);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "Choice";
            this.Size = new Size(380, 24);
            this.ResumeLayout(false);
        }
    }
}
