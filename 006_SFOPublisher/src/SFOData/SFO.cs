namespace SFOPublisher.SFOData 
{
	using System;
	using System.Collections;

	/// <summary>
	/// A movie as read: its header and every tag record in file order, the End tag included.
	/// </summary>
	public class SFO
	{
		public SFOHeader Header;
		public ArrayList Tags = new ArrayList();

		public SFO(SFOHeader header)
		{
			this.Header = header;
		}
	}
}
