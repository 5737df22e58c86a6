/*
 * A WinForms user control that shows a label and a text box bound to one XML item node whose
 * "type" attribute is "string" or "number". Setting XmlData parses the node: the label text comes
 * from "name", and the text box is filled from the inner text or the "value" attribute, falling
 * back to "defaultvalue". The control then resizes to fit the measured label height. When the text
 * box loses focus, the entry is checked against the node's "min" and "max" attributes, written
 * back into that same node, and Changed is raised. XmlData must be set before the user types or
 * leaves the box, because both handlers read the node.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using GardaTia.Logging;
using System.Xml;

using GardaTia.Resources;


namespace GardaTia.UI.Controls
{
    public class StringControl : UserControl, IBrilanixControl
    {
        private Label lblString;
        public TextBox txtString;
        /// <summary>
        /// Shared by Parse, the Leave handler and the KeyPress handler; the Leave handler edits
        /// this node in place, so the document that owns it sees every update.
        /// </summary>
        private XmlNode _xmlData = null;
        private IContainer components = null;
       

        public StringControl()
        {
            InitializeComponent();
            // Hooked after InitializeComponent because txtString is created there; the Leave
            // handler is hooked inside InitializeComponent instead.
            txtString.KeyPress += new KeyPressEventHandler(txtString_KeyPress);
        }

        [Category("Brilanix Control")]
        public string GroupName
        {
            get
            {
                return lblString.Text;
            }
            set
            {
                lblString.Text = value;

            }
        }

        [Category("Brilanix Control")]
        public string DefaultValue
        {
            get
            {
                // Trimmed on both read and write, so leading and trailing spaces never reach the
                // caller through this property.
                return txtString.Text.Trim();
            }
            set
            {
                txtString.Text = value.Trim();
            }

        }

        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get
            {
                return _xmlData;
            }
            set
            {
                _xmlData = value;
                // The field is assigned before Parse runs, so a node rejected by Parse still
                // remains stored here.
                Parse(_xmlData);
            }
        }



        #region IBrilanixControl

        [Category("Brilanix Control")]
        public event EventHandler Changed;
        #endregion



        private void Parse(XmlNode xmlData)
        {
            // The check is a case-insensitive substring match, so names such as "Item" or
            // "listitem" both pass.
            if (!xmlData.Name.ToLower().Contains("item"))
            {
                throw new ArgumentException("Not a valid xml string.");
            }

            // Nodes of any other type are accepted but leave the label, text and size unchanged.
            if ((xmlData.Attributes["type"].Value.ToLower() == "string") | ((xmlData.Attributes["type"].Value.ToLower() == "number")))
            {

                GroupName = xmlData.Attributes["name"].Value;
                if ((xmlData.Attributes["type"].Value.ToLower() == "string"))
                {
                    // For strings the inner text wins; only an empty inner text falls back to
                    // "defaultvalue".
                    if (!string.IsNullOrEmpty(xmlData.InnerText))
                    {
                        DefaultValue = xmlData.InnerText;
                    }
                    else
                    {
                        DefaultValue = xmlData.Attributes["defaultvalue"].Value;
                    }

                }
                else if ((xmlData.Attributes["type"].Value.ToLower() == "number"))
                {
                    // Numbers keep their current value in the "value" attribute rather than in the
                    // inner text.
                    if (!string.IsNullOrEmpty(xmlData.Attributes["value"].Value))
                    {
                        DefaultValue = xmlData.Attributes["value"].Value;
                    }
                    else
                    {
                        DefaultValue = xmlData.Attributes["defaultvalue"].Value;
                    }
                }


                // The label text is measured with the control's font, wrapped to the label's
                // width. The control is then shrunk or grown by the difference. For example, a 13
                // px label whose text needs 26 px turns a 24 px control into 24 - (13 - 26) = 37
                // px.
                SizeF stringSize = new SizeF();
                Size curControlSize = lblString.Size;
                using (Graphics g = lblString.CreateGraphics())
                    stringSize = g.MeasureString(GroupName, this.Font, curControlSize.Width);
                lblString.Height = (int)stringSize.Height;
                this.Size = new Size(this.Width, this.Height - (curControlSize.Height - (int)stringSize.Height));
                

            }
        }

        private void txtString_Leave(object sender, EventArgs e)
        {

            XmlNode cntrlNode = XmlData;
            long number = 0;
            // This first pass clamps the number into the node's "value" attribute. With min 1 and
            // max 99, "150" stores "99", and "0" stores "1".
            if (cntrlNode.Attributes["type"].Value.ToLower() == "number")
            {
                // If parsing fails, number stays 0, so empty or unparsable text is clamped as if it
                // were 0; empty text is stored as the minimum below.
                long.TryParse(txtString.Text.Trim(), out number);
                if (number < long.Parse(cntrlNode.Attributes["min"].Value))
                {
                    cntrlNode.Attributes["value"].Value = cntrlNode.Attributes["min"].Value;

                }
                else if (number > long.Parse(cntrlNode.Attributes["max"].Value))
                {

                    cntrlNode.Attributes["value"].Value = cntrlNode.Attributes["max"].Value;

                }
                else
                {
                    cntrlNode.Attributes["value"].Value = txtString.Text.Trim();
                }
            }
            // This second pass corrects what the user sees and shows a message. For empty text it
            // resets both the box and "value" to the minimum and returns focus.
            if (cntrlNode.Attributes["type"].Value.ToLower() == "number")
            {
                if (txtString.Text != "")
                {
                    
                    // Parsing is expected to succeed because the key filter lets through only
                    // digits and control keys, and MaxLength 10 keeps the digits within the range
                    // of long.
                    if (long.Parse(txtString.Text.Trim()) < long.Parse(cntrlNode.Attributes["min"].Value))
                    {
                        MessageBox.Show(ResourceHandler.GetString("GreaterValue_Message") + " " + cntrlNode.Attributes["min"].Value + ".", "YawnBuster-Activity Customization", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        txtString.Text = cntrlNode.Attributes["min"].Value;
                    }
                    else if (long.Parse(txtString.Text.Trim()) > long.Parse(cntrlNode.Attributes["max"].Value))
                    {
                        MessageBox.Show(ResourceHandler.GetString("LessValue_Message") + " " + cntrlNode.Attributes["max"].Value + ".", "YawnBuster-Activity Customization", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        txtString.Text = cntrlNode.Attributes["max"].Value;

                    }
                }
               
                else
                {
                    MessageBox.Show("Please enter the value.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    txtString.Focus();
                    txtString.Text = cntrlNode.Attributes["min"].Value;
                    cntrlNode.Attributes["value"].Value = cntrlNode.Attributes["min"].Value;
               
                }
               
            }
            else if (cntrlNode.Attributes["type"].Value.ToLower() == "string")
            {

                if (cntrlNode != null && ((XmlElement)cntrlNode).HasAttribute("min"))
                {
                    if (txtString.Text.Trim().Length < long.Parse(cntrlNode.Attributes["min"].Value))
                    {
                        MessageBox.Show(ResourceHandler.GetString("GreaterString_Message") + " " + cntrlNode.Attributes["min"].Value + " " + ResourceHandler.GetString("GreaterString_Message1"), "YawnBuster-Activity Customization", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        txtString.Text = cntrlNode.InnerText;
                        txtString.Focus();
                    }
                }
                if (cntrlNode != null && ((XmlElement)cntrlNode).HasAttribute("max"))
                {
                    if (txtString.Text.Trim().Length > long.Parse(cntrlNode.Attributes["max"].Value))
                    {
                        MessageBox.Show(ResourceHandler.GetString("LessString_Message") + " " + cntrlNode.Attributes["max"].Value + ".", "YawnBuster-Activity Customization", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        txtString.Text = cntrlNode.InnerText;
                        txtString.Focus();
                    }
                }
                cntrlNode.InnerText = txtString.Text.Trim();
            }
            
            // Raised on every leave, whether or not the value actually changed.
            if (Changed != null)
            {
                Changed(this, e);
            }
        }

        private void txtString_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (_xmlData.Attributes["type"].Value.ToLower() == "number")
            {
                // Set on each key press of a number field. Ten digits is the limit, so the later
                // long.Parse calls cannot overflow on typed input.
                txtString.MaxLength = 10;
                // Control characters such as Backspace still pass, so the user can edit the field.
                // Every other non-digit key is swallowed.
                if (!Char.IsDigit(e.KeyChar) && !Char.IsControl(e.KeyChar))
                  e.Handled = true;
            }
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
        /// Places the label at the left and the text box at x 161, and hooks the Leave validation.
        /// ShortcutsEnabled is false, which turns off the text box's shortcut keys and context
        /// menu.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblString = new Label();
            this.txtString = new TextBox();
            this.SuspendLayout();
            // 
            // lblString
            // 
            this.lblString.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.lblString.Location = new Point(0, 4);
            this.lblString.Name = "lblString";
            this.lblString.Size = new Size(149, 13);
            this.lblString.TabIndex = 0;
            this.lblString.Text = "Group Name";
            // 
            // txtString
            // 
            this.txtString.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.txtString.Location = new Point(161, 0);
            this.txtString.Name = "txtString";
            this.txtString.ShortcutsEnabled = false;
            this.txtString.Size = new Size(215, 21);
            this.txtString.TabIndex = 1;
            this.txtString.Leave += new EventHandler(this.txtString_Leave);
            // 
            // StringControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.txtString);
            this.Controls.Add(this.lblString);
            this.Name = "StringControl";
            this.Size = new Size(380, 24);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

    }
}
