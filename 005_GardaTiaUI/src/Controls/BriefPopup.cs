using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Button for a Popup of type "brief": a click raises btnClick and the host opens frmItems on a
    /// copy of the popup node, putting the edited node back on OK.
    /// </summary>
    public class BriefPopup : UserControl, IBrilanixControl
    {
        private Label lblName;
        private Button btnOpen;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public BriefPopup()
        {
            InitializeComponent();
        }

        [Category("Brilanix Control")]
        public event EventHandler btnClick;

        [Category("Brilanix Control")]
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set
            {
                if (value != null)
                {
                    _xmlData = value;
                    lblName.Text = value.Attributes["name"].Value;
                }
            }
        }

        private void btnOpen_Click(object sender, EventArgs e)
        {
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
            this.btnOpen.Text = "Edit...";
            this.btnOpen.UseVisualStyleBackColor = true;
            this.btnOpen.Click += new EventHandler(this.btnOpen_Click);
            // 
            // BriefPopup
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.btnOpen);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "BriefPopup";
            this.Size = new Size(380, 27);
            this.ResumeLayout(false);
        }
    }
}
