// Stand-in for PowerPoint's presentations (Microsoft.Office.Interop.PowerPoint), which cannot be had
// here. A presentation is kept in memory and saved in the stand-in's own plain file format: an XML
// file listing the slides, their shapes (groups nested), Flash control properties with the embedded
// movie's bytes in Base64, shape text and slide notes.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml;
using Microsoft.Office.Core;
using ShockwaveFlashObjects;

namespace Microsoft.Office.Interop.PowerPoint
{
    public class Presentations : IEnumerable
    {
        private readonly List<Presentation> _items = new List<Presentation>();
        private readonly Application _application;

        internal Presentations(Application application)
        {
            _application = application;
        }

        public int Count
        {
            get { return _items.Count; }
        }

        /// <summary>A presentation by 1-based index or by name.</summary>
        public Presentation this[object Index]
        {
            get
            {
                if (Index is int)
                    return _items[(int)Index - 1];
                foreach (Presentation p in _items)
                    if (string.Equals(p.Name, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase))
                        return p;
                throw new COMException("Presentations.Item : Integer out of range. " + Index + " is not in the valid range.");
            }
        }

        public Presentation Add(MsoTriState WithWindow = MsoTriState.msoTrue)
        {
            var presentation = new Presentation(_application, null, false);
            presentation.Name = "Presentation" + (++_untitled);
            Opened(presentation, WithWindow);
            return presentation;
        }
        private int _untitled;

        public Presentation Open(string FileName, MsoTriState ReadOnly = MsoTriState.msoFalse, MsoTriState Untitled = MsoTriState.msoFalse, MsoTriState WithWindow = MsoTriState.msoTrue)
        {
            string path = Presentation.LocalFullPath(FileName);
            if (!File.Exists(path))
                throw new COMException("Presentations.Open : PowerPoint could not open the file.");
            var presentation = new Presentation(_application, path, ReadOnly != MsoTriState.msoFalse);
            // Only XmlException is turned into a COMException here. A bad number or shape type in
            // a well-formed file comes out as the parse method's own exception, whereas PowerPoint
            // reports any file it cannot read as a COMException.
            try
            {
                PresentationFile.Read(presentation, path);
            }
            catch (XmlException ex)
            {
                throw new COMException("Presentations.Open : PowerPoint could not open the file. " + ex.Message);
            }
            if (Untitled != MsoTriState.msoFalse)
                presentation.MakeUntitled("Presentation" + (++_untitled));
            presentation.Saved = MsoTriState.msoTrue;
            Opened(presentation, WithWindow);
            return presentation;
        }

        /// <summary>The older Open kept by PowerPoint; opens the same way.</summary>
        public Presentation OpenOld(string FileName, MsoTriState ReadOnly = MsoTriState.msoFalse, MsoTriState Untitled = MsoTriState.msoFalse, MsoTriState WithWindow = MsoTriState.msoTrue)
        {
            return Open(FileName, ReadOnly, Untitled, WithWindow);
        }

        private void Opened(Presentation presentation, MsoTriState withWindow)
        {
            _items.Add(presentation);
            if (withWindow != MsoTriState.msoFalse)
            {
                presentation.Window = new DocumentWindow(presentation);
                _application.Activate(presentation.Window);
            }
        }

        internal void Remove(Presentation presentation)
        {
            _items.Remove(presentation);
        }

        public IEnumerator GetEnumerator()
        {
            return _items.ToArray().GetEnumerator();
        }
    }

    public class Presentation
    {
        private string _fullName;
        private MsoTriState _saved = MsoTriState.msoTrue;
        internal int NextId = 2;

        internal Presentation(Application application, string fullName, bool readOnly)
        {
            Application = application;
            _fullName = fullName;
            if (fullName != null)
                Name = System.IO.Path.GetFileName(fullName);
            ReadOnly = readOnly ? MsoTriState.msoTrue : MsoTriState.msoFalse;
            Slides = new Slides(this);
        }

        public Application Application { get; private set; }
        public Slides Slides { get; private set; }
        public MsoTriState ReadOnly { get; private set; }
        public string Name { get; internal set; }
        internal DocumentWindow Window;
        internal bool Closed;

