/*
 * Base for controls that stand for a popup item: it shows the item's "name" and passes button
 * clicks on as btnClick, leaving any window to whoever handles that event. Subclasses only choose
 * the button text through the constructor.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Button for a Popup item: it shows the item's name, and a click raises btnClick so that the host
    /// opens the item's window. SimplePopup and BriefPopup differ only in the button's text.
    /// </summary>
    public abstract class PopupButton : UserControl, IBrilanixControl
    {
        private Label lblName;
        private Button btnOpen;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        protected PopupButton(string buttonText)
        {
            InitializeComponent();
            btnOpen.Text = buttonText;
            // The control's Name becomes the concrete subclass name.
            Name = GetType().Name;
        }

        [Category("Brilanix Control")]
        public event EventHandler btnClick;

        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                // A null node is ignored and the label keeps its text.
                if (value != null)
                {
                    _xmlData = value;
                    lblName.Text = value.Attributes["name"].Value;
                }
            }
        }

        private void btnOpen_Click(object sender, EventArgs e)
        {
            // Nothing happens on a click if no handler is attached.
            if (btnClick != null)
                btnClick(this, e);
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
            this.lblName = new Label();
            this.btnOpen = new Button();
            this.SuspendLayout();
            // 
            // lblName
            // 
            this.lblName.Location = new Point(0, 6);
            this.lblName.Name = "lblName";
            this.lblName.Size = new Size(149, 13);
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Popup";
            // 
            // btnOpen
            // 
            this.btnOpen.Location = new Point(161, 0);
            this.btnOpen.Name = "btnOpen";
            this.btnOpen.Size = new Size(75, 25);
            this.btnOpen.TabIndex = 1;
            this.btnOpen.UseVisualStyleBackColor = true;
            this.btnOpen.Click += new EventHandler(this.btnOpen_Click);
            // 
            // PopupButton
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.btnOpen);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Size = new Size(380, 27);
            this.ResumeLayout(false);
        }
    }
}
