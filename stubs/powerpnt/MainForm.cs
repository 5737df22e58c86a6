// Stand-in for the PowerPoint program's window (powerpnt.exe), which cannot be had here: the active
// presentation's slides and their shapes (Flash shapes show their movie and frame size), the notes
// of the slide, File open/save in the stand-in's format, and a toolbar for each visible command
// bar that add-ins create. Clicking a shape selects it, so add-ins can read the selection.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using ShockwaveFlashObjects;

namespace PowerPntStandIn
{
    internal class MainForm : Form
    {
        private const string FileFilter = "Presentations (*.ppt;*.pptx)|*.ppt;*.pptx|All files (*.*)|*.*";
        private readonly Microsoft.Office.Interop.PowerPoint.Application _app;
        private readonly ToolStripPanel _toolbars = new ToolStripPanel { Dock = DockStyle.Top };
        private readonly ListBox _slides = new ListBox { Dock = DockStyle.Left, Width = 140, IntegralHeight = false };
        private readonly Panel _canvas = new DoubleBufferedPanel { Dock = DockStyle.Fill, BackColor = Color.Gray };
        /// <summary>
        /// The notes pane is read-only here, so notes can only be changed through the object model.
        /// PowerPoint's notes pane can be edited.
        /// </summary>
        private readonly TextBox _notes = new TextBox { Dock = DockStyle.Bottom, Height = 70, Multiline = true, ReadOnly = true, TabStop = false, ScrollBars = ScrollBars.Vertical };
        private readonly ToolStripStatusLabel _status = new ToolStripStatusLabel { Spring = true, TextAlign = ContentAlignment.MiddleLeft };
        private readonly ToolStripMenuItem _windowMenu = new ToolStripMenuItem("&Window");
        /// <summary>
        /// This window sees changes made by add-ins only when this one-second timer compares
        /// State() with the last shown state, so the display can lag by up to a second. PowerPoint
        /// redraws as soon as the object model changes.
        /// </summary>
        private readonly Timer _timer = new Timer { Interval = 1000 };
        private string _shownState = string.Empty;
        private bool _filling;
        internal AddinLoader Loader;

        internal MainForm(Microsoft.Office.Interop.PowerPoint.Application app)
        {
            _app = app;
            Text = "PowerPoint (stand-in)";
            Size = new Size(1000, 720);
            StartPosition = FormStartPosition.CenterScreen;

            var menu = new MenuStrip();
            var file = new ToolStripMenuItem("&File");
            file.DropDownItems.Add("&New", null, (s, e) => Run(NewPresentation));
            file.DropDownItems.Add("&Open...", null, (s, e) => Run(OpenDialog));
            file.DropDownItems.Add("&Save", null, (s, e) => Run(() => Save(false)));
            file.DropDownItems.Add("Save &As...", null, (s, e) => Run(() => Save(true)));
            file.DropDownItems.Add("&Close", null, (s, e) => Run(() => CloseActive()));
            file.DropDownItems.Add(new ToolStripSeparator());
            file.DropDownItems.Add("E&xit", null, (s, e) => Close());
            var slide = new ToolStripMenuItem("&Slide");
            slide.DropDownItems.Add("&New Slide", null, (s, e) => Run(NewSlide));
            slide.DropDownItems.Add("&Delete Shape", null, (s, e) => Run(DeleteSelection));
            menu.Items.AddRange(new ToolStripItem[] { file, slide, _windowMenu });
            MainMenuStrip = menu;

            var statusStrip = new StatusStrip();
            statusStrip.Items.Add(_status);

            Controls.Add(_canvas);
            Controls.Add(_notes);
            Controls.Add(_slides);
            Controls.Add(_toolbars);
            Controls.Add(menu);
            Controls.Add(statusStrip);

            _slides.SelectedIndexChanged += (s, e) => Run(SlideChosen);
            _canvas.Paint += PaintSlide;
            _canvas.MouseDown += (s, e) => Run(() => CanvasClicked(e.Location));
            _canvas.Resize += (s, e) => _canvas.Invalidate();
            _timer.Tick += (s, e) => RefreshIfChanged();
            _timer.Start();
        }

