// Stand-in for PowerPoint's shapes (Microsoft.Office.Interop.PowerPoint), which cannot be had here:
// shapes on a slide or notes page, groups, placeholders with text, and ActiveX control shapes whose
// OLEFormat.Object is the Flash player stand-in. Shape.Copy puts the shape on the clipboard as
// "Office Drawing Shape Format": the shape's record followed by the bytes of each embedded movie.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Office.Core;
using ShockwaveFlashObjects;

namespace Microsoft.Office.Interop.PowerPoint
{
    public class Shapes : IEnumerable
    {
        internal readonly List<Shape> Items = new List<Shape>();
        private readonly Presentation _presentation;
        private readonly object _owner;

        internal Shapes(Presentation presentation, object owner)
        {
            _presentation = presentation;
            _owner = owner;
        }

        public int Count
        {
            get { return Items.Count; }
        }

        /// <summary>A shape by 1-based index or by name.</summary>
        public Shape this[object Index]
        {
            get
            {
                if (Index is int)
                {
                    int i = (int)Index;
                    if (i < 1 || i > Items.Count)
                        throw new COMException("Shapes.Item : Integer out of range. " + i + " is not in the valid range of 1 to " + Items.Count + ".");
                    return Items[i - 1];
                }
                foreach (Shape shape in Items)
                    if (shape.Name == Convert.ToString(Index))
                        return shape;
                throw new COMException("Shapes.Item : Item " + Index + " not found in the Shapes collection.");
            }
        }

        public Placeholders Placeholders
        {
            get { return new Placeholders(Items.FindAll(s => s.Type == MsoShapeType.msoPlaceholder)); }
        }

        /// <summary>
        /// Adds an ActiveX control shape. The stand-in's only registered control is the Flash
        /// player ("ShockwaveFlash.ShockwaveFlash[.n]"); any other class fails as an unregistered one.
        /// </summary>
        public Shape AddOLEObject(float Left = -1, float Top = -1, float Width = -1, float Height = -1, string ClassName = "", string FileName = "",
            MsoTriState DisplayAsIcon = MsoTriState.msoFalse, string IconFileName = "", int IconIndex = 0, string IconLabel = "", MsoTriState Link = MsoTriState.msoFalse)
        {
            // FileName, DisplayAsIcon, the icon arguments and Link are ignored, so no object is
            // ever made from a file, unlike PowerPoint, where FileName creates the object from
            // that file.
            if (ClassName == null || !ClassName.StartsWith("ShockwaveFlash.ShockwaveFlash", StringComparison.OrdinalIgnoreCase))
                throw new COMException("Shapes.AddOLEObject : Could not create the object. The class " + ClassName + " is not registered.");
            var shape = new Shape(_presentation, _owner, MsoShapeType.msoOLEControlObject, _presentation.NextId++);
            shape.OLEFormat = new OLEFormat(shape, ClassName);
            if (Width < 0) Width = 320;
            if (Height < 0) Height = 240;
            if (Left < 0) Left = (720 - Width) / 2;
            if (Top < 0) Top = (540 - Height) / 2;
            shape.SetBounds(Left, Top, Width, Height);
            shape.Name = FreeName("ShockwaveFlash");
            Append(shape);
            return shape;
        }

        internal void Append(Shape shape)
        {
            shape.Container = this;
            Items.Add(shape);
            _presentation.Touch();
        }

        internal void Remove(Shape shape)
        {
            Items.Remove(shape);
            _presentation.Touch();
        }

        private string FreeName(string prefix)
        {
            for (int n = 1; ; n++)
                if (!Items.Exists(s => s.Name == prefix + n))
                    return prefix + n;
        }

        public IEnumerator GetEnumerator()
        {
            return Items.ToArray().GetEnumerator();
        }
    }

    public class Shape
    {
        private readonly Presentation _presentation;
        private readonly object _parent;
        private string _name = string.Empty;
        private float _left, _top, _width, _height;
        private MsoTriState _lockAspectRatio = MsoTriState.msoFalse;
        private TextFrame _textFrame;

        internal readonly List<Shape> Items = new List<Shape>();
        internal Shapes Container;
        internal Shape Group;
        internal bool Deleted;

        internal Shape(Presentation presentation, object parent, MsoShapeType type, int id)
        {
            _presentation = presentation;
            _parent = parent;
            Type = type;
            Id = id;
        }

        public int Id { get; private set; }
        public MsoShapeType Type { get; private set; }
        public OLEFormat OLEFormat { get; internal set; }

        /// <summary>The slide (or notes page) the shape is on.</summary>
        public object Parent
        {
            get { return _parent; }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value ?? string.Empty; _presentation.Touch(); }
        }

        public float Left
        {
            get { return Type == MsoShapeType.msoGroup ? Bounds()[0] : _left; }
            set { Move(value - Left, 0); }
        }

        public float Top
        {
            get { return Type == MsoShapeType.msoGroup ? Bounds()[1] : _top; }
            set { Move(0, value - Top); }
        }

