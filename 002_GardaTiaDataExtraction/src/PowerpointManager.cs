/*
 * Pulls learner data out of Flash activities embedded in a PowerPoint presentation and saves it as
 * a PDF. startExtractionWorker opens the progress dialog and gives it this manager.
 * doExtractionWork then walks Activities, a map from each Flash control to its PowerPoint shape.
 * For each activity, readActivityXMLFromSWF copies the shape through the clipboard, writes its
 * drawing bytes to Transition.bin, gets an SWF file and reads its XML through swfManager. getGuid
 * then takes the solname attribute from that XML. A modal SmartFlashForm uses the solname to
 * return the text that becomes a SlideNote. The collected notes go to PDFManager at a path the
 * user picks. Activities, Presentation and the progress form must all be set before
 * doExtractionWork runs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.Office.Interop.PowerPoint;
using AxShockwaveFlashObjects;
using System.IO;
using System.Xml;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Formatters.Binary;
using GardaTia.Resources;
using office = Microsoft.Office.Core;
using ShockwaveFlashObjects;
using System.ComponentModel;
using System.Diagnostics;
using GardaTia.Logging;
using GardaTia.Swf;
using System.Globalization;
using System.Threading;

namespace GardaTia.DataExtraction
{
    public class PowerpointManager
    {
        /// <summary>
        /// Holds the range produced by Ungroup in copyShapeFrmGroup until Group joins the pieces
        /// again.
        /// </summary>
        private Microsoft.Office.Interop.PowerPoint.ShapeRange gshpRange = null;
		private string gShapeName = string.Empty;
        private string gActivityName = string.Empty;
        private string gPicName = string.Empty;
        string _activityName = string.Empty;
        #region Members

        /// <summary>
        /// Keys are the Flash control objects and values are the shapes that host them on the
        /// slides.
        /// </summary>
        private Dictionary<ShockwaveFlashObjects.ShockwaveFlash, Microsoft.Office.Interop.PowerPoint.Shape> _activities;
        private Presentation _presentation;
        ArrayList _noteList;
        /// <summary>
        /// Taken from the progress form's swfWorker when that form is created.
        /// </summary>
        private BackgroundWorker worker;
        private frmExtractProgess frm;
        private SmartFlashForm _smartFlash;
        private string _presentationPath;
        #endregion

        /// <summary>
        /// Used by TopWindow to raise the PowerPoint window before the save dialog opens.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        private static extern bool BringWindowToTop(IntPtr hWnd);

        #region Properties

        public Dictionary<ShockwaveFlashObjects.ShockwaveFlash, Microsoft.Office.Interop.PowerPoint.Shape> Activities
        {
            get { return _activities; }
            set { _activities = value; }
        }

        public Presentation Presentation
        {
            get { return _presentation; }
            set { _presentation = value; }
        }

        public ArrayList NotesList
        {
            get
            {
                return _noteList;
            }
            set
            {
                // A null value is ignored. doExtractionWork still replaces the list with a new one
                // on each run.
                if (value != null)
                    _noteList = value;
            }
        }
        #endregion

        #region WORK ERA SHIT

        /// <summary>
        /// Any failure is shown in a message box and logged, and the method then returns null, so
        /// doExtractionWork moves on to the next activity.
        /// </summary>
        public XmlNode readActivityXMLFromSWF(KeyValuePair<ShockwaveFlash, Microsoft.Office.Interop.PowerPoint.Shape> activity)
        {

            #region Init Logic

            string swfFullPath = string.Empty;
            Microsoft.Office.Interop.PowerPoint.Shape shpSWF = null;
            XmlNode xmlDoc = null;          
            ShockwaveFlash currentSWFObject = null;//MUST be local as presentation may have many slides each with 1..n Activities.
            string guid = string.Empty;
            int slideId = 0;
            Slide slideWorkingOn = null;
            #endregion

            ShockwaveFlashObjects.ShockwaveFlash shwFlash;
            try
            {
                #region Init

                shwFlash = activity.Key;
                shpSWF = activity.Value;
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // The clipboard is cleared first, so the read below sees only this shape's copy.
                System.Windows.Forms.Clipboard.Clear();
                #endregion

                #region Copy To Clipboard

                try
                {
                    shpSWF.Copy();
                }
                catch (System.Runtime.InteropServices.COMException cExcp)
                {
                    // The group case is recognised by a case-insensitive match on the COM error
                    // message text. Any other COMException is rethrown to the outer handler.
                    string partOfGrp = "cannot perform this action on part of a group shape";
                    if (cExcp.Message.ToLower().Contains(partOfGrp.ToLower()))
                    {
                        copyShapeFrmGroup(shpSWF.ParentGroup, guid);
                    }
                    else
                    {
                        throw;
                    }
                }
                #endregion

                #region Read Clipboard

                byte[] shapeBytes = null;
                if (Clipboard.GetDataObject() != null)
                {
                    // Any old Transition.bin is deleted first, because FileMode.CreateNew throws
                    // when the file already exists.
                    if (File.Exists(ResourceHandler.AppDataPath + "\\Transition.bin"))
                        File.Delete(ResourceHandler.AppDataPath + "\\Transition.bin");

                    BinaryWriter bw = new BinaryWriter(new FileStream(ResourceHandler.AppDataPath + "\\Transition.bin", FileMode.CreateNew));

                    #region Write To File

                    try
                    {
                        // Only the "Office Drawing Shape Format" clipboard data is kept. If that
                        // format is absent, shapeBytes stays null and Transition.bin is left
                        // empty.
                        if (Clipboard.ContainsData("Office Drawing Shape Format"))
                        {
                            MemoryStream clp = (MemoryStream)Clipboard.GetData("Office Drawing Shape Format");
                            shapeBytes = clp.ToArray();
                            bw.Write(shapeBytes);
                        }

                    }
                    catch (Exception exep)
                    {
                        LogManager.Log(exep.ToString());
                    }
                    finally
                    {
                        // Runs even when reading fails: it closes the writer, clears the clipboard
                        // again and restores the normal cursor.
                        bw.Close();
                        System.Windows.Forms.Clipboard.Clear();
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    }
                    #endregion
                }

                #endregion

                #region Extract Data From SWF

                slideWorkingOn = shpSWF.Parent as Slide;
                slideId = slideWorkingOn.SlideNumber;
                // The size of the copied shape decides where the SWF comes from. For example, 8000
                // bytes goes to swfManager.ExtractFlash, while 5000 bytes copies the control's
                // Movie file, found relative to PresentationPath.
                if (shapeBytes.Length > 7168)
                {
                    // Logic to retrieve based on movie
                    swfFullPath = swfManager.ExtractFlash();

                }
                else
                {
                    // Overwrites an Extracted.swf left behind by an activity whose XML could not
                    // be read.
                    File.Copy(Path.Combine(PresentationPath, shwFlash.Movie), Path.Combine(ResourceHandler.AppDataPath, "Extracted.swf"), true);
                    swfFullPath = Path.Combine(ResourceHandler.AppDataPath, "Extracted.swf");

                }
                // Keeps the text before the first "$" of SWRemote, so "Quiz$abc" gives "Quiz". A
                // value with no "$" is kept whole.
                _activityName = shwFlash.SWRemote.Split("$".ToCharArray())[0];
                currentSWFObject = shwFlash;
                // An empty path skips ReadXml, so the method returns null.
                if (!string.IsNullOrEmpty(swfFullPath))
                {

                    xmlDoc = swfManager.ReadXml(swfFullPath);
                    
                }
                // Extracted.swf is deleted only after its XML has been read. DoEvents then
                // processes pending window messages.
                if (xmlDoc != null)
                {
                    string swfToDelete = ResourceHandler.AppDataPath + "\\Extracted.swf";
                    if (File.Exists(swfToDelete))
                        File.Delete(swfToDelete);
                    System.Windows.Forms.Application.DoEvents();
                }
                #endregion
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                LogManager.Log(ex.ToString());
            }
            return xmlDoc;
        }

        /// <summary>
        /// Ungroups a group whose name contains "YBGroup" and copies the Flash shape whose Base is
        /// "brilanix". It then regroups the pieces and restores the original group name, because
        /// Group() creates a new shape.
        /// </summary>
        private bool copyShapeFrmGroup(Shape grpShape, string shapeToEdit)
        {
            ShockwaveFlashObjects.ShockwaveFlash currentSWFObject = null;
            // A shape that is not a group, or a group whose name lacks "YBGroup", is left alone
            // and nothing is copied. The method still returns true, and the clipboard stays empty
            // because it was cleared earlier.
            if (grpShape.Type == Microsoft.Office.Core.MsoShapeType.msoGroup && grpShape.Name.Contains("YBGroup"))
            {
                gShapeName = grpShape.Name;
                gshpRange = grpShape.Ungroup();

                Microsoft.Office.Interop.PowerPoint.Shape shpSWF = null;
                foreach (Shape shp in gshpRange)
                {
                    // The type is compared by its lower-cased enum name, and the control must have
                    // a ProgID that begins with "ShockwaveFlash".
                    if (shp.Type.ToString().ToLower() == "msoolecontrolobject" && shp.OLEFormat.ProgID.StartsWith("ShockwaveFlash"))
                    {
                        gActivityName = shp.Name;
                        currentSWFObject = (ShockwaveFlash)shp.OLEFormat.Object;
                        // When several Flash shapes have Base "brilanix", the last one found is
                        // the one copied.
                        if (currentSWFObject.Base.ToLower().Equals("brilanix"))
                            shpSWF = shp;
                    }
                    else if (shp.Type == Microsoft.Office.Core.MsoShapeType.msoPicture && shp.Name.Contains("YBPic"))
                    {
                        gPicName = shp.Name;
                    }
                }

                // Throws NullReferenceException when no Flash shape with Base "brilanix" is in the
                // group, and the group then stays ungrouped.
                shpSWF.Copy();
                Microsoft.Office.Interop.PowerPoint.Shape groupedActivity = gshpRange.Group();
                groupedActivity.Name = gShapeName;
                return true;
            }
            return true;
        }

        /// <summary>
        /// Makes a deep copy by serialising the object to memory and deserialising it again. Types
        /// not marked serializable throw ArgumentException.
        /// </summary>
        public static object GetClone(object cloneThis)
        {
            if (!cloneThis.GetType().IsSerializable)
            {
                throw new ArgumentException("Object must be serializable.");
            }

            BinaryFormatter formatter = new BinaryFormatter();
            MemoryStream memoryStreamForSerialise = new MemoryStream();

            formatter.Serialize(memoryStreamForSerialise, cloneThis);
            memoryStreamForSerialise.Flush();
            // The stream is rewound so that Deserialize reads from the first byte written.
            memoryStreamForSerialise.Position = 0;
            return formatter.Deserialize(memoryStreamForSerialise);
        }

        #endregion


        #region NEW BAND SHIT

        /// <summary>
        /// ShowDialog blocks until the progress form closes. frm and worker are stored so that
        /// doExtractionWork can report progress on that form and close it.
        /// </summary>
        public void startExtractionWorker(string presentationPath)
        {
            frm = new frmExtractProgess(presentationPath);
            frm.manager = this;
            worker = frm.swfWorker;
            frm.ShowDialog();
        }

        public string PresentationPath
        {
            get { return _presentationPath; }
            set { _presentationPath = value; }
        }

        public void doExtractionWork(string presentationPath)
        {
            PresentationPath = presentationPath;
            XmlNode xmlDoc;
            string datePostfix = string.Empty;
            SlideNote slideNote = null;
            // Each run starts a new list, so notes from an earlier extraction are never carried
            // over.
            _noteList = new ArrayList();
            int numberOfActivities = 0;
            foreach (var activity in _activities)
            {
                slideNote = new SlideNote();
                slideNote.Slide = activity.Value.Parent as Slide;

                xmlDoc = readActivityXMLFromSWF(activity);
                // getGuid returns an empty string when the XML is null, and null when the Activity
                // root or its solname attribute is missing. Both cases skip the note.
                var guId = getGuid(xmlDoc);

                if (!string.IsNullOrEmpty(guId))
                {
                    // The form is modal. SOLDATA is read after it closes and becomes the note
                    // text, and a new form is created and disposed for each activity.
                    _smartFlash = new SmartFlashForm();
                    _smartFlash.SOLNAME = guId;
                    _smartFlash.ShowDialog();
                    slideNote.NoteText = _smartFlash.SOLDATA;
                    _noteList.Add(slideNote);
                    _smartFlash.Dispose();
                    _smartFlash = null;
                }
                
                // Every activity advances the progress count, including those that add no note.
                // With three activities, the form receives 1, 2 and 3.
                numberOfActivities++;
                frm.setProgress(numberOfActivities);
                frm.Invalidate();
                // DoEvents and Refresh let the progress dialog repaint between activities.
                System.Windows.Forms.Application.DoEvents();
                frm.Refresh();
            }
            
            

            // The progress form is closed before the save dialog, so the two dialogs are never
            // open together.
            frm.Close();
            frm.Dispose();
            string fileSavePath = string.Empty;
            DateTimeFormatInfo dtInfo = new DateTimeFormatInfo();
            dtInfo.DateSeparator = "-";
            // The current thread's culture is switched to en-US with "-" as the date separator,
            // and it stays that way after this method returns.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            Thread.CurrentThread.CurrentCulture.DateTimeFormat = dtInfo;
            using (SaveFileDialog fileDialog = new SaveFileDialog())
            {
                // The suggested name follows "<presentation name>_dd-MM-yyyy.pdf".
                // Presentation.Name includes its extension, so a deck named Deck.pptx gives
                // "Deck.pptx_" followed by the day, month and year.
                fileDialog.FileName = _presentation.Name + "_" + DateTime.Now.ToString("dd-MM-yyyy") + ".pdf";
                // A presentation that has never been saved has an empty Path, so the dialog opens
                // in the user's Documents folder.
                if (String.IsNullOrEmpty(_presentation.Path))
                    fileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                else
                    fileDialog.InitialDirectory = _presentation.Path;
                fileDialog.DefaultExt = "pdf";
                fileDialog.Filter = "PDF FILE|*.pdf";
                TopWindow();
                // The dialog is owned by the PowerPoint window that TopWindow raised. Cancelling
                // writes no file and shows no message.
                if (fileDialog.ShowDialog(ResourceHandler.GetPowerPointIWin32Window()) == DialogResult.OK)
                {
                    fileSavePath = fileDialog.FileName;
                    PDFManager pdfMgr = new PDFManager();
                    pdfMgr.NotesList = _noteList;
                    pdfMgr.PDFSavePath = fileSavePath;
                    if (pdfMgr.createPDF())
                    {
                        MessageBox.Show(ResourceHandler.GetString("SUCCESS_EXTRACT") + System.Environment.NewLine + fileSavePath, ResourceHandler.ApplicationName,
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    else
                    {
                        MessageBox.Show(ResourceHandler.GetString("INTERNAL_ERROR_EXTRACT"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
        }

        /// <summary>
        /// Uses the absolute XPath /Activity, so the solname attribute is read only from the
        /// document's root Activity element.
        /// </summary>
        public string getGuid(XmlNode xmlDoc)
        {
            XmlNode xmlNode = null;
            string xpath = "/Activity";
            string guid =string.Empty;
            if (xmlDoc != null)
            {
                xmlNode = xmlDoc.SelectSingleNode(xpath);
                guid = null;
                if (xmlNode != null)
                {
                    guid = getAttributeValue(((XmlElement)xmlNode), "solname");
                }
            }

            return guid;
        }

        /// <summary>
        /// Returns null when the element is null, when the attribute is missing, or when reading it
        /// throws.
        /// </summary>
        private string getAttributeValue(XmlElement prmXmlElement, string prmsAttribName)
        {
            try
            {
                if (prmXmlElement != null)
                {
                    if (prmXmlElement.HasAttribute(prmsAttribName))
                    {
                        return prmXmlElement.GetAttribute(prmsAttribName);
                    }
                }
            }
            catch (System.Exception)
            {
                return null;
            }
            return null;
        }

        private void TopWindow()
        {
            Process[] processes = Process.GetProcesses();
            foreach (Process p in processes)
            {
                // Mono reads a listed process's name only when asked, and throws for a process
                // that has ended since the list was taken: that one is not PowerPoint.
                string name;
                try
                {
                    name = p.ProcessName;
                }
                catch (InvalidOperationException)
                {
                    continue;
                }
                // The name match is exact and case-sensitive. The first matching process is
                // raised, and if none is found nothing happens.
                if (name.Equals("POWERPNT"))
                {
                    IntPtr hwnd = p.MainWindowHandle;
                    BringWindowToTop(hwnd);
                    return;
                }
            }
        }
        #endregion

    }
}