        /// <summary>The file's full path; the name alone while the presentation was never saved.</summary>
        public string FullName
        {
            get { return _fullName ?? Name; }
        }

        /// <summary>The file's folder; empty while the presentation was never saved.</summary>
        public string Path
        {
            get { return _fullName == null ? string.Empty : System.IO.Path.GetDirectoryName(_fullName); }
        }

        public MsoTriState Saved
        {
            get { return _saved; }
            set { _saved = value; }
        }

        public void Save()
        {
            if (_fullName == null)
            {
                // Like PowerPoint, a presentation never saved goes to the current folder under its name.
                SaveAs(System.IO.Path.Combine(Environment.CurrentDirectory, Name + ".ppt"));
                return;
            }
            if (ReadOnly != MsoTriState.msoFalse)
                throw new COMException("Presentation.Save : The presentation is read-only.");
            PresentationFile.Write(this, _fullName);
            _saved = MsoTriState.msoTrue;
        }

        public void SaveAs(string FileName)
        {
            string path = LocalFullPath(FileName);
            PresentationFile.Write(this, path);
            _fullName = path;
            Name = System.IO.Path.GetFileName(path);
            ReadOnly = MsoTriState.msoFalse;
            _saved = MsoTriState.msoTrue;
        }

        public void Close()
        {
            Closed = true;
            Application.Presentations.Remove(this);
            Application.Closed(this);
        }

        internal void MakeUntitled(string name)
        {
            _fullName = null;
            Name = name;
        }

        internal void Touch()
        {
            _saved = MsoTriState.msoFalse;
        }

        /// <summary>A Windows path (backslashes) made the full path the host file system takes.</summary>
        internal static string LocalFullPath(string fileName)
        {
            if (System.IO.Path.DirectorySeparatorChar == '/')
                fileName = fileName.Replace('\\', '/');
            return System.IO.Path.GetFullPath(fileName);
        }
    }

