/*
 * Shows one XML item as a label and a multi-line text box and keeps the item's inner text in step
 * with the box. XmlData loads the name and text from the node. From then on, each TextChanged
 * writes the box's full text into that node.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Scenario text ("scn" item): a multi-line box under the item's "name" holding the item's
    /// inner text; each edit is written straight back into the node.
    /// </summary>
    public class ScenarioType : UserControl, IBrilanixControl
    {
        private Label lblScenario;
        public TextBox txtScenario;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public ScenarioType()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                // A null node is ignored, and the control keeps the node it had. The node must
                // have a "name" attribute, or reading it throws.
                if (value != null)
                {
                    lblScenario.Text = value.Attributes["name"].Value;
                    // The text is loaded before the node is stored, so while _xmlData is still
                    // null, the TextChanged this raises writes nothing.
                    txtScenario.Text = value.InnerText;
                    _xmlData = value;
                }
            }
        }

        private void txtScenario_TextChanged(object sender, EventArgs e)
        {
            if (_xmlData != null)
                _xmlData.InnerText = txtScenario.Text;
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
            this.lblScenario = new Label();
            this.txtScenario = new TextBox();
            this.SuspendLayout();
            // 
            // lblScenario
            // 
            this.lblScenario.Location = new Point(0, 2);
            this.lblScenario.Name = "lblScenario";
            this.lblScenario.Size = new Size(376, 13);
            this.lblScenario.TabIndex = 0;
            this.lblScenario.Text = "Scenario";
            // 
            // txtScenario
            // 
            this.txtScenario.Location = new Point(0, 18);
            this.txtScenario.Multiline = true;
            this.txtScenario.Name = "txtScenario";
            this.txtScenario.ScrollBars = ScrollBars.Vertical;
            this.txtScenario.Size = new Size(376, 80);
            this.txtScenario.TabIndex = 1;
            this.txtScenario.TextChanged += new EventHandler(this.txtScenario_TextChanged);
            // 
            // ScenarioType
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblScenario);
            this.Controls.Add(this.txtScenario);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "ScenarioType";
            this.Size = new Size(380, 100);
            this.ResumeLayout(false);
        }
    }
}
