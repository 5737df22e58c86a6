/*
 * Turns a list of slide notes into a PDF file, with one page per note on a 500 by 300 page that
 * has a pale background and a page-number footer. The caller sets NotesList and PDFSavePath and
 * then calls createPDF. createPDF first calls FileIsLocked, which opens an existing file at the
 * save path exclusively to see whether another process holds it. If the file is held, an error
 * dialog names the path and nothing is written. iTextSharp and IO failures are logged, and
 * createPDF reports them by returning false.
 */
using System;
using System.Collections;
using System.Text;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.IO;
using System.Windows.Forms;
using GardaTia.Resources;
using GardaTia.Logging;


namespace GardaTia.DataExtraction
{
    public class PDFManager
    {

        ArrayList _noteList; string _savePath;

        public ArrayList NotesList
        {
            get { return _noteList; }
            // A null value is ignored, so the list that was set before stays in place.
            set 
            {
                if (value != null)
                    _noteList = value; 
            }
        }

        public string PDFSavePath
        {
            get { return _savePath; }
            set { _savePath = value; }
        }

        public bool createPDF()
        {
            Rectangle rect = new Rectangle(500, 300);
            rect.BackgroundColor = new iTextSharp.text.BaseColor(255, 255, 222);
            /*
             * 500 x 300
             */
            Document doc = new Document(rect);
            bool success = true;
            string notesText = string.Empty;
            if (!FileIsLocked(_savePath))
            {
                try
                {
                    PdfWriter.GetInstance(doc, new FileStream(_savePath, FileMode.Create));
                    // The true argument makes iTextSharp number the footer, so each page shows
                    // "Page " followed by its page number.
                    HeaderFooter footer = new HeaderFooter(new Phrase("Page "), true);
                    footer.Border = Rectangle.TOP_BORDER;
                    doc.Footer = footer;
                    footer.Border = Rectangle.TOP_BORDER;
                    doc.Footer = footer;
                    // The footer is assigned before Open so that the first page gets it as well.
                    doc.Open();
                    // A null or empty list still gives a one-page PDF that holds the
                    // NO_DATA_GEN_EXTRACT resource text.
                    if (_noteList == null || _noteList.Count==0)
                    {
                        if (String.IsNullOrEmpty(notesText))
                        {
                            notesText = ResourceHandler.GetString("NO_DATA_GEN_EXTRACT");
                        }
                        doc.Add(new Paragraph(notesText));
                        doc.NewPage();
                    }
                    else
                    {
                        // The foreach casts each item to SlideNote, so every item must be a
                        // non-null SlideNote.
                        foreach (SlideNote note in _noteList)
                        {
                            notesText = note.NoteText;
                            // A note with empty text is given the NO_DATA_GEN_ACTIVITY text, so
                            // every note still gets its own page.
                            if (String.IsNullOrEmpty(notesText))
                            {
                                notesText = ResourceHandler.GetString("NO_DATA_GEN_ACTIVITY");
                            }
                     
                                doc.Add(new Paragraph(notesText));
                                doc.NewPage();
                        }
                    }
                }
                catch (DocumentException dex)
                {
                    success = false;
                    LogManager.Log(dex);
                }
                catch (IOException ioex)
                {
                    success = false;

                    LogManager.Log(ioex);
                }
                finally
                {
                    // Closing the document finishes the PDF, and through the writer it also closes
                    // the FileStream that was opened on the save path.
                    doc.Close();
                }
            }
            else
            {
                success = false;
                string msg = ResourceHandler.GetString("FILE_INUSE_EXTRACT");
                // The resource text contains a "<location>" placeholder, which is replaced with
                // the target path.
                msg = msg.Replace("<location>", _savePath);
                MessageBox.Show(msg, ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return success;
        }

        /// <summary>
        /// The file counts as locked only when it exists and opening it for Read with
        /// FileShare.None throws an IOException, such as a sharing violation. A path with no file
        /// returns false, so a new PDF can be created there.
        /// </summary>
        public bool FileIsLocked(string strFullFileName)
        {
            bool blnReturn = false;
            System.IO.FileStream fs = null;
            try
            {

                if (System.IO.File.Exists(strFullFileName))
                {
                    fs = System.IO.File.Open(strFullFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None);
                    fs.Close();
                    fs.Dispose();
                }

            }
            catch (System.IO.IOException)
            {
                blnReturn = true;
            }

            return blnReturn;
        }
    }
}
