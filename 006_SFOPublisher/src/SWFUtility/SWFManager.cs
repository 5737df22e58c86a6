/*
 * Publishes a Flash file with replaced media. Publish reads the SWF at FlashPath through SWFReader
 * and lets ImportImages swap image data into matching tags. It then writes the result to
 * PublishPath with SWFWriter. An image reaches a tag through two lookups: its name selects an
 * export entry, and that entry's character id selects a tag whose Data is rebuilt from the image
 * file. Tag bodies are assembled in a shared scratch file at appTempFilePath, then read back and
 * deleted.
 */
namespace SWFPublisher.SWFUtility
{
	using System;
	using System.IO;
	using System.Collections;
	using System.Xml;
	using Microsoft.Win32;
	using SWFPublisher;
	using SWFPublisher.SWFIO;
	using SWFPublisher.SWFTags;
	using SWFPublisher.SWFData;

	public class SWFManager
	{
		#region Class Members

		string strFlashPath;
		string strIDXPath;
		string strPicsPath;
		string strWavesPath;

		string strPublishPath;

		string strVideoPath;

		/// <summary>
		/// Entries are DictionaryEntry pairs: the key is an image name as used in ImagesCollection,
		/// and the value is a character id string that ImportImages parses to UInt16.
		/// </summary>
		ArrayList ObjCollExportCharacterIDs;
		/// <summary>
		/// Entries pair a character id string (key) with its SWFBaseTag (value); ImportImages edits
		/// these tag objects in place, so Publish writes the changed Data.
		/// </summary>
		ArrayList ObjCollSWFTags;

		ArrayList ObjCollIDXImages;
		ArrayList ObjCollIDXSounds;
		ArrayList ObjCollSWFSoundsTags;
		
		ArrayList ObjCollSWFVideos;

		/// <summary>
		/// To hold if the application is a edit configuration
		/// </summary>
		bool _editMode = false;

		/// <summary>
		/// To hold if the application desired to dump the XML of all the tags
		/// </summary>
		bool _writeXmlMode = false;

		public String appTempFilePath;
		#endregion Class Members

		#region Properties

		public string FlashPath
		{
			get { return strFlashPath;}
			set { strFlashPath = value;}
		}

		public string IDXPath
		{
			get 
			{ 
				return strIDXPath;
			}
			set 
			{ 
				strIDXPath = value;
			}
		}

		public string PicsPath
		{
			get 
			{ 
				return strPicsPath;
			}
			set 
			{ 
				strPicsPath = value;
			}
		}

		/// <summary>
		/// Used as a raw prefix: UpdateSWFTagWithSound builds the path as WavesPath + file name, so
		/// it must end with a separator.
		/// </summary>
		public string WavesPath
		{
			get 
			{ 
				return strWavesPath;
			}
			set 
			{ 
				strWavesPath = value;
			}
		}

		public string PublishPath
		{
			get { return strPublishPath;}
			set { strPublishPath = value;}
		}

		public string VideoPath
		{
			get { return strVideoPath; }
			set { strVideoPath = value; }
		}


		public ArrayList ImagesCollection
		{
			get { return ObjCollIDXImages; }
			set { ObjCollIDXImages = value; }
		}

		public ArrayList SoundsCollection
		{
			get { return ObjCollIDXSounds; }
			set { ObjCollIDXSounds =  value; }
		}

		public ArrayList ExportCharacterIDs
		{
			get { return ObjCollExportCharacterIDs; }
			set { ObjCollExportCharacterIDs = value ; }
		}

		public ArrayList SWFTagsCollection
		{
			get { return ObjCollSWFTags; }
			set { ObjCollSWFTags = value ; }
		}

		public ArrayList SWFSoundsTagsCollection
		{
			get { return ObjCollSWFSoundsTags; }
			set { ObjCollSWFSoundsTags = value; }
		}

		public ArrayList VideosCollection
		{
			get { return ObjCollSWFVideos; }
			set { ObjCollSWFVideos = value; }
		}

		public bool EditMode
		{
			get { return _editMode; }
			set { _editMode = value; }
		}

		public bool WriteXmlMode
		{
			get { return _writeXmlMode; }
			set { _writeXmlMode = value; }
		}
		#endregion Properties

		#region Public Methods

