// Stand-in for the PowerPoint application object model (Microsoft.Office.Interop.PowerPoint),
// which cannot be had here: the application, its document windows, views and selection. It works
// on presentations held in memory; the powerpnt stand-in program shows them in a window.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpSelectionType
    {
        ppSelectionNone = 0,
        ppSelectionShapes = 2
    }

    public class Application
    {
        private DocumentWindow _activeWindow;

        public Application()
        {
            Presentations = new Presentations(this);
            CommandBars = new CommandBars();
        }

        public Presentations Presentations { get; private set; }
        public CommandBars CommandBars { get; private set; }

        public string Version
        {
            // This stub always reports "12.0". PowerPoint returns the installed version, so code
            // that reads the major number always sees 12 here.
            get { return "12.0"; }
        }

        public DocumentWindow ActiveWindow
        {
            get
            {
                if (_activeWindow == null)
                    throw new COMException("Application.ActiveWindow : Invalid request.  There is currently no active document window.");
                return _activeWindow;
            }
        }

        public Presentation ActivePresentation
        {
            get
            {
                if (_activeWindow == null)
                    throw new COMException("Application.ActivePresentation : Invalid request.  There is no active presentation.");
                return _activeWindow.Presentation;
            }
        }

        /// <summary>Makes a presentation's window the active one (the host does this when the user switches).</summary>
        internal void Activate(DocumentWindow window)
        {
            _activeWindow = window;
        }

        internal void Closed(Presentation presentation)
        {
            if (_activeWindow != null && _activeWindow.Presentation == presentation)
            {
                _activeWindow = null;
                for (int i = Presentations.Count; i >= 1 && _activeWindow == null; i--)
                    _activeWindow = Presentations[i].Window;
            }
        }
    }

    /// <summary>The application as created by "new ApplicationClass()".</summary>
    public class ApplicationClass : Application
    {
    }

    public class DocumentWindow
    {
        internal DocumentWindow(Presentation presentation)
        {
            Presentation = presentation;
            View = new View(this);
            Selection = new Selection();
        }

        public Presentation Presentation { get; private set; }
        public View View { get; private set; }
        public Selection Selection { get; private set; }

        public void Activate()
        {
            Presentation.Application.Activate(this);
        }
    }

    public class View
    {
        private readonly DocumentWindow _window;
        private Slide _slide;

        internal View(DocumentWindow window)
        {
            _window = window;
        }

        /// <summary>The slide shown; null when the presentation has no slides.</summary>
        public object Slide
        {
            get
            {
                if (_slide != null && _slide.Deleted)
                    _slide = null;
                if (_slide == null && _window.Presentation.Slides.Count > 0)
                    _slide = _window.Presentation.Slides[1];
                return _slide;
            }
            set { _slide = (Slide)value; }
        }

        public void GotoSlide(int Index)
        {
            _slide = _window.Presentation.Slides[Index];
            _window.Selection.Unselect();
        }
    }

    public class Selection
    {
        private readonly List<Shape> _shapes = new List<Shape>();

        public PpSelectionType Type
        {
            // This stub reports only ppSelectionNone or ppSelectionShapes. PowerPoint also reports
            // ppSelectionSlides and ppSelectionText, for example while text inside a shape is
            // being edited.
            get { return _shapes.Count > 0 ? PpSelectionType.ppSelectionShapes : PpSelectionType.ppSelectionNone; }
        }

        public ShapeRange ShapeRange
        {
            get
            {
                _shapes.RemoveAll(s => s.Deleted);
                if (_shapes.Count == 0)
                    throw new COMException("Selection (unknown member) : Invalid request.  Nothing appropriate is currently selected.");
                return new ShapeRange(_shapes);
            }
        }

        public void Unselect()
        {
            _shapes.Clear();
        }

        internal void Select(Shape shape, bool replace)
        {
            if (replace)
                _shapes.Clear();
            if (!_shapes.Contains(shape))
                _shapes.Add(shape);
        }
    }
}