    /// <summary>Reads and writes the stand-in's presentation file.</summary>
    internal static class PresentationFile
    {
        internal static void Write(Presentation presentation, string path)
        {
            var doc = new XmlDocument();
            XmlElement root = doc.CreateElement("Presentation");
            root.SetAttribute("generator", "powerpnt stand-in");
            root.SetAttribute("nextId", presentation.NextId.ToString(CultureInfo.InvariantCulture));
            doc.AppendChild(root);
            foreach (Slide slide in presentation.Slides)
            {
                XmlElement sl = doc.CreateElement("Slide");
                sl.SetAttribute("id", slide.SlideID.ToString(CultureInfo.InvariantCulture));
                foreach (Shape shape in slide.Shapes)
                    sl.AppendChild(WriteShape(doc, shape, true));
                XmlElement notes = doc.CreateElement("Notes");
                notes.InnerText = slide.NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text;
                sl.AppendChild(notes);
                root.AppendChild(sl);
            }
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path));
            doc.Save(path);
        }

        /// <summary>One shape as XML; the embedded movie in Base64 when withMovie is set.</summary>
        internal static XmlElement WriteShape(XmlDocument doc, Shape shape, bool withMovie)
        {
            XmlElement el = doc.CreateElement("Shape");
            el.SetAttribute("id", shape.Id.ToString(CultureInfo.InvariantCulture));
            el.SetAttribute("name", shape.Name);
            el.SetAttribute("type", shape.Type.ToString());
            el.SetAttribute("left", shape.Left.ToString(CultureInfo.InvariantCulture));
            el.SetAttribute("top", shape.Top.ToString(CultureInfo.InvariantCulture));
            el.SetAttribute("width", shape.Width.ToString(CultureInfo.InvariantCulture));
            el.SetAttribute("height", shape.Height.ToString(CultureInfo.InvariantCulture));
            el.SetAttribute("lockAspectRatio", shape.LockAspectRatio.ToString());
            if (shape.Type == MsoShapeType.msoGroup)
            {
                foreach (Shape item in shape.GroupItems)
                    el.AppendChild(WriteShape(doc, item, withMovie));
            }
            else if (shape.Type == MsoShapeType.msoOLEControlObject)
            {
                el.SetAttribute("progId", shape.OLEFormat.ProgID);
                var flash = shape.OLEFormat.Object as ShockwaveFlashClass;
                if (flash != null)
                {
                    XmlElement fl = doc.CreateElement("Flash");
                    fl.SetAttribute("movie", flash.Movie);
                    fl.SetAttribute("base", flash.Base);
                    fl.SetAttribute("swRemote", flash.SWRemote);
                    fl.SetAttribute("embedMovie", flash.EmbedMovie ? "true" : "false");
                    fl.SetAttribute("playing", flash.Playing ? "true" : "false");
                    byte[] movie = flash.EmbedMovie ? flash.MovieBytes() : null;
                    if (withMovie && movie != null)
                        fl.InnerText = Convert.ToBase64String(movie);
                    el.AppendChild(fl);
                }
            }
            else if (shape.HasTextFrame == MsoTriState.msoTrue)
            {
                XmlElement text = doc.CreateElement("Text");
                text.InnerText = shape.TextFrame.TextRange.Text;
                el.AppendChild(text);
            }
            return el;
        }

        internal static void Read(Presentation presentation, string path)
        {
            var doc = new XmlDocument();
            doc.Load(path);
            XmlElement root = doc.DocumentElement;
            if (root == null || root.Name != "Presentation")
                throw new XmlException("Not a presentation file.");
            foreach (XmlElement sl in root.SelectNodes("Slide"))
            {
                Slide slide = presentation.Slides.Add(presentation.Slides.Count + 1, PpSlideLayout.ppLayoutBlank);
                slide.SlideID = int.Parse(sl.GetAttribute("id"), CultureInfo.InvariantCulture);
                foreach (XmlElement el in sl.SelectNodes("Shape"))
                    slide.Shapes.Append(ReadShape(presentation, slide, el));
                XmlNode notes = sl.SelectSingleNode("Notes");
                if (notes != null)
                    slide.NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text = notes.InnerText;
            }
            int nextId;
            if (int.TryParse(root.GetAttribute("nextId"), NumberStyles.Integer, CultureInfo.InvariantCulture, out nextId))
                presentation.NextId = Math.Max(presentation.NextId, nextId);
        }

        private static Shape ReadShape(Presentation presentation, object parent, XmlElement el)
        {
            var type = (MsoShapeType)Enum.Parse(typeof(MsoShapeType), el.GetAttribute("type"));
            var shape = new Shape(presentation, parent, type, int.Parse(el.GetAttribute("id"), CultureInfo.InvariantCulture));
            shape.Name = el.GetAttribute("name");
            shape.SetBounds(F(el, "left"), F(el, "top"), F(el, "width"), F(el, "height"));
            shape.LockAspectRatio = (MsoTriState)Enum.Parse(typeof(MsoTriState), el.GetAttribute("lockAspectRatio"));
            if (type == MsoShapeType.msoGroup)
            {
                foreach (XmlElement item in el.SelectNodes("Shape"))
                    shape.Items.Add(ReadShape(presentation, parent, item));
                foreach (Shape item in shape.Items)
                    item.Group = shape;
            }
            else if (type == MsoShapeType.msoOLEControlObject)
            {
                shape.OLEFormat = new OLEFormat(shape, el.GetAttribute("progId"));
                var flash = shape.OLEFormat.Object as ShockwaveFlashClass;
                var fl = el.SelectSingleNode("Flash") as XmlElement;
                if (flash != null && fl != null)
                    flash.Restore(fl.GetAttribute("movie"), fl.GetAttribute("base"), fl.GetAttribute("swRemote"),
                        fl.GetAttribute("embedMovie") == "true", fl.GetAttribute("playing") != "false",
                        fl.InnerText.Length > 0 ? Convert.FromBase64String(fl.InnerText) : null);
            }
            else
            {
                XmlNode text = el.SelectSingleNode("Text");
                if (text != null)
                    shape.TextFrame.TextRange.Text = text.InnerText;
            }
            return shape;
        }

        private static float F(XmlElement el, string name)
        {
            return float.Parse(el.GetAttribute(name), CultureInfo.InvariantCulture);
        }
    }
}
