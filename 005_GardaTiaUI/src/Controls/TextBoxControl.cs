/*
 * Binds one XML item to a labelled multi-line text box. XmlData loads the item's name, optional
 * character limit and inner text. Leaving the box writes the trimmed text back into the node and
 * raises Changed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Multi-line text under the item's "name". The text is the item's inner text; on leaving the
    /// box it is written back (trimmed, cut to "max" characters when the item has one) and Changed
    /// is raised.
    /// </summary>
    public class TextBoxControl : UserControl, IBrilanixControl
    {
        private Label lblText;
        public TextBox txtText;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public TextBoxControl()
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
                    _xmlData = value;
                    lblText.Text = value.Attributes["name"].Value;
                    // The cast requires an element node, and "max" must parse as an integer or
                    // int.Parse throws. MaxLength limits typing, not the text loaded below.
                    if (((XmlElement)value).HasAttribute("max"))
                        txtText.MaxLength = int.Parse(value.Attributes["max"].Value);
                    txtText.Text = value.InnerText;
                }
            }
        }

        private void txtText_Leave(object sender, EventArgs e)
        {
            // This runs on every leave, whether or not the text was edited, and "  abc " is stored
            // as "abc". XmlData must have been set first, since _xmlData is used without a check.
            _xmlData.InnerText = txtText.Text.Trim();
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
            this.lblText = new Label();
            this.txtText = new TextBox();
            this.SuspendLayout();
            // 
            // lblText
            // 
            this.lblText.Location = new Point(0, 2);
            this.lblText.Name = "lblText";
            this.lblText.Size = new Size(376, 13);
            this.lblText.TabIndex = 0;
            this.lblText.Text = "Text";
            // 
            // txtText
            // 
            this.txtText.Location = new Point(0, 18);
            this.txtText.Multiline = true;
            this.txtText.Name = "txtText";
            this.txtText.ScrollBars = ScrollBars.Vertical;
            this.txtText.Size = new Size(376, 60);
            this.txtText.TabIndex = 1;
            this.txtText.Leave += new EventHandler(this.txtText_Leave);
            // 
            // TextBoxControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblText);
            this.Controls.Add(this.txtText);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "TextBoxControl";
            this.Size = new Size(380, 80);
            this.ResumeLayout(false);
        }
    }
}
