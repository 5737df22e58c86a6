/*
 * Plain holder for SWF header values (signature, version, file size, raw rectangle bytes, frame
 * rate and frame count), all filled by its constructor.
 */
namespace SWFPublisher.SWFData 
{
	using System;
	using SWFPublisher.SWFUtility;

	public class SWFHeader
	{
		public char[] Signature;
		public byte Version;
		public uint FileSize;
		public byte[] Rect;
		public ushort Fps;
		public ushort Frames;

		public SWFHeader(char[] sig, byte v, uint fs, byte[] ms, ushort fps, ushort fr)
		{
			this.Signature = sig;
			this.Version = v;
			this.FileSize = fs;
			this.Rect = ms;
			this.Fps = fps;
			this.Frames = fr;
		}

	}
}
