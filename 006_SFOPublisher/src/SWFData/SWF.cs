namespace SWFPublisher.SWFData 
{
	using System;
	using System.Collections;

	/// <summary>
	/// A movie as read: its header and every tag record in file order, the End tag included.
	/// </summary>
	public class SWF
	{
		public SWFHeader Header;
		public ArrayList Tags = new ArrayList();

		public SWF(SWFHeader header)
		{
			this.Header = header;
		}
	}
}
