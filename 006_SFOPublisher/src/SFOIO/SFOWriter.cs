namespace SFOPublisher.SFOIO 
{
	using System;
	using System.IO;
	using System.Text;
	using SFOPublisher.SFOData;
	using SFOPublisher.SFOTags;

	/// <summary>
	/// Writes a movie back: the header with the file length of what is written, then the tag
	/// records as they are. The stream is left open.
	/// </summary>
	public class SFOWriter
	{
		Stream stream;

		public SFOWriter(Stream stream)
		{
			this.stream = stream;
		}

		public void Write(SFO sfo)
		{
			SFOHeader header = sfo.Header;
			uint fileSize = (uint)(8 + header.Rect.Length + 4);
			foreach (SFOBaseTag tag in sfo.Tags)
				fileSize += (uint)tag.Data.Length;

			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(Encoding.ASCII.GetBytes(header.Signature));
			writer.Write(header.Version);
			writer.Write(fileSize);
			writer.Write(header.Rect);
			writer.Write(header.Fps);
			writer.Write(header.Frames);
			foreach (SFOBaseTag tag in sfo.Tags)
				writer.Write(tag.Data);
			writer.Flush();
		}
	}
}
