/*
 * Hooks the suite into PowerPoint as a COM add-in. On connection it keeps the application object,
 * stores the major version in ResourceHandler and builds a top command bar whose seven buttons
 * each route to one handler. Insert and Edit both pass through LicenceAllows before any form
 * opens. InsertMovie marks each activity as a Flash control whose Base is "brilanix" and whose
 * SWRemote joins the activity name and movie name with '$'. Edit and Extract find activities by
 * that marker. The Insert, Edit, Extract and Package commands catch and log their own exceptions,
 * returning null or false where they return a value.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using Extensibility;
using GardaTia.DataExtraction;
using GardaTia.Licensing;
using GardaTia.Logging;
using GardaTia.Resources;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using ShockwaveFlashObjects;
using PowerPoint = Microsoft.Office.Interop.PowerPoint;

namespace GardaTia
{
    /// <summary>
    /// The add-in's start: PowerPoint calls it, it adds the suite's command bar, and its buttons
    /// open the gallery, the settings and the activation wizard.
    /// </summary>
    [ComVisible(true), ProgId("GardaTia.Connect")]
    public class Connect : IDTExtensibility2
    {
        /// <summary>
        /// Set in OnConnection and used by every command, so no button handler can run before
        /// OnConnection has completed.
        /// </summary>
        private PowerPoint.Application _application;
        /// <summary>
        /// Stays null until OnConnection creates the bar, which is why OnDisconnection checks it.
        /// </summary>
        private CommandBar _commandBar;
        /// <summary>
        /// Stays null until the License property first needs it.
        /// </summary>
        private LicenseManager _licenseManager;

        public void OnConnection(object Application, ext_ConnectMode ConnectMode, object AddInInst, ref Array custom)
        {
            _application = (PowerPoint.Application)Application;
            // Keeps only the part before the first dot: "12.0" gives 12. InsertActivity compares
            // that number with Office2007 to choose its message keys. A version string that does
            // not start with a number makes Convert throw here.
            ResourceHandler.PowerpointVersion = Convert.ToInt32(_application.Version.Split('.')[0]);
            // The arguments are name, position, MenuBar false and Temporary true. A temporary bar
            // is not kept by Office after PowerPoint closes, so it is rebuilt on every connection.
            _commandBar = _application.CommandBars.Add(ResourceHandler.ApplicationName, MsoBarPosition.msoBarTop, false, true);
            AddButton("Insert Activity", "icon_insert", Insert_Click);
            AddButton("Edit Activity", "icon_edit", Edit_Click);
            AddButton("Settings", null, Settings_Click);
            AddButton("Extract Data", null, Extract_Click);
            AddButton("Package Presentation", null, Package_Click);
            AddButton("Activate", null, Activate_Click);
            AddButton("Help", "icon_help", Help_Click);
            // A newly added command bar starts hidden, so it is shown only after all of its
            // buttons are in place.
            _commandBar.Visible = true;
        }

        public void OnDisconnection(ext_DisconnectMode RemoveMode, ref Array custom)
        {
            // The bar is null if OnConnection failed before creating it.
            if (_commandBar != null)
                _commandBar.Delete();
        }

        public void OnAddInsUpdate(ref Array custom)
        {
        }

        public void OnStartupComplete(ref Array custom)
        {
        }

        public void OnBeginShutdown(ref Array custom)
        {
        }

        private void AddButton(string caption, string icon, _CommandBarButtonEvents_ClickEventHandler click)
        {
            // The final true makes the button temporary, like its bar.
            CommandBarButton button = (CommandBarButton)_commandBar.Controls.Add(MsoControlType.msoControlButton, Type.Missing, Type.Missing, Type.Missing, true);
            button.Caption = caption;
            button.TooltipText = caption;
            // A button with no icon key shows only its caption.
            button.Style = icon == null ? MsoButtonStyle.msoButtonCaption : MsoButtonStyle.msoButtonIconAndCaption;
            if (icon != null)
                button.Picture = ((Icon)ResourceHandler.GetResourceHandler.GetObject(icon)).ToBitmap();
            button.Click += click;
        }

        private LicenseManager License
        {
            // The manager is created on first use and then reused, so the trial state and activity
            // count live in one object for the add-in's lifetime.
            get { return _licenseManager ?? (_licenseManager = new LicenseManager()); }
        }

        private void Insert_Click(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            InsertActivity();
        }

        /// <summary>
        /// Runs the trial check, the gallery for the current slide and its customisation form,
        /// and puts the built movie on the slide. Returns the new shape, or null when it stopped.
        /// </summary>
        public PowerPoint.Shape InsertActivity()
        {
            try
            {
                // Stops before ActiveWindow is touched, because the commands below need an open
                // window.
                if (_application.Presentations.Count == 0)
                {
                    MessageBox.Show(ResourceHandler.NoPresentationPresent, ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return null;
                }
                bool isTrial;
                // isTrial is kept so the same value can be passed to decrementActivityCount at the
                // end.
                if (!LicenceAllows(out isTrial))
                    return null;

                // The slide shown in the active window receives the activity, and the gallery is
                // told its number.
                Slide slide = (Slide)_application.ActiveWindow.View.Slide;
                frmActivityGallery gallery = new frmActivityGallery();
                gallery.SlideNumber = slide.SlideNumber;
                // Cancel, or an OK without a built movie, ends the command before anything is
                // inserted or counted.
                if (gallery.ShowDialog(ResourceHandler.GetPowerPointIWin32Window()) != DialogResult.OK || string.IsNullOrEmpty(gallery.FlashOutPutFile))
                    return null;

                PowerPoint.Shape shape = InsertMovie(slide, gallery.OutPutFile, gallery.FlashOutPutFile);
                frmAppSettings settings = new frmAppSettings();
                if (settings.ShowCompleteMsg)
                {
                    // On Office 2007 or later the "_2007" variants of the three message keys are
                    // used; earlier versions use the plain keys.
                    string suffix = ResourceHandler.PowerpointVersion >= (int)SupportedOfficeVersions.Office2007 ? "_2007" : string.Empty;
                    MessageBox.Show(ResourceHandler.GetString("ActivityCompleteMessage1" + suffix) + Environment.NewLine
                        + ResourceHandler.GetString("ActivityCompleteMessage2" + suffix) + Environment.NewLine
                        + ResourceHandler.GetString("ActivityCompleteMessage3" + suffix),
                        ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                settings.Dispose();
                // The count is decremented only after the shape is on the slide. Any earlier
                // return or exception leaves it unchanged.
                License.decrementActivityCount(ref isTrial);
                return shape;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
                return null;
            }
        }

        /// <summary>
        /// The licence gate of Insert and Edit: the trial check, then whether the work may go on.
        /// A missing licence file makes the check leave Cancel.txt in the suite's folder instead of
        /// ending PowerPoint; the add-in takes it away and stops. A licence that is not a trial must
        /// also pass IsValidateLicense.
        /// </summary>
        private bool LicenceAllows(out bool isTrial)
        {
            // The check must run first, because it is what may leave Cancel.txt behind. Deleting
            // the file makes the next attempt start without it.
            isTrial = License.checkTrialLicense();
            string cancel = QuaneFen.Utils.mgstrActivityBuilderPath + "Cancel.txt";
            if (File.Exists(cancel))
            {
                File.Delete(cancel);
                return false;
            }
            if (License.isEvaluationExpired || !License.isValidInstallation)
                return false;
            // A trial passes once the expiry and installation checks above have passed. Any other
            // licence also needs IsValidateLicense.
            return isTrial || License.IsValidateLicense();
        }

        /// <summary>
        /// Adds the movie to the slide as an embedded Flash control, centred, sized to the
        /// settings' ActivitySize percent of the 720 x 540 point slide.
        /// </summary>
        public static PowerPoint.Shape InsertMovie(Slide slide, string activityName, string movie)
        {
            frmAppSettings settings = new frmAppSettings();
            // For example, ActivitySize 80 gives 0.8, a 576 x 432 point shape at (72, 54). That
            // position is (720 - 576) / 2 by (540 - 432) / 2.
            float percent = Convert.ToSingle(settings.ActivitySize) / 100;
            float width = 720 * percent, height = 540 * percent;
            // The ProgID selects the Shockwave Flash control. Position and size are computed
            // against the fixed 720 x 540 slide, not the presentation's own slide size.
            PowerPoint.Shape shape = slide.Shapes.AddOLEObject((720 - width) / 2, (540 - height) / 2, width, height, "ShockwaveFlash.ShockwaveFlash.1");
            shape.LockAspectRatio = settings.LockAspectRatio ? MsoTriState.msoTrue : MsoTriState.msoFalse;
            settings.Dispose();
            ShockwaveFlash flash = (ShockwaveFlash)shape.OLEFormat.Object;
            // EditActivity and ExtractData recognise activities only by this Base value, compared
            // case-insensitively.
            flash.Base = "brilanix";
            // For example, activity "Quiz" with movie "C:\\out\\quiz_3.swf" gives "Quiz$quiz_3".
            // EditActivity recovers the activity name from the text before the first '$'.
            flash.SWRemote = activityName + "$" + Path.GetFileNameWithoutExtension(movie);
            // Embedding stores the movie inside the presentation, so the shape still plays it
            // after the output file is gone.
            flash.EmbedMovie = true;
            flash.Movie = movie;
            flash.Playing = true;
            return shape;
        }

        private void Edit_Click(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            EditActivity();
        }

        /// <summary>
        /// Reads the selected activity's settings back from its movie, opens them in the
        /// customisation form, and on OK gives the shape the rebuilt movie. Returns whether the
        /// movie was replaced.
        /// </summary>
        public bool EditActivity()
        {
            try
            {
                // Only a shape selection is accepted, since the activity is read from a selected
                // shape.
                if (_application.ActiveWindow.Selection.Type != PpSelectionType.ppSelectionShapes)
                {
                    MessageBox.Show(ResourceHandler.GetString("SelectActivity"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return false;
                }
                // ShapeRange is 1-based, so only the first selected shape is edited.
                PowerPoint.Shape shape = _application.ActiveWindow.Selection.ShapeRange[1];
                // A shape whose OLE object is not a Flash control gives null here, and is reported
                // as an error below.
                ShockwaveFlash flash = shape.OLEFormat != null ? shape.OLEFormat.Object as ShockwaveFlash : null;
                XmlNode xmlData = null;
                if (flash != null && flash.Base.ToLower().Equals("brilanix"))
                {
                    PowerpointManager manager = new PowerpointManager();
                    manager.PresentationPath = _application.ActivePresentation.Path;
                    xmlData = manager.readActivityXMLFromSWF(new KeyValuePair<ShockwaveFlash, PowerPoint.Shape>(flash, shape));
                }
                // This is null when the shape is not a marked activity or when no data could be
                // read from its movie.
                if (xmlData == null)
                {
                    MessageBox.Show(ResourceHandler.GetString("Edit_Activity_Error"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return false;
                }
                bool isTrial;
                // The licence is checked only once the shape is known to be an activity, so a
                // wrong selection is reported without running the trial check.
                if (!LicenceAllows(out isTrial))
                    return false;

                // The pack record must be initialised before GetPackPath can resolve the pack's
                // folder.
                PacksRecord.InitializePackRecord();
                string activityName = flash.SWRemote.Split('$')[0];
                frmProperties frm = new frmProperties();
                frm.EditMode = true;
                frm.SlideNumber = ((Slide)shape.Parent).SlideNumber;
                frm.PresentationName = _application.ActivePresentation.Name;
                frm.PackName = ResourceHandler.GetString("EssentialPackName");
                // The question template that the gallery loads, for questions added while editing.
                string questionTemplate = PacksRecord.GetPackPath(frm.PackName) + "\\Info\\Question Template.xml";
                XmlDocument templates = new XmlDocument();
                // The template is kept encrypted on disk: it is decrypted in place, loaded, then
                // encrypted again.
                GardaTia.XmlManager.Utils.DecryptXML(questionTemplate);
                templates.Load(questionTemplate);
                ResourceHandler.QuestionTemplate = templates.DocumentElement;
                GardaTia.XmlManager.Utils.EncryptXML(questionTemplate);
                frm.ActivityName = activityName;
                frm.XmlData = xmlData;
                if (frm.ShowDialog(ResourceHandler.GetPowerPointIWin32Window()) != DialogResult.OK || string.IsNullOrEmpty(frm.OutPutFile))
                    return false;
                // Keeps the original activity name and points the name part at the rebuilt movie,
                // in the same format InsertMovie writes.
                flash.SWRemote = activityName + "$" + Path.GetFileNameWithoutExtension(frm.OutPutFile);
                flash.Movie = frm.OutPutFile;
                return true;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
                return false;
            }
        }

        private void Extract_Click(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            ExtractData();
        }

        /// <summary>
        /// Reads the saved results of every activity of the saved presentation, under the progress
        /// dialog, into a PDF report where the save dialog says, and adds them to the slide notes.
        /// </summary>
        public void ExtractData()
        {
            try
            {
                Presentation presentation = _application.ActivePresentation;
                // An unsaved presentation has an empty Path, and the extraction needs its folder.
                if (string.IsNullOrEmpty(presentation.Path))
                {
                    MessageBox.Show(ResourceHandler.GetString("PPT_Not_Saved"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                PowerpointManager manager = new PowerpointManager();
                manager.Presentation = presentation;
                manager.Activities = new Dictionary<ShockwaveFlash, PowerPoint.Shape>();
                // Collects every Flash control marked "brilanix" on any slide. Both the type test
                // and the ProgID test come before the cast, so other OLE controls never reach it.
                foreach (Slide slide in presentation.Slides)
                    foreach (PowerPoint.Shape shape in slide.Shapes)
                        if (shape.Type == MsoShapeType.msoOLEControlObject && shape.OLEFormat.ProgID.StartsWith("ShockwaveFlash")
                            && ((ShockwaveFlash)shape.OLEFormat.Object).Base.ToLower().Equals("brilanix"))
                            manager.Activities.Add((ShockwaveFlash)shape.OLEFormat.Object, shape);
                // A presentation with no marked activities gives a message and no report.
                if (manager.Activities.Count == 0)
                {
                    MessageBox.Show(ResourceHandler.GetString("NO_ACT_EXTRACT"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                // The extraction runs from the presentation's folder and fills NotesList. The
                // notes are saved only after it returns.
                manager.startExtractionWorker(presentation.Path);
                SlideNote.saveSlideNotes(presentation.Slides, manager.NotesList);
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        private void Settings_Click(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            // The using block disposes the form once its dialog closes.
            using (frmAppSettings settings = new frmAppSettings())
                settings.ShowDialog(ResourceHandler.GetPowerPointIWin32Window());
        }

        private void Package_Click(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            PackagePresentation();
        }

        /// <summary>
        /// Copies the saved active presentation into a folder of its own, where the packager puts
        /// each activity's movie beside it, and zips that folder to &lt;name&gt;.zip beside the
        /// presentation. Says where the zip is and returns its path, or null when it stopped.
        /// </summary>
        public string PackagePresentation()
        {
            try
            {
                if (_application.Presentations.Count == 0)
                {
                    MessageBox.Show(ResourceHandler.NoPresentationPresent, ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return null;
                }
                Presentation presentation = _application.ActivePresentation;
                // The file on disk is what gets copied, so unsaved changes would be left out; an
                // unsaved or modified presentation is refused.
                if (presentation.Path.Length == 0 || presentation.Saved == MsoTriState.msoFalse)
                {
                    MessageBox.Show(ResourceHandler.GetString("PPT_Not_Saved"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return null;
                }
                // A new GUID gives each packaging run its own empty temp folder.
                string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
                Directory.CreateDirectory(folder);
                // The copy keeps the presentation's file name, which CreateZip is given as the
                // file to open.
                File.Copy(presentation.FullName, Path.Combine(folder, presentation.Name));
                string zipFileName = Path.GetFileNameWithoutExtension(presentation.Name) + ".zip";
                // false: the copy is opened and its activities' movies are put beside it.
                bool packed = new DaldeLin.Packager().CreateZip(folder, presentation.Name, presentation.Path, zipFileName, false, presentation.Path);
                // The temp folder is removed whether or not packing succeeded, because the zip is
                // written to the presentation's folder.
                Directory.Delete(folder, true);
                if (!packed)
                    return null;
                // The same folder and name that were given to CreateZip.
                string zip = Path.Combine(presentation.Path, zipFileName);
                MessageBox.Show("The presentation and its activities are packaged in " + zip, ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return zip;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
                return null;
            }
        }

        private void Activate_Click(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            License.showActivationForm();
        }

        private void Help_Click(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            // The help file's name comes from resources, and it is looked up in the Help folder
            // under CommonPath.
            Help.ShowHelp(null, ResourceHandler.CommonPath + "\\Help\\" + ResourceHandler.GetString("Help_File"));
        }
    }
}
