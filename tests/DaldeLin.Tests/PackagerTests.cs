/*
 * Runs the packager end to end against PowerPoint interop presentations that hold Flash activity
 * shapes. Each test saves a presentation into a fresh temp folder from NewFolder, then packages it
 * either through the add-in's command bar, with Driver collecting the messages shown, or by
 * calling Packager.CreateZip directly. The zip is then unpacked and its files and the repackaged
 * presentation's shapes are checked. AddActivity sets the Flash properties each activity carries.
 * Tests in this assembly do not run in parallel.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DaldeLin;
using GardaTia.Resources;
using GardaTia.Tests;
using ICSharpCode.SharpZipLib.Zip;
using Microsoft.Office.Interop.PowerPoint;
using ShockwaveFlashObjects;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DaldeLin.Tests
{
    public class PackagerTests
    {
        /// <summary>
        /// Folder the test movies "It Depends.swf" and "Raise Hands.swf" are copied and read from.
        /// </summary>
        private static readonly string Here = AppDomain.CurrentDomain.BaseDirectory;

        private static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            // AppDataPath is written with backslashes. Turning them into '/' makes CreateDirectory
            // build nested folders on a '/'-separated file system, where a backslash would
            // otherwise stay part of one folder name.
            Directory.CreateDirectory(ResourceHandler.AppDataPath.Replace('\\', '/'));
            return folder;
        }

        private static ShockwaveFlash AddActivity(Slide slide, string movie, bool embed)
        {
            // Adds a 320 by 240 OLE object at (10, 10) and casts the object it hosts to the Flash
            // control, so its properties can be set directly.
            ShockwaveFlash flash = (ShockwaveFlash)slide.Shapes.AddOLEObject(10, 10, 320, 240, "ShockwaveFlash.ShockwaveFlash.1").OLEFormat.Object;
            flash.Base = "brilanix";
            // Joins "Raise Hands$" with the movie name without its extension, so "linked.swf"
            // gives "Raise Hands$linked".
            flash.SWRemote = "Raise Hands$" + Path.GetFileNameWithoutExtension(movie);
            flash.EmbedMovie = embed;
            flash.Movie = movie;
            return flash;
        }

        // Package Presentation from the add-in's command bar: a saved presentation with an embedded
        // and a linked activity gives <name>.zip beside it, holding the presentation and both movies,
        // and the packaged presentation's activities name the movies beside it.
        [Fact]
        public void PackageZipsThePresentationWithBothMovies()
        {
            string folder = NewFolder();
            // The linked activity at 209 names only "linked.swf", so a copy of a known movie is
            // put beside lesson.ppt under that name.
            File.Copy(Path.Combine(Here, "It Depends.swf"), Path.Combine(folder, "linked.swf"));
            ApplicationClass app = new ApplicationClass();
            Presentation presentation = app.Presentations.Add();
            Slide slide = presentation.Slides.Add(1, PpSlideLayout.ppLayoutBlank);
            AddActivity(slide, Path.Combine(Here, "Raise Hands.swf"), true);
            AddActivity(slide, "linked.swf", false);
            presentation.SaveAs(Path.Combine(folder, "lesson.ppt"));
            // Starts the add-in on this application so its command bar, and the Package
            // Presentation button, exist for the click.
            Driver.StartAddin(app);

            string zip = Path.Combine(folder, "lesson.zip");
            using (Driver driver = new Driver())
            {
                Driver.Click(app, "Package Presentation");
                // Exactly one message is expected, and it names the zip's full path.
                Assert.Equal(new[] { "The presentation and its activities are packaged in " + zip }, driver.Messages);
            }

            string unpacked = NewFolder();
            new FastZip().ExtractZip(zip, unpacked, null);
            // Three files are expected: the presentation, the linked movie, and the embedded movie
            // under whatever name the packager gives it. That last name is read back from the
            // shape at 231 instead of being fixed here.
            string[] names = Directory.GetFiles(unpacked).Select(Path.GetFileName).OrderBy(n => n).ToArray();
            Assert.Equal(3, names.Length);
            Assert.Contains("lesson.ppt", names);
            Assert.Contains("linked.swf", names);
            Assert.Equal(File.ReadAllBytes(Path.Combine(Here, "It Depends.swf")), File.ReadAllBytes(Path.Combine(unpacked, "linked.swf")));

            // Opened in a new application from the unpacked copy, so the shapes read are the
            // packaged ones. They are in the order they were added: the embedded activity first,
            // the linked one second.
            Presentation packaged = new ApplicationClass().Presentations.Open(Path.Combine(unpacked, "lesson.ppt"));
            ShockwaveFlash[] flashes = packaged.Slides[1].Shapes.Cast<Shape>().Select(s => (ShockwaveFlash)s.OLEFormat.Object).ToArray();
            Assert.True(flashes[0].EmbedMovie);
            Assert.Contains(flashes[0].Movie, names);
            Assert.Equal(File.ReadAllBytes(Path.Combine(Here, "Raise Hands.swf")), File.ReadAllBytes(Path.Combine(unpacked, flashes[0].Movie)));
            Assert.False(flashes[1].EmbedMovie);
            // The linked activity keeps its bare file name, so it resolves to the movie beside the
            // packaged presentation.
            Assert.Equal("linked.swf", flashes[1].Movie);
        }

        // An activity in its tagged group: the packaged presentation keeps the group, with the
        // activity's movie embedded from beside the copy.
        [Fact]
        public void PackageKeepsTheActivityGroup()
        {
            string folder = NewFolder();
            ApplicationClass app = new ApplicationClass();
            Presentation presentation = app.Presentations.Add();
            Slide slide = presentation.Slides.Add(1, PpSlideLayout.ppLayoutBlank);
            AddActivity(slide, Path.Combine(Here, "Raise Hands.swf"), true);
            slide.Shapes[1].Select();
            // An empty second Flash object is selected with msoFalse, which adds it to the
            // existing selection instead of replacing it. Both shapes are therefore selected for
            // the Group call.
            slide.Shapes.AddOLEObject(ClassName: "ShockwaveFlash.ShockwaveFlash.1").Select(Microsoft.Office.Core.MsoTriState.msoFalse);
            app.ActiveWindow.Selection.ShapeRange.Group().Name = "YBGroup1";
            presentation.SaveAs(Path.Combine(folder, "lesson.ppt"));

            // The zip goes to a separate new folder. The assertions below reopen lesson.ppt in the
            // source folder and expect its embedded movie as a file beside it.
            Assert.True(new Packager().CreateZip(folder, "lesson.ppt", NewFolder(), "lesson.zip", false, folder));

            Shape[] shapes = new ApplicationClass().Presentations.Open(Path.Combine(folder, "lesson.ppt")).Slides[1].Shapes.Cast<Shape>().ToArray();
            // The slide still holds one shape, the group, under its original name.
            Assert.Equal("YBGroup1", Assert.Single(shapes).Name);
            // GroupItems is 1-based, so this is the first shape added, the activity.
            ShockwaveFlash flash = (ShockwaveFlash)shapes[0].GroupItems[1].OLEFormat.Object;
            Assert.True(flash.EmbedMovie);
            Assert.Equal(File.ReadAllBytes(Path.Combine(Here, "Raise Hands.swf")), File.ReadAllBytes(Path.Combine(folder, flash.Movie)));
        }

        // A zip written into the folder it packs holds the folder's files, and not itself.
        [Fact]
        public void ZipInTheFolderItPacksLeavesItselfOut()
        {
            string folder = NewFolder();
            File.WriteAllText(Path.Combine(folder, "lesson.ppt"), "slides");

            // Source folder and zip folder are the same here, so the zip is written among the
            // files being packed.
            Assert.True(new Packager().CreateZip(folder, "lesson.ppt", folder, "lesson.zip", true, folder));

            string unpacked = NewFolder();
            new FastZip().ExtractZip(Path.Combine(folder, "lesson.zip"), unpacked, null);
            // Only lesson.ppt comes out, so lesson.zip was not packed into itself.
            Assert.Equal(new[] { "lesson.ppt" }, Directory.GetFiles(unpacked).Select(Path.GetFileName).ToArray());
        }

        // A presentation file that is not there: the packager says so and writes no zip.
        [Fact]
        public void MissingPresentationFileIsReported()
        {
            string folder = NewFolder();
            using (Driver driver = new Driver())
            {
                // No lesson.ppt was ever written to the folder.
                Assert.False(new Packager().CreateZip(folder, "lesson.ppt", folder, "lesson.zip", false, folder));
                Assert.Equal(new[] { "File not Found !!!" }, driver.Messages);
            }
            // A failed CreateZip leaves no partial zip behind.
            Assert.False(File.Exists(Path.Combine(folder, "lesson.zip")));
        }
    }
}