		/// <summary>
		/// Returns true when it finishes, and I/O or parse failures surface as exceptions. The
		/// three collections are replaced on every call, so values set earlier through their
		/// properties are discarded.
		/// </summary>
		public bool Publish()
		{
			ObjCollExportCharacterIDs = new ArrayList();
			ObjCollSWFTags = new ArrayList();
			ObjCollSWFSoundsTags = new ArrayList();

			// Scratch file used to build each new tag body. It is truncated when opened and deleted
			// after every use, so each build starts from an empty file.
			appTempFilePath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\try.swf";

			Stream BSRead = null;
			BSRead = File.OpenRead( this.strFlashPath );
			SWF SWFFileObject;
			try
			{
				// The reader gets this manager along with the stream; the export and tag lists
				// that ImportImages searches are still empty at this point.
				SWFReader swfReader = new SWFReader(new BufferedStream(BSRead), this);
				SWFFileObject = swfReader.ReadSWF();
			}
			finally
			{
				BSRead.Close();
			}

			// The caller sets ImagesCollection before Publish; with none there is nothing to import.
			if (ObjCollIDXImages == null) ObjCollIDXImages = new ArrayList();
			this.ImportImages();

			// File.OpenWrite does not truncate, so deleting first keeps bytes of a longer earlier
			// file from trailing the new output.
			if ( File.Exists( this.strPublishPath ))
				File.Delete( this.strPublishPath );

			Stream stream = File.OpenWrite( this.strPublishPath );
			try
			{
				SWFWriter swfWrite = new SWFWriter(stream);
				swfWrite.Write(SWFFileObject);
			}
			finally
			{
				stream.Close();
			}

			return true;

		}

		#endregion Public MEthods
		/// <summary>
		/// Reads the IDX XML and appends name/path pairs to ImagesCollection, SoundsCollection and
		/// VideosCollection, which must already exist. A node without a value or name attribute
		/// makes GetNamedItem return null, and the read throws.
		/// </summary>
		private bool CollectImagesSoundsFromIDX()
		{
			XmlDocument xmlDoc = new XmlDocument();

			if(xmlDoc != null)
			{
				xmlDoc.Load(strIDXPath);

				/* Images Portion */
				/* Folder Image */
				XmlNodeList xnlCollection = xmlDoc.SelectNodes("//Parameter[@type='Image']");
				int backSideImageCounter = 1;
				foreach(XmlNode ObjXmlNode in xnlCollection)
				{
					string strImage = ObjXmlNode.Attributes.GetNamedItem("value").Value;
					if(strImage != "")
					{
						// Everything from the first '*' on is dropped, e.g. 'bg.jpg*2' becomes
						// 'bg.jpg'.
						if(strImage.IndexOf("*") != -1)
							strImage = strImage.Substring(0,strImage.IndexOf("*"));
					}
					string strName = ObjXmlNode.Attributes.GetNamedItem("name").Value;
					
			        switch(strName)
					{
						case "Background Image":
							DictionaryEntry dyEntry = new DictionaryEntry(strName,strImage);
							ImagesCollection.Add(dyEntry);
							break;
						// Back-side entries are numbered 'Back-Side Image1', 'Back-Side Image2'
						// and so on; the counter carries into the Attribute pass, so attribute
						// images continue the sequence.
						case "Back-Side Image":
							dyEntry = new DictionaryEntry(strName + Convert.ToString(backSideImageCounter),strImage);
							ImagesCollection.Add(dyEntry);
							backSideImageCounter++;
							break;

						default:
							break;
					}

				}
				xnlCollection = null;
				/* ProductImage*/
				xnlCollection = xmlDoc.SelectNodes("//Attribute[@type='Image']");
				foreach(XmlNode ObjXmlNode in xnlCollection)
				{
					string strImage = ObjXmlNode.Attributes.GetNamedItem("value").Value;
					if(strImage != "")
					{
						if( strImage.IndexOf("*") != -1)
							strImage = strImage.Substring(0,strImage.IndexOf("*"));
					}
					string strName = ObjXmlNode.Attributes.GetNamedItem("name").Value;

					switch(strName)
					{
						// Background images keep their bare name, so two of them add two entries
						// with the same key and ImportImages handles both.
						case "Background Image":
							DictionaryEntry dyEntry = new DictionaryEntry(strName,strImage);
							ImagesCollection.Add(dyEntry);
							break;
						case "Back-Side Image":
							dyEntry = new DictionaryEntry(strName + Convert.ToString(backSideImageCounter),strImage);
							ImagesCollection.Add(dyEntry);
							backSideImageCounter++;
							break;

						default:
							break;
					}

				}

				/* Sounds Portion */

				/* 1.folder Sounds to Import */
				backSideImageCounter = 1;
				xnlCollection = null;
				xnlCollection = xmlDoc.SelectNodes("//Parameter[@type='Sound']");
				foreach(XmlNode ObjXmlNode in xnlCollection)
				{
					string strSound = ObjXmlNode.Attributes.GetNamedItem("value").Value;
					string strName = ObjXmlNode.Attributes.GetNamedItem("name").Value;

					// Unlike images, every sound gets a number appended whatever its name; the
					// counter restarts at 1 here and runs on through the Attribute pass.
					DictionaryEntry dyEntry = new DictionaryEntry(strName + Convert.ToString(backSideImageCounter),strSound);
					SoundsCollection.Add(dyEntry);
					backSideImageCounter++;
				}
				
				/* 2. product sound to Import*/
				xnlCollection = null;
				xnlCollection = xmlDoc.SelectNodes("//Attribute[@type='Sound']");
				foreach(XmlNode ObjXmlNode in xnlCollection)
				{
					string strSound = ObjXmlNode.Attributes.GetNamedItem("value").Value;
					string strName = ObjXmlNode.Attributes.GetNamedItem("name").Value;

					DictionaryEntry dyEntry = new DictionaryEntry(strName + Convert.ToString(backSideImageCounter),strSound);
					SoundsCollection.Add(dyEntry);
					backSideImageCounter++;
				}

				/******************* VIDEOS ************************************************/
				backSideImageCounter = 1;
				xnlCollection = null;
				xnlCollection = xmlDoc.SelectNodes("//Parameter[@type='Video']");
				foreach(XmlNode ObjXmlNode in xnlCollection)
				{
					string strVideo = ObjXmlNode.Attributes.GetNamedItem("value").Value;
					string strName = ObjXmlNode.Attributes.GetNamedItem("name").Value;

					DictionaryEntry dyEntry = new DictionaryEntry(strName + Convert.ToString(backSideImageCounter),strVideo);
					VideosCollection.Add(dyEntry);
					backSideImageCounter++;
				}
				
				/* 2. product Video to Import*/
				xnlCollection = null;
				xnlCollection = xmlDoc.SelectNodes("//Attribute[@type ='Video']");
				foreach(XmlNode ObjXmlNode in xnlCollection)
				{
					string strVideo = ObjXmlNode.Attributes.GetNamedItem("value").Value;
					string strName = ObjXmlNode.Attributes.GetNamedItem("name").Value;

					DictionaryEntry dyEntry = new DictionaryEntry(strName + Convert.ToString(backSideImageCounter),strVideo);
					VideosCollection.Add(dyEntry);
					backSideImageCounter++;
				}
				/*********************************************************/

			}
			return true;
		}

