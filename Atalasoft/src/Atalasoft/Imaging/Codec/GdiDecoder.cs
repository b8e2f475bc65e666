using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Atalasoft.Imaging.Codec {
	/// <summary>
	/// Reads an image file format that System.Drawing knows, told apart by the bytes it starts with.
	/// Every page of a multi-page file (TIFF) is a frame.
	/// </summary>
	internal class GdiDecoder : ImageDecoder {
		byte[][] signatures;

		public GdiDecoder(params byte[][] signatures) {
			this.signatures = signatures;
		}

		/// <summary>
		/// True when the stream starts with one of the signatures; the stream is left at its start.
		/// </summary>
		public override bool IsValidFormat(Stream stream) {
			byte[] head = new byte[8];
			stream.Seek(0, SeekOrigin.Begin);
			int count = stream.Read(head, 0, head.Length);
			stream.Seek(0, SeekOrigin.Begin);
			foreach(byte[] signature in signatures) {
				int i = 0;
				while(i < signature.Length && i < count && head[i] == signature[i])
					i++;
				if(i == signature.Length)
					return true;
			}
			return false;
		}

		public override int GetFrameCount(Stream stream) {
			stream.Seek(0, SeekOrigin.Begin);
			using(Image image = Image.FromStream(stream))
				return PageCount(image);
		}

		/// <summary>
		/// Copies the frame into a bitmap of its own, so the image outlives the stream. A file that
		/// tells no resolution (0 under Mono without a display) is taken as 96 dpi.
		/// </summary>
		public override AtalaImage Read(Stream stream, int frameIndex, ProgressEventHandler progress) {
			stream.Seek(0, SeekOrigin.Begin);
			using(Image image = Image.FromStream(stream)) {
				if(PageCount(image) > 1)
					image.SelectActiveFrame(FrameDimension.Page, frameIndex);
				Bitmap bitmap = new Bitmap(image);
				bitmap.SetResolution(image.HorizontalResolution > 0 ? image.HorizontalResolution : 96, image.VerticalResolution > 0 ? image.VerticalResolution : 96);
				return new AtalaImage(bitmap);
			}
		}

		static int PageCount(Image image) {
			foreach(System.Guid dimension in image.FrameDimensionsList)
				if(dimension == FrameDimension.Page.Guid)
					return image.GetFrameCount(FrameDimension.Page);
			return 1;
		}
	}
}
