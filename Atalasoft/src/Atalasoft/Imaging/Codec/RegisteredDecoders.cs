using System.Collections.ObjectModel;
using System.IO;

namespace Atalasoft.Imaging.Codec {
	/// <summary>
	/// The decoders that image files are opened with: TIFF, JPEG, PNG, BMP and GIF from the start,
	/// and any decoder added later (such as the PDF decoder).
	/// </summary>
	public static class RegisteredDecoders {
		static readonly Collection<ImageDecoder> decoders = new Collection<ImageDecoder> {
			new GdiDecoder(new byte[] { 0x49, 0x49, 0x2A, 0x00 }, new byte[] { 0x4D, 0x4D, 0x00, 0x2A }),
			new GdiDecoder(new byte[] { 0xFF, 0xD8, 0xFF }),
			new GdiDecoder(new byte[] { 0x89, 0x50, 0x4E, 0x47 }),
			new GdiDecoder(new byte[] { 0x42, 0x4D }),
			new GdiDecoder(new byte[] { 0x47, 0x49, 0x46, 0x38 })
		};

		public static Collection<ImageDecoder> Decoders {
			get { return decoders; }
		}

		/// <summary>
		/// The first registered decoder that takes the stream, or null when none does.
		/// </summary>
		internal static ImageDecoder GetDecoder(Stream stream) {
			foreach(ImageDecoder decoder in decoders)
				if(decoder.IsValidFormat(stream))
					return decoder;
			return null;
		}
	}
}
