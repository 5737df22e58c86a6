namespace SWFPublisher.SWFIO 
{
	using System;
	using System.IO;
	using System.Text;
	using SWFPublisher.SWFData;
	using SWFPublisher.SWFTags;

	/// <summary>
	/// Writes a movie back: the header with the file length of what is written, then the tag
	/// records as they are. The stream is left open.
	/// </summary>
	public class SWFWriter
	{
		Stream stream;

		public SWFWriter(Stream stream)
		{
			this.stream = stream;
		}

		public void Write(SWF swf)
		{
			SWFHeader header = swf.Header;
			uint fileSize = (uint)(8 + header.Rect.Length + 4);
			foreach (SWFBaseTag tag in swf.Tags)
				fileSize += (uint)tag.Data.Length;

			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(Encoding.ASCII.GetBytes(header.Signature));
			writer.Write(header.Version);
			writer.Write(fileSize);
			writer.Write(header.Rect);
			writer.Write(header.Fps);
			writer.Write(header.Frames);
			foreach (SWFBaseTag tag in swf.Tags)
				writer.Write(tag.Data);
			writer.Flush();
		}
	}
}
