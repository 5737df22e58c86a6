using System;
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    partial class AssistiveSettings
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.lblGroupHeader = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lblGroupText = new System.Windows.Forms.Label();
            this.btnSetting = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblGroupHeader
            // 
            this.lblGroupHeader.AutoSize = true;
            this.lblGroupHeader.ForeColor = System.Drawing.Color.MediumBlue;
            this.lblGroupHeader.Location = new System.Drawing.Point(3, 0);
            this.lblGroupHeader.Name = "lblGroupHeader";
            this.lblGroupHeader.Size = new System.Drawing.Size(129, 13);
            this.lblGroupHeader.TabIndex = 7;
            this.lblGroupHeader.Text = "Question Assistive Setting";
            // 
            // panel1
            // 
            this.panel1.BackColor = Color.Silver;
            this.panel1.Location = new System.Drawing.Point(137, 7);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(223, 1);
            this.panel1.TabIndex = 10;
            // 
            // lblGroupText
            // 
            this.lblGroupText.AutoSize = true;
            this.lblGroupText.Location = new System.Drawing.Point(14, 21);
            this.lblGroupText.Name = "lblGroupText";
            this.lblGroupText.Size = new System.Drawing.Size(242, 13);
            this.lblGroupText.TabIndex = 8;
            this.lblGroupText.Text = "Edit Hint, Lookup and Feedback for the Question.";
            // 
            // btnSetting
            // 
            this.btnSetting.Location = new System.Drawing.Point(290, 37);
            this.btnSetting.Name = "btnSetting";
            this.btnSetting.Size = new System.Drawing.Size(75, 25);
            this.btnSetting.TabIndex = 9;
            this.btnSetting.Text = "Settings...";
            this.btnSetting.UseVisualStyleBackColor = true;
            this.btnSetting.Click += new System.EventHandler(this.btnSetting_Click);
            // 
            // AssistiveSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblGroupHeader);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.lblGroupText);
            this.Controls.Add(this.btnSetting);
            this.Name = "AssistiveSettings";
            this.Size = new System.Drawing.Size(370, 66);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblGroupHeader;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label lblGroupText;
        private System.Windows.Forms.Button btnSetting;
    }
}
