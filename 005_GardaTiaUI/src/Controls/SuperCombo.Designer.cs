using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GardaTia.UI.Controls.Properties;


namespace GardaTia.UI.Controls
{
    partial class SuperCombo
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
            this.lblHeader = new System.Windows.Forms.Label();
            this.txtStyle = new System.Windows.Forms.TextBox();
            this.btnPopup = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblHeader
            // 
            this.lblHeader.Location = new System.Drawing.Point(0, 6);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Size = new System.Drawing.Size(150, 29);
            this.lblHeader.TabIndex = 0;
            this.lblHeader.Text = "label1";
            // 
            // txtStyle
            // 
            this.txtStyle.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.txtStyle.Location = new System.Drawing.Point(161, 2);
            this.txtStyle.Name = "txtStyle";
            this.txtStyle.ReadOnly = true;
            this.txtStyle.Size = new System.Drawing.Size(209, 21);
            this.txtStyle.TabIndex = 1;
            this.txtStyle.TextChanged += new System.EventHandler(this.txtStyle_TextChanged);
            // 
            // btnPopup
            // 
            this.btnPopup.BackgroundImage = Properties.Resources.bottomarrow;
            this.btnPopup.Location = new System.Drawing.Point(350, 2);
            this.btnPopup.Name = "btnPopup";
            this.btnPopup.Size = new System.Drawing.Size(20, 21);
            this.btnPopup.TabIndex = 2;
            this.btnPopup.UseVisualStyleBackColor = true;
            this.btnPopup.Click += new System.EventHandler(this.btnPopup_Click);
            // 
            // SuperCombo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnPopup);
            this.Controls.Add(this.txtStyle);
            this.Controls.Add(this.lblHeader);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "SuperCombo";
            this.Size = new System.Drawing.Size(375, 41);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblHeader;
        private System.Windows.Forms.TextBox txtStyle;
        public System.Windows.Forms.Button btnPopup;



    }
}
