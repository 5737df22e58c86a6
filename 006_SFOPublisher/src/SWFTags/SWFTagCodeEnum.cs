/*
 * Gives names to the numeric SWF tag codes for eight tag kinds, from bitmaps and sounds to
 * exported assets.
 */
namespace SWFPublisher.SWFTags 
{
	public enum SWFTagCodeEnum
	{
		DefineBits = 6,
		JpegTable = 8,
		DoAction = 12,
		DefineSound = 14,
		DefineBitsJPEG2 = 21,
		DefineBitsJPEG3 = 35,
		DefineEditText = 37,
		ExportAssets = 56,
	};
}