        public float Width
        {
            get { return Type == MsoShapeType.msoGroup ? Bounds()[2] : _width; }
            set
            {
                float old = Width;
                Scale(old > 0 ? value / old : 1, _lockAspectRatio == MsoTriState.msoTrue && old > 0 ? value / old : 1, value, null);
            }
        }

        public float Height
        {
            get { return Type == MsoShapeType.msoGroup ? Bounds()[3] : _height; }
            set
            {
                float old = Height;
                Scale(_lockAspectRatio == MsoTriState.msoTrue && old > 0 ? value / old : 1, old > 0 ? value / old : 1, null, value);
            }
        }

        /// <summary>When set, changing Width or Height changes the other in proportion.</summary>
        public MsoTriState LockAspectRatio
        {
            get { return _lockAspectRatio; }
            set { _lockAspectRatio = value; _presentation.Touch(); }
        }

        public MsoTriState HasTextFrame
        {
            get
            {
                return Type == MsoShapeType.msoPlaceholder || Type == MsoShapeType.msoTextBox || Type == MsoShapeType.msoAutoShape
                    ? MsoTriState.msoTrue : MsoTriState.msoFalse;
            }
        }

        public TextFrame TextFrame
        {
            get
            {
                if (HasTextFrame != MsoTriState.msoTrue)
                    throw new COMException("Shape.TextFrame : Invalid request.  This type of shape cannot have a TextRange.");
                return _textFrame ?? (_textFrame = new TextFrame(_presentation));
            }
        }

        public Shape ParentGroup
        {
            get
            {
                if (Group == null)
                    throw new COMException("Shape.ParentGroup : Invalid request.  This shape is not part of a group.");
                return Group;
            }
        }

        public GroupShapes GroupItems
        {
            get
            {
                if (Type != MsoShapeType.msoGroup)
                    throw new COMException("Shape.GroupItems : Invalid request.  This property only applies to grouped shapes.");
                return new GroupShapes(Items);
            }
        }

        /// <summary>Puts the shape on the clipboard as "Office Drawing Shape Format".</summary>
        public void Copy()
        {
            if (Group != null)
                throw new COMException("Shape.Copy : Invalid request.  Cannot perform this action on part of a group shape.");
            var doc = new XmlDocument();
            doc.AppendChild(PresentationFile.WriteShape(doc, this, false));
            var data = new MemoryStream();
            byte[] record = Encoding.UTF8.GetBytes(doc.OuterXml);
            data.Write(record, 0, record.Length);
            WriteMovies(this, data);
            var clip = new DataObject();
            clip.SetData("Office Drawing Shape Format", data);
            Clipboard.SetDataObject(clip, true);
        }

        private static void WriteMovies(Shape shape, MemoryStream data)
        {
            foreach (Shape item in shape.Items)
                WriteMovies(item, data);
            var flash = shape.OLEFormat != null ? shape.OLEFormat.Object as ShockwaveFlashClass : null;
            byte[] movie = flash != null && flash.EmbedMovie ? flash.MovieBytes() : null;
            if (movie != null)
                data.Write(movie, 0, movie.Length);
        }

        /// <summary>Replaces the group with its shapes, in its place, and gives them back.</summary>
        public ShapeRange Ungroup()
        {
            if (Type != MsoShapeType.msoGroup)
                throw new COMException("Shape.Ungroup : Invalid request.  This shape is not a group.");
            if (Group != null)
                throw new COMException("Shape.Ungroup : Invalid request.  Cannot perform this action on part of a group shape.");
            int at = Container.Items.IndexOf(this);
            Container.Items.RemoveAt(at);
            Container.Items.InsertRange(at, Items);
            foreach (Shape item in Items)
            {
                item.Group = null;
                item.Container = Container;
            }
            Deleted = true;
            _presentation.Touch();
            return new ShapeRange(new List<Shape>(Items));
        }

        public void Select(MsoTriState Replace = MsoTriState.msoTrue)
        {
            if (_presentation.Window == null)
                throw new COMException("Shape.Select : Invalid request.  The window must be in slide or notes view.");
            var slide = _parent as Slide;
            if (slide != null && _presentation.Window.View.Slide != slide)
                _presentation.Window.View.GotoSlide(slide.SlideIndex);
            _presentation.Window.Selection.Select(this, Replace != MsoTriState.msoFalse);
        }

        public void Delete()
        {
            if (Group != null)
                Group.Items.Remove(this);
            else
                Container.Remove(this);
            Deleted = true;
            _presentation.Touch();
        }

        internal Presentation Presentation
        {
            get { return _presentation; }
        }

        internal void SetBounds(float left, float top, float width, float height)
        {
            _left = left;
            _top = top;
            _width = width;
            _height = height;
        }

        private void Move(float dx, float dy)
        {
            if (Type == MsoShapeType.msoGroup)
                foreach (Shape item in Items)
                    item.Move(dx, dy);
            _left += dx;
            _top += dy;
            _presentation.Touch();
        }

