// Stand-in for PowerPoint's slides (Microsoft.Office.Interop.PowerPoint), which cannot be had here:
// the slides of an in-memory presentation, each with its shapes and a notes page whose second
// placeholder holds the notes text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpSlideLayout
    {
        ppLayoutBlank = 12
    }

    public class Slides : IEnumerable
    {
        private readonly List<Slide> _items = new List<Slide>();
        private readonly Presentation _presentation;
        internal int NextSlideId = 256;

        internal Slides(Presentation presentation)
        {
            _presentation = presentation;
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public Slide this[int Index]
        {
            get
            {
                if (Index < 1 || Index > _items.Count)
                    throw new COMException("Slides.Item : Integer out of range. " + Index + " is not in the valid range of 1 to " + _items.Count + ".");
                return _items[Index - 1];
            }
        }

        /// <summary>
        /// The layout is ignored in this stub, so every added slide is blank; PowerPoint applies
        /// the given layout and creates its placeholders. PpSlideLayout here also defines only
        /// ppLayoutBlank, where PowerPoint's enum has many layouts.
        /// </summary>
        public Slide Add(int Index, PpSlideLayout Layout)
        {
            if (Index < 1 || Index > _items.Count + 1)
                throw new COMException("Slides.Add : Integer out of range. " + Index + " is not in the valid range of 1 to " + (_items.Count + 1) + ".");
            var slide = new Slide(_presentation, NextSlideId++);
            _items.Insert(Index - 1, slide);
            _presentation.Touch();
            return slide;
        }

        internal int IndexOf(Slide slide)
        {
            return _items.IndexOf(slide) + 1;
        }

        internal void Remove(Slide slide)
        {
            _items.Remove(slide);
            _presentation.Touch();
        }

        public IEnumerator GetEnumerator()
        {
            return _items.ToArray().GetEnumerator();
        }
    }

    public class Slide
    {
        private int _slideId;

        internal Slide(Presentation presentation, int slideId)
        {
            Presentation = presentation;
            _slideId = slideId;
            Shapes = new Shapes(presentation, this);
            NotesPage = new SlideRange(this);
        }

        internal Presentation Presentation;
        internal bool Deleted;

        public object Parent
        {
            get { return Presentation; }
        }

        public Shapes Shapes { get; private set; }
        public SlideRange NotesPage { get; private set; }

        public int SlideID
        {
            get { return _slideId; }
            internal set
            {
                _slideId = value;
                Presentation.Slides.NextSlideId = Math.Max(Presentation.Slides.NextSlideId, value + 1);
            }
        }

        public int SlideIndex
        {
            get { return Presentation.Slides.IndexOf(this); }
        }

        /// <summary>
        /// SlideNumber always equals SlideIndex in this stub. In PowerPoint it also counts from the
        /// presentation's first slide number setting.
        /// </summary>
        public int SlideNumber
        {
            get { return SlideIndex; }
        }

        public void Delete()
        {
            Presentation.Slides.Remove(this);
            Deleted = true;
        }
    }

    /// <summary>A slide's notes page: its shapes, placeholder 1 the slide image and 2 the notes body.</summary>
    public class SlideRange
    {
        internal SlideRange(Slide slide)
        {
            Slide = slide;
            Shapes = new Shapes(slide.Presentation, this);
            Shapes.Append(new Shape(slide.Presentation, this, MsoShapeType.msoPlaceholder, 0) { Name = "Slide Image Placeholder 1" });
            Shapes.Append(new Shape(slide.Presentation, this, MsoShapeType.msoPlaceholder, 0) { Name = "Notes Placeholder 2" });
        }

        internal Slide Slide;

        public object Parent
        {
            get { return Slide; }
        }

        public Shapes Shapes { get; private set; }
    }
}