        internal void OpenFile(string fileName)
        {
            Run(() => _app.Presentations.Open(fileName));
        }

        internal void ShowMessages(IEnumerable<string> messages)
        {
            _status.Text = string.Join("; ", messages);
        }

        /// <summary>Rebuilds everything shown from the object model (after the user or an add-in acted).</summary>
        internal void RefreshAll()
        {
            BuildToolbars();
            _filling = true;
            _slides.Items.Clear();
            _windowMenu.DropDownItems.Clear();
            foreach (Presentation p in _app.Presentations)
            {
                Presentation target = p;
                if (p.Window != null)
                    _windowMenu.DropDownItems.Add(p.Name, null, (s, e) => Run(() => target.Window.Activate()));
            }
            Presentation active = Active();
            if (active != null)
            {
                foreach (Slide sl in active.Slides)
                    _slides.Items.Add("Slide " + sl.SlideIndex + "  (" + sl.Shapes.Count + " shapes)");
                var current = active.Window.View.Slide as Slide;
                if (current != null)
                    _slides.SelectedIndex = current.SlideIndex - 1;
                Text = active.Name + (active.Saved == MsoTriState.msoTrue ? "" : " *") + " - PowerPoint (stand-in)";
                _notes.Text = current != null ? current.NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text.Replace("\r", Environment.NewLine) : string.Empty;
            }
            else
            {
                Text = "PowerPoint (stand-in)";
                _notes.Text = string.Empty;
            }
            _filling = false;
            ShowSelection();
            _shownState = State();
            _canvas.Invalidate();
        }

        private void RefreshIfChanged()
        {
            if (State() != _shownState)
                RefreshAll();
        }

        /// <summary>What the window shows, in brief, so that a change by an add-in is noticed.</summary>
        private string State()
        {
            var sb = new StringBuilder();
            sb.Append(_app.Presentations.Count).Append('|').Append(_app.CommandBars.Count);
            Presentation active = Active();
            if (active != null)
            {
                sb.Append('|').Append(active.FullName).Append('|').Append(active.Saved).Append('|').Append(active.Slides.Count);
                var current = active.Window.View.Slide as Slide;
                if (current != null)
                    sb.Append('|').Append(current.SlideIndex).Append('|').Append(current.Shapes.Count)
                      .Append('|').Append(current.NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text.Length);
                sb.Append('|').Append(active.Window.Selection.Type);
            }
            return sb.ToString();
        }

        private Presentation Active()
        {
            try
            {
                return _app.ActivePresentation;
            }
            catch (COMException)
            {
                return null;
            }
        }

        private void BuildToolbars()
        {
            _toolbars.SuspendLayout();
            _toolbars.Controls.Clear();
            foreach (CommandBar bar in _app.CommandBars)
            {
                if (!bar.Visible)
                    continue;
                var strip = new ToolStrip { Text = bar.Name, Enabled = bar.Enabled, ImageScalingSize = new Size(16, 16) };
                strip.Items.Add(new ToolStripLabel(bar.Name + ":") { ForeColor = Color.DimGray });
                foreach (CommandBarControl control in bar.Controls)
                {
                    if (!control.Visible)
                        continue;
                    if (control.BeginGroup)
                        strip.Items.Add(new ToolStripSeparator());
                    var button = control as CommandBarButton;
                    // Each visible control becomes a plain button, and only a CommandBarButton
                    // runs anything when clicked; any other control type shown here does nothing,
                    // unlike in PowerPoint's command bars.
                    var item = new ToolStripButton(control.Caption) { Enabled = control.Enabled, ToolTipText = control.TooltipText };
                    if (button != null)
                    {
                        item.Image = button.Picture;
                        item.DisplayStyle = button.Style == MsoButtonStyle.msoButtonIcon && button.Picture != null ? ToolStripItemDisplayStyle.Image
                            : button.Style == MsoButtonStyle.msoButtonCaption || button.Picture == null ? ToolStripItemDisplayStyle.Text
                            : ToolStripItemDisplayStyle.ImageAndText;
                        item.Click += (s, e) => Run(button.Execute);
                    }
                    strip.Items.Add(item);
                }
                _toolbars.Join(strip, _toolbars.Rows.Length);
            }
            _toolbars.ResumeLayout();
        }

