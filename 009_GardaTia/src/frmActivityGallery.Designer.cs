namespace GardaTia
{
    partial class frmActivityGallery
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
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {

            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmActivityGallery));
            this.lblActivityName = new System.Windows.Forms.Label();
            this.lblActivityDescription = new System.Windows.Forms.Label();
            this.lblPackDescription = new System.Windows.Forms.Label();
            this.tooltip = new System.Windows.Forms.ToolTip(this.components);
            this.txtSearchItem = new System.Windows.Forms.TextBox();
            this.pnlDescription = new System.Windows.Forms.Panel();
            this.hlpBrilanix = new System.Windows.Forms.HelpProvider();
            this.btnCancel = new System.Windows.Forms.Button();
            this.picTopbar = new System.Windows.Forms.PictureBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.picBottombar = new System.Windows.Forms.PictureBox();
            this.pnlPackButtons = new System.Windows.Forms.Panel();
            this.picGallery_middle = new System.Windows.Forms.PictureBox();
            this.lblSearch = new System.Windows.Forms.Label();
            this.btnGo = new System.Windows.Forms.Button();
            this.flshObj_ActivityPreview = new AxShockwaveFlashObjects.AxShockwaveFlash();
            this.pnlNavigationLinks = new System.Windows.Forms.Panel();
            this.pnlCategories = new GardaTia.frmActivityGallery.BufferedPanel();
            this.pnlActivities = new GardaTia.frmActivityGallery.BufferedPanel();
            this.pnlGalleryTop = new GardaTia.frmActivityGallery.BufferedPanel();
            this.pnlPacks = new GardaTia.frmActivityGallery.BufferedPanel();
            this.pnlDescription.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picTopbar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picBottombar)).BeginInit();
            this.pnlPackButtons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picGallery_middle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.flshObj_ActivityPreview)).BeginInit();
            this.SuspendLayout();
            // 
            // lblActivityName
            // 
            this.lblActivityName.AutoSize = true;
            this.lblActivityName.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityName.ForeColor = System.Drawing.Color.Brown;
            this.lblActivityName.Location = new System.Drawing.Point(324, 295);
            this.lblActivityName.Name = "lblActivityName";
            this.lblActivityName.Size = new System.Drawing.Size(166, 14);
            this.lblActivityName.TabIndex = 9;
            this.lblActivityName.Text = "Mutiple Choice Question";
            // 
            // lblActivityDescription
            // 
            this.lblActivityDescription.BackColor = System.Drawing.SystemColors.Control;
            this.lblActivityDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblActivityDescription.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityDescription.Location = new System.Drawing.Point(324, 315);
            this.lblActivityDescription.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.lblActivityDescription.Name = "lblActivityDescription";
            this.lblActivityDescription.Padding = new System.Windows.Forms.Padding(3);
            this.lblActivityDescription.Size = new System.Drawing.Size(391, 163);
            this.lblActivityDescription.TabIndex = 0;
            this.lblActivityDescription.Text = "Activity Description";
            // 
            // lblPackDescription
            // 
            this.lblPackDescription.BackColor = System.Drawing.Color.Transparent;
            this.lblPackDescription.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPackDescription.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblPackDescription.Location = new System.Drawing.Point(7, 8);
            this.lblPackDescription.Name = "lblPackDescription";
            this.lblPackDescription.Size = new System.Drawing.Size(720, 43);
            this.lblPackDescription.TabIndex = 31;
            // 
            // txtSearchItem
            // 
            this.txtSearchItem.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtSearchItem.Location = new System.Drawing.Point(482, 95);
            this.txtSearchItem.Name = "txtSearchItem";
            this.txtSearchItem.Size = new System.Drawing.Size(196, 21);
            this.txtSearchItem.TabIndex = 1;
            this.tooltip.SetToolTip(this.txtSearchItem, "Type one or more words");
            this.txtSearchItem.Visible = false;
            this.txtSearchItem.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtSearchItem_KeyDown);
            // 
            // pnlDescription
            // 
            this.pnlDescription.AutoScroll = true;
            this.pnlDescription.AutoSize = true;
            this.pnlDescription.Controls.Add(this.lblPackDescription);
            this.pnlDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pnlDescription.Location = new System.Drawing.Point(1, 30);
            this.pnlDescription.Name = "pnlDescription";
            this.pnlDescription.Size = new System.Drawing.Size(730, 61);
            this.pnlDescription.TabIndex = 33;
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.Transparent;
            this.btnCancel.BackgroundImage = global::GardaTia.UI.Properties.Resources.buttonbg70x25;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.ForeColor = System.Drawing.Color.Black;
            this.btnCancel.Location = new System.Drawing.Point(645, 487);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(70, 25);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // picTopbar
            // 
            this.picTopbar.BackColor = System.Drawing.Color.Transparent;
            this.picTopbar.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("picTopbar.BackgroundImage")));
            this.picTopbar.Location = new System.Drawing.Point(0, 0);
            this.picTopbar.Name = "picTopbar";
            this.picTopbar.Size = new System.Drawing.Size(734, 29);
            this.picTopbar.TabIndex = 40;
            this.picTopbar.TabStop = false;
            // 
            // btnOk
            // 
            this.btnOk.BackColor = System.Drawing.Color.Transparent;
            this.btnOk.BackgroundImage = global::GardaTia.UI.Properties.Resources.buttonbg70x25;
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOk.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOk.ForeColor = System.Drawing.Color.Black;
            this.btnOk.Location = new System.Drawing.Point(567, 487);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(70, 25);
            this.btnOk.TabIndex = 6;
            this.btnOk.Text = "&OK";
            this.btnOk.UseVisualStyleBackColor = false;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // picBottombar
            // 
            this.picBottombar.BackColor = System.Drawing.Color.Transparent;
            this.picBottombar.BackgroundImage = global::GardaTia.UI.Properties.Resources.newbottompart;
            this.picBottombar.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.picBottombar.Location = new System.Drawing.Point(0, 519);
            this.picBottombar.Name = "picBottombar";
            this.picBottombar.Size = new System.Drawing.Size(734, 68);
            this.picBottombar.TabIndex = 38;
            this.picBottombar.TabStop = false;
            // 
            // pnlPackButtons
            // 
            this.pnlPackButtons.BackColor = System.Drawing.Color.Transparent;
            this.pnlPackButtons.BackgroundImage = global::GardaTia.UI.Properties.Resources.topbar1a1;
            this.pnlPackButtons.Controls.Add(this.picGallery_middle);
            this.pnlPackButtons.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pnlPackButtons.Location = new System.Drawing.Point(815, 530);
            this.pnlPackButtons.Name = "pnlPackButtons";
            this.pnlPackButtons.Size = new System.Drawing.Size(15, 17);
            this.pnlPackButtons.TabIndex = 32;
            this.pnlPackButtons.Visible = false;
            // 
            // picGallery_middle
            // 
            this.picGallery_middle.BackColor = System.Drawing.Color.Transparent;
            this.picGallery_middle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picGallery_middle.Location = new System.Drawing.Point(0, 0);
            this.picGallery_middle.Name = "picGallery_middle";
            this.picGallery_middle.Size = new System.Drawing.Size(15, 17);
            this.picGallery_middle.TabIndex = 3;
            this.picGallery_middle.TabStop = false;
            // 
            // lblSearch
            // 
            this.lblSearch.AutoSize = true;
            this.lblSearch.BackColor = System.Drawing.Color.Transparent;
            this.lblSearch.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSearch.Location = new System.Drawing.Point(409, 98);
            this.lblSearch.Name = "lblSearch";
            this.lblSearch.Size = new System.Drawing.Size(67, 13);
            this.lblSearch.TabIndex = 0;
            this.lblSearch.Text = "Search for";
            this.lblSearch.Visible = false;
            // 
            // btnGo
            // 
            this.btnGo.BackgroundImage = global::GardaTia.UI.Properties.Resources.go_bg;
            this.btnGo.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGo.Location = new System.Drawing.Point(684, 95);
            this.btnGo.Name = "btnGo";
            this.btnGo.Size = new System.Drawing.Size(31, 21);
            this.btnGo.TabIndex = 2;
            this.btnGo.Text = "&Go";
            this.btnGo.UseVisualStyleBackColor = true;
            this.btnGo.Visible = false;
            this.btnGo.Click += new System.EventHandler(this.btnGo_Click);
            // 
            // flshObj_ActivityPreview
            // 
            this.flshObj_ActivityPreview.Enabled = true;
            this.flshObj_ActivityPreview.Location = new System.Drawing.Point(18, 291);
            this.flshObj_ActivityPreview.Name = "flshObj_ActivityPreview";
            this.flshObj_ActivityPreview.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("flshObj_ActivityPreview.OcxState")));
            this.flshObj_ActivityPreview.Size = new System.Drawing.Size(260, 195);
            this.flshObj_ActivityPreview.TabIndex = 45;
            // 
            // pnlNavigationLinks
            // 
            this.pnlNavigationLinks.Location = new System.Drawing.Point(15, 121);
            this.pnlNavigationLinks.Name = "pnlNavigationLinks";
            this.pnlNavigationLinks.Size = new System.Drawing.Size(697, 29);
            this.pnlNavigationLinks.TabIndex = 47;
            this.pnlNavigationLinks.Visible = false;
            // 
            // pnlCategories
            // 
            this.pnlCategories.AutoScroll = true;
            this.pnlCategories.BackColor = System.Drawing.Color.Transparent;
            this.pnlCategories.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlCategories.BackgroundImage")));
            this.pnlCategories.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.pnlCategories.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pnlCategories.Location = new System.Drawing.Point(17, 150);
            this.pnlCategories.Name = "pnlCategories";
            this.pnlCategories.Size = new System.Drawing.Size(697, 130);
            this.pnlCategories.TabIndex = 46;
            // 
            // pnlActivities
            // 
            this.pnlActivities.AutoScroll = true;
            this.pnlActivities.BackColor = System.Drawing.Color.Transparent;
            this.pnlActivities.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlActivities.BackgroundImage")));
            this.pnlActivities.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.pnlActivities.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pnlActivities.Location = new System.Drawing.Point(18, 150);
            this.pnlActivities.Name = "pnlActivities";
            this.pnlActivities.Size = new System.Drawing.Size(697, 130);
            this.pnlActivities.TabIndex = 5;
            // 
            // pnlGalleryTop
            // 
            this.pnlGalleryTop.BackColor = System.Drawing.Color.Transparent;
            this.pnlGalleryTop.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pnlGalleryTop.Location = new System.Drawing.Point(15, 121);
            this.pnlGalleryTop.Name = "pnlGalleryTop";
            this.pnlGalleryTop.Size = new System.Drawing.Size(697, 34);
            this.pnlGalleryTop.TabIndex = 43;
            // 
            // pnlPacks
            // 
            this.pnlPacks.BackColor = System.Drawing.SystemColors.Control;
            this.pnlPacks.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlPacks.BackgroundImage")));
            this.pnlPacks.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pnlPacks.Location = new System.Drawing.Point(18, 149);
            this.pnlPacks.Name = "pnlPacks";
            this.pnlPacks.Size = new System.Drawing.Size(697, 130);
            this.pnlPacks.TabIndex = 6;
            // 
            // frmActivityGallery
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(734, 587);
            this.Controls.Add(this.pnlNavigationLinks);
            this.Controls.Add(this.pnlCategories);
            this.Controls.Add(this.pnlActivities);
            this.Controls.Add(this.lblSearch);
            this.Controls.Add(this.flshObj_ActivityPreview);
            this.Controls.Add(this.txtSearchItem);
            this.Controls.Add(this.lblActivityDescription);
            this.Controls.Add(this.btnGo);
            this.Controls.Add(this.pnlGalleryTop);
            this.Controls.Add(this.picTopbar);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.picBottombar);
            this.Controls.Add(this.lblActivityName);
            this.Controls.Add(this.pnlDescription);
            this.Controls.Add(this.pnlPackButtons);
            this.Controls.Add(this.pnlPacks);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmActivityGallery";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "YawnBuster Group Activity Gallery";
            this.Load += new System.EventHandler(this.frmActivityGallery_Load);
            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(this.frmActivityGallery_HelpButtonClicked);
            this.Shown += new System.EventHandler(this.frmActivityGallery_Shown);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmActivityGallery_FormClosing);
            this.pnlDescription.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picTopbar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picBottombar)).EndInit();
            this.pnlPackButtons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picGallery_middle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.flshObj_ActivityPreview)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblSearch;
        private System.Windows.Forms.TextBox txtSearchItem;
        private System.Windows.Forms.Button btnGo;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblActivityName;        
        private System.Windows.Forms.Label lblActivityDescription;
        private System.Windows.Forms.Label lblPackDescription;
        private System.Windows.Forms.ToolTip tooltip;
        private System.Windows.Forms.Panel pnlPackButtons;
        private System.Windows.Forms.Panel pnlDescription;
        private System.Windows.Forms.PictureBox picBottombar;
        private System.Windows.Forms.PictureBox picTopbar;
        private System.Windows.Forms.PictureBox picGallery_middle;        
        public System.Windows.Forms.HelpProvider hlpBrilanix;
        private BufferedPanel pnlGalleryTop;
        private BufferedPanel pnlActivities;
        private BufferedPanel pnlPacks;
        private AxShockwaveFlashObjects.AxShockwaveFlash flshObj_ActivityPreview;
        private BufferedPanel pnlCategories;
        private System.Windows.Forms.Panel pnlNavigationLinks;
    }
}
