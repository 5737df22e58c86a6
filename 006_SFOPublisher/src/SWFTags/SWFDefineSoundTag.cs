namespace SWFPublisher.SWFTags 
{
	using System;
	using System.IO;

	/// <summary>
	/// The sound of a DefineSound tag, read from a PCM wave file with the plain 44-byte header.
	/// </summary>
	public class SWFDefineSoundTag
	{
		public int format = 3;
		public int sampleRate;
		public int numberOfChannels;
		public uint samplesPerChannel;
		public byte[] sound;

		public SWFDefineSoundTag(string path)
		{
			byte[] wave = File.ReadAllBytes(path);
			numberOfChannels = BitConverter.ToInt16(wave, 22);
			sampleRate = BitConverter.ToInt32(wave, 24);
			int blockAlign = BitConverter.ToInt16(wave, 32);
			sound = new byte[wave.Length - 44];
			Array.Copy(wave, 44, sound, 0, sound.Length);
			samplesPerChannel = (uint)(sound.Length / blockAlign);
		}
	}
}