        private void NewPresentation()
        {
            Presentation p = _app.Presentations.Add();
            p.Slides.Add(1, PpSlideLayout.ppLayoutBlank);
            p.Saved = MsoTriState.msoTrue;
        }

        private void OpenDialog()
        {
            using (var dialog = new OpenFileDialog { Filter = FileFilter })
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    _app.Presentations.Open(dialog.FileName);
        }

        private bool Save(bool askName)
        {
            Presentation p = Active();
            if (p == null)
                return true;
            if (!askName && p.Path.Length > 0)
            {
                p.Save();
                return true;
            }
            using (var dialog = new SaveFileDialog { Filter = FileFilter, DefaultExt = "ppt", FileName = p.Name })
            {
                if (dialog.ShowDialog(this) != DialogResult.OK)
                    return false;
                p.SaveAs(dialog.FileName);
                return true;
            }
        }

        /// <summary>Closes the active presentation, asking to save changes; false when the user cancels.</summary>
        private bool CloseActive()
        {
            Presentation p = Active();
            if (p == null)
                return true;
            if (p.Saved != MsoTriState.msoTrue)
            {
                DialogResult answer = MessageBox.Show(this, "Do you want to save the changes you made to " + p.Name + "?",
                    "PowerPoint (stand-in)", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning);
                if (answer == DialogResult.Cancel || (answer == DialogResult.Yes && !Save(false)))
                    return false;
            }
            p.Close();
            return true;
        }

        private void NewSlide()
        {
            Presentation p = Active();
            if (p == null)
                return;
            var current = p.Window.View.Slide as Slide;
            Slide added = p.Slides.Add(current == null ? p.Slides.Count + 1 : current.SlideIndex + 1, PpSlideLayout.ppLayoutBlank);
            p.Window.View.GotoSlide(added.SlideIndex);
        }

        private void DeleteSelection()
        {
            Presentation p = Active();
            if (p == null || p.Window.Selection.Type != PpSelectionType.ppSelectionShapes)
                return;
            foreach (Shape shape in p.Window.Selection.ShapeRange)
                shape.Delete();
            p.Window.Selection.Unselect();
        }

        private void SlideChosen()
        {
            Presentation p = Active();
            if (_filling || p == null || _slides.SelectedIndex < 0)
                return;
            p.Window.View.GotoSlide(_slides.SelectedIndex + 1);
        }

        private RectangleF SlideArea()
        {
            // The slide is always drawn as 720 by 540 points, the 4:3 size, whereas PowerPoint
            // uses the presentation's PageSetup slide size. For example, a 760 by 560 canvas gives
            // scale min(740/720, 540/540) = 1, so the slide fills a 720 by 540 area at (20, 10).
            float scale = Math.Min((_canvas.Width - 20) / 720f, (_canvas.Height - 20) / 540f);
            if (scale <= 0)
                scale = 0.1f;
            return new RectangleF((_canvas.Width - 720 * scale) / 2, (_canvas.Height - 540 * scale) / 2, 720 * scale, 540 * scale);
        }

        private RectangleF ToScreen(Shape shape, RectangleF area)
        {
            float scale = area.Width / 720f;
            return new RectangleF(area.X + shape.Left * scale, area.Y + shape.Top * scale, shape.Width * scale, shape.Height * scale);
        }

        private void CanvasClicked(Point at)
        {
            Presentation p = Active();
            var slide = p == null ? null : p.Window.View.Slide as Slide;
            if (slide == null)
                return;
            RectangleF area = SlideArea();
            Shape hit = null;
            // A click selects one top-level shape, the last one in the collection that contains
            // the point. PowerPoint also adds to the selection on Shift or Ctrl click, which this
            // stub does not.
            foreach (Shape shape in slide.Shapes)
                if (ToScreen(shape, area).Contains(at))
                    hit = shape;
            if (hit != null)
                hit.Select();
            else
                p.Window.Selection.Unselect();
        }

