/*
 * Pairs a PowerPoint slide with a piece of note text and moves that text to and from the slides'
 * notes pages. createSlideNotes reads the second placeholder of each slide's notes page and
 * returns one entry per slide, in slide order. saveSlideNotes appends the text of each matching
 * note to its slide's notes placeholder, after a separator.
 */
using System;
using System.Collections;
using Microsoft.Office.Interop.PowerPoint;

namespace GardaTia.DataExtraction
{
    public class SlideNote
    {
        Slide _sld; string _text = string.Empty;
        public string NoteText
        {
            get { return _text; }
            set { _text = value; }
        }

        public Slide Slide
        {
            get { return _sld; }
            set { _sld = value; }
        }

        public static ArrayList createSlideNotes(Slides prmSlides)
        {
            SlideNote sldNote = null;
            ArrayList slideNotes = new ArrayList();
            foreach (Slide sld in prmSlides)
            {
                sldNote = null;
                // Placeholders is a 1-based collection, so the slide must have at least two
                // placeholders before [2] can be read.
                if (sld.NotesPage.Shapes.Placeholders.Count > 1)
                {
                    sldNote = new SlideNote();
                    sldNote.NoteText = sld.NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text;
                    sldNote.Slide = sld;
                }
                // A null entry is added for a slide whose notes page has one placeholder or none,
                // so list positions still match slide order.
                slideNotes.Add(sldNote);
            }
            return slideNotes;
        }

        public static bool saveSlideNotes(Slides prmSlides, ArrayList slidesNotes)
        {
            try
            {
                // A null list returns false and leaves the slides unchanged.
                if (slidesNotes != null)
                {
                    foreach (Slide sld in prmSlides)
                    {
                        foreach(SlideNote nt in slidesNotes)
                        {
                            // The slide is matched with ==, which compares the Slide wrapper
                            // references. The break means only the first matching note is appended
                            // to each slide.
                            if(nt.Slide == sld)
                            {
                                TextRange textRng = sld.NotesPage.Shapes.Placeholders[2].TextFrame.TextRange;
                                // "\r -- \r" puts the note on a new paragraph below the existing
                                // notes. For example, "Intro" becomes "Intro", then "--", then the
                                // note.
                                textRng.Text+="\r -- \r"+ nt.NoteText;
                                break;
                            }
                        }
                    }
                    return true;
                }
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
