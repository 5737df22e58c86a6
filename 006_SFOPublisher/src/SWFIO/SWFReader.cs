namespace SWFPublisher.SWFIO 
{
	using System;
	using System.IO;
	using System.Text;
	using System.Collections;
	using SWFPublisher.SWFData;
	using SWFPublisher.SWFTags;
	using SWFPublisher.SWFUtility;

	/// <summary>
	/// Reads an uncompressed ("FWS") movie: the header, then the tag records up to the End tag.
	/// While it parses it fills the manager's lists: ExportCharacterIDs with (name, id) from
	/// ExportAssets, SWFTagsCollection with (id, tag) for the image tags and
	/// SWFSoundsTagsCollection with (id, tag) for DefineSound.
	/// </summary>
	public class SWFReader
	{
		Stream stream;
		SWFManager manager;

		public SWFReader(Stream stream, SWFManager manager)
		{
			this.stream = stream;
			this.manager = manager;
		}

		public SWF ReadSWF()
		{
			MemoryStream memory = new MemoryStream();
			stream.CopyTo(memory);
			byte[] bytes = memory.ToArray();
			if (bytes.Length < 8 || Encoding.ASCII.GetString(bytes, 0, 3) != "FWS")
				throw new InvalidDataException("Not an uncompressed Flash movie.");

			SWFIMCoder coder = new SWFIMCoder(SWFIMCoder.LITTLE_ENDIAN, bytes);
			coder.setPointer(3 << 3);
			byte version = (byte)coder.readWord(1, false);
			uint fileSize = (uint)coder.readWord(4, false);

			// The frame RECT: 5 bits give the size of each of its four fields, then byte alignment.
			int rectStart = coder.getPointer();
			int nbits = coder.readBits(5, false);
			coder.setPointer((rectStart + 5 + 4 * nbits + 7) & ~7);
			byte[] rect = new byte[(coder.getPointer() - rectStart) >> 3];
			coder.setPointer(rectStart);
			coder.readBytes(rect);
			ushort fps = (ushort)coder.readWord(2, false);
			ushort frames = (ushort)coder.readWord(2, false);

			SWF swf = new SWF(new SWFHeader(Encoding.ASCII.GetChars(bytes, 0, 3), version, fileSize, rect, fps, frames));
			while (!coder.eof())
			{
				int start = coder.getPointer() >> 3;
				int codeAndLength = coder.readWord(2, false);
				int code = codeAndLength >> 6;
				long length = codeAndLength & 0x3F;
				if (length == 0x3F)
					length = (uint)coder.readWord(4, false);
				int body = coder.getPointer() >> 3;
				if (body + length > bytes.Length)
					throw new InvalidDataException("A tag runs past the end of the movie.");

				byte[] data = new byte[body - start + length];
				coder.setPointer(start << 3);
				coder.readBytes(data);
				SWFBaseTag tag = new SWFBaseTag(data);
				swf.Tags.Add(tag);

				coder.setPointer(body << 3);
				switch ((SWFTagCodeEnum)code)
				{
					case SWFTagCodeEnum.ExportAssets:
						int count = coder.readWord(2, false);
						for (int i = 0; i < count; i++)
						{
							int id = coder.readWord(2, false);
							int name = coder.getPointer() >> 3;
							int nameEnd = Array.IndexOf(bytes, (byte)0, name);
							manager.ExportCharacterIDs.Add(new DictionaryEntry(Encoding.UTF8.GetString(bytes, name, nameEnd - name), id));
							coder.setPointer((nameEnd + 1) << 3);
						}
						break;
					case SWFTagCodeEnum.DefineBits:
					case SWFTagCodeEnum.DefineBitsJPEG2:
					case SWFTagCodeEnum.DefineBitsJPEG3:
						manager.SWFTagsCollection.Add(new DictionaryEntry(coder.readWord(2, false), tag));
						break;
					case SWFTagCodeEnum.DefineSound:
						manager.SWFSoundsTagsCollection.Add(new DictionaryEntry(coder.readWord(2, false), tag));
						break;
				}
				coder.setPointer((int)(body + length) << 3);
				if (code == 0)
					break;
			}
			return swf;
		}
	}
}
