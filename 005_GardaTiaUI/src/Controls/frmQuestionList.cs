/*
 * Hosts a QuestionList in a fixed-size window titled with the application name. XmlData passes
 * straight through to the list, which keeps the node. The Close button just closes the window.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using GardaTia.Resources;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Window around a QuestionList, opened by a "simple" popup whose name mentions questions.
    /// The list edits the node it is given in place.
    /// </summary>
    public class frmQuestionList : Form
    {
        private QuestionList questionList1;
        private Button btnClose;
        private System.ComponentModel.IContainer components = null;

        public frmQuestionList()
        {
            InitializeComponent();
            Text = ResourceHandler.ApplicationName + " - Questions";
        }

        public XmlNode XmlData
        {
            get { return questionList1.XmlData; }
            set { questionList1.XmlData = value; }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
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
        /// The button position and window height follow the list's size at construction. For
        /// example, a list at top 10 that is 300 high ends at 310, which puts the button at 318 and
        /// the client height at 353.
        /// </summary>
        private void InitializeComponent()
        {
            this.questionList1 = new QuestionList();
            this.btnClose = new Button();
            this.SuspendLayout();
            // 
            // questionList1
            // 
            this.questionList1.Location = new Point(10, 10);
            this.questionList1.Name = "questionList1";
            this.questionList1.TabIndex = 0;
            // 
            // btnClose
            // 
            this.btnClose.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
            this.btnClose.Location = new Point(315, this.questionList1.Bottom + 8);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new Size(70, 25);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "&Close";
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            // 
            // frmQuestionList
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(395, this.btnClose.Bottom + 10);
            this.Controls.Add(this.questionList1);
            this.Controls.Add(this.btnClose);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmQuestionList";
            this.ResumeLayout(false);
        }
    }
}
