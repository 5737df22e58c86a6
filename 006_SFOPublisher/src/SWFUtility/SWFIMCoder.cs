namespace SWFPublisher.SWFUtility
{
	using System;

	/// <summary>
	/// This class provides the functionality to read bytes, bits etc
	/// </summary>
	public class SWFIMCoder
	{
		public const int LITTLE_ENDIAN = 0;
		public const int BIG_ENDIAN = 1;
		int byteOrder=LITTLE_ENDIAN;

		byte[] data=null;
		int ptr = 0;
		int end = 0;
		/// <summary>
		/// Context slots are keys 0 to 20. Any other key throws IndexOutOfRangeException.
		/// </summary>
		int[] context = new int[21];

		void clearContext()
		{
			for (int i=0; i<context.Length; i++) context[i]=0;
		}

		#region Constructors
		/// <summary>
		/// Minimalist constructor
		/// </summary>
		/// <param name="bytes">Byte array to Parse</param>
		public SWFIMCoder(int order, byte [] bytes) 
		{
			clearContext();
			byteOrder=order;
			data = bytes;
			ptr=0;
			// A 10-byte array gives end = 80 bits.
			end = data.Length << 3;
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Gets the Current Position Pointe of the cursor
		/// </summary>
		/// <returns></returns>
		public int getPointer()
		{
			return ptr;
		}

		/// <summary>
		/// Sets the Position of the Parse cursore to the specifiede position
		/// </summary>
		/// <param name="location">Absolute position of the cursor to be set</param>
		/// <returns></returns>
		public void setPointer(int location)
		{
			// This is not clamped, unlike adjustPointer, so any bit position is accepted.
			ptr = location;
		}

		/// <summary>
		/// Adjusts the Current position of the cursor by the specified number of offset
		/// </summary>
		/// <param name="offset">Number of bytes to be auguemnted</param>
		/// <returns></returns>
		public void adjustPointer(int offset)
		{
			ptr += offset;
			if (ptr < 0) ptr = 0;
			else if (ptr >= end) ptr = end;
		}

		/// <summary>
		/// Returns True if Cursor has reached the end of the stream.
		/// </summary>
		public bool eof()
		{
			return ptr >= end;
		}

		/// <summary>
		/// Returns the Integer of the specified size starting at the current position of the cursor
		/// </summary>
		/// <param name="numberOfBits">Total nuber of bits to be paresed</param>
		/// <param name="signed">Specifiec if the result is to be signed</param>
		/// <returns>Returns the converted integer</returns>
		public int readBits(int numberOfBits, bool signed)
		{
			uint val = 0;
			if (numberOfBits == 0) return 0;

			int byteptr = ptr >> 3;
			// Near the end of the data, fewer than 4 bytes are loaded and the missing low bytes
			// stay zero.
			int min = (data.Length - byteptr > 4) ? 0 : (4 - (data.Length - byteptr))*8;
			for (int leftshift=32; leftshift>min; leftshift -= 8, byteptr++)
				val |= (Convert.ToUInt32(data[byteptr]) & (uint)0xff) << (leftshift-8);
			val <<= ptr % 8;
			int result;
			if (signed)
				result = ((int)val) >> (32-numberOfBits); // arithmetic shift
			else
				result = Convert.ToInt32(val >> (32-numberOfBits));
			ptr += numberOfBits;
			if (ptr > data.Length << 3) ptr = data.Length<<3;
			return result;
		}

		/// <summary>
		/// Returns the Integer of the specified size starting at the current position of the cursor
		/// </summary>
		/// <param name="numberOfBytes">Total nuber of bytes to be paresed</param>
		/// <param name="signed">Specifiec if the result is to be signed</param>
		/// <returns>Returns the converted integer</returns>
		public int readWord(int numberOfBytes, bool signed)
		{
			int val = 0;

			int byteptr = ptr >> 3;
			if (byteptr + numberOfBytes > data.Length) numberOfBytes = data.Length - byteptr;
			int end = numberOfBytes << 3;
			if (byteOrder==LITTLE_ENDIAN)
			{
				for (int leftshift=0; leftshift<end; leftshift += 8, ptr += 8,byteptr++)
					val += (data[byteptr]&0xff) << leftshift;
			}
			else
			{
				for (int leftshift=0; leftshift<end; leftshift += 8, ptr += 8,byteptr++)
				{
					val <<= 8;
					val += data[byteptr]&0xff;
				}
			}
			if (signed)
			{
				// This sign-extends from the bytes actually read. For example, 0xFF 0xFF signed
				// gives -1.
				val <<= 32-end;
				val>>= 32-end; // arithmetic shift
			}
			return val;
		}

		/// <summary>
		/// Returns an array of bytes that start at the current position of the cursor
		/// </summary>
		/// <param name="bytes">Characters buffer</param>
		/// <returns>Number of bytes Read</returns>
		public int readBytes(byte[] bytes)
		{
			int r = 0;
			if (bytes == null || bytes.Length == 0) return r;
			uint byteptr = Convert.ToUInt32(ptr) >> 3;
			int copycount = bytes.Length;
			if (byteptr+copycount > data.Length) copycount = data.Length-Convert.ToInt32(byteptr);
			for (int i=0; i<copycount; i++, ptr += 8, byteptr++,r++)
				bytes[i]=data[byteptr];
			return r;
		}

		/// <summary>
		/// This function is used to preview bits, this means that even after the call, the
		/// cursoor remains in the same position as of now.
		/// Returns the Integer of the specified size starting at the current position of the cursor
		/// </summary>
		/// <param name="numberOfBits">Total nuber of bits to be paresed</param>
		/// <param name="signed">Specifiec if the result is to be signed</param>
		/// <returns>Returns the converted integer</returns>
		public int scanBits(int numberOfBits, bool signed)
		{
			int ptrSave = ptr;
			int r = readBits(numberOfBits, signed);
			ptr = ptrSave;
			return r;
		}

		/// <summary>
		/// This function is used to preview a word; the cursor remains in the same position.
		/// </summary>
		/// <param name="numberOfBytes">Total nuber of bytes to be paresed</param>
		/// <param name="signed">Specifiec if the result is to be signed</param>
		/// <returns>Returns the converted integer</returns>
		public int scanWord(int numberOfBytes, bool signed)
		{
			int ptrSave = ptr;
			int r = readWord(numberOfBytes, signed);
			ptr = ptrSave;
			return r;
		}

		/// <summary>
		/// This function is used to search for the bits in the stream after the current position
		/// if the required combination i.e. <paramref>value</paramref>is found
		/// Current Position of the Cursor is remembered at the initial state
		///e.g. if c# is searched for bits, c#=[35 23], after parsing 23 in the stream i.e after 16 bits the c# is found, the the cursor is positioned just 
		///after finding 8 bits i.e 16-8 after 23 in the stream
		/// </summary>
		/// <param name="value">desired value to be found in the streamary</param>
		/// <param name="numberOfBits">number of Bits of value i.e. desired value sequence for the bits</param>
		/// <returns></returns>
		public bool findBits(int value,int numberOfBits,int step)
		{
			bool success = false;
			int save=ptr;
			for (;ptr<end;ptr+=step)
			{
				if (scanBits(numberOfBits,false)==value)
				{
					success=true;
					break;
				}
			}
			if (!success) ptr=save;
			return success;
		}

		/// <summary>
		/// This function is used to search for the word in the stream after the current position
		/// if the required combination i.e. <paramref>value</paramref>is found
		///e.g. if c# is searched for bits, c#=[35 23], after parsing 23 in the stream i.e after 16 bits the c# is found, the the cursor is positioned just 
		///after finding the word i.e 16 after 23 in the stream
		/// </summary>
		/// <param name="value">desired value to be found in the stream array</param>
		/// <param name="numberOfBytes">number of bytes of value i.e. desired value sequence for the bytes</param>
		/// <returns>if found, true; else false</returns>
		public bool findWord(int value,int numberOfBytes, int step)
		{
			bool success = false;
			int save=ptr;
			for (;ptr<end;ptr+=step)
			{
				if (scanWord(numberOfBytes,false)==value)
				{
					success=true;
					break;
				}
			}
			if (!success) ptr=save;
			return success;
		}

		/// <summary>
		/// This function stores the decoding parameters as a key value pair for the future use
		/// </summary>
		/// <param name="key"></param>
		/// <param name="value"></param>
		public void setContext(int key, int value)
		{
			context[key] = value;
		}

		/// <summary>
		/// This Function returns the normal context for specified key
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public int getContext(int key)
		{
			return context[key];
		}
		#endregion
	}
}
