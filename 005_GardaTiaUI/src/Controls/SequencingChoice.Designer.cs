using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GardaTia.UI.Controls.Properties;

namespace GardaTia.UI.Controls
{
    partial class SequencingChoice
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
            this.txtChoice = new System.Windows.Forms.TextBox();
            this.btnDelete = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // txtChoice
            // 
            this.txtChoice.Location = new System.Drawing.Point(3, 0);
            this.txtChoice.Name = "txtChoice";
            this.txtChoice.Size = new System.Drawing.Size(298, 20);
            this.txtChoice.TabIndex = 3;
            this.txtChoice.Leave += new System.EventHandler(this.txtChoice_Leave);
            // 
            // btnDelete
            // 
            this.btnDelete.Image = Properties.Resources.delete;
            this.btnDelete.Location = new System.Drawing.Point(302, 0);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(19, 20);
            this.btnDelete.TabIndex = 4;
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // SequencingChoice
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.txtChoice);
            this.Name = "SequencingChoice";
            this.Size = new System.Drawing.Size(323, 21);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.Button btnDelete;
        private TextBox txtChoice;
    }
}
