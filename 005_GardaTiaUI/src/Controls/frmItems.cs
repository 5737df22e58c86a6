/*
 * Builds one editing control per element child of a popup node, chosen by the child's "type"
 * attribute, and stacks the controls down a scrolling panel. Each control is handed its child node
 * and edits it directly, so changes land in the node passed to XmlData as they are made, not on
 * OK. Changes from all controls are funnelled into the form's single Changed event. OK and Cancel
 * close the dialog with the matching DialogResult.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Dialog for a "brief" popup: one field per child of the popup node (Items by their type, a
    /// questionlist Setting as a question list), stacked down the window. The fields edit the
    /// node given (the hosts give a copy); OK keeps it, Cancel drops it. Every field change is
    /// re-raised as Changed.
    /// </summary>
    public class frmItems : Form
    {
        private Panel pnlItems;
        private Button btnOk;
        private Button btnCancel;
        private XmlNode _xmlData = null;
        /// <summary>
        /// Copied into each QuestionList that Parse creates.
        /// </summary>
        private bool _quesSetScore = false;
        private System.ComponentModel.IContainer components = null;

        public frmItems()
        {
            InitializeComponent();
        }

        public event EventHandler Changed;

        /// <summary>
        /// Passed to the question list; set it before XmlData.
        /// </summary>
        public bool ShowQuesSetScore
        {
            get { return _quesSetScore; }
            set { _quesSetScore = value; }
        }

        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                // A null node is ignored, and the current fields stay.
                if (value != null)
                {
                    _xmlData = value;
                    Parse(_xmlData);
                }
            }
        }

        private void Parse(XmlNode popupNode)
        {
            // Clearing first means a second XmlData assignment replaces the fields instead of
            // adding new ones below them.
            pnlItems.Controls.Clear();
            // The running y position for the next field starts 5 pixels below the panel's top.
            int top = 5;
            foreach (XmlNode node in popupNode.ChildNodes)
            {
                // Whitespace, comments and other non-element children are skipped.
                if (node.NodeType != XmlNodeType.Element)
                    continue;

                Control ctrl = null;
                // Each element child must have a "type" attribute, or the lookup throws. The value
                // is lower-cased, so "Number" and "number" reach the same case.
                switch (node.Attributes["type"].Value.ToLower())
                {
                    case "string":
                    case "number":
                        StringControl str = new StringControl();
                        str.Changed += new EventHandler(item_Changed);
                        str.XmlData = node;
                        ctrl = str;
                        break;
                    case "textbox":
                        TextBoxControl txt = new TextBoxControl();
                        txt.Changed += new EventHandler(item_Changed);
                        txt.XmlData = node;
                        ctrl = txt;
                        break;
                    case "boolean":
                        BooleanControl bln = new BooleanControl();
                        bln.Changed += new EventHandler(item_Changed);
                        bln.XmlData = node;
                        ctrl = bln;
                        break;
                    case "combo":
                        ComboBoxControl cmb = new ComboBoxControl();
                        cmb.XmlData = node;
                        // The combo is the one control whose change is not reported through a
                        // Changed event. Its handler first copies the selection into the node.
                        cmb.SelectedValueChanged += new EventHandler(cmb_SelectedValueChanged);
                        ctrl = cmb;
                        break;
                    case "choice":
                        Choice ch = new Choice();
                        ch.Changed += new EventHandler(item_Changed);
                        ch.XmlData = node;
                        ctrl = ch;
                        break;
                    case "color":
                        ColorDlg clr = new ColorDlg();
                        clr.Changed += new EventHandler(item_Changed);
                        clr.XmlData = node;
                        ctrl = clr;
                        break;
                    case "font":
                        FontDlg fnt = new FontDlg();
                        fnt.Changed += new EventHandler(item_Changed);
                        fnt.XmlData = node;
                        ctrl = fnt;
                        break;
                    case "image":
                        ImageControl img = new ImageControl();
                        img.Changed += new EventHandler(item_Changed);
                        img.XmlData = node;
                        ctrl = img;
                        break;
                    case "questionlist":
                        QuestionList ques = new QuestionList();
                        ques.ShowQuesSetScore = _quesSetScore;
                        ques.Changed += new EventHandler(item_Changed);
                        ques.XmlData = node;
                        ctrl = ques;
                        break;
                    // Unknown types get no control and take up no space in the stack.
                    default:
                        break;
                }

                if (ctrl != null)
                {
                    ctrl.Location = new Point(5, top);
                    pnlItems.Controls.Add(ctrl);
                    // Each field sits 8 pixels below the one before: a field 20 pixels high placed
                    // at 5 puts the next at 33.
                    top += ctrl.Height + 8;
                }
            }
        }

        private void cmb_SelectedValueChanged(object sender, EventArgs e)
        {
            ComboBoxControl cmb = sender as ComboBoxControl;
            // Writes into the existing "value" attribute, which must be present or this throws.
            cmb.XmlData.Attributes["value"].Value = cmb.SelectedValue;
            item_Changed(sender, e);
        }

        private void item_Changed(object sender, EventArgs e)
        {
            // Re-raised with the form as sender and null event args, so handlers cannot tell which
            // field changed.
            if (Changed != null)
                Changed(this, null);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The panel scrolls, so fields stacked past its 300-pixel height stay reachable. Enter and
        /// Escape press OK and Cancel through AcceptButton and CancelButton.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlItems = new Panel();
            this.btnOk = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            // 
            // pnlItems
            // 
            this.pnlItems.AutoScroll = true;
            this.pnlItems.Location = new Point(5, 5);
            this.pnlItems.Name = "pnlItems";
            this.pnlItems.Size = new Size(410, 300);
            this.pnlItems.TabIndex = 0;
            // 
            // btnOk
            // 
            this.btnOk.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
            this.btnOk.DialogResult = DialogResult.OK;
            this.btnOk.Location = new Point(269, 312);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new Size(70, 25);
            this.btnOk.TabIndex = 1;
            this.btnOk.Text = "&OK";
            // 
            // btnCancel
            // 
            this.btnCancel.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(345, 312);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(70, 25);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "&Cancel";
            // 
            // frmItems
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(420, 345);
            this.Controls.Add(this.pnlItems);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmItems";
            this.ResumeLayout(false);
        }
    }
}
