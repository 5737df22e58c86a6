/*
 * Lets the user pick an image file for an XML setting item, showing the item's name and the file
 * part of its "value". A pick writes the file name and pixel size into "value", adds the item name
 * with the full path to ResourceHandler.Images and then raises Changed. XmlData must be set before
 * Browse is used, because the click handler writes straight into that node.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using GardaTia.Resources;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Image file picker. The item's "value" holds "file*width*height" (as NormalSettings reads
    /// it); a picked file is written there, registered in ResourceHandler.Images under the item's
    /// "name" (the file the activity is published with) and Changed is raised.
    /// </summary>
    public class ImageControl : UserControl, IBrilanixControl
    {
        private Label lblImage;
        private TextBox txtImage;
        private Button btnBrowse;
        private XmlNode _xmlData = null;
        private IContainer components = null;

        public ImageControl()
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
                // A null node is ignored and the previous one stays in use.
                if (value != null)
                {
                    _xmlData = value;
                    lblImage.Text = value.Attributes["name"].Value;
                    // Only the part before the first "*" is shown, so "logo.png*120*80" shows
                    // "logo.png"; a value without "*" is shown whole.
                    txtImage.Text = value.Attributes["value"].Value.Split("*".ToCharArray())[0];
                }
            }
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "Images (*.jpg;*.jpeg;*.png;*.gif;*.bmp)|*.jpg;*.jpeg;*.png;*.gif;*.bmp";
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            // Disposing the image at once releases the file that Image.FromFile keeps open.
            using (Image img = Image.FromFile(dlg.FileName))
            {
                // Picking C:\pics\logo.png of 120 by 80 pixels stores "logo.png*120*80"; the full
                // path goes only to ResourceHandler.
                _xmlData.Attributes["value"].Value = Path.GetFileName(dlg.FileName) + "*" + img.Width + "*" + img.Height;
            }
            ResourceHandler.Images.Add(new DictionaryEntry(_xmlData.Attributes["name"].Value, dlg.FileName));
            txtImage.Text = Path.GetFileName(dlg.FileName);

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
            this.lblImage = new Label();
            this.txtImage = new TextBox();
            this.btnBrowse = new Button();
            this.SuspendLayout();
            // 
            // lblImage
            // 
            this.lblImage.Location = new Point(0, 4);
            this.lblImage.Name = "lblImage";
            this.lblImage.Size = new Size(149, 13);
            this.lblImage.TabIndex = 0;
            this.lblImage.Text = "Image";
            // 
            // txtImage
            // 
            this.txtImage.BackColor = SystemColors.ControlLightLight;
            this.txtImage.Location = new Point(161, 0);
            this.txtImage.Name = "txtImage";
            this.txtImage.ReadOnly = true;
            this.txtImage.Size = new Size(180, 21);
            this.txtImage.TabIndex = 1;
            // 
            // btnBrowse
            // 
            this.btnBrowse.Location = new Point(346, 0);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new Size(30, 21);
            this.btnBrowse.TabIndex = 2;
            this.btnBrowse.Text = "...";
            this.btnBrowse.UseVisualStyleBackColor = true;
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            // 
            // ImageControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.lblImage);
            this.Controls.Add(this.txtImage);
            this.Controls.Add(this.btnBrowse);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "ImageControl";
            this.Size = new Size(380, 24);
            this.ResumeLayout(false);
        }
    }
}
