/*
 * Drives a live PowerPoint instance through COM with the add-in started, clicks its Edit Activity
 * and Extract Data commands, and checks the results: the forms and message texts a Driver records,
 * the rebuilt Flash shape, the PDF report read with iTextSharp, and the slide notes. Each test
 * calls Setup.Install first and builds its lesson from movies published with a chosen question and
 * shared-object name. The assembly attribute runs the tests one after another, so tests that write
 * into the Flash shared-objects folder and drive PowerPoint do not overlap.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using GardaTia.Resources;
using GardaTia.Tests;
using iTextSharp.text.pdf;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using ShockwaveFlashObjects;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GardaTia.DataExtraction.Tests
{
    public class DataExtractionTests
    {
        /// <summary>A presentation saved in a new folder, reopened, with one slide per activity movie.</summary>
        private static Presentation SavedPresentation(ApplicationClass app, params string[] movies)
        {
            Presentation presentation = app.Presentations.Add();
            // Slide 1 is added before the loop, so the first movie goes on it and each later movie
            // gets a new slide at i + 1. With no movies, the result is one blank slide with no
            // activity.
            presentation.Slides.Add(1, PpSlideLayout.ppLayoutBlank);
            for (int i = 0; i < movies.Length; i++)
            {
                Slide slide = i == 0 ? presentation.Slides[1] : presentation.Slides.Add(i + 1, PpSlideLayout.ppLayoutBlank);
                Connect.InsertMovie(slide, "Raise Hands", movies[i]);
                // The source movie is deleted once it is inserted, so later reads can use only the
                // shape's copy.
                File.Delete(movies[i]);
            }
            // Saving into a fresh folder and reopening gives the presentation a file path; Extract
            // Data refuses an unsaved one with PPT_Not_Saved.
            string file = Path.Combine(Setup.NewFolder(), "Lesson.ppt");
            presentation.SaveAs(file);
            presentation.Close();
            return app.Presentations.Open(file);
        }

        // Edit: the settings, here with a letter outside ASCII, are read back from the embedded
        // movie, the customisation form opens with them, and OK gives the shape a rebuilt movie
        // with the same settings.
        [Fact]
        public void EditRebuildsTheSelectedActivityFromItsSettings()
        {
            Setup.Install();
            ApplicationClass app = new ApplicationClass();
            Presentation presentation = SavedPresentation(app, Setup.Publish("Name the largest océan.", "sol-edit"));
            Driver.StartAddin(app);
            Shape shape = presentation.Slides[1].Shapes[1];
            shape.Select();
            string question = null;
            // The callback gets each form that opens and returns true for the ones it handles.
            // Clicks are posted with BeginInvoke to run on the form's own message loop rather than
            // inside the callback.
            using (Driver driver = new Driver(f =>
            {
                if (f is QuaneFen.frmTrialBelrivo)
                {
                    f.BeginInvoke(new Action(((QuaneFen.frmTrialBelrivo)f).CmdContinue.PerformClick));
                    return true;
                }
                if (!(f is frmProperties))
                    return false;
                // The question is read from the settings the form was given, before OK, so it
                // shows what Edit recovered from the embedded movie, non-ASCII letter included.
                question = ((frmProperties)f).XmlData.SelectSingleNode("//Question").InnerText;
                f.BeginInvoke(new Action(Setup.Field<Button>(f, "btnOK").PerformClick));
                return true;
            }))
            {
                Driver.Click(app, "Edit Activity");
                Assert.Equal(new[] { "frmTrialBelrivo", "frmProperties" }, driver.Forms);
                Assert.Empty(driver.Messages);
            }
            Assert.StartsWith("Name the largest océan.", question);

            ShockwaveFlash flash = (ShockwaveFlash)shape.OLEFormat.Object;
            Assert.True(flash.EmbedMovie);
            // SWRemote joins the activity name and the new movie's file name, without its
            // extension, with a dollar sign.
            Assert.Equal("Raise Hands$" + Path.GetFileNameWithoutExtension(flash.Movie), flash.SWRemote);
            XmlNode activity = GardaTia.Swf.swfManager.ReadXml(flash.Movie);
            Assert.StartsWith("Name the largest océan.", activity.SelectSingleNode("//Question").InnerText);
            // The rebuilt movie gets a shared-object name other than the published one while
            // keeping the question, and the presentation is left marked as modified.
            Assert.NotEqual("sol-edit", activity.Attributes["solname"].Value);
            Assert.Equal(MsoTriState.msoFalse, presentation.Saved);
        }

        // Extract: each activity's saved results (or the "no data" text) become a page of the
        // report, with the page footer, and are added to the slide's notes.
        [Fact]
        public void ExtractWritesOnePagePerActivityAndTheNotes()
        {
            Setup.Install();
            ApplicationClass app = new ApplicationClass();
            // Only sol-one gets saved results below, so slide 2 must fall back to the no-data
            // text.
            Presentation presentation = SavedPresentation(app, Setup.Publish("Q1", "sol-one"), Setup.Publish("Q2", "sol-two"));
            // What the activity saved in the Flash player's shared object sol-one.
            Directory.CreateDirectory(AxShockwaveFlashObjects.AxShockwaveFlash.SharedObjectsFolder);
            string sol = Path.Combine(AxShockwaveFlashObjects.AxShockwaveFlash.SharedObjectsFolder, "sol-one.sol");
            File.WriteAllText(sol, "Raised hands: 12 of 20");
            Driver.StartAddin(app);
            string pdf = Path.Combine(Setup.NewFolder(), "report.pdf");
            // Every form is handed to Driver.Save with the report path; only the save dialog
            // appears, and the one message is the success text, a new line and that path.
            using (Driver driver = new Driver(f => Driver.Save(f, pdf)))
            {
                Driver.Click(app, "Extract Data");
                Assert.Equal(new[] { "DialogForm" }, driver.Forms);
                Assert.Equal(new[] { ResourceHandler.GetString("SUCCESS_EXTRACT") + Environment.NewLine + pdf }, driver.Messages);
            }
            File.Delete(sol);

            PdfReader reader = new PdfReader(pdf);
            Assert.Equal(2, reader.NumberOfPages);
            // Page streams are decoded as ASCII and searched for literal PDF strings followed by
            // the Tj operator; the footer is written as two runs, "Page " and then the number.
            string page1 = Encoding.ASCII.GetString(reader.GetPageContent(1));
            string page2 = Encoding.ASCII.GetString(reader.GetPageContent(2));
            Assert.Contains("(Raised hands: 12 of 20)", page1);
            Assert.Contains("(Page )Tj\n(1)Tj", page1);
            Assert.Contains("(" + ResourceHandler.GetString("NO_DATA_GEN_ACTIVITY") + ")", page2);
            Assert.Contains("(Page )Tj\n(2)Tj", page2);
            reader.Close();

            // Placeholders[2] of a notes page is the notes body: a " -- " line between carriage
            // returns, then the saved results. Slide 2 gets only the separator, not the no-data
            // text.
            Assert.Equal("\r -- \rRaised hands: 12 of 20", presentation.Slides[1].NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text);
            Assert.Equal("\r -- \r", presentation.Slides[2].NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text);
        }

        // Linked activities (their movies beside the presentation): one whose movie holds no
        // settings gives no data, and the one after it is still read.
        [Fact]
        public void ExtractReadsTheLinkedActivityAfterOneWithoutSettings()
        {
            Setup.Install();
            ApplicationClass app = new ApplicationClass();
            Presentation presentation = app.Presentations.Add();
            string folder = Setup.NewFolder();
            // The first movie is the bare activity binary from the installed pack, with no
            // settings in it; the second is published with the shared object sol-linked.
            string[] movies = { Path.Combine(ResourceHandler.CommonPath, "Activities", Setup.Core, "Binaries", "Raise Hands.swf"), Setup.Publish("Q2", "sol-linked") };
            for (int i = 0; i < movies.Length; i++)
            {
                // Each movie is copied beside the lesson as 0.swf and 1.swf, and its shape is
                // switched to link that file by relative name instead of embedding it.
                File.Copy(movies[i], Path.Combine(folder, i + ".swf"));
                ShockwaveFlash flash = (ShockwaveFlash)Connect.InsertMovie(presentation.Slides.Add(i + 1, PpSlideLayout.ppLayoutBlank), "Raise Hands", movies[i]).OLEFormat.Object;
                flash.EmbedMovie = false;
                flash.Movie = i + ".swf";
            }
            presentation.SaveAs(Path.Combine(folder, "Lesson.ppt"));
            Directory.CreateDirectory(AxShockwaveFlashObjects.AxShockwaveFlash.SharedObjectsFolder);
            string sol = Path.Combine(AxShockwaveFlashObjects.AxShockwaveFlash.SharedObjectsFolder, "sol-linked.sol");
            File.WriteAllText(sol, "Raised hands: 7 of 9");
            Driver.StartAddin(app);
            using (Driver driver = new Driver(f => Driver.Save(f, Path.Combine(folder, "report.pdf"))))
            {
                Driver.Click(app, "Extract Data");
                // The first movie fails with the XML parser's "Root element is missing" text, as
                // the first of two messages, yet slide 2's notes still get the sol-linked results.
                Assert.Equal(2, driver.Messages.Count);
                Assert.Contains("Root element is missing", driver.Messages[0]);
            }
            File.Delete(sol);
            Assert.Equal("\r -- \rRaised hands: 7 of 9", presentation.Slides[2].NotesPage.Shapes.Placeholders[2].TextFrame.TextRange.Text);
        }

        // Refusals: Edit needs a selected shape, and one that is not an activity cannot be edited; a presentation never saved,
        // or one without activities, is not extracted.
        [Fact]
        public void EditAndExtractRefuseWhatTheyCannotRead()
        {
            Setup.Install();
            ApplicationClass app = new ApplicationClass();
            Driver.StartAddin(app);
            Presentation unsaved = app.Presentations.Add();
            Slide slide = unsaved.Slides.Add(1, PpSlideLayout.ppLayoutBlank);
            Shape shape = slide.Shapes.AddOLEObject(ClassName: "ShockwaveFlash.ShockwaveFlash.1");
            // The callback handles no form, so only message texts are recorded, in the order of
            // the clicks below.
            using (Driver driver = new Driver(f => false))
            {
                // Edit with nothing selected, then with a Flash object that is not an activity,
                // then Extract on the unsaved presentation. After closing it, Extract on a saved
                // presentation whose one blank slide has no activity.
                Driver.Click(app, "Edit Activity");
                shape.Select();
                Driver.Click(app, "Edit Activity");
                Driver.Click(app, "Extract Data");
                unsaved.Close();
                SavedPresentation(app);
                Driver.Click(app, "Extract Data");
                Assert.Equal(new[] { ResourceHandler.GetString("SelectActivity"), ResourceHandler.GetString("Edit_Activity_Error"), ResourceHandler.GetString("PPT_Not_Saved"), ResourceHandler.GetString("NO_ACT_EXTRACT") }, driver.Messages);
            }
        }
    }
}
