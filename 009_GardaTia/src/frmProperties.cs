/*
 * Lets the user edit an activity's settings, held as an XML node, with a Flash preview, and on OK
 * builds a published SWF from them. The caller sets the properties, mainly PackName, ActivityName
 * and XmlData, before the form loads. Load hands the pack name and XML to tcMain, fills the name
 * and description, builds a first preview and switches to edit mode. ShowPreview, ShowPreviewMode
 * and btnOK_Click follow the same path: they stamp attributes onto tcMain.XmlData, write it
 * encoded to a temp file, and have the shared swfManager merge it into one of the pack's SWFs at
 * the path in swfManager.OutPutFile. Closing the form with a Cancel result first asks whether to
 * save.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using System.Threading;
using System.Xml;
using System.IO;
using System.Runtime.InteropServices;

using System.ComponentModel;
using System.Diagnostics;
using GardaTia.UI;
using GardaTia.UI.Controls;
using SuiteActivation;
using GardaTia.Logging;
using GardaTia.Resources;

namespace GardaTia
{
    public partial class frmProperties : Form
    {
        #region Private Variables
        /// <summary>
        /// Read only by btnCancel_Click. A value other than No and None shows a save prompt there.
        /// None, together with _CheckForClose, closes the form as cancelled.
        /// </summary>
        private DialogResult closingResult;
        /// <summary>
        /// After btnOK_Click this is a new uniquely named .swf under the common application data
        /// folder, or empty if publishing threw. Preview mode sets it to the fixed Embed.swf path.
        /// </summary>
        private string _outPutFile = string.Empty;
        /// <summary>
        /// The caller's settings node. Load passes it to tcMain, and every later step reads and
        /// changes tcMain.XmlData rather than this field.
        /// </summary>
        private XmlNode _xmlData = null;
        private bool _editMode = false;
        /// <summary>
        /// The build methods declare a local with this same name, so choosing their source SWF
        /// never reads or changes this field.
        /// </summary>
        private string swfFilePath = string.Empty;
        private string _activityName = string.Empty;
        private string _activityDescription = string.Empty;
        /// <summary>
        /// Copied into the XML's slideNumber attribute, but only when that attribute already
        /// exists.
        /// </summary>
        private int _slideNumber = 0;
        private string _presentationName = string.Empty;
        /// <summary>
        /// Path of the preview SWF. It is taken back from swfManager.OutPutFile after each build.
        /// </summary>
        private string previewMovie = string.Empty;
        /// <summary>
        /// Set true at the start of every frmProperties_FormClosing. It is cleared when the user
        /// cancels that prompt, or picks No in btnCancel_Click's prompt. btnCancel_Click's closing
        /// branch acts only while it is true.
        /// </summary>
        private bool _CheckForClose = false;
        /// <summary>
        /// Key for PacksRecord.GetPackPath and FileManager.GetPackStatus. The description, the
        /// source SWFs and the Know More files are all found under that pack path.
        /// </summary>
        private string _packName = string.Empty;
        /// <summary>
        /// These three are filled by ShowPreview from the XML's swfvalues list. An empty name makes
        /// every build fall back to the SWF named after the activity.
        /// </summary>
        private string _swfname = string.Empty;
        private string _swfwidth = string.Empty;
        private string _swfheight = string.Empty;

        #endregion

        #region Properties
        /// <summary>
        /// Must be set before the form loads. Load copies it into tcMain, and every pack path is
        /// built from it.
        /// </summary>
        public string PackName
        {
            get { return _packName; }
            set { _packName = value; }
        }
        public string PresentationName
        {
            get { return _presentationName; }
            set { _presentationName = value; }
        }
        public int SlideNumber
        {
            get { return _slideNumber; }
            set { _slideNumber = value; }
        }

        public string ActivityDescription
        {
            get { return _activityDescription; }
            set { _activityDescription = value; }
        }
        public string ActivityName
        {
            get { return _activityName; }
            set { _activityName = value; }
        }

        public string SwfFilePath
        {
            get { return swfFilePath; }
            set { swfFilePath = value; }
        }
        public bool EditMode
        {
            get { return _editMode; }
            set { _editMode = value; }
        }
        public XmlNode XmlData
        {
            get { return _xmlData; }
            set { _xmlData = value; }
        }
        /// <summary>
        /// After OK this holds either the published SWF path or an empty string, which marks a
        /// failed publish.
        /// </summary>
        public string OutPutFile
        {
            get { return _outPutFile; }
            set { _outPutFile = value; }
        }

        public string SwfName
        {
            get { return _swfname; }
            set { _swfname = value; }
        }
        public string SwfWidth
        {
            get { return _swfwidth; }
            set { _swfwidth = value; }
        }
        public string SwfHeight
        {
            get { return _swfheight; }
            set { _swfheight = value; }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// InitializeComponent wires the Load, Shown, FormClosing and button handlers, so events
        /// can only fire after this runs.
        /// </summary>
        public frmProperties()
        {
            // An error left unhandled on the UI thread while the form is open is logged and the
            // host goes on; the handler is removed when the form is disposed.
            Application.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);
            // This wait cursor stays until frmProperties_Shown restores the default cursor.
            Cursor.Current = Cursors.WaitCursor;
            InitializeComponent();
           
        }
        #endregion

        #region Event Procedures
        /// <summary>
        /// The error is only logged. The user sees no message.
        /// </summary>
        private void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            LogManager.Log(e.Exception);
        }
       
        /// <summary>
        /// The order matters here. tcMain must receive the XML before ShowPreview reads
        /// tcMain.XmlData. The label is measured only after SetActivityDescription has set its
        /// text.
        /// </summary>
        private void frmProperties_Load(object sender, EventArgs e)
        {
            this.Text = ResourceHandler.ApplicationName + " - Activity Customization";

            // The help file's location is built from the common path plus a Help folder and a file
            // name taken from resources.
            hlpBrilanix.HelpNamespace = ResourceHandler.CommonPath + "\\Help\\" + ResourceHandler.GetString("Help_File");
           
           ResourceHandler.CurrentActivity = this._activityName;

            // Sets both name labels from ActivityInfo.xml before the label below is sized.
            SetActivityDescription();

            tcMain.PackName = PackName;
            tcMain.XmlData = _xmlData;

            ShowPreview();

            // The height of the wrapped text at the label's fixed width becomes the label's
            // height. A description taller than the 152-pixel panel therefore makes that
            // AutoScroll panel show a scroll bar instead of cutting off the text.
            using (Graphics g = lblActivityDescription.CreateGraphics())
                lblActivityDescription.Height = Convert.ToInt32(g.MeasureString(lblActivityDescription.Text, lblActivityDescription.Font, lblActivityDescription.Width).Height);

            // The handler ignores its arguments, so a call with nulls simply lays the form out in
            // edit mode.
            btnEdit_Click(null, null);
        }

        /// <summary>
        /// Opens the fixed topic page in the compiled help file set up in Load. A failure, such as
        /// a missing help file, is shown to the user in a message box.
        /// </summary>
        private void frmProperties_HelpButtonClicked_1(object sender, CancelEventArgs e)
        {
            try
            {
                hlpBrilanix.SetShowHelp(this, true);              
                hlpBrilanix.SetHelpKeyword(this, "YawnBuster Activity Customization.htm");
                Help.ShowHelp(this, hlpBrilanix.HelpNamespace, HelpNavigator.Topic, "YawnBuster Activity Customization.htm");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Help", MessageBoxButtons.OK);
            } 
        }
        
        /// <summary>
        /// Ends the wait started in the constructor once the form is first visible.
        /// </summary>
        private void frmProperties_Shown(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.Default;
            ResourceHandler.hideWaitScreen();
        }

        /// <summary>
        /// Edit is disabled while the full-size preview is built and loaded, then enabled again.
        /// </summary>
        private void btnPreview_Click(object sender, EventArgs e)
        {
            btnEdit.Enabled = false;
            ShowPreviewMode();
            btnEdit.Enabled = true;
        }
        
        /// <summary>
        /// Builds the final SWF. It stamps Publish mode, slide, presentation, license and a fresh
        /// solname GUID onto the XML, then merges it into the pack SWF. The result is copied into a
        /// "swf" subfolder. Whichever branch runs, the finally block disposes the form.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            StreamWriter writer = null;
            try
            {
                string swfFilePath = string.Empty;
                string tempXmlPath = string.Empty;

                // This temp file sits under AppDataPath. ShowPreview writes its own temp file
                // under the common application data folder instead.
                tempXmlPath = ResourceHandler.AppDataPath + "\\temp";
                writer = new StreamWriter(tempXmlPath);

                // The XML must already carry a mode attribute. Without one this line throws, and
                // the catch clears OutPutFile.
                tcMain.XmlData.Attributes["mode"].Value = "Publish";

                if (((XmlElement)tcMain.XmlData).HasAttribute("slideNumber"))
                {
                    tcMain.XmlData.Attributes["slideNumber"].Value = SlideNumber.ToString();
                }

                if (((XmlElement)tcMain.XmlData).HasAttribute("presentationName"))
                {
                    tcMain.XmlData.Attributes["presentationName"].Value = PresentationName;
                }
                FileManager fh = new FileManager();

                // Adds or replaces the license attribute. It is Full when GetPackStatus reports
                // true for the pack, and FullTrial otherwise.
                if (fh.GetPackStatus(_packName))
                {
                    ((XmlElement)tcMain.XmlData).SetAttribute("license", ResourceHandler.SetupTypes.Full.ToString());
                }
                else
                {
                    ((XmlElement)tcMain.XmlData).SetAttribute("license", ResourceHandler.SetupTypes.FullTrial.ToString());
                }

                ((XmlElement)tcMain.XmlData).SetAttribute("solname", Guid.NewGuid().ToString());

                // The settings travel as the UTF-8 bytes of the XML, the movie's text encoding,
                // Base64-encoded and wrapped in "$$YB" and "YB$$" markers. For example, "<a/>"
                // becomes "PGEvPg==", which is written as "$$YBPGEvPg==YB$$".
                byte[] B64 = System.Text.Encoding.UTF8.GetBytes(tcMain.XmlData.OuterXml);
                string encodedStr = Convert.ToBase64String(B64);
                string str = "$$YB" + encodedStr + "YB$$";
                writer.Write(str);
                writer.Close();

                // With pack path P, a SwfName of "Quiz.swf" gives "P\Binaries\Quiz.swf". With no
                // SwfName, an activity named "Match" gives "P\Binaries\Match.swf".
                if (!string.IsNullOrEmpty(SwfName))
                    swfFilePath = string.Join("\\", new string[] { PacksRecord.GetPackPath(_packName), "Binaries", SwfName });
                else
                    swfFilePath = string.Join("\\", new string[] { PacksRecord.GetPackPath(_packName), "Binaries", _activityName + ".swf" });

                // This GUID is separate from the solname GUID above. It names both the output file
                // and its copy in the "swf" subfolder.
                string uid = Guid.NewGuid().ToString();
                _outPutFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName) + "\\" + uid + ".swf";
                string _swfFullPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName) + "\\swf\\" + uid + ".swf";

                // swfManager is shared by all three builders, so each one sets OutPutFile
                // immediately before calling WriteXml.
                GardaTia.Swf.swfManager.OutPutFile = _outPutFile;
                GardaTia.Swf.swfManager.WriteXml(swfFilePath, tempXmlPath);

                // The copy only happens if WriteXml produced the output file. Otherwise the
                // exception is logged, no copy is made and OutPutFile is cleared.
                File.Copy(_outPutFile, _swfFullPath);
                // The temp file is removed only when every step succeeds. After a failure it
                // stays, and the next StreamWriter on the same path overwrites it.
                if (File.Exists(tempXmlPath))
                    File.Delete(tempXmlPath);
            }
            catch (Exception ex)
            {
                // An empty OutPutFile is how a failed publish shows up after the dialog closes.
                LogManager.Log(ex);
                _outPutFile = string.Empty;
            }
            finally
            {
                if (writer != null)
                    writer.Close();
                base.Dispose();
                GC.Collect();
            }
        }

        /// <summary>
        /// Preview is disabled while the compact edit layout is applied, then enabled again.
        /// </summary>
        private void btnEdit_Click(object sender, EventArgs e)
        {
            btnPreview.Enabled = false;
            ShowEditMode();
            btnPreview.Enabled = true;
        }

        /// <summary>
        /// Both tab buttons reshape themselves on every paint through PaintMyButton.
        /// </summary>
        private void btnEdit_Paint(object sender, PaintEventArgs e)
        {
            PaintMyButton(btnEdit, e);
        }

        private void btnPreview_Paint(object sender, PaintEventArgs e)
        {
            PaintMyButton(btnPreview, e);
        }
        #endregion

        #region User Defined Method
        /// <summary>
        /// Two independent checks follow. The prompt branch needs closingResult to be neither No
        /// nor None. The closing branch needs closingResult at None and a close already in
        /// progress, which is marked by _CheckForClose.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
             if (closingResult != DialogResult.No && closingResult != DialogResult.None)
            {
                 switch (MessageBox.Show("Do you want to save the changes?", ResourceHandler.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
                 {
                     case DialogResult.Yes:
                         btnOK.PerformClick();
                         break;
                     case DialogResult.No:
                         DialogResult = DialogResult.Cancel;
                         _CheckForClose = false;
                         base.Dispose();
                         GC.Collect();
                     break;

                 }
            }
             // Reached when frmProperties_FormClosing's "No" answer clicks this button with
             // _CheckForClose still true. The form then closes as cancelled and is disposed.
             if (closingResult == DialogResult.None && _CheckForClose)
             {
                 {

                     DialogResult = DialogResult.Cancel;
                     base.Dispose();
                     GC.Collect();
                 }
             }
                  
         }

        /// <summary>
        /// Every change in the tab control rebuilds the preview SWF and reloads it, so the small
        /// player always shows the current settings.
        /// </summary>
        private void tcMain_Changed(object sender, EventArgs e)
        {
            ShowPreview();
        }

        /// <summary>
        /// Clips the button to a four-sided shape instead of drawing anything. For a 107×23 display
        /// rectangle at 0,0 the corners are (0,0), (93,0), (105,23) and (0,23). That gives a
        /// straight left side and a slanted right side.
        /// </summary>
        private void PaintMyButton(Button btn, PaintEventArgs e)
        {
            System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath();

            Point p1 = new Point(btn.DisplayRectangle.Left, btn.DisplayRectangle.Top);
            Point p2 = new Point(93, btn.DisplayRectangle.Top);
            Point p3 = new Point(btn.DisplayRectangle.Left + btn.DisplayRectangle.Width - 2, btn.DisplayRectangle.Top + btn.DisplayRectangle.Height);
            Point p4 = new Point(btn.DisplayRectangle.Left, btn.DisplayRectangle.Top + btn.DisplayRectangle.Height);

            gp.AddLine(p1, p2);
            gp.AddLine(p2, p3);
            gp.AddLine(p3, p4);
            gp.AddLine(p4, p1);

            System.Drawing.Graphics grp = e.Graphics;
            grp.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;

            // The new region replaces the old one before the old one is disposed, so the button
            // never points to a disposed region.
            Region oldRegion = btn.Region;
            btn.Region = new Region(gp);
            if (oldRegion != null)
                oldRegion.Dispose();
            gp.Dispose();
        }

        /// <summary>
        /// Takes the description from the pack's ActivityInfo.xml entry for this activity, falling
        /// back to the caller's ActivityDescription. Nothing here catches errors, so a missing or
        /// unreadable file throws out of Load.
        /// </summary>
        private void SetActivityDescription()
        {
            XmlDocument opdoc = new XmlDocument();
            opdoc.Load(PacksRecord.GetPackPath(_packName) + "\\ActivityInfo.xml");
            // For an activity named "Match" this selects "/Pack/Category/Activity[@Name='Match']",
            // the first such entry in any category.
            XmlNode activityNode = opdoc.SelectSingleNode("/Pack/Category/Activity[@Name='" + _activityName + "']");

            lblActivityName.Text = _activityName;
            if (activityNode != null && ((XmlElement)activityNode).HasAttribute("Description"))
                lblActivityDescription.Text = activityNode.Attributes["Description"].Value;
            else
                lblActivityDescription.Text = _activityDescription;

        }

        /// <summary>
        /// Puts the player back at the same place and size as in the designer layout. It restores
        /// the normal background and shows the Edit tab as active.
        /// </summary>
        private void ShowEditMode()
        {
            axActivityPreview.Location = new System.Drawing.Point(11, 100);
            axActivityPreview.Size = new System.Drawing.Size(260, 195);
            axActivityPreview.BringToFront();

            pnlContent.BackColor = SystemColors.Control;
            this.BackColor = SystemColors.Control;
            btnEdit.BackgroundImage = GardaTia.UI.Properties.Resources.edit_up;
            btnPreview.BackgroundImage = GardaTia.UI.Properties.Resources.preview;
            btnEdit.BringToFront();
            btnPreview.SendToBack();
        }

        /// <summary>
        /// Builds the SWF like btnOK_Click but without a solname, then shows it in an enlarged
        /// player. The player is loaded and enlarged even if the build threw; in that case
        /// _outPutFile keeps its previous value.
        /// </summary>
        private void ShowPreviewMode()
        {
            StreamWriter writer = null;
            try
            {
                string swfFilePath = string.Empty;
                string tempXmlPath = string.Empty;
                tempXmlPath = ResourceHandler.AppDataPath + "\\temp";
                writer = new StreamWriter(tempXmlPath);
                tcMain.XmlData.Attributes["mode"].Value = "Publish";

                if (((XmlElement)tcMain.XmlData).HasAttribute("slideNumber"))
                {
                    tcMain.XmlData.Attributes["slideNumber"].Value = SlideNumber.ToString();
                }

                if (((XmlElement)tcMain.XmlData).HasAttribute("presentationName"))
                {
                    tcMain.XmlData.Attributes["presentationName"].Value = PresentationName;
                }
                FileManager fh = new FileManager();

                if (fh.GetPackStatus(_packName))
                {
                    ((XmlElement)tcMain.XmlData).SetAttribute("license", ResourceHandler.SetupTypes.Full.ToString());
                }
                else
                {
                    ((XmlElement)tcMain.XmlData).SetAttribute("license", ResourceHandler.SetupTypes.FullTrial.ToString());
                }

                byte[] B64 = System.Text.Encoding.UTF8.GetBytes(tcMain.XmlData.OuterXml);
                string encodedStr = Convert.ToBase64String(B64);
                string str = "$$YB" + encodedStr + "YB$$";
                writer.Write(str);
                writer.Close();
                
                if (!string.IsNullOrEmpty(SwfName))
                    swfFilePath = string.Join("\\", new string[] { PacksRecord.GetPackPath(_packName), "Binaries", SwfName });
                else
                    swfFilePath = string.Join("\\", new string[] { PacksRecord.GetPackPath(_packName), "Binaries", _activityName + ".swf" });

                // Unlike OK, this path is fixed, so each preview overwrites the last Embed.swf.
                _outPutFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName) + "\\Embed.swf";

                GardaTia.Swf.swfManager.OutPutFile = _outPutFile;
                GardaTia.Swf.swfManager.WriteXml(swfFilePath, tempXmlPath);

                if (File.Exists(tempXmlPath))
                    File.Delete(tempXmlPath);
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
            finally
            {
                if (writer != null)
                    writer.Close();
            }

            // Switching to a blank movie first means that loading the same path again is still a
            // change of the Movie value.
            axActivityPreview.Movie = " ";
            axActivityPreview.Movie = _outPutFile;
            axActivityPreview.Playing = true;
            axActivityPreview.Parent = pnlContent;

            // The 710×520 player nearly fills the 723×525 content panel and is brought in front of
            // it, covering the editing controls until edit mode shrinks it again.
            axActivityPreview.Location = new System.Drawing.Point(5, 2);
            axActivityPreview.Size = new System.Drawing.Size(710, 520);
            axActivityPreview.BringToFront();
            pnlContent.BackColor = SystemColors.ControlDark;
            this.BackColor = SystemColors.ControlDark;
            btnEdit.BackgroundImage = GardaTia.UI.Properties.Resources.edit;
            btnPreview.BackgroundImage = GardaTia.UI.Properties.Resources.preview_up;
            btnEdit.SendToBack();
            btnPreview.BringToFront();
        }

        /// <summary>
        /// Builds the small preview in Preview mode. This is also the only place that reads the
        /// swfvalues list, so it decides which SWF the later publish uses. Any failure is logged
        /// and leaves the player as it was.
        /// </summary>
        private void ShowPreview()
        {
            StreamWriter xmlWrtr = null;
            try
            {
                string swfFilePath = string.Empty;
                string tempXmlPath = string.Empty;
                // This temp file lives under the common application data folder, not under
                // AppDataPath like the other two builders use.
                tempXmlPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName) + "\\temp";
                xmlWrtr = new StreamWriter(tempXmlPath);
                tcMain.XmlData.Attributes["mode"].Value = "Preview";

                if (((XmlElement)tcMain.XmlData).HasAttribute("slideNumber"))
                {
                    tcMain.XmlData.Attributes["slideNumber"].Value = SlideNumber.ToString();
                }

                if (((XmlElement)tcMain.XmlData).HasAttribute("presentationName"))
                {
                    tcMain.XmlData.Attributes["presentationName"].Value = PresentationName;
                }

                FileManager fh = new FileManager();

                if (fh.GetPackStatus(_packName))
                {
                    ((XmlElement)tcMain.XmlData).SetAttribute("license", ResourceHandler.SetupTypes.Full.ToString());
                }
                else
                {
                    ((XmlElement)tcMain.XmlData).SetAttribute("license", ResourceHandler.SetupTypes.FullTrial.ToString());
                }
                byte[] B64 = System.Text.Encoding.UTF8.GetBytes(tcMain.XmlData.OuterXml);
                string encodedStr = Convert.ToBase64String(B64);
                string str = "$$YB" + encodedStr + "YB$$";
                xmlWrtr.Write(str);
                xmlWrtr.Close();

                //check swf values
                
                Application.DoEvents();

                // Only the first Setting/Item found is examined. Its "swfvalues" attribute is a
                // "|"-separated list of "name*width*height" entries. An entry is chosen when its
                // name equals the item's "value" plus ".swf": value "Quiz" matches
                // "Quiz.swf*640*480" and sets 640 and 480. If nothing matches, the three are left
                // empty and the SWF named after the activity is used.
                if (((XmlElement)tcMain.XmlData.SelectSingleNode("/Activity/Tab/Setting/Item")).HasAttribute("swfvalues"))
                {
                    // Cleared first, so a match from an earlier setting does not survive when the
                    // current value matches no entry.
                    SwfName = SwfWidth = SwfHeight = string.Empty;
                    string[] swfValues = tcMain.XmlData.SelectSingleNode("/Activity/Tab/Setting/Item").Attributes["swfvalues"].Value.Split(("|").ToCharArray());
                    for (int i = 0; i < swfValues.Length; i++)
                    {
                        // A matching entry needs three parts. With fewer, reading values[1] or
                        // values[2] throws, the catch logs it and no new preview is loaded.
                        string[] values = swfValues[i].Split(("*").ToCharArray());
                        if (tcMain.XmlData.SelectSingleNode("/Activity/Tab/Setting/Item").Attributes["value"].Value + ".swf" == values[0])
                        {
                            SwfName = values[0];
                            SwfWidth = values[1];
                            SwfHeight = values[2];
                            break;
                        }
                    }
                }
                
                if (!string.IsNullOrEmpty(SwfName))
                    swfFilePath = string.Join("\\", new string[] { PacksRecord.GetPackPath(_packName), "Binaries", SwfName });
                else
                    swfFilePath = string.Join("\\", new string[] { PacksRecord.GetPackPath(_packName), "Binaries", _activityName + ".swf" });

                // Fixed name, so every preview rebuild overwrites temp.swf.
                previewMovie = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName) + "\\temp.swf";
                GardaTia.Swf.swfManager.OutPutFile = previewMovie;
                GardaTia.Swf.swfManager.WriteXml(swfFilePath, tempXmlPath);
                if (File.Exists(tempXmlPath))
                    File.Delete(tempXmlPath);

                // The player loads the path that swfManager reports after WriteXml, not the value
                // assigned before the call.
                previewMovie = GardaTia.Swf.swfManager.OutPutFile;
                axActivityPreview.Movie = " ";
                axActivityPreview.Movie = previewMovie;
                axActivityPreview.Play();
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
            finally
            {
                if (xmlWrtr != null)
                    xmlWrtr.Close();
            }
        }


        #endregion

       
        /// <summary>
        /// The save prompt appears whenever the form closes with a Cancel result. Yes runs
        /// btnOK_Click, No runs btnCancel_Click's closing branch, and Cancel keeps the form open.
        /// The wait screen is closed even when the close is cancelled.
        /// </summary>
        private void frmProperties_FormClosing(object sender, FormClosingEventArgs e)
        {
            _CheckForClose = true;
          
            // _CheckForClose was just set, so only the DialogResult decides whether the prompt
            // appears.
            if (DialogResult == DialogResult.Cancel && _CheckForClose)
            {
                switch (MessageBox.Show("Do you want to save the changes?", ResourceHandler.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
                {
                    case DialogResult.Yes:
                        btnOK.PerformClick();
                        break;
                    case DialogResult.No:
                        btnCancel.PerformClick();
                        break;
                    case DialogResult.Cancel:
                        e.Cancel = true;
                        _CheckForClose = false;
                        break;
                }
            }



            ResourceHandler.closeWaitScreen();
        }

        /// <summary>
        /// Looks up this activity's entry in the pack's KnowMore\KnowMore.xml and opens the file
        /// named by its path attribute through Process.Start. A missing file, entry or attribute is
        /// only logged.
        /// </summary>
        private void btnKnowMore_Click(object sender, EventArgs e)
        {
            try
            {
                XmlDocument opdoc = new XmlDocument();
                string KnowMoreActivityConfigPath = PacksRecord.GetPackPath(PackName) + "\\KnowMore\\KnowMore.xml";
                opdoc.Load(KnowMoreActivityConfigPath);

                XmlNode KnowMoreActivity = opdoc.SelectSingleNode("/KnowMore/Activity[@name='" + _activityName + "']");

                string pdfName = PacksRecord.GetPackPath(PackName) + "\\KnowMore\\" + KnowMoreActivity.Attributes["path"].Value;
                Process.Start(pdfName);
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }

        }

   
    }
}
