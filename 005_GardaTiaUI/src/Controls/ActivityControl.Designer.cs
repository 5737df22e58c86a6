namespace GardaTia.UI.Controls
{
    partial class ActivityControl
    {
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.PictureBox picActivity;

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
            this.picActivity = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.picActivity)).BeginInit();
            this.SuspendLayout();
            // 
            // picActivity
            // 
            this.picActivity.Location = new System.Drawing.Point(3, 3);
            this.picActivity.Name = "picActivity";
            this.picActivity.Size = new System.Drawing.Size(120, 90);
            this.picActivity.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picActivity.TabIndex = 0;
            this.picActivity.TabStop = false;
            this.picActivity.MouseLeave += new System.EventHandler(this.picActivity_MouseLeave);
            this.picActivity.MouseEnter += new System.EventHandler(this.picActivity_MouseEnter);
            // 
            // ActivityControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.picActivity);
            this.Name = "ActivityControl";
            this.Size = new System.Drawing.Size(126, 96);
            this.Leave += new System.EventHandler(this.ActivityControl_Leave);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ActivityControl_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.picActivity)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
