/*
 * Drives the add-in's forms inside a PowerPoint application. Each test installs a fresh setup with
 * Setup.Install, then Start opens an application, with a blank slide by default, and starts the
 * add-in. Command bar buttons are clicked through Driver, while a callback answers each form that
 * opens by posting button clicks with BeginInvoke. Private controls are read through Setup.Field,
 * and the local Invoke helper calls private event handlers by reflection. Results are checked on
 * the slide's shapes, the Flash control's properties, the XML read from the built movie,
 * AssemblyInfo.xml and the log file.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using GardaTia.Resources;
using GardaTia.Tests;
using GardaTia.UI.Controls;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using ShockwaveFlashObjects;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GardaTia.Addin.Tests
{
    public class AddinTests
    {
        /// <summary>
        /// Hands the application back through the out parameter so callers can click its buttons.
        /// With withPresentation false, no presentation is open when the add-in starts, and the
        /// returned slide is null.
        /// </summary>
        private static Slide Start(out ApplicationClass app, bool withPresentation = true)
        {
            app = new ApplicationClass();
            Slide slide = null;
            if (withPresentation)
                slide = app.Presentations.Add().Slides.Add(1, PpSlideLayout.ppLayoutBlank);
            Driver.StartAddin(app);
            return slide;
        }

        // Insert: trial screen, gallery (the shipped pack list and catalogue), customisation,
        // then the built movie on the slide as the suite's Flash shape.
        [Fact]
        public void InsertPutsTheCustomisedActivityOnTheSlide()
        {
            Setup.Install(5);
            ApplicationClass app;
            Slide slide = Start(out app);
            // Counted inside the callback while the gallery is open, and asserted only after the
            // Driver is disposed.
            int tabs = 0, categories = 0;
            using (Driver driver = new Driver(f =>
            {
                // BeginInvoke posts the Continue click to the form's message queue, so it runs
                // after the callback returns and the form is running, not inside the callback.
                if (f is QuaneFen.frmTrialBelrivo)
                    f.BeginInvoke(new Action(((QuaneFen.frmTrialBelrivo)f).CmdContinue.PerformClick));
                else if (f is frmActivityGallery)
                {
                    tabs = Setup.Field<Panel>(f, "pnlGalleryTop").Controls.OfType<Label>().Count();
                    Panel panel = Setup.Field<Panel>(f, "pnlCategories");
                    categories = panel.Controls.Count;
                    PictureBox quiz = (PictureBox)panel.Controls[0].Controls[0];
                    // Calls the first category picture's private click handler with that picture
                    // as sender, as a user's click on it would.
                    f.GetType().GetMethod("CategoryPic_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(f, new object[] { quiz, EventArgs.Empty });
                    f.BeginInvoke(new Action(Setup.Field<Button>(f, "btnOk").PerformClick));
                }
                else if (f is frmProperties)
                    f.BeginInvoke(new Action(Setup.Field<Button>(f, "btnOK").PerformClick));
                else
                    return false;
                return true;
            }))
            {
                Driver.Click(app, "Insert Activity");
                Assert.Equal(new[] { "frmTrialBelrivo", "frmActivityGallery", "frmProperties" }, driver.Forms);
                // Messages are joined with '|' so one substring check covers every message shown.
                Assert.Contains(ResourceHandler.GetString("ActivityCompleteMessage1_2007"), string.Join("|", driver.Messages));
            }
            Assert.Equal(1, tabs);
            Assert.Equal(2, categories);

            Shape shape = slide.Shapes[1];
            Assert.StartsWith("ShockwaveFlash.ShockwaveFlash", shape.OLEFormat.ProgID);
            // With the default size setting of "80" (see the settings test), the width is 576. The
            // settings test's "50%" gives 360, the same 7.2 points per percent.
            Assert.Equal(576f, shape.Width);
            Assert.Equal(MsoTriState.msoTrue, shape.LockAspectRatio);
            ShockwaveFlash flash = (ShockwaveFlash)shape.OLEFormat.Object;
            Assert.Equal("brilanix", flash.Base);
            Assert.True(flash.EmbedMovie);
            Assert.Equal("Raise Hands", flash.SWRemote.Split('$')[0]);
            Assert.True(new FileInfo(flash.Movie).Length > 7168);
            // The activity's attributes are read back from the built movie itself, not from the
            // slide.
            XmlNode activity = GardaTia.Swf.swfManager.ReadXml(flash.Movie);
            Assert.Equal("Raise Hands", activity.Attributes["name"].Value);
            Assert.Equal("Publish", activity.Attributes["mode"].Value);
            Assert.Equal("FullTrial", activity.Attributes["license"].Value);
        }

        // The licence gate, behind the trial check: no presentation open, an expired trial and a
        // missing licence file stop Insert before the gallery and Edit before the customisation form.
        [Fact]
        public void InsertAndEditStopAtTheLicenceGate()
        {
            Setup.Install();
            ApplicationClass app;
            Start(out app, false);
            // The callback answers no form. With no presentation, only the no-presentation message
            // is expected.
            using (Driver driver = new Driver(f => false))
            {
                Driver.Click(app, "Insert Activity");
                Assert.Equal(new[] { ResourceHandler.NoPresentationPresent }, driver.Messages);
            }

            // After reinstalling with 40, Insert and Edit each show only the trial form, which
            // onForm continues, and no message follows.
            Setup.Install(40);
            Slide slide = Start(out app);
            // The inserted movie is selected so Edit Activity has an activity to act on.
            Connect.InsertMovie(slide, "Raise Hands", Setup.Publish("Q1", "sol-gate")).Select();
            // Continues past the trial form and closes any other form, so a gate that lets a click
            // through shows up in driver.Forms.
            Func<Form, bool> onForm = f =>
            {
                if (f is QuaneFen.frmTrialBelrivo)
                    f.BeginInvoke(new Action(((QuaneFen.frmTrialBelrivo)f).CmdContinue.PerformClick));
                else
                    f.BeginInvoke(new Action(f.Close));
                return true;
            };
            using (Driver driver = new Driver(onForm))
            {
                Driver.Click(app, "Insert Activity");
                Driver.Click(app, "Edit Activity");
                Assert.Equal(new[] { "frmTrialBelrivo", "frmTrialBelrivo" }, driver.Forms);
                Assert.Empty(driver.Messages);
            }

            Setup.Install();
            // Removes the file named by the Software_EABFileName resource from the app-data
            // Interactivities folder.
            File.Delete(Path.Combine(Setup.AppData, "Interactivities", ResourceHandler.GetString("Software_EABFileName")));
            using (Driver driver = new Driver(onForm))
            {
                Driver.Click(app, "Insert Activity");
                Driver.Click(app, "Edit Activity");
                // With that file gone, neither click opens any form, not even the trial form.
                Assert.Empty(driver.Forms);
            }
            Assert.False(File.Exists(QuaneFen.Utils.mgstrActivityBuilderPath + "Cancel.txt"));
            // Neither click added or removed a shape; only the movie inserted at 386 is on the
            // slide.
            Assert.Equal(1, slide.Shapes.Count);
        }

        // Settings: OK saves the three settings to AssemblyInfo.xml, and the next insert takes the size.
        [Fact]
        public void SettingsAreSavedAndSizeTheNextActivity()
        {
            Setup.Install();
            // Built directly, without starting the add-in, so only AssemblyInfo.xml from the
            // install feeds it.
            using (frmAppSettings settings = new frmAppSettings())
            {
                Assert.Equal("80", settings.ActivitySize);
                ComboBox size = Setup.Field<ComboBox>(settings, "cmb_ActivitySize");
                size.SelectedItem = "50%";
                Setup.Field<CheckBox>(settings, "chkBox_LockAspectRatio").Checked = false;
                Setup.Field<CheckBox>(settings, "chkBox_ShowCompleteMsg").Checked = false;
                settings.Show();
                Setup.Field<Button>(settings, "btnOk").PerformClick();
            }
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(Setup.AppData, "AssemblyInfo.xml"));
            XmlElement assembly = (XmlElement)doc.GetElementsByTagName("Assembly")[0];
            Assert.Equal("50%", assembly.GetAttribute("ActivitySize"));
            // The unchecked boxes are saved as the text "False".
            Assert.Equal("False", assembly.GetAttribute("LockAspectRatio"));
            Assert.Equal("False", assembly.GetAttribute("ShowCompleteMsg"));

            ApplicationClass app;
            Slide slide = Start(out app);
            Shape shape = Connect.InsertMovie(slide, "Raise Hands", Path.Combine(ResourceHandler.CommonPath, "Activities", Setup.Core, "Binaries", "Raise Hands.swf"));
            // "50%" gives 360 by 270, a 4:3 shape, and with the lock box cleared the aspect ratio
            // stays unlocked.
            Assert.Equal(360f, shape.Width);
            Assert.Equal(270f, shape.Height);
            Assert.Equal(MsoTriState.msoFalse, shape.LockAspectRatio);

            // A settings file without the two flags opens with them cleared.
            assembly.RemoveAttribute("ShowCompleteMsg");
            assembly.RemoveAttribute("LockAspectRatio");
            // Written back to the same file, so the next frmAppSettings reads it without the two
            // attributes.
            doc.Save(Path.Combine(Setup.AppData, "AssemblyInfo.xml"));
            using (frmAppSettings settings = new frmAppSettings())
            {
                Assert.False(settings.ShowCompleteMsg);
                Assert.False(settings.LockAspectRatio);
            }
        }

        // A movie that cannot be built (the pack's binary is missing) puts nothing on the slide.
        [Fact]
        public void InsertStopsWhenTheMovieCannotBeBuilt()
        {
            Setup.Install();
            // Deleting the pack's binary movie makes the build step fail after the customisation
            // form's OK.
            File.Delete(Path.Combine(ResourceHandler.CommonPath, "Activities", Setup.Core, "Binaries", "Raise Hands.swf"));
            ApplicationClass app;
            Slide slide = Start(out app);
            using (Driver driver = new Driver(f =>
            {
                if (f is QuaneFen.frmTrialBelrivo)
                    f.BeginInvoke(new Action(((QuaneFen.frmTrialBelrivo)f).CmdContinue.PerformClick));
                else if (f is frmActivityGallery)
                {
                    Invoke(f, "CategoryPic_Click", Setup.Field<Panel>(f, "pnlCategories").Controls[0].Controls[0]);
                    f.BeginInvoke(new Action(Setup.Field<Button>(f, "btnOk").PerformClick));
                }
                else if (f is frmProperties)
                    f.BeginInvoke(new Action(Setup.Field<Button>(f, "btnOK").PerformClick));
                else
                    return false;
                return true;
            }))
            {
                Driver.Click(app, "Insert Activity");
                Assert.Equal(new[] { "frmTrialBelrivo", "frmActivityGallery", "frmProperties" }, driver.Forms);
                // The failure shows no message, and 483 checks that nothing reached the slide.
                Assert.Empty(driver.Messages);
            }
            Assert.Equal(0, slide.Shapes.Count);
        }

        // The breadcrumb's category link lists that category's activities, and the pack keeps its
        // tab lit, in a pack with more categories than tabs.
        [Fact]
        public void BreadcrumbCategoryLinkListsItsActivities()
        {
            Setup.Install();
            ApplicationClass app;
            Start(out app);
            int listed = -1;
            System.Drawing.Color tab = System.Drawing.Color.Empty;
            using (Driver driver = new Driver(f =>
            {
                if (f is QuaneFen.frmTrialBelrivo)
                    f.BeginInvoke(new Action(((QuaneFen.frmTrialBelrivo)f).CmdContinue.PerformClick));
                else if (f is frmActivityGallery)
                {
                    Invoke(f, "CategoryPic_Click", Setup.Field<Panel>(f, "pnlCategories").Controls[0].Controls[0]);
                    // A new Label with the text "Discussion" is passed as the sender, as the
                    // breadcrumb's category link for that category.
                    Invoke(f, "AllActLabel_Click", new Label { Text = "Discussion" });
                    listed = Setup.Field<Panel>(f, "pnlActivities").Controls.Count;
                    // Read right after the link click, to check that the pack's first tab stays
                    // lit.
                    tab = Setup.Field<Label[]>(f, "GalleryTitles")[0].ForeColor;
                    f.BeginInvoke(new Action(Setup.Field<Button>(f, "btnCancel").PerformClick));
                }
                else
                    return false;
                return true;
            }))
                Driver.Click(app, "Insert Activity");
            Assert.Equal(1, listed);
            Assert.Equal(System.Drawing.Color.White, tab);
        }

        // The customisation form: a value without an entry of its own in the swfvalues list goes
        // back to the activity's movie, and an error left unhandled on the UI thread is logged.
        [Fact]
        public void CustomisationFormFollowsTheValuesMovieAndLogsItsErrors()
        {
            Setup.Install();
            // Loads the pack records before frmProperties is built.
            PacksRecord.InitializePackRecord();
            string template = Path.Combine(Setup.NewFolder(), "template.xml");
            File.Copy(Path.Combine(ResourceHandler.CommonPath, "Activities", Setup.Core, "Info", "Raise Hands.xml"), template);
            // The shipped Info XML is decrypted in the copy so XmlDocument can load it. The
            // original file stays as it is.
            GardaTia.XmlManager.Utils.DecryptXML(template);
            XmlDocument doc = new XmlDocument();
            doc.Load(template);
            XmlElement item = (XmlElement)doc.SelectSingleNode("/Activity/Tab/Setting/Item");
            // The first setting item gets a swfvalues entry for "It Depends.swf", and its value is
            // set to match that entry.
            item.SetAttribute("swfvalues", "It Depends.swf*640*480");
            item.SetAttribute("value", "It Depends");
            using (frmProperties frm = new frmProperties { PackName = Setup.Core, ActivityName = "Raise Hands", XmlData = doc.DocumentElement })
            {
                frm.Show();
                Assert.Equal("It Depends.swf", frm.SwfName);
                item.SetAttribute("value", "Raise Hands");
                // Replays the private tab-change handler with a null sender after the value no
                // longer matches any swfvalues entry, which leaves SwfName empty.
                Invoke(frm, "tcMain_Changed", null);
                Assert.Equal(string.Empty, frm.SwfName);

                // As the message loop hands on an exception that a handler threw.
                try
                {
                    throw new InvalidOperationException("Left unhandled in the customisation form");
                }
                catch (InvalidOperationException ex)
                {
                    // Hands the caught exception to the WinForms thread-exception handling, as the
                    // message loop would, so whatever handler the add-in registered writes it to
                    // the log.
                    System.Windows.Forms.Application.OnThreadException(ex);
                }
            }
            Assert.Contains("Left unhandled in the customisation form", File.ReadAllText(GardaTia.Logging.LogManager.LogFilePath));
        }

        private static void Invoke(Form f, string handler, object sender)
        {
            // Looks up a non-public instance handler by name and calls it with the given sender
            // and EventArgs.Empty.
            f.GetType().GetMethod(handler, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(f, new object[] { sender, EventArgs.Empty });
        }
    }
}
