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
            int tabs = 0, categories = 0;
            using (Driver driver = new Driver(f =>
            {
                if (f is QuaneFen.frmTrialBelrivo)
                    f.BeginInvoke(new Action(((QuaneFen.frmTrialBelrivo)f).CmdContinue.PerformClick));
                else if (f is frmActivityGallery)
                {
                    tabs = Setup.Field<Panel>(f, "pnlGalleryTop").Controls.OfType<Label>().Count();
                    Panel panel = Setup.Field<Panel>(f, "pnlCategories");
                    categories = panel.Controls.Count;
                    PictureBox quiz = (PictureBox)panel.Controls[0].Controls[0];
                    f.GetType().GetMethod("CategoryCntrl_DoubleClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(f, new object[] { quiz, EventArgs.Empty });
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
                Assert.Contains(ResourceHandler.GetString("ActivityCompleteMessage1_2007"), string.Join("|", driver.Messages));
            }
            Assert.Equal(1, tabs);
            Assert.Equal(2, categories);

            Shape shape = slide.Shapes[1];
            Assert.StartsWith("ShockwaveFlash.ShockwaveFlash", shape.OLEFormat.ProgID);
            Assert.Equal(576f, shape.Width);
            Assert.Equal(MsoTriState.msoTrue, shape.LockAspectRatio);
            ShockwaveFlash flash = (ShockwaveFlash)shape.OLEFormat.Object;
            Assert.Equal("brilanix", flash.Base);
            Assert.True(flash.EmbedMovie);
            Assert.Equal("Raise Hands", flash.SWRemote.Split('$')[0]);
            Assert.True(new FileInfo(flash.Movie).Length > 7168);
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
            using (Driver driver = new Driver(f => false))
            {
                Driver.Click(app, "Insert Activity");
                Assert.Equal(new[] { ResourceHandler.NoPresentationPresent }, driver.Messages);
            }

            Setup.Install(40);
            Slide slide = Start(out app);
            Connect.InsertMovie(slide, "Raise Hands", Setup.Publish("Q1", "sol-gate")).Select();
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
            File.Delete(Path.Combine(Setup.AppData, "Interactivities", ResourceHandler.GetString("Software_EABFileName")));
            using (Driver driver = new Driver(onForm))
            {
                Driver.Click(app, "Insert Activity");
                Driver.Click(app, "Edit Activity");
                Assert.Empty(driver.Forms);
            }
            Assert.False(File.Exists(QuaneFen.Utils.mgstrActivityBuilderPath + "Cancel.txt"));
            Assert.Equal(1, slide.Shapes.Count);
        }

        // Settings: OK saves the three settings to AssemblyInfo.xml, and the next insert takes the size.
        [Fact]
        public void SettingsAreSavedAndSizeTheNextActivity()
        {
            Setup.Install();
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
            Assert.Equal("False", assembly.GetAttribute("LockAspectRatio"));
            Assert.Equal("False", assembly.GetAttribute("ShowCompleteMsg"));

            ApplicationClass app;
            Slide slide = Start(out app);
            Shape shape = Connect.InsertMovie(slide, "Raise Hands", Path.Combine(ResourceHandler.CommonPath, "Activities", Setup.Core, "Binaries", "Raise Hands.swf"));
            Assert.Equal(360f, shape.Width);
            Assert.Equal(270f, shape.Height);
            Assert.Equal(MsoTriState.msoFalse, shape.LockAspectRatio);
        }
    }
}
