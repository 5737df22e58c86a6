/*
 * A dialog that lets the user choose which of feedback, hint and lookup to show and type a text
 * for each one chosen. Ticking a box inserts a label, a multiline text box and a divider line
 * under it and grows the form; unticking removes them again. The three texts travel through
 * FeedbackText, HintText and LookupText: Load copies them into whatever text boxes exist, and OK
 * copies the boxes back. Callers set the Show and text properties before showing the form, because
 * setting a Show property to true is what creates the text box that Load fills.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GardaTia.Resources;

namespace GardaTia.UI.Controls
{
    public class frmQASettings : Form
    {
        #region Component Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmQASettings));
            this.chkFeedback = new System.Windows.Forms.CheckBox();
            this.chkHint = new System.Windows.Forms.CheckBox();
            this.chkLookup = new System.Windows.Forms.CheckBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // chkFeedback
            // 
            this.chkFeedback.Location = new System.Drawing.Point(12, 12);
            this.chkFeedback.Name = "chkFeedback";
            this.chkFeedback.Size = new System.Drawing.Size(107, 19);
            this.chkFeedback.TabIndex = 0;
            this.chkFeedback.Text = "Show Feedback";
            this.chkFeedback.UseVisualStyleBackColor = true;
            this.chkFeedback.CheckedChanged += new System.EventHandler(this.Chk_Changed);
            // 
            // chkHint
            // 
            this.chkHint.Location = new System.Drawing.Point(12, 37);
            this.chkHint.Name = "chkHint";
            this.chkHint.Size = new System.Drawing.Size(107, 17);
            this.chkHint.TabIndex = 1;
            this.chkHint.Text = "Show Hint";
            this.chkHint.UseVisualStyleBackColor = true;
            this.chkHint.CheckedChanged += new System.EventHandler(this.Chk_Changed);
            // 
            // chkLookup
            // 
            this.chkLookup.Location = new System.Drawing.Point(12, 62);
            this.chkLookup.Name = "chkLookup";
            this.chkLookup.Size = new System.Drawing.Size(107, 17);
            this.chkLookup.TabIndex = 2;
            this.chkLookup.Text = "Show Lookup";
            this.chkLookup.UseVisualStyleBackColor = true;
            this.chkLookup.CheckedChanged += new System.EventHandler(this.Chk_Changed);
            // 
            // btnOk
            // 
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(239, 89);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 3;
            this.btnOk.Text = "&OK";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(320, 89);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // frmQASettings
            // 
            this.ClientSize = new System.Drawing.Size(407, 120);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.chkLookup);
            this.Controls.Add(this.chkHint);
            this.Controls.Add(this.chkFeedback);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmQASettings";
            this.Load += new System.EventHandler(this.frmQASettings_Load);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Setting a different value fires Chk_Changed, so the input row for that box is added or
        /// removed at once, even before the form is shown.
        /// </summary>
        public bool ShowFeedback
        {
            get { return chkFeedback.Checked; }
            set { chkFeedback.Checked = value; }
        }
        public bool ShowHint
        {
            get { return chkHint.Checked; }
            set { chkHint.Checked = value; }
        }
        public bool ShowLookup
        {
            get { return chkLookup.Checked; }
            set { chkLookup.Checked = value; }
        }

        #region "Properties"

        /// <summary>
        /// Texts are kept in fields, not in the text boxes. A box unticked when OK is pressed
        /// leaves its field unchanged.
        /// </summary>
        private string _feedbackText = string.Empty;
        public string FeedbackText
        {
            get { return _feedbackText; }
            set { _feedbackText = value; }
        }

        private string _hintText = string.Empty;
        public string HintText
        {
            get { return _hintText; }
            set { _hintText = value; }
        }
        private string _lookupText = string.Empty;
        public string LookupText
        {
            get { return _lookupText; }
            set { _lookupText = value; }
        }

        #endregion 

        private System.Windows.Forms.CheckBox chkFeedback;
        private System.Windows.Forms.CheckBox chkHint;
        private System.Windows.Forms.CheckBox chkLookup;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;

        private System.ComponentModel.IContainer components = null;

        public frmQASettings()
        {
            InitializeComponent();
        }

        /// <summary>
        /// All three checkboxes share this handler, which only passes the clicked box on.
        /// </summary>
        private void Chk_Changed(object sender, EventArgs e)
        {
            AddRemoveInputControls(sender as CheckBox);
        }

        /// <summary>
        /// Adds or removes one 50-pixel input row under the given checkbox. Added controls are
        /// tagged with the checkbox name, which is how they are found again for removal and matched
        /// in Load and OK.
        /// </summary>
        private void AddRemoveInputControls(CheckBox chk)
        {
            Control lblToRemove = null;
            Control txtToRemove = null;
            Control lnToRemove = null;

            if (chk.Checked)
            {
                // Moves every control below the checkbox down 50 pixels. Ticking chkFeedback at
                // Top 12 moves chkHint from 37 to 87 and the buttons from 89 to 139.
                foreach (Control ctrl in Controls)
                {
                    if (ctrl.Top > chk.Top)
                        ctrl.Top += 50;
                }

                Label lbl = new Label();
                // Substring(4) keeps the checkbox text from its fifth character on, so Show Hint
                // gives " Hint Text", leading space included.
                lbl.Text = chk.Text.Substring(4) + " Text";
                lbl.Location = new Point(chk.Left, chk.Top + chk.Height + 3);
                lbl.Tag = chk.Name;

                TextBox txt = new TextBox();
                txt.Multiline = true;
                txt.Height = 45;
                // With the label's default width of 100 and the Cancel button's right edge at 395,
                // the width is 395 - 100 - 10 = 285.
                txt.Width = (btnCancel.Left + btnCancel.Width) - lbl.Width - 10;
                txt.Text = chk.Text.Substring(4) + " Text";
                txt.Location = new Point(lbl.Left + lbl.Width, chk.Top + chk.Height + 3);
                txt.Tag = chk.Name;

                Panel pnl = new Panel();
                pnl.Tag = chk.Name;
                pnl.BackColor = Color.Silver;
                pnl.Height = 2;
                pnl.Width = (txt.Left + txt.Width) - 10;
                pnl.Location = new Point(lbl.Left, txt.Top + txt.Height + 3);

                Controls.Add(lbl);
                Controls.Add(txt);
                Controls.Add(pnl);

                Height += 50;
            }
            else
            {
                // Only added controls carry a Tag, and the type tests run first, so the designer's
                // checkboxes and buttons never reach Tag.ToString().
                foreach (Control ctrl in Controls)
                {
                    if (ctrl is Label && ctrl.Tag.ToString().Equals(chk.Name))
                        lblToRemove = ctrl;
                    if (ctrl is TextBox && ctrl.Tag.ToString().Equals(chk.Name))
                        txtToRemove = ctrl;
                    if (ctrl is Panel && ctrl.Tag.ToString().Equals(chk.Name))
                        lnToRemove = ctrl;
                }

                Controls.Remove(lblToRemove);
                Controls.Remove(txtToRemove);
                Controls.Remove(lnToRemove);

                // The form shrinks first, then the remaining controls below the checkbox move back
                // up by the same 50 pixels.
                Height -= 50;

                foreach (Control ctrl in Controls)
                {
                    if (ctrl.Top > chk.Top)
                        ctrl.Top -= 50;
                }
            }
        }

        /// <summary>
        /// Runs before the form closes with OK. Tags are checkbox names such as chkFeedback, so
        /// each text box feeds exactly one field.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            TextBox t;
            foreach (Control ctrl in Controls)
            {
                if (ctrl is TextBox)
                { 
                    t = ctrl as TextBox;

                    if (ctrl.Tag.ToString().ToLower().Contains("feedback"))
                        _feedbackText = t.Text;
                    if (ctrl.Tag.ToString().ToLower().Contains("hint"))
                        _hintText = t.Text;
                    if (ctrl.Tag.ToString().ToLower().Contains("lookup"))
                        _lookupText = t.Text;
                }
            }
        }

        private void chk_Changed(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Only boxes already ticked through the Show properties have text boxes at this point.
        /// Their placeholder text is replaced with the stored texts.
        /// </summary>
        private void frmQASettings_Load(object sender, EventArgs e)
        {
            TextBox t;
            foreach (Control ctrl in Controls)
            {
                if (ctrl is TextBox && ctrl.Tag != null)
                {
                    t = ctrl as TextBox;

                    if (ctrl.Tag.ToString().ToLower().Contains("feedback"))
                        t.Text = _feedbackText;
                    if (ctrl.Tag.ToString().ToLower().Contains("hint"))
                        t.Text = _hintText;
                    if (ctrl.Tag.ToString().ToLower().Contains("lookup"))
                        t.Text = _lookupText;
                }
            }
        }
    }
}