		/// <summary>
		/// For each image, every export entry with the same name and every tag carrying that
		/// entry's character id is rebuilt, so duplicates at either level are all updated.
		/// Convert.ToUInt16 throws on an id that is not a number from 0 to 65535.
		/// </summary>
		public bool ImportImages()
		{
			string strImageName;
			foreach(DictionaryEntry dyImage in ImagesCollection)
			{
				strImageName = Convert.ToString(dyImage.Key);
				String strTempImgPath = Convert.ToString(dyImage.Value);
				
				foreach(DictionaryEntry dyCharID in ExportCharacterIDs)
				{
					if(Convert.ToString(dyCharID.Key) == strImageName)
					{
						string charid = Convert.ToString(dyCharID.Value);

						foreach(DictionaryEntry dyTag in SWFTagsCollection)
						{
							if(Convert.ToString(dyTag.Key) == charid)
							{
								SWFBaseTag SWFTag = (SWFBaseTag)dyTag.Value;
								UpdateSWFTagWithImage(SWFTag,strTempImgPath,Convert.ToUInt16(charid));
							}
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// A missing image file is skipped silently and the tag keeps its old Data.
		/// </summary>
		private bool UpdateSWFTagWithImage(SWFBaseTag swftag,string imagename,UInt32 charid)
		{
			if(!File.Exists(imagename))
				return true;

			byte[] bytbuffer;
			Stream strRead = null;
			strRead = File.OpenRead(imagename);
			BinaryReader brRead = new BinaryReader(strRead,System.Text.Encoding.ASCII);
			// This size equals the final tag size (8 header bytes plus the image), but the buffer
			// is replaced by the read-back below.
			bytbuffer = new byte[8 + brRead.BaseStream.Length];
			
			Stream strWrite = null;
			try
			{
				strWrite = File.Create( appTempFilePath );
				BinaryWriter brWrite = new BinaryWriter(strWrite,System.Text.Encoding.UTF8);
				// The body is two fixed bytes, a little-endian 32-bit length, the 16-bit character
				// id and then the raw image bytes. The length counts the id plus the image: a
				// 1000-byte image gives 1002 and a 1008-byte result.
				brWrite.Write(Convert.ToByte(127));
				brWrite.Write(Convert.ToByte(5));
				brWrite.Write(Convert.ToUInt32(2 + (brRead.BaseStream.Length)));
				brWrite.Write(Convert.ToUInt16(charid));

				byte[] bytes = brRead.ReadBytes((int)brRead.BaseStream.Length);
				brWrite.Write(bytes);
			}
			finally
			{
				if (strWrite != null) strWrite.Close();
				// Closing the reader also closes the image stream opened before the try.
				brRead.Close();
			}

			strRead = null;
			strRead = File.OpenRead(appTempFilePath);
			brRead = new BinaryReader(strRead,System.Text.Encoding.ASCII);
			bytbuffer = brRead.ReadBytes((int)brRead.BaseStream.Length);
			brRead.Close();
			File.Delete( appTempFilePath );

			swftag.Data = null;
			swftag.Data = bytbuffer;
			return true;
		}

		/// <summary>
		/// Rebuilds a tag from a sound file under WavesPath and keeps the first two bytes of the
		/// old Data, so Data must hold at least two bytes. A missing file is skipped silently.
		/// </summary>
		private bool UpdateSWFTagWithSound(SWFBaseTag swftag,string soundname,UInt32 charid)
		{
			if(!File.Exists(this.WavesPath + soundname))
				return true;
			
			byte[] bytbuffer;

			SWFDefineSoundTag scRead = new SWFDefineSoundTag(this.WavesPath + soundname);
			// The length field counts 9 bytes ahead of the sound data plus the data itself, e.g.
			// 1000 sound bytes give 1009.
			int LengthFor = 9 + scRead.sound.Length;
			bytbuffer = new byte[6 + LengthFor];

			Stream stream = File.Create( appTempFilePath );
			BinaryWriter bwrite = new BinaryWriter(stream,System.Text.Encoding.UTF8);

			bwrite.Write(swftag.Data[0]);
			bwrite.Write(swftag.Data[1]);

			bwrite.Write(Convert.ToUInt32(LengthFor));
			bwrite.Write(Convert.ToUInt16(charid));
			
			// The byte is built by shifting bits in: first the format value, then two rate bits
			// (5512→00, 11025→01, 22050→10, 44100→11, and any other rate adds none), then a bit
			// for a nonzero channel count and a bit for more than one channel. Format 1 at 22050
			// Hz with 2 channels gives 1→3→6→13→27. Convert.ToByte throws once the value passes
			// 255.
			byte bytFormat = Convert.ToByte(scRead.format) ;// soundFormat
			switch(scRead.sampleRate)
			{
				case 5512:
					bytFormat = Convert.ToByte(bytFormat << 1);
					bytFormat = Convert.ToByte(bytFormat << 1);
					break;
				case 11025:
					bytFormat = Convert.ToByte(bytFormat << 1);
					bytFormat = Convert.ToByte((bytFormat << 1) + 1);
					break;
				case 22050:
					bytFormat =  Convert.ToByte((bytFormat << 1) + 1);
					bytFormat = Convert.ToByte(bytFormat << 1);
					break;
				case 44100:
					bytFormat = Convert.ToByte((bytFormat << 1) + 1);
					bytFormat =  Convert.ToByte((bytFormat << 1) + 1);
					break;
			}

			if(scRead.numberOfChannels != 0)
				bytFormat = Convert.ToByte((bytFormat << 1) + 1);
			else
				bytFormat = Convert.ToByte(bytFormat << 1);

			if(scRead.numberOfChannels > 1)
				bytFormat = Convert.ToByte((bytFormat << 1) + 1);
			else
				bytFormat = Convert.ToByte(bytFormat << 1);

			bwrite.Write(bytFormat);

			if(scRead.samplesPerChannel != 0)
			   bwrite.Write(scRead.samplesPerChannel);
			if(scRead.sound != null)
			{
				// Only the upper 16 bits of the sound length are written here, e.g. 70000 bytes
				// gives 1; Convert.ToInt16 throws once that value exceeds 32767.
				bwrite.Write(Convert.ToInt16(scRead.sound.Length >> 16));
				bwrite.Write(scRead.sound);
			}

			bwrite.Close();

			Stream strRead = null;
			strRead = File.OpenRead( appTempFilePath );
			BinaryReader brRead = new BinaryReader(strRead,System.Text.Encoding.ASCII);
			bytbuffer = brRead.ReadBytes((int)brRead.BaseStream.Length);
			brRead.Close();
			File.Delete( appTempFilePath );

			swftag.Data = null;
			swftag.Data = bytbuffer;
			return true;
		}
	}

}
