using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GardaTia.Resources;

namespace GardaTia.DataExtraction
{
    /// <summary>
    /// The progress dialog of the data extraction. Once shown, its worker hands the work back to
    /// the manager's doExtractionWork on the dialog's thread, since the clipboard and the dialogs
    /// that work opens need the UI thread; the manager moves the bar and closes the dialog.
    /// </summary>
    public class frmExtractProgess : Form
    {
        public PowerpointManager manager;
        public BackgroundWorker swfWorker = new BackgroundWorker();
        private ProgressBar pbExtract = new ProgressBar();
        private string _presentationPath;
        private bool _inDialog, _disposeAfterDialog;

        public frmExtractProgess(string presentationPath)
        {
            _presentationPath = presentationPath;
            Label lblExtract = new Label();
            lblExtract.Text = "Extracting the activities' data...";
            lblExtract.SetBounds(12, 12, 300, 20);
            pbExtract.SetBounds(12, 40, 300, 20);
            this.Controls.Add(lblExtract);
            this.Controls.Add(pbExtract);
            this.Text = ResourceHandler.ApplicationName;
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.ControlBox = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ShowInTaskbar = false;
            this.ClientSize = new Size(324, 72);
            this.swfWorker.DoWork += new DoWorkEventHandler(swfWorker_DoWork);
            this.Shown += new EventHandler(frmExtractProgess_Shown);
        }

        public new DialogResult ShowDialog()
        {
            _inDialog = true;
            DialogResult result = base.ShowDialog();
            _inDialog = false;
            if (_disposeAfterDialog)
                Dispose();
            return result;
        }

        /// <summary>
        /// The manager disposes the dialog from inside its loop and then opens the save dialog.
        /// Mono ends a loop whose form is disposed with a quit message, which that save dialog
        /// would take (closing at once and leaving this loop waiting), so the dialog is disposed
        /// once its loop has ended.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && _inDialog)
                _disposeAfterDialog = true;
            else
                base.Dispose(disposing);
        }

        private void frmExtractProgess_Shown(object sender, EventArgs e)
        {
            pbExtract.Maximum = manager.Activities.Count;
            swfWorker.RunWorkerAsync();
        }

        private void swfWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            Invoke(new Action<string>(manager.doExtractionWork), _presentationPath);
        }

        public void setProgress(int value)
        {
            pbExtract.Value = value;
        }
    }
}
