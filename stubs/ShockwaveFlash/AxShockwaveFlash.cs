// Stand-in for the Flash player ActiveX control's Windows Forms wrapper
// (AxShockwaveFlashObjects.AxShockwaveFlash), which cannot be had here. It does not play movies:
// it is a plain control that shows which movie it holds and the movie's frame size read from the
// SWF header. Like the player, it keeps movies' local shared objects as files in one folder
// (SharedObjectsFolder\<name>.sol for objects shared under the local path "/").
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ShockwaveFlashObjects;

namespace AxShockwaveFlashObjects
{
    public class AxShockwaveFlash : Control, ISupportInitialize
    {
        private static string _sharedObjectsFolder = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "Macromedia", "Flash Player", "#SharedObjects");

        private string _movie = string.Empty;
        private bool _playing;
        private string _shown = string.Empty;

        public AxShockwaveFlash()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
            BackColor = Color.DimGray;
            ForeColor = Color.White;
        }

        /// <summary>Folder where the player keeps local shared objects.</summary>
        public static string SharedObjectsFolder
        {
            get { return _sharedObjectsFolder; }
            set { _sharedObjectsFolder = value; }
        }

        /// <summary>The designer's saved control state; the stand-in keeps it and uses nothing of it.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AxHost.State OcxState { get; set; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string Movie
        {
            get { return _movie; }
            set
            {
                _movie = value ?? string.Empty;
                string path = SwfHeader.LocalPath(_movie.Trim());
                if (path.Length == 0)
                    _shown = "(no movie)";
                else
                {
                    var size = SwfHeader.FrameSize(SwfHeader.ReadFile(path));
                    _shown = Path.GetFileName(path) + Environment.NewLine
                        + (size.HasValue ? size.Value.Width + " x " + size.Value.Height : "movie not readable");
                }
                Invalidate();
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool Playing
        {
            get { return _playing; }
            set { _playing = value; Invalidate(); }
        }

        public void Play()
        {
            Playing = true;
        }

        /// <summary>The data a movie saved in the local shared object <paramref name="name"/>, or null when there is none.</summary>
        public string GetSharedObject(string name)
        {
            string file = Path.Combine(SharedObjectsFolder, name + ".sol");
            return File.Exists(file) ? File.ReadAllText(file, Encoding.UTF8) : null;
        }

        /// <summary>Saves data in the local shared object <paramref name="name"/>, as a movie's SharedObject.flush does.</summary>
        public void SetSharedObject(string name, string data)
        {
            Directory.CreateDirectory(SharedObjectsFolder);
            File.WriteAllText(Path.Combine(SharedObjectsFolder, name + ".sol"), data ?? string.Empty, Encoding.UTF8);
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            string text = "Flash movie (stand-in)" + Environment.NewLine
                + (_shown.Length == 0 ? "(no movie)" : _shown) + Environment.NewLine
                + (_playing ? "playing" : "stopped");
            TextRenderer.DrawText(e.Graphics, text, Font, ClientRectangle, ForeColor,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
        }
    }
}