        private List<Shape> Selected(Presentation p)
        {
            var list = new List<Shape>();
            if (p != null && p.Window.Selection.Type == PpSelectionType.ppSelectionShapes)
                foreach (Shape shape in p.Window.Selection.ShapeRange)
                    list.Add(shape);
            return list;
        }

        private void ShowSelection()
        {
            Presentation p = Active();
            List<Shape> selected = Selected(p);
            if (selected.Count == 0)
            {
                if (p != null && Loader != null && Loader.Messages.Count == 0)
                    _status.Text = p.FullName;
                return;
            }
            Shape s = selected[0];
            string text = s.Name + "  " + s.Type + "  at " + s.Left + "," + s.Top + "  " + s.Width + " x " + s.Height;
            if (s.Type == MsoShapeType.msoOLEControlObject)
            {
                text += "  " + s.OLEFormat.ProgID;
                var flash = s.OLEFormat.Object as ShockwaveFlash;
                if (flash != null)
                    text += "  Movie=" + flash.Movie + "  Base=" + flash.Base + "  SWRemote=" + flash.SWRemote + "  EmbedMovie=" + flash.EmbedMovie;
            }
            _status.Text = text;
        }

        private void PaintSlide(object sender, PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            Presentation p = Active();
            var slide = p == null ? null : p.Window.View.Slide as Slide;
            if (slide == null)
            {
                TextRenderer.DrawText(g, p == null ? "No presentation is open." : "The presentation has no slides.", Font, _canvas.ClientRectangle, Color.White,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                return;
            }
            RectangleF area = SlideArea();
            g.FillRectangle(Brushes.White, area);
            g.DrawRectangle(Pens.Black, area.X, area.Y, area.Width, area.Height);
            List<Shape> selected = Selected(p);
            foreach (Shape shape in slide.Shapes)
                PaintShape(g, shape, area, selected.Contains(shape));
        }

        private void PaintShape(Graphics g, Shape shape, RectangleF area, bool selected)
        {
            RectangleF r = ToScreen(shape, area);
            string text = shape.Name;
            if (shape.Type == MsoShapeType.msoGroup)
            {
                foreach (Shape item in shape.GroupItems)
                    PaintShape(g, item, area, false);
                using (var pen = new Pen(Color.SteelBlue) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dash })
                    g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
            }
            else
            {
                var flash = shape.OLEFormat != null ? shape.OLEFormat.Object as ShockwaveFlashClass : null;
                if (flash != null)
                {
                    g.FillRectangle(Brushes.DimGray, r);
                    text += Environment.NewLine + "Flash: " + flash.Describe();
                }
                else if (shape.HasTextFrame == MsoTriState.msoTrue)
                    text += Environment.NewLine + shape.TextFrame.TextRange.Text;
                g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height);
                TextRenderer.DrawText(g, text, Font, Rectangle.Round(r), flash != null ? Color.White : Color.Black,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
            }
            if (selected)
                using (var pen = new Pen(Color.OrangeRed, 3))
                    g.DrawRectangle(pen, r.X - 2, r.Y - 2, r.Width + 4, r.Height + 4);
        }

        /// <summary>Runs a user action; a failure is shown as PowerPoint shows errors, then the window is refreshed.</summary>
        private void Run(Action action)
        {
            try
            {
                action();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, "PowerPoint (stand-in)", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            if (!_filling)
                RefreshAll();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            while (Active() != null)
            {
                if (!CloseActive())
                {
                    e.Cancel = true;
                    RefreshAll();
                    return;
                }
            }
            _timer.Stop();
            if (Loader != null)
                Loader.Shutdown();
            base.OnFormClosing(e);
        }

        private class DoubleBufferedPanel : Panel
        {
            public DoubleBufferedPanel()
            {
                DoubleBuffered = true;
                ResizeRedraw = true;
            }
        }
    }
}
