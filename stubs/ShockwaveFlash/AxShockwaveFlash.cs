// Stand-in for the Flash player ActiveX control's Windows Forms wrapper
// (AxShockwaveFlashObjects.AxShockwaveFlash), which cannot be had here. It does not play movies:
// it is a plain control that shows which movie it holds and the movie's frame size read from the
// SWF header. It stands in for what smartFlash.swf does when played: the movie's variables start
// from FlashVars, and a movie played with the variable solname gets in its variable soldata the
// local shared object of that name, which the player keeps as SharedObjectsFolder\<name>.sol
// (objects shared under the local path "/"); GetVariable reads the variables back.
using System;
using System.Collections.Generic;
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
        private static readonly string _sharedObjectsFolder = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "Macromedia", "Flash Player", "#SharedObjects");

        private string _movie = string.Empty;
        private bool _playing;
        private string _shown = string.Empty;
        private readonly Dictionary<string, string> _variables = new Dictionary<string, string>();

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
        }

        /// <summary>The movie's first variables, as name=value pairs joined by &amp;.</summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string FlashVars { get; set; }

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
            _variables.Clear();
            foreach (string pair in (FlashVars ?? string.Empty).Split('&'))
            {
                string[] nameValue = pair.Split(new[] { '=' }, 2);
                if (nameValue.Length == 2)
                    _variables[nameValue[0]] = Uri.UnescapeDataString(nameValue[1]);
            }
            string solName;
            if (_variables.TryGetValue("solname", out solName))
            {
                string file = Path.Combine(SharedObjectsFolder, solName + ".sol");
                if (File.Exists(file))
                    _variables["soldata"] = File.ReadAllText(file, Encoding.UTF8);
            }
            Playing = true;
        }

        /// <summary>The value of the movie's variable <paramref name="name"/>, or null when it has none.</summary>
        public string GetVariable(string name)
        {
            string value;
            return _variables.TryGetValue(name, out value) ? value : null;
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
