namespace GardaTia.UI
{
    partial class frmQuestionEditor
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmQuestionEditor));
            this.cmbQuestionType = new System.Windows.Forms.ComboBox();
            this.lblQuestionType = new System.Windows.Forms.Label();
            this.lblHeader = new System.Windows.Forms.Label();
            this.lblGroupTest = new System.Windows.Forms.Label();
            this.btnQASetting = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.lblFeedback = new System.Windows.Forms.Label();
            this.txtFeedback = new System.Windows.Forms.TextBox();
            this.lblHint = new System.Windows.Forms.Label();
            this.txtHint = new System.Windows.Forms.TextBox();
            this.lblLookup = new System.Windows.Forms.Label();
            this.txtLookup = new System.Windows.Forms.TextBox();
            this.grpMain = new System.Windows.Forms.Panel();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.hlpBrilanix = new System.Windows.Forms.HelpProvider();
            this.lblQuesScore = new System.Windows.Forms.Label();
            this.txtQuesScore = new System.Windows.Forms.TextBox();
            this.lblDiffLevel = new System.Windows.Forms.Label();
            this.cmbQuesDiffLevel = new System.Windows.Forms.ComboBox();
            this.mcmaType1 = new GardaTia.UI.Controls.MCMAType();
            this.grpMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmbQuestionType
            // 
            this.cmbQuestionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbQuestionType.FormattingEnabled = true;
            this.cmbQuestionType.Location = new System.Drawing.Point(400, 33);
            this.cmbQuestionType.Name = "cmbQuestionType";
            this.cmbQuestionType.Size = new System.Drawing.Size(270, 21);
            this.cmbQuestionType.TabIndex = 1;
            this.cmbQuestionType.SelectedIndexChanged += new System.EventHandler(this.cmbQuestionType_SelectedIndexChanged);
            // 
            // lblQuestionType
            // 
            this.lblQuestionType.AutoSize = true;
            this.lblQuestionType.ForeColor = System.Drawing.Color.Brown;
            this.lblQuestionType.Location = new System.Drawing.Point(400, 15);
            this.lblQuestionType.Name = "lblQuestionType";
            this.lblQuestionType.Size = new System.Drawing.Size(77, 13);
            this.lblQuestionType.TabIndex = 0;
            this.lblQuestionType.Text = "Question Type";
            // 
            // lblHeader
            // 
            this.lblHeader.AutoSize = true;
            this.lblHeader.Location = new System.Drawing.Point(18, 376);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Size = new System.Drawing.Size(35, 13);
            this.lblHeader.TabIndex = 3;
            this.lblHeader.Text = "Question Assistive Settings";
            // 
            // lblGroupTest
            // 
            this.lblGroupTest.AutoSize = true;
            this.lblGroupTest.Location = new System.Drawing.Point(49, 402);
            this.lblGroupTest.Name = "lblGroupTest";
            this.lblGroupTest.Size = new System.Drawing.Size(35, 13);
            this.lblGroupTest.TabIndex = 4;
            this.lblGroupTest.Text = "Edit Hint, Lookup and Feedback for the Question.";
            // 
            // btnQASetting
            // 
            this.btnQASetting.Location = new System.Drawing.Point(302, 392);
            this.btnQASetting.Name = "btnQASetting";
            this.btnQASetting.Size = new System.Drawing.Size(75, 23);
            this.btnQASetting.TabIndex = 5;
            this.btnQASetting.Text = "button1";
            this.btnQASetting.UseVisualStyleBackColor = true;
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(302, 392);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(75, 23);
            this.button1.TabIndex = 5;
            this.button1.Text = "button1";
            this.button1.UseVisualStyleBackColor = true;
            // 
            // lblFeedback
            // 
            this.lblFeedback.AutoSize = true;
            this.lblFeedback.ForeColor = System.Drawing.Color.Brown;
            this.lblFeedback.Location = new System.Drawing.Point(400, 109);
            this.lblFeedback.Name = "lblFeedback";
            this.lblFeedback.Size = new System.Drawing.Size(78, 13);
            this.lblFeedback.TabIndex = 7;
            this.lblFeedback.Text = "Feedback Text";
            // 
            // txtFeedback
            // 
            this.txtFeedback.Location = new System.Drawing.Point(400, 126);
            this.txtFeedback.MaxLength = 300;
            this.txtFeedback.Multiline = true;
            this.txtFeedback.Name = "txtFeedback";
            this.txtFeedback.Size = new System.Drawing.Size(270, 52);
            this.txtFeedback.TabIndex = 8;
            this.txtFeedback.Text = "Feedback text for this question will be displayed on click of Feedback button in the preview mode.";
            this.txtFeedback.Leave += new System.EventHandler(this.txt_Leave);
            // 
            // lblHint
            // 
            this.lblHint.AutoSize = true;
            this.lblHint.ForeColor = System.Drawing.Color.Brown;
            this.lblHint.Location = new System.Drawing.Point(400, 182);
            this.lblHint.Name = "lblHint";
            this.lblHint.Size = new System.Drawing.Size(51, 13);
            this.lblHint.TabIndex = 10;
            this.lblHint.Text = "Hint Text";
            // 
            // txtHint
            // 
            this.txtHint.Location = new System.Drawing.Point(400, 199);
            this.txtHint.MaxLength = 300;
            this.txtHint.Multiline = true;
            this.txtHint.Name = "txtHint";
            this.txtHint.Size = new System.Drawing.Size(270, 52);
            this.txtHint.TabIndex = 11;
            this.txtHint.Text = "Hint text for this question will be displayed on click of Hint button in the preview mode.";
            this.txtHint.Leave += new System.EventHandler(this.txt_Leave);
            // 
            // lblLookup
            // 
            this.lblLookup.AutoSize = true;
            this.lblLookup.ForeColor = System.Drawing.Color.Brown;
            this.lblLookup.Location = new System.Drawing.Point(400, 255);
            this.lblLookup.Name = "lblLookup";
            this.lblLookup.Size = new System.Drawing.Size(66, 13);
            this.lblLookup.TabIndex = 12;
            this.lblLookup.Text = "Lookup Text";
            // 
            // txtLookup
            // 
            this.txtLookup.Location = new System.Drawing.Point(400, 272);
            this.txtLookup.MaxLength = 90;
            this.txtLookup.Multiline = true;
            this.txtLookup.Name = "txtLookup";
            this.txtLookup.Size = new System.Drawing.Size(270, 52);
            this.txtLookup.TabIndex = 13;
            this.txtLookup.Text = "In preview mode, click the peel area towards the right bottom of the activity to view text.";
            this.txtLookup.Leave += new System.EventHandler(this.txt_Leave);
            // 
            // grpMain
            // 
            this.grpMain.Controls.Add(this.mcmaType1);
            this.grpMain.Location = new System.Drawing.Point(8, 12);
            this.grpMain.Name = "grpMain";
            this.grpMain.Size = new System.Drawing.Size(380, 315);
            this.grpMain.TabIndex = 14;
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.BackColor = System.Drawing.Color.Transparent;
            this.btnOk.BackgroundImage = GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
            this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOk.ForeColor = System.Drawing.Color.Black;
            this.btnOk.Location = new System.Drawing.Point(516, 340);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(70, 25);
            this.btnOk.TabIndex = 1;
            this.btnOk.Text = "&OK";
            this.btnOk.UseVisualStyleBackColor = false;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.BackColor = System.Drawing.Color.Transparent;
            this.btnCancel.BackgroundImage = GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.ForeColor = System.Drawing.Color.Black;
            this.btnCancel.Location = new System.Drawing.Point(599, 340);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(70, 25);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblQuesScore
            // 
            this.lblQuesScore.AutoSize = true;
            this.lblQuesScore.ForeColor = System.Drawing.Color.Brown;
            this.lblQuesScore.Location = new System.Drawing.Point(400, 64);
            this.lblQuesScore.Name = "lblQuesScore";
            this.lblQuesScore.Size = new System.Drawing.Size(80, 13);
            this.lblQuesScore.TabIndex = 15;
            this.lblQuesScore.Text = "Question Score";
            this.lblQuesScore.Visible = false;
            // 
            // txtQuesScore
            // 
            this.txtQuesScore.Location = new System.Drawing.Point(526, 59);
            this.txtQuesScore.MaxLength = 3;
            this.txtQuesScore.Name = "txtQuesScore";
            this.txtQuesScore.Size = new System.Drawing.Size(63, 21);
            this.txtQuesScore.TabIndex = 16;
            this.txtQuesScore.Visible = false;
            this.txtQuesScore.Leave += new System.EventHandler(this.txt_Leave);
            this.txtQuesScore.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtQuesScore_KeyPress);
            // 
            // lblDiffLevel
            // 
            this.lblDiffLevel.AutoSize = true;
            this.lblDiffLevel.ForeColor = System.Drawing.Color.Brown;
            this.lblDiffLevel.Location = new System.Drawing.Point(400, 88);
            this.lblDiffLevel.Name = "lblDiffLevel";
            this.lblDiffLevel.Size = new System.Drawing.Size(123, 13);
            this.lblDiffLevel.TabIndex = 17;
            this.lblDiffLevel.Text = "Question Difficulty Level";
            this.lblDiffLevel.Visible = false;
            // 
            // cmbQuesDiffLevel
            // 
            this.cmbQuesDiffLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbQuesDiffLevel.FormattingEnabled = true;
            this.cmbQuesDiffLevel.Location = new System.Drawing.Point(526, 85);
            this.cmbQuesDiffLevel.Name = "cmbQuesDiffLevel";
            this.cmbQuesDiffLevel.Size = new System.Drawing.Size(96, 21);
            this.cmbQuesDiffLevel.TabIndex = 18;
            this.cmbQuesDiffLevel.Visible = false;
            // 
            // mcmaType1
            // 
            this.mcmaType1.Answer = ((System.Collections.Generic.List<string>)(resources.GetObject("mcmaType1.Answer")));
            this.mcmaType1.BlankChoice = false;
            this.mcmaType1.CancelCliked = false;
            this.mcmaType1.CheckForAnswer = false;
            this.mcmaType1.Choices = ((System.Collections.Generic.List<string>)(resources.GetObject("mcmaType1.Choices")));
            this.mcmaType1.DoneChecking = true;
            this.mcmaType1.EditMode = false;
            this.mcmaType1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mcmaType1.Location = new System.Drawing.Point(0, 0);
            this.mcmaType1.MarkCorrectAnswer = true;
            this.mcmaType1.MaxChoices = 0;
            this.mcmaType1.Name = "mcmaType1";
            this.mcmaType1.OptionsAndAnswers = ((System.Collections.Generic.Dictionary<string, bool>)(resources.GetObject("mcmaType1.OptionsAndAnswers")));
            this.mcmaType1.QuestionText = "";
            this.mcmaType1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.mcmaType1.Size = new System.Drawing.Size(378, 314);
            this.mcmaType1.TabIndex = 0;
            this.mcmaType1.TabIndex1 = 12;
            this.mcmaType1.XmlData = null;
            // 
            // frmQuestionEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(683, 377);
            this.Controls.Add(this.cmbQuesDiffLevel);
            this.Controls.Add(this.lblDiffLevel);
            this.Controls.Add(this.txtQuesScore);
            this.Controls.Add(this.lblQuesScore);
            this.Controls.Add(this.grpMain);
            this.Controls.Add(this.lblLookup);
            this.Controls.Add(this.txtLookup);
            this.Controls.Add(this.lblHint);
            this.Controls.Add(this.txtHint);
            this.Controls.Add(this.lblFeedback);
            this.Controls.Add(this.txtFeedback);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblQuestionType);
            this.Controls.Add(this.cmbQuestionType);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmQuestionEditor";
            this.Text = "Question Editor";
            this.Load += new System.EventHandler(this.frmQuestionEditor_Load);
            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(this.frmQuestionEditor_HelpButtonClicked);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmQuestionEditor_FormClosing);
            this.grpMain.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.ComboBox cmbQuestionType;
        private System.Windows.Forms.Label lblQuestionType;
        private System.Windows.Forms.Label lblHeader;
        private System.Windows.Forms.Label lblGroupTest;
        private System.Windows.Forms.Button btnQASetting;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Label lblFeedback;
        private System.Windows.Forms.TextBox txtFeedback;
        private System.Windows.Forms.Label lblHint;
        private System.Windows.Forms.TextBox txtHint;
        private System.Windows.Forms.Label lblLookup;
        private System.Windows.Forms.TextBox txtLookup;
        private System.Windows.Forms.Panel grpMain;
        private GardaTia.UI.Controls.MCMAType mcmaType1;
        public System.Windows.Forms.HelpProvider hlpBrilanix;
        private System.Windows.Forms.Label lblQuesScore;
        private System.Windows.Forms.TextBox txtQuesScore;
        private System.Windows.Forms.Label lblDiffLevel;
        private System.Windows.Forms.ComboBox cmbQuesDiffLevel;
    }
}
