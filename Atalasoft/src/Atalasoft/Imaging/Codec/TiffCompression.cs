namespace Atalasoft.Imaging.Codec {
	/// <summary>
	/// How TiffEncoder compresses the pixels. Default is LZW, lossless for every pixel format.
	/// </summary>
	public enum TiffCompression {
		Default,
		NoCompression,
		Lzw
	}
}
