/*
 * Binds a drop-down list to an XML item node. The XmlData setter stores the node, then Parse fills
 * the label and items and selects the node's value. Every index change is only forwarded as
 * SelectedValueChanged; this control itself never writes to the node.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Drop-down list of the "|"-separated choices held in the item's first CDATA child, with the
    /// item's "value" selected. Hosts write SelectedValue back into the node when
    /// SelectedValueChanged is raised; loading the node raises it once for the initial value, so
    /// a hooked combo builds its dependent fields straight away.
    /// </summary>
    public class ComboBoxControl : UserControl, IBrilanixControl
    {
        private Label lblCombo;
        private ComboBox cmbValues;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public ComboBoxControl()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public event EventHandler SelectedValueChanged;

        [Category("Brilanix Control")]
        public string SelectedValue
        {
            // An empty string stands for no selection.
            get { return cmbValues.SelectedItem == null ? string.Empty : cmbValues.SelectedItem.ToString(); }
            set { cmbValues.SelectedItem = value; }
        }

        [Category("Brilanix Control")]
        public int SelectedIndex
        {
            get { return cmbValues.SelectedIndex; }
            // -1 clears the selection; other values outside 0 to Count-1 throw
            // ArgumentOutOfRangeException.
            set { cmbValues.SelectedIndex = value; }
        }

        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                if (value != null)
                {
                    // The node is stored before Parse, so a handler of the event raised by Parse
                    // already sees the new node through XmlData.
                    _xmlData = value;
                    Parse(_xmlData);
                }
            }
        }

        private void Parse(XmlNode xmlData)
        {
            // Accepts any element whose name contains "item" in any case, e.g. "Item" or
            // "subitem". Other nodes throw, and the rejected node stays stored.
            if (!xmlData.Name.ToLower().Contains("item"))
                throw new ArgumentException("Not a valid xml string.");

            lblCombo.Text = xmlData.Attributes["name"].Value;
            cmbValues.Items.Clear();
            // Without a CDATA first child, the list stays empty and the value selects nothing.
            if (xmlData.FirstChild != null && xmlData.FirstChild.NodeType == XmlNodeType.CDATA)
                cmbValues.Items.AddRange(xmlData.FirstChild.Value.Split("|".ToCharArray()));

            SelectedValue = xmlData.Attributes["value"].Value;
        }

        private void cmbValues_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Passes on the combo box's own EventArgs.
            if (SelectedValueChanged != null)
                SelectedValueChanged(this, e);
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
            this.lblCombo = new Label();
            this.cmbValues = new ComboBox();
            this.SuspendLayout();
            // 
            // lblCombo
            // 
            this.lblCombo.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.lblCombo.Location = new Point(0, 4);
            this.lblCombo.Name = "lblCombo";
            this.lblCombo.Size = new Size(149, 13);
            this.lblCombo.TabIndex = 0;
            this.lblCombo.Text = "Group Name";
            // 
            // cmbValues
            // 
            this.cmbValues.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cmbValues.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.cmbValues.Location = new Point(161, 0);
            this.cmbValues.Name = "cmbValues";
            this.cmbValues.Size = new Size(215, 21);
            this.cmbValues.TabIndex = 1;
            this.cmbValues.SelectedIndexChanged += new EventHandler(this.cmbValues_SelectedIndexChanged);
            // 
            // ComboBoxControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblCombo);
            this.Controls.Add(this.cmbValues);
            this.Name = "ComboBoxControl";
            this.Size = new Size(380, 24);
            this.ResumeLayout(false);
        }
    }
}
