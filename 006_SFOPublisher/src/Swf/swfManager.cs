namespace GardaTia.Swf
{
	using System;
	using System.IO;
	using System.Text;
	using System.Xml;
	using GardaTia.Resources;
	using SWFPublisher.SWFData;
	using SWFPublisher.SWFIO;
	using SWFPublisher.SWFTags;
	using SWFPublisher.SWFUtility;

	/// <summary>
	/// Builds an activity's movie from its template and reads the activity back from a movie.
	/// The settings travel as "$$YB" + Base64(xml) + "YB$$" in the text of the template's
	/// DefineEditText tag, which holds the empty "$$YBYB$$" until the first write.
	/// </summary>
	public static class swfManager
	{
		static Encoding Latin1 = Encoding.GetEncoding(28591);

		public static string OutPutFile { get; set; }

		/// <summary>
		/// Writes OutPutFile: the template at swfPath with ResourceHandler.Images in place of its
		/// exported images and the text of the file at dataPath in place of its data.
		/// </summary>
		public static void WriteXml(string swfPath, string dataPath)
		{
			byte[] text = Encoding.ASCII.GetBytes(File.ReadAllText(dataPath));

			SWFManager manager = new SWFManager();
			manager.FlashPath = swfPath;
			manager.PublishPath = OutPutFile;
			manager.ImagesCollection = ResourceHandler.Images;
			manager.Publish();

			SWF movie;
			using (Stream input = File.OpenRead(OutPutFile))
				movie = new SWFReader(input, manager).ReadSWF();
			foreach (SWFBaseTag tag in movie.Tags)
			{
				if (tag.TagCode != (int)SWFTagCodeEnum.DefineEditText)
					continue;
				int start = Latin1.GetString(tag.Data).IndexOf("$$YB", StringComparison.Ordinal);
				if (start < 0)
					continue;
				int end = Latin1.GetString(tag.Data).IndexOf("YB$$", start, StringComparison.Ordinal) + 4;
				// The text is the last field of the tag, so only the tag length changes.
				MemoryStream record = new MemoryStream();
				BinaryWriter writer = new BinaryWriter(record);
				writer.Write((ushort)(tag.TagCode << 6 | 0x3F));
				writer.Write((uint)(start - tag.HeaderLength + text.Length + tag.Data.Length - end));
				writer.Write(tag.Data, tag.HeaderLength, start - tag.HeaderLength);
				writer.Write(text);
				writer.Write(tag.Data, end, tag.Data.Length - end);
				tag.Data = record.ToArray();
			}
			using (Stream output = File.Create(OutPutFile))
				new SWFWriter(output).Write(movie);
		}

		/// <summary>
		/// Returns the Activity node held in the movie, or null when the movie holds no data.
		/// </summary>
		public static XmlNode ReadXml(string swfPath)
		{
			string movie = Latin1.GetString(File.ReadAllBytes(swfPath));
			int start = movie.IndexOf("$$YB", StringComparison.Ordinal);
			if (start < 0)
				return null;
			start += 4;
			int end = movie.IndexOf("YB$$", start, StringComparison.Ordinal);
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(Encoding.UTF8.GetString(Convert.FromBase64String(movie.Substring(start, end - start))));
			return doc.DocumentElement;
		}

		/// <summary>
		/// Finds the movie inside Transition.bin (the shape data copied from the slide) and writes
		/// it to Extracted.swf next to it. Returns its path; the file is empty when the data holds
		/// no movie (a linked one), which the packager's size test tells apart.
		/// </summary>
		public static string ExtractFlash()
		{
			byte[] blob = File.ReadAllBytes(ResourceHandler.AppDataPath + "\\Transition.bin");
			string text = Latin1.GetString(blob);
			byte[] movie = new byte[0];
			for (int at = text.IndexOf("FWS", StringComparison.Ordinal); at >= 0 && at + 8 <= blob.Length; at = text.IndexOf("FWS", at + 1, StringComparison.Ordinal))
			{
				// A movie starts with "FWS", its version and its length; the smallest is 15 bytes.
				long length = BitConverter.ToUInt32(blob, at + 4);
				if (length < 15 || at + length > blob.Length)
					continue;
				movie = new byte[length];
				Array.Copy(blob, at, movie, 0, length);
				break;
			}
			string path = ResourceHandler.AppDataPath + "\\Extracted.swf";
			File.WriteAllBytes(path, movie);
			return path;
		}
	}
}
