using System;
using System.Collections;
using System.IO;
using System.Text;
using GardaTia.Resources;
using GardaTia.Swf;
using SFOPublisher.SFOData;
using SFOPublisher.SFOIO;
using SFOPublisher.SFOTags;
using SFOPublisher.SFOUtility;
using Xunit;

namespace SFOPublisher.Tests
{
    public class PublisherTests
    {
        const string Template = "template.swf";

        static string TempFile(string ext)
        {
            return Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ext);
        }

        static SFO Read(string path, SFOManager manager)
        {
            manager.ExportCharacterIDs = new ArrayList();
            manager.SWFTagsCollection = new ArrayList();
            manager.SWFSoundsTagsCollection = new ArrayList();
            using (Stream input = File.OpenRead(path))
                return new SFOReader(input, manager).ReadSFO();
        }

        [Fact]
        public void WriteXmlPutsTheActivityIntoAValidMovieAndReadXmlGivesItBack()
        {
            string xml = "<Activity mode=\"Publish\" solname=\"s1\"><Tab name=\"General\"><Setting type=\"normal\" name=\"Title\" value=\"Quiz\" /></Tab></Activity>";
            string data = TempFile(".txt");
            File.WriteAllText(data, "$$YB" + Convert.ToBase64String(Encoding.ASCII.GetBytes(xml)) + "YB$$");
            swfManager.OutPutFile = TempFile(".swf");

            swfManager.WriteXml(Path.GetFullPath(Template), data);

            Assert.Equal(xml, swfManager.ReadXml(swfManager.OutPutFile).OuterXml);
            SFO movie = Read(swfManager.OutPutFile, new SFOManager());
            Assert.Equal(new FileInfo(swfManager.OutPutFile).Length, movie.Header.FileSize);
            Assert.Equal(0, ((SFOBaseTag)movie.Tags[movie.Tags.Count - 1]).TagCode);
        }

        [Fact]
        public void PublishReplacesTheExportedImageAndLeavesTheOtherTags()
        {
            string image = TempFile(".jpg");
            File.WriteAllBytes(image, new byte[] { 0xFF, 0xD8, 1, 2, 3, 4, 5, 0xFF, 0xD9 });
            SFOManager manager = new SFOManager();
            manager.FlashPath = Path.GetFullPath(Template);
            manager.PublishPath = TempFile(".swf");
            manager.ImagesCollection = new ArrayList { new DictionaryEntry("Background Image", image) };

            Assert.True(manager.Publish());

            SFO before = Read(Template, new SFOManager());
            SFOManager after = new SFOManager();
            SFO published = Read(manager.PublishPath, after);
            Assert.Equal(new FileInfo(manager.PublishPath).Length, published.Header.FileSize);
            Assert.Equal(before.Tags.Count, published.Tags.Count);
            SFOBaseTag replaced = (SFOBaseTag)((DictionaryEntry)after.SWFTagsCollection[0]).Value;
            for (int i = 0; i < before.Tags.Count; i++)
            {
                SFOBaseTag tag = (SFOBaseTag)published.Tags[i];
                if (tag == replaced)
                    Assert.Equal(new byte[] { 0x7F, 5, 2 + 9, 0, 0, 0, 2, 0, 0xFF, 0xD8, 1, 2, 3, 4, 5, 0xFF, 0xD9 }, tag.Data);
                else
                    Assert.Equal(((SFOBaseTag)before.Tags[i]).Data, tag.Data);
            }
        }

        [Fact]
        public void PublishWithoutAnImagesCollectionWritesTheMovieUnchanged()
        {
            SFOManager manager = new SFOManager();
            manager.FlashPath = Path.GetFullPath(Template);
            manager.PublishPath = TempFile(".swf");

            Assert.True(manager.Publish());
            Assert.Equal(File.ReadAllBytes(Template), File.ReadAllBytes(manager.PublishPath));
        }

        [Fact]
        public void ExtractFlashFindsTheMovieInsideTheShapeDataOrWritesAnEmptyFile()
        {
            ResourceHandler.AppDataPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(ResourceHandler.AppDataPath);
            byte[] movie = File.ReadAllBytes(Template);
            byte[] blob = new byte[300 + movie.Length];
            for (int i = 0; i < blob.Length; i++) blob[i] = 0xAB;
            blob[50] = (byte)'F'; blob[51] = (byte)'W'; blob[52] = (byte)'S';
            movie.CopyTo(blob, 200);
            File.WriteAllBytes(ResourceHandler.AppDataPath + "/Transition.bin", blob);

            string path = swfManager.ExtractFlash();
            Assert.Equal(movie, File.ReadAllBytes(path));

            File.WriteAllBytes(ResourceHandler.AppDataPath + "/Transition.bin", new byte[300]);
            Assert.Empty(File.ReadAllBytes(swfManager.ExtractFlash()));
        }

        [Fact]
        public void FindWordOfAWordNotThereLeavesTheCursorWhereItWas()
        {
            SFOIMCoder coder = new SFOIMCoder(SFOIMCoder.LITTLE_ENDIAN, new byte[] { 1, 2, 3, 4 });
            coder.readWord(1, false);

            Assert.False(coder.findWord(9, 1, 8));
            Assert.Equal(8, coder.getPointer());
            Assert.Equal(2, coder.readWord(1, false));
        }

        [Fact]
        public void ReaderRejectsAFileThatIsNotAMovie()
        {
            byte[] text = Encoding.ASCII.GetBytes("<Activity mode=\"Publish\" />");
            Assert.Throws<InvalidDataException>(() => new SFOReader(new MemoryStream(text), new SFOManager()).ReadSFO());
        }
    }
}
