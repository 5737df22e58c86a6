namespace SWFPublisher.SWFTags 
{
	using System;

	/// <summary>
	/// One tag record. Data is the whole record: the code and length header, then the body.
	/// </summary>
	public class SWFBaseTag
	{
		public byte[] Data;

		public SWFBaseTag(byte[] data)
		{
			this.Data = data;
		}

		public int TagCode
		{
			get { return (Data[0] | Data[1] << 8) >> 6; }
		}

		/// <summary>
		/// 2 for the short form, 6 when the length field is 0x3F and a 32-bit length follows.
		/// </summary>
		public int HeaderLength
		{
			get { return (Data[0] & 0x3F) == 0x3F ? 6 : 2; }
		}
	}
}
