using System;
using System.Drawing;
using System.Windows.Forms;
using AxShockwaveFlashObjects;
using GardaTia.Resources;

namespace GardaTia.DataExtraction
{
    /// <summary>
    /// Plays smartFlash.swf, the movie that reads back what an activity saved in the Flash
    /// player's local shared object SOLNAME, and closes with that data in SOLDATA (null when the
    /// activity saved nothing).
    /// </summary>
    public class SmartFlashForm : Form
    {
        private AxShockwaveFlash axSmartFlash = new AxShockwaveFlash();
        private string _solName = string.Empty;
        private string _solData;

        public SmartFlashForm()
        {
            axSmartFlash.Dock = DockStyle.Fill;
            this.Controls.Add(axSmartFlash);
            this.Text = ResourceHandler.ApplicationName;
            this.FormBorderStyle = FormBorderStyle.None;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ShowInTaskbar = false;
            this.ClientSize = new Size(160, 120);
            this.Shown += new EventHandler(SmartFlashForm_Shown);
        }

        public string SOLNAME
        {
            get { return _solName; }
            set { _solName = value; }
        }

        public string SOLDATA
        {
            get { return _solData; }
        }

        private void SmartFlashForm_Shown(object sender, EventArgs e)
        {
            // The movie takes the shared object's name in its variable solname and puts the data
            // it reads in its variable soldata.
            axSmartFlash.FlashVars = "solname=" + _solName;
            axSmartFlash.Movie = ResourceHandler.AppDataPath + "\\smartFlash.swf";
            axSmartFlash.Play();
            _solData = axSmartFlash.GetVariable("soldata");
            Close();
        }
    }
}