        /// <summary>Scales about the top-left corner; exact new sizes given avoid rounding drift.</summary>
        private void Scale(float sx, float sy, float? width, float? height)
        {
            if (Type == MsoShapeType.msoGroup)
            {
                float left = Left, top = Top;
                foreach (Shape item in Items)
                {
                    item.SetBounds(left + (item.Left - left) * sx, top + (item.Top - top) * sy, item.Width * sx, item.Height * sy);
                    if (item.Type == MsoShapeType.msoGroup)
                        item.Scale(sx, sy, null, null);
                }
            }
            else
            {
                _width = width ?? _width * sx;
                _height = height ?? _height * sy;
            }
            _presentation.Touch();
        }

        private float[] Bounds()
        {
            if (Items.Count == 0)
                return new float[4];
            float l = float.MaxValue, t = float.MaxValue, r = float.MinValue, b = float.MinValue;
            foreach (Shape item in Items)
            {
                l = Math.Min(l, item.Left);
                t = Math.Min(t, item.Top);
                r = Math.Max(r, item.Left + item.Width);
                b = Math.Max(b, item.Top + item.Height);
            }
            return new[] { l, t, r - l, b - t };
        }

        internal static Shape NewGroup(Presentation presentation, object parent)
        {
            var group = new Shape(presentation, parent, MsoShapeType.msoGroup, presentation.NextId++);
            group._name = "Group " + group.Id;
            return group;
        }
    }

    public class ShapeRange : IEnumerable
    {
        private readonly List<Shape> _items;

        internal ShapeRange(List<Shape> items)
        {
            _items = new List<Shape>(items);
        }

        public int Count
        {
            get { return _items.Count; }
        }

        /// <summary>
        /// Only a 1-based number is taken, and one out of range throws ArgumentOutOfRangeException
        /// from the list rather than a COMException; PowerPoint's ShapeRange.Item also takes a
        /// shape name.
        /// </summary>
        public Shape this[int Index]
        {
            get { return _items[Index - 1]; }
        }

        /// <summary>Groups the shapes (two or more, on one slide) into one group shape put where the first was.</summary>
        public Shape Group()
        {
            if (_items.Count < 2)
                throw new COMException("ShapeRange.Group : Invalid request.  To group shapes, select more than one shape.");
            Shapes container = _items[0].Container;
            foreach (Shape item in _items)
                if (item.Container != container || item.Group != null || item.Deleted)
                    throw new COMException("ShapeRange.Group : Invalid request.  The shapes must be on one slide and not in a group.");
            int at = container.Items.Count;
            foreach (Shape item in _items)
                at = Math.Min(at, container.Items.IndexOf(item));
            Shape group = Shape.NewGroup(_items[0].Presentation, _items[0].Parent);
            foreach (Shape item in _items)
            {
                container.Items.Remove(item);
                item.Group = group;
                group.Items.Add(item);
            }
            group.Container = container;
            container.Items.Insert(at, group);
            group.Presentation.Touch();
            return group;
        }

        public IEnumerator GetEnumerator()
        {
            return _items.ToArray().GetEnumerator();
        }
    }

    public class GroupShapes : IEnumerable
    {
        private readonly List<Shape> _items;

        internal GroupShapes(List<Shape> items)
        {
            _items = new List<Shape>(items);
        }

        public int Count
        {
            get { return _items.Count; }
        }

        /// <summary>
        /// As with ShapeRange, only a 1-based number is taken here, while PowerPoint's
        /// GroupShapes.Item also takes a shape name.
        /// </summary>
        public Shape this[int Index]
        {
            get { return _items[Index - 1]; }
        }

        public IEnumerator GetEnumerator()
        {
            return _items.ToArray().GetEnumerator();
        }
    }

    public class Placeholders : IEnumerable
    {
        private readonly List<Shape> _items;

        internal Placeholders(List<Shape> items)
        {
            _items = items;
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public Shape this[int Index]
        {
            get
            {
                if (Index < 1 || Index > _items.Count)
                    throw new COMException("Placeholders.Item : Integer out of range. " + Index + " is not in the valid range of 1 to " + _items.Count + ".");
                return _items[Index - 1];
            }
        }

        public IEnumerator GetEnumerator()
        {
            return _items.ToArray().GetEnumerator();
        }
    }

    /// <summary>The control an ActiveX shape holds: ProgID and the control object itself.</summary>
    public class OLEFormat
    {
        internal OLEFormat(Shape shape, string progId)
        {
            ProgID = progId;
            var flash = new ShockwaveFlashClass();
            flash.ContainerFolder = () => shape.Presentation.Path;
            flash.Changed = shape.Presentation.Touch;
            Object = flash;
        }

        public string ProgID { get; private set; }
        public object Object { get; private set; }
    }

    public class TextFrame
    {
        internal TextFrame(Presentation presentation)
        {
            TextRange = new TextRange(presentation);
        }

        public TextRange TextRange { get; private set; }
    }

    public class TextRange
    {
        private readonly Presentation _presentation;
        private string _text = string.Empty;

        internal TextRange(Presentation presentation)
        {
            _presentation = presentation;
        }

        public string Text
        {
            get { return _text; }
            set { _text = value ?? string.Empty; _presentation.Touch(); }
        }
    }
}
