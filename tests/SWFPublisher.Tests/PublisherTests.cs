/*
 * Tests the SWF publisher. WriteXml and ReadXml store activity XML in a movie and read it back.
 * Publish swaps an exported image into the movie. ExtractFlash pulls a movie out of a binary blob.
 * The tests also cover the bit coder's search and the reader's check of the file signature. Each
 * written movie is read back with SWFReader, and its header size and tags are checked.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using GardaTia.Resources;
using GardaTia.Swf;
using SWFPublisher.SWFData;
using SWFPublisher.SWFIO;
using SWFPublisher.SWFTags;
using SWFPublisher.SWFUtility;
using Xunit;

namespace SWFPublisher.Tests
{
    public class PublisherTests
    {
        /// <summary>
        /// A relative path, resolved against the working directory; the calls under test are given
        /// its full path.
        /// </summary>
        const string Template = "template.swf";

        static string TempFile(string ext)
        {
            return Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ext);
        }

        static SWF Read(string path, SWFManager manager)
        {
            // The reader fills these lists as it goes, so each read starts with fresh ones, and
            // the caller can then inspect what that manager recorded.
            manager.ExportCharacterIDs = new ArrayList();
            manager.SWFTagsCollection = new ArrayList();
            manager.SWFSoundsTagsCollection = new ArrayList();
            using (Stream input = File.OpenRead(path))
                return new SWFReader(input, manager).ReadSWF();
        }

        [Fact]
        public void WriteXmlPutsTheActivityIntoAValidMovieAndReadXmlGivesItBack()
        {
            string xml = "<Activity mode=\"Publish\" solname=\"s1\"><Tab name=\"General\"><Setting type=\"normal\" name=\"Title\" value=\"Quiz\" /></Tab></Activity>";
            string data = TempFile(".txt");
            // The activity XML goes in as Base64 between the $$YB and YB$$ markers, the same form
            // that Setup.Publish writes.
            File.WriteAllText(data, "$$YB" + Convert.ToBase64String(Encoding.ASCII.GetBytes(xml)) + "YB$$");
            swfManager.OutPutFile = TempFile(".swf");

            swfManager.WriteXml(Path.GetFullPath(Template), data);

            // The XML must come back with exactly the same text, attributes and order.
            Assert.Equal(xml, swfManager.ReadXml(swfManager.OutPutFile).OuterXml);
            SWF movie = Read(swfManager.OutPutFile, new SWFManager());
            // After the XML is added, the header's file size must be updated to the real length.
            Assert.Equal(new FileInfo(swfManager.OutPutFile).Length, movie.Header.FileSize);
            // Tag code 0 is the SWF End tag, so the movie must still be properly closed.
            Assert.Equal(0, ((SWFBaseTag)movie.Tags[movie.Tags.Count - 1]).TagCode);
        }

        [Fact]
        public void PublishReplacesTheExportedImageAndLeavesTheOtherTags()
        {
            string image = TempFile(".jpg");
            File.WriteAllBytes(image, new byte[] { 0xFF, 0xD8, 1, 2, 3, 4, 5, 0xFF, 0xD9 });
            SWFManager manager = new SWFManager();
            manager.FlashPath = Path.GetFullPath(Template);
            manager.PublishPath = TempFile(".swf");
            // Pairs the name "Background Image" with the path of the nine-byte JPEG file written
            // above.
            manager.ImagesCollection = new ArrayList { new DictionaryEntry("Background Image", image) };

            Assert.True(manager.Publish());

            SWF before = Read(Template, new SWFManager());
            SWFManager after = new SWFManager();
            SWF published = Read(manager.PublishPath, after);
            Assert.Equal(new FileInfo(manager.PublishPath).Length, published.Header.FileSize);
            // The image tag is replaced in place, so the number of tags stays the same.
            Assert.Equal(before.Tags.Count, published.Tags.Count);
            // The first entry the reader recorded for the published movie names the tag that holds
            // the new image; it is compared by reference below.
            SWFBaseTag replaced = (SWFBaseTag)((DictionaryEntry)after.SWFTagsCollection[0]).Value;
            for (int i = 0; i < before.Tags.Count; i++)
            {
                SWFBaseTag tag = (SWFBaseTag)published.Tags[i];
                if (tag == replaced)
                    Assert.Equal(new byte[] { 0x7F, 5, 2 + 9, 0, 0, 0, 2, 0, 0xFF, 0xD8, 1, 2, 3, 4, 5, 0xFF, 0xD9 }, tag.Data);
                else
                    Assert.Equal(((SWFBaseTag)before.Tags[i]).Data, tag.Data);
            }
        }

        [Fact]
        public void PublishWithoutAnImagesCollectionWritesTheMovieUnchanged()
        {
            SWFManager manager = new SWFManager();
            manager.FlashPath = Path.GetFullPath(Template);
            manager.PublishPath = TempFile(".swf");

            Assert.True(manager.Publish());
            // With no ImagesCollection set, the output must match the template byte for byte.
            Assert.Equal(File.ReadAllBytes(Template), File.ReadAllBytes(manager.PublishPath));
        }

        [Fact]
        public void ExtractFlashFindsTheMovieInsideTheShapeDataOrWritesAnEmptyFile()
        {
            // ExtractFlash reads Transition.bin from AppDataPath, so each run gets its own fresh
            // folder.
            ResourceHandler.AppDataPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(ResourceHandler.AppDataPath);
            byte[] movie = File.ReadAllBytes(Template);
            byte[] blob = new byte[300 + movie.Length];
            for (int i = 0; i < blob.Length; i++) blob[i] = 0xAB;
            // A bare FWS signature at offset 50, followed only by filler, comes before the real
            // movie at 200; the extracted file must still be exactly that movie.
            blob[50] = (byte)'F'; blob[51] = (byte)'W'; blob[52] = (byte)'S';
            movie.CopyTo(blob, 200);
            File.WriteAllBytes(ResourceHandler.AppDataPath + "/Transition.bin", blob);

            string path = swfManager.ExtractFlash();
            Assert.Equal(movie, File.ReadAllBytes(path));

            File.WriteAllBytes(ResourceHandler.AppDataPath + "/Transition.bin", new byte[300]);
            // With no movie in the blob, the file ExtractFlash writes is empty.
            Assert.Empty(File.ReadAllBytes(swfManager.ExtractFlash()));
        }

        [Fact]
        public void FindWordOfAWordNotThereLeavesTheCursorWhereItWas()
        {
            SWFIMCoder coder = new SWFIMCoder(SWFIMCoder.LITTLE_ENDIAN, new byte[] { 1, 2, 3, 4 });
            // Reads the byte 1, which leaves the pointer at 8.
            coder.readWord(1, false);

            Assert.False(coder.findWord(9, 1, 8));
            // A search that fails must not move the pointer, so the next word read is still the
            // second byte, 2.
            Assert.Equal(8, coder.getPointer());
            Assert.Equal(2, coder.readWord(1, false));
        }

        [Fact]
        public void ReaderRejectsAFileThatIsNotAMovie()
        {
            byte[] text = Encoding.ASCII.GetBytes("<Activity mode=\"Publish\" />");
            // Text with no SWF signature is rejected with InvalidDataException, before any tag is
            // read.
            Assert.Throws<InvalidDataException>(() => new SWFReader(new MemoryStream(text), new SWFManager()).ReadSWF());
        }
    }
}
