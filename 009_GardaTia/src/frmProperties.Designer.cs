using System.Drawing.Drawing2D;
using SuiteActivation;
namespace GardaTia
{
    partial class frmProperties
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            System.Windows.Forms.Application.ThreadException -= new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmProperties));
            this.pnlContent = new System.Windows.Forms.Panel();
            this.btnKnowMore = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.pnlActivityDescription = new System.Windows.Forms.Panel();
            this.lblActivityDescription = new System.Windows.Forms.Label();
            this.tcMain = new GardaTia.UI.Controls.BrilanixTabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.lblActivityName = new System.Windows.Forms.Label();
            this.hlpBrilanix = new System.Windows.Forms.HelpProvider();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.picBottom = new System.Windows.Forms.PictureBox();
            this.pnlTopbar = new BufferedPanel();
            this.btnPreview = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.axActivityPreview = new AxShockwaveFlashObjects.AxShockwaveFlash();
            this.pnlContent.SuspendLayout();
            this.pnlActivityDescription.SuspendLayout();
            this.tcMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picBottom)).BeginInit();
            this.pnlTopbar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.axActivityPreview)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlContent
            // 
            this.pnlContent.BackColor = System.Drawing.SystemColors.Control;
            this.pnlContent.Controls.Add(this.btnKnowMore);
            this.pnlContent.Controls.Add(this.label2);
            this.pnlContent.Controls.Add(this.label1);
            this.pnlContent.Controls.Add(this.axActivityPreview);
            this.pnlContent.Controls.Add(this.pnlActivityDescription);
            this.pnlContent.Controls.Add(this.tcMain);
            this.pnlContent.Controls.Add(this.lblActivityName);
            this.pnlContent.Location = new System.Drawing.Point(10, 25);
            this.pnlContent.Name = "pnlContent";
            this.pnlContent.Size = new System.Drawing.Size(723, 525);
            this.pnlContent.TabIndex = 3;
            // 
            // btnKnowMore
            // 
            this.btnKnowMore.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnKnowMore.BackColor = System.Drawing.Color.Transparent;
            this.btnKnowMore.BackgroundImage = global::GardaTia.UI.Properties.Resources.buttonbg70x25;
            this.btnKnowMore.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnKnowMore.ForeColor = System.Drawing.Color.Black;
            this.btnKnowMore.Location = new System.Drawing.Point(188, 485);
            this.btnKnowMore.Name = "btnKnowMore";
            this.btnKnowMore.Size = new System.Drawing.Size(83, 25);
            this.btnKnowMore.TabIndex = 1;
            this.btnKnowMore.Text = "Know More...";
            this.btnKnowMore.UseVisualStyleBackColor = false;
            this.btnKnowMore.Click += new System.EventHandler(this.btnKnowMore_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(11, 78);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(67, 13);
            this.label2.TabIndex = 10;
            this.label2.Text = "Quick View";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(10, 15);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(138, 13);
            this.label1.TabIndex = 9;
            this.label1.Text = "Activity Customization:";
            // 
            // pnlActivityDescription
            // 
            this.pnlActivityDescription.AutoScroll = true;
            this.pnlActivityDescription.Controls.Add(this.lblActivityDescription);
            this.pnlActivityDescription.Location = new System.Drawing.Point(3, 314);
            this.pnlActivityDescription.Name = "pnlActivityDescription";
            this.pnlActivityDescription.Size = new System.Drawing.Size(288, 152);
            this.pnlActivityDescription.TabIndex = 6;
            // 
            // lblActivityDescription
            // 
            this.lblActivityDescription.Location = new System.Drawing.Point(6, 3);
            this.lblActivityDescription.Name = "lblActivityDescription";
            this.lblActivityDescription.Size = new System.Drawing.Size(262, 148);
            this.lblActivityDescription.TabIndex = 5;
            this.lblActivityDescription.Text = "Activity Description";
            // 
            // tcMain
            // 
            this.tcMain.Controls.Add(this.tabPage1);
            this.tcMain.Controls.Add(this.tabPage2);
            this.tcMain.Location = new System.Drawing.Point(295, 11);
            this.tcMain.Multiline = true;
            this.tcMain.Name = "tcMain";
            this.tcMain.PackName = "";
            this.tcMain.SelectedIndex = 0;
            this.tcMain.Size = new System.Drawing.Size(419, 500);
            this.tcMain.TabIndex = 0;
            this.tcMain.XmlData = null;
            this.tcMain.Changed += new System.EventHandler(this.tcMain_Changed);
            // 
            // tabPage1
            // 
            this.tabPage1.AutoScroll = true;
            this.tabPage1.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(411, 474);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "tabPage1";
            // 
            // tabPage2
            // 
            this.tabPage2.BackColor = System.Drawing.Color.White;
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(411, 474);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "tabPage2";
            // 
            // lblActivityName
            // 
            this.lblActivityName.AutoSize = true;
            this.lblActivityName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityName.Location = new System.Drawing.Point(148, 15);
            this.lblActivityName.Name = "lblActivityName";
            this.lblActivityName.Size = new System.Drawing.Size(41, 13);
            this.lblActivityName.TabIndex = 4;
            this.lblActivityName.Text = "label1";
            // 
            // btnOK
            // 
            this.btnOK.BackColor = System.Drawing.Color.Transparent;
            this.btnOK.BackgroundImage = global::GardaTia.UI.Properties.Resources.buttonbg70x25;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOK.ForeColor = System.Drawing.Color.Black;
            this.btnOK.Location = new System.Drawing.Point(563, 573);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(70, 25);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "&OK";
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.Transparent;
            this.btnCancel.BackgroundImage = global::GardaTia.UI.Properties.Resources.buttonbg70x25;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.ForeColor = System.Drawing.Color.Black;
            this.btnCancel.Location = new System.Drawing.Point(649, 573);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(70, 25);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // picBottom
            // 
            this.picBottom.Image = global::GardaTia.UI.Properties.Resources.newbottompart;
            this.picBottom.Location = new System.Drawing.Point(0, 550);
            this.picBottom.Name = "picBottom";
            this.picBottom.Size = new System.Drawing.Size(745, 68);
            this.picBottom.TabIndex = 5;
            this.picBottom.TabStop = false;
            // 
            // pnlTopbar
            // 
            this.pnlTopbar.BackgroundImage = global::GardaTia.UI.Properties.Resources.edit_top;
            this.pnlTopbar.Controls.Add(this.btnPreview);
            this.pnlTopbar.Controls.Add(this.btnEdit);
            this.pnlTopbar.Location = new System.Drawing.Point(0, 0);
            this.pnlTopbar.Name = "pnlTopbar";
            this.pnlTopbar.Size = new System.Drawing.Size(745, 25);
            this.pnlTopbar.TabIndex = 9;
            // 
            // btnPreview
            // 
            this.btnPreview.BackColor = System.Drawing.Color.Transparent;
            this.btnPreview.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnPreview.BackgroundImage")));
            this.btnPreview.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnPreview.Location = new System.Drawing.Point(108, 1);
            this.btnPreview.Name = "btnPreview";
            this.btnPreview.Size = new System.Drawing.Size(107, 23);
            this.btnPreview.TabIndex = 8;
            this.btnPreview.UseVisualStyleBackColor = false;
            this.btnPreview.Paint += new System.Windows.Forms.PaintEventHandler(this.btnPreview_Paint);
            this.btnPreview.Click += new System.EventHandler(this.btnPreview_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.BackColor = System.Drawing.Color.Transparent;
            this.btnEdit.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnEdit.BackgroundImage")));
            this.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnEdit.Location = new System.Drawing.Point(15, 1);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(107, 23);
            this.btnEdit.TabIndex = 7;
            this.btnEdit.UseVisualStyleBackColor = false;
            this.btnEdit.Paint += new System.Windows.Forms.PaintEventHandler(this.btnEdit_Paint);
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // axActivityPreview
            // 
            this.axActivityPreview.Enabled = true;
            this.axActivityPreview.Location = new System.Drawing.Point(11, 100);
            this.axActivityPreview.Name = "axActivityPreview";
            this.axActivityPreview.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("axActivityPreview.OcxState")));
            this.axActivityPreview.Size = new System.Drawing.Size(260, 195);
            this.axActivityPreview.TabIndex = 8;
            // 
            // frmProperties
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(744, 618);
            this.Controls.Add(this.pnlTopbar);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.pnlContent);
            this.Controls.Add(this.picBottom);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmProperties";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Activity Customization";
            this.Load += new System.EventHandler(this.frmProperties_Load);
            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(this.frmProperties_HelpButtonClicked_1);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmProperties_FormClosing);
            this.Shown += new System.EventHandler(this.frmProperties_Shown);
            this.pnlContent.ResumeLayout(false);
            this.pnlContent.PerformLayout();
            this.pnlActivityDescription.ResumeLayout(false);
            this.tcMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picBottom)).EndInit();
            this.pnlTopbar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.axActivityPreview)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel pnlContent;
        private System.Windows.Forms.PictureBox picBottom;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblActivityDescription;
        private System.Windows.Forms.Label lblActivityName;
        private System.Windows.Forms.Panel pnlActivityDescription;
        private GardaTia.UI.Controls.BrilanixTabControl tcMain;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        public System.Windows.Forms.HelpProvider hlpBrilanix;
        private BufferedPanel pnlTopbar;
        private System.Windows.Forms.Button btnPreview;
        private System.Windows.Forms.Button btnEdit;
        private AxShockwaveFlashObjects.AxShockwaveFlash axActivityPreview;
        private System.Windows.Forms.Button btnKnowMore;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
    }
}
