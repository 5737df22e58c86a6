/*
 * Binds one check box to an XML item node. The XmlData setter fills the caption and tick state
 * from the node's attributes, and the check box's CheckedChanged handler writes the state back as
 * lowercase text and notifies listeners. Until a node is assigned, nothing is written.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Check box captioned with the item's "name"; ticking it writes "true" or "false" into the
    /// item's "value" and raises Changed.
    /// </summary>
    public class BooleanControl : UserControl, IBrilanixControl
    {
        public CheckBox chkValue;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public BooleanControl()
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
                // The node is kept only after the box shows its value, so loading it does not
                // write back or raise Changed.
                chkValue.Text = value.Attributes["name"].Value;
                // Any casing of "true" ticks the box, e.g. "True" or "TRUE"; any other text,
                // including empty, leaves it clear. A null node or a missing attribute throws
                // here.
                chkValue.Checked = value.Attributes["value"].Value.ToLower().Equals("true");
                _xmlData = value;
            }
        }

        private void chkValue_CheckedChanged(object sender, EventArgs e)
        {
            // Ignores ticks made before any node is bound.
            if (_xmlData == null)
                return;

            _xmlData.Attributes["value"].Value = chkValue.Checked ? "true" : "false";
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
            this.chkValue = new CheckBox();
            this.SuspendLayout();
            // 
            // chkValue
            // 
            this.chkValue.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.chkValue.Location = new Point(0, 2);
            this.chkValue.Name = "chkValue";
            this.chkValue.Size = new Size(376, 18);
            this.chkValue.TabIndex = 0;
            this.chkValue.UseVisualStyleBackColor = true;
            this.chkValue.CheckedChanged += new EventHandler(this.chkValue_CheckedChanged);
            // 
            // BooleanControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.chkValue);
            this.Name = "BooleanControl";
            this.Size = new Size(380, 22);
            this.ResumeLayout(false);
        }
    }
}
