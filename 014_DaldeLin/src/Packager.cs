/*
 * Packages a presentation folder into a zip archive. Unless the file is flagged as already in
 * presentation format, it is first opened in PowerPoint so that every Shockwave Flash control
 * whose Base is "brilanix" can be handed to Customize, and the presentation is then saved and
 * closed. Customize copies each control's shape to the clipboard and writes its "Office Drawing
 * Shape Format" bytes to Transition.bin. It then takes a path from swfManager.ExtractFlash and
 * places .swf files into the folder being zipped. When the control sits inside a group,
 * selectShapeFrmGroup ungroups it and leaves the group name and members in gShapeName and
 * gshpRange, which Customize reads at once to regroup. ZipDir then stores each top-level file of
 * the folder as one entry.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using Microsoft.Office.Interop.PowerPoint;
using GardaTia.Logging;
using GardaTia.Resources;
using GardaTia.Swf;

using System.IO;
using System.Xml;

using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.Checksum;


namespace DaldeLin
{
    public class Packager
    {
        #region - Initialization -

        string _activityName = string.Empty;
        /// <summary>
        /// Folder of the presentation currently open for editing, set by CreateZip before any
        /// Customize call; Customize looks there for the file named by a control's Movie property.
        /// </summary>
        string _activePresentationPath = string.Empty;
        KeyValuePair<ShockwaveFlashObjects.ShockwaveFlash, Microsoft.Office.Interop.PowerPoint.Shape> _activityToCustomize;
        /// <summary>
        /// The presentation being processed; assigned only on the path that opens the file, and
        /// saved and closed once every slide has been walked.
        /// </summary>
        Presentation presentation = null;
        /// <summary>
        /// Name of the last group broken up by selectShapeFrmGroup, reused by Customize to rename
        /// the group it rebuilds.
        /// </summary>
        string gShapeName = string.Empty;
        string gActivityName = string.Empty;
        string gPicName = string.Empty;
        /// <summary>
        /// Members of that ungrouped group; only valid between selectShapeFrmGroup and the regroup
        /// in Customize.
        /// </summary>
        ShapeRange gshpRange = null;
        bool result = false;

        ArrayList swfList = new ArrayList();
        #endregion

        #region - Utility Methods -

        [STAThread]
        public bool CreateZip(string pptFolderPath, string pptFileName, string zipFolderPath, string zipFileName, bool isPPTExtension, string ActivePresentationPath)
        {
            bool status = false;
            ApplicationClass Application = null;
            try
            {
                // Paths are joined with a backslash, so a trailing separator on either folder
                // yields a doubled one.
                string pptFile = pptFolderPath + @"\" + pptFileName;
                string outPath = zipFolderPath + @"\" + zipFileName;

                if (File.Exists(pptFile))
                {
                    // When isPPTExtension is true the presentation is not opened at all and the
                    // folder is zipped as it stands.
                    if (!isPPTExtension)
                    {
                        _activePresentationPath = ActivePresentationPath;
                        Application = new ApplicationClass();
                        presentation = Application.Presentations.OpenOld(pptFile, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse);
                        foreach (Slide SlideEach in presentation.Slides)
                        {
                            int shpCount = SlideEach.Shapes.Count;
                            foreach (Microsoft.Office.Interop.PowerPoint.Shape shape in SlideEach.Shapes)
                            {
                                // Only groups whose name contains "YBGroup" are searched, and only
                                // one level deep; any other group reaches the else branch, fails
                                // the OLE control test and is skipped with everything inside it.
                                if (shape.Type == Microsoft.Office.Core.MsoShapeType.msoGroup && shape.Name.Contains("YBGroup"))
                                {
                                    GroupShapes grpshp = shape.GroupItems;
                                    foreach (Microsoft.Office.Interop.PowerPoint.Shape shp in grpshp)
                                    {
                                        // Compares the enum's name in lower case, so
                                        // msoOLEControlObject matches and every other shape type
                                        // does not.
                                        if (shp.Type.ToString().ToLower() == "msoolecontrolobject")
                                        {
                                            if (shp.OLEFormat.ProgID.StartsWith("ShockwaveFlash"))
                                            {
                                                ShockwaveFlashObjects.ShockwaveFlash shock = (ShockwaveFlashObjects.ShockwaveFlash)shp.OLEFormat.Object;
                                                if (shock.Base != null && shock.Base.ToLower().Equals("brilanix"))
                                                {
                                                    Customize(ref shock, shp, pptFolderPath);
                                                }
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    if (shape.Type.ToString().ToLower() == "msoolecontrolobject")
                                    {
                                        if (shape.OLEFormat.ProgID.StartsWith("ShockwaveFlash"))
                                        {
                                            ShockwaveFlashObjects.ShockwaveFlash shock = (ShockwaveFlashObjects.ShockwaveFlash)shape.OLEFormat.Object;
                                            // A control whose Base is null is no activity and is
                                            // passed over, here as inside tagged groups.
                                            if (shock.Base != null)
                                            {
                                                if (shock.Base.ToLower().Equals("brilanix"))
                                                {
                                                    Customize(ref shock, shape, pptFolderPath);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        // Saving here keeps whatever Customize changed on the controls, such as
                        // the embedded movie name, before the folder is zipped.
                        presentation.Save();
                        presentation.Close();
                    }
                    // The archive path may lie inside the source folder; ZipDir then leaves the
                    // half-written zip out of its entries.
                    ZipOutputStream zipStream = new ZipOutputStream(File.Create(outPath));
                    status = ZipDir(zipStream, pptFolderPath, outPath);
                    zipStream.Finish();
                    zipStream.Close();
                }
                else
                {
                    // A missing source file shows a message box and returns false; no archive is
                    // created.
                    MessageBox.Show("File not Found !!!", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    status = false;
                }
            }
            catch (Exception ex)
            {
                // Any failure, including one from PowerPoint or the zip writer, is logged and
                // reported as false instead of being thrown.
                LogManager.Log(ex);
                status = false;
            }
            return status;
        }
        private void Customize(ref ShockwaveFlashObjects.ShockwaveFlash shock, Microsoft.Office.Interop.PowerPoint.Shape _shp, string pptFolderPath)
        {
            string path = string.Empty;
            Microsoft.Office.Interop.PowerPoint.Shape shape = null;
            XmlNode node = null;
            ShockwaveFlashObjects.ShockwaveFlash newshock = null;
            int SlideNumber = 0;
            Slide slide = null;
            int size = 0;
            try
            {
                // shckwav and shapeFromGroup start as copies of the arguments; only shape is used
                // afterwards.
                ShockwaveFlashObjects.ShockwaveFlash shckwav = shock;
                shape = _shp;
                Microsoft.Office.Interop.PowerPoint.Shape shapeFromGroup = null;
                Cursor.Current = Cursors.WaitCursor;
                // Clearing first means the data read below can only come from the copy that
                // follows.
                Clipboard.Clear();
                try
                {
                    shape.Copy();
                }
                catch (System.Runtime.InteropServices.COMException ex)
                {
                    // Copying a single member of a group raises a COMException with this message;
                    // for a control found inside a "YBGroup", the parent group is therefore
                    // ungrouped so the control can be copied on its own.
                    string partOfGrp = "cannot perform this action on part of a group shape";
                    if (ex.Message.ToLower().Contains(partOfGrp.ToLower()))
                    {
                        shapeFromGroup = selectShapeFrmGroup(shape.ParentGroup);
                        shapeFromGroup.Copy();
                        // The shapes are grouped again, in the group's place and under its name,
                        // so the slide's shapes stay as they are while they are gone through.
                        gshpRange.Group().Name = gShapeName;
                    }
                    else
                    {
                        // Any other COM error goes on to the outer handler, which logs it and
                        // skips this control.
                        throw ex;
                    }
                }
                if (Clipboard.GetDataObject() != null)
                {
                    // The old file is removed because FileMode.CreateNew below throws if the file
                    // already exists.
                    if (File.Exists(ResourceHandler.AppDataPath + "\\Transition.bin"))
                    {
                        File.Delete(ResourceHandler.AppDataPath + "\\Transition.bin");
                    }
                    BinaryWriter bw;
                    bw = new BinaryWriter(new FileStream(ResourceHandler.AppDataPath + "\\Transition.bin", FileMode.CreateNew));
                    {
                        try
                        {
                            if (Clipboard.ContainsData("Office Drawing Shape Format"))
                            {
                                MemoryStream memst1;
                                memst1 = (MemoryStream)Clipboard.GetData("Office Drawing Shape Format");
                                byte[] bytes;
                                bytes = memst1.ToArray();
                                // size records how many shape bytes were written; if the clipboard
                                // lacks this format it stays 0 and the embedding branch below is
                                // skipped.
                                size = bytes.Length;
                                bw.Write(bytes);
                            }
                        }
                        catch (Exception ex)
                        {
                            LogManager.Log(ex);
                        }
                        finally
                        {
                            bw.Close();
                            // The clipboard is cleared whether or not the write worked, so no
                            // shape data is left behind on it.
                            Clipboard.Clear();
                            Cursor.Current = Cursors.Default;
                        }
                    }
                }
                slide = shape.Parent as Slide;
                SlideNumber = slide.SlideNumber;

                // An empty or null path means nothing was extracted, and the control is left as it
                // is.
                path = swfManager.ExtractFlash();


                if (!string.IsNullOrEmpty(path))
                {
                    // A fresh GUID name keeps movies taken from several controls from overwriting
                    // one another in the folder. Example: a control whose shape data came to 8000
                    // bytes is above 7168, so its extracted file is copied in under this name and
                    // the control is set to embed and play it.
                    string swfFileName = Guid.NewGuid() + ".swf";
                    if (size > 7168)
                    {
                        File.Copy(path, Path.Combine(pptFolderPath, swfFileName));
                        shock.EmbedMovie = true;
                        shock.Movie = swfFileName;
                        shock.Playing = true;
                    }
                    if (File.Exists(path))
                    {
                        // Uses shock.Movie as it stands now, which is the new GUID name if the
                        // branch above ran. The extracted file and Transition.bin are then
                        // deleted, so neither is left in the app data folder between calls.
                        CopySWFFromActiveFolderToZipFolder(Path.Combine(_activePresentationPath, shock.Movie), pptFolderPath);
                        File.Delete(path);
                        File.Delete(ResourceHandler.AppDataPath + "\\Transition.bin");
                    }
                }
            }
            catch (System.Exception ex)
            {
                // Any failure is logged here and ends processing of this control only; CreateZip
                // goes on with the next shape.
                LogManager.Log(ex);
            }
        }
        private Microsoft.Office.Interop.PowerPoint.Shape selectShapeFrmGroup(Microsoft.Office.Interop.PowerPoint.Shape grpShape)
        {
            Microsoft.Office.Interop.PowerPoint.Shape flashShape = null;
            // A shape that is not a "YBGroup" group is returned unchanged, so the caller copies
            // that shape itself.
            if (grpShape.Type == Microsoft.Office.Core.MsoShapeType.msoGroup && grpShape.Name.Contains("YBGroup"))
            {
                gShapeName = grpShape.Name;
                // Ungroup changes the slide itself: the group is replaced by its members until the
                // caller, once it has copied the control, groups them again.
                gshpRange = grpShape.Ungroup();
                foreach (Microsoft.Office.Interop.PowerPoint.Shape singleShape in gshpRange)
                {
                    if (singleShape.Type.ToString().ToLower() == "msoolecontrolobject")
                    {
                        if (singleShape.OLEFormat.ProgID.StartsWith("ShockwaveFlash"))
                        {
                            gActivityName = singleShape.Name;
                            ShockwaveFlashObjects.ShockwaveFlash shock = (ShockwaveFlashObjects.ShockwaveFlash)singleShape.OLEFormat.Object;
                            // If several Flash controls with base "brilanix" are in the group, the
                            // last one wins; if none match, null is returned and the caller's Copy
                            // throws, which is logged by the outer handler.
                            if (shock.Base != null && shock.Base.ToLower().Equals("brilanix"))
                                flashShape = singleShape;
                        }
                    }
                    else
                    {
                        // The name of the last picture whose name contains "YBPic" is kept in
                        // gPicName as the members are walked.
                        if (singleShape.Type == Microsoft.Office.Core.MsoShapeType.msoPicture && singleShape.Name.Contains("YBPic"))
                        {
                            gPicName = singleShape.Name;
                        }
                    }
                }
                return flashShape;
            }
            else
                return grpShape;
        }
        private bool ZipDir(ZipOutputStream strmZipOutputStream, string SourceFolderPath, string zipFilePath)
        {

            int sIndex = 0;
            string fileName = null;
            Crc32 crc = new Crc32();
            string tempFileName = null;
            int serverPathLength = 0;
            string[] fileList = null;
            byte[] buffer = null;

            FileStream fs = null;
            DirectoryInfo dirInfo = null;
            ZipEntry entry = null;

            try
            {
                // Directory.GetFiles without a search option lists only files directly in the
                // folder, so subfolders are not archived.
                fileList = Directory.GetFiles(SourceFolderPath);
                foreach (string file in fileList)
                {
                    // Both paths are made absolute and compared ignoring case, so the archive
                    // being written is skipped even when given with a different casing or as a
                    // relative path.
                    if (string.Equals(Path.GetFullPath(file), Path.GetFullPath(zipFilePath.Replace('\\', Path.DirectorySeparatorChar)), StringComparison.OrdinalIgnoreCase))
                        continue;
                    fs = File.OpenRead(file);
                    // Each file is read into one buffer of its full length, so a file's whole
                    // content is held in memory while its entry is written.
                    buffer = new byte[fs.Length];
                    serverPathLength = zipFilePath.Length;
                    tempFileName = file;
                    fs.Read(buffer, 0, buffer.Length);

                    sIndex = file.LastIndexOf(Path.DirectorySeparatorChar) + 1;
                    // The entry name is the bare file name; e.g. "C:\pkg\slide.ppt" is stored as
                    // "slide.ppt", with no folder part.
                    fileName = file.Substring(sIndex, file.Length - sIndex);

                    entry = new ZipEntry(fileName);
                    entry.DateTime = DateTime.Now;
                    entry.Size = fs.Length;
                    fs.Close();
                    crc.Reset();
                    // The CRC is reset per file and computed over the whole buffer before
                    // PutNextEntry, so each entry's header carries the CRC of its full content.
                    crc.Update(buffer);
                    entry.Crc = crc.Value;
                    strmZipOutputStream.PutNextEntry(entry);
                    strmZipOutputStream.Write(buffer, 0, buffer.Length);
                }

                return true;
            }
            catch (System.Exception ex)
            {
                // On failure the open file is closed and false returned; entries already written
                // remain, and CreateZip still finishes and closes the archive.
                if (fs != null) fs.Close();
                LogManager.Log(ex);
                return false;
            }
        }
        private bool CopySWFFromActiveFolderToZipFolder(string swfFilePath, string zipPresentationPath)
        {

            try
            {
                // The copy keeps the source file name; if a file of that name already exists in
                // the target folder, File.Copy throws, the error is only logged, and true is
                // returned anyway.
                File.Copy(swfFilePath, Path.Combine(zipPresentationPath, Path.GetFileName(swfFilePath)));
            }
            catch (System.Exception ex)
            {
                LogManager.Log(ex);
            }
            return true;
        }
        #endregion




    }
}
