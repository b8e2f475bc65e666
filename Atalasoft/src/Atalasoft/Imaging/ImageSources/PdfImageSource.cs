/*
 * Serves the pages of a PDF stream one at a time as images for the RandomAccessImageSource base.
 * The constructor reads the page count once through a PdfDecoder. Each LowLevelAcquire opens a new
 * Document over the same stream, then either takes the page's single embedded image and undoes
 * axis flips found in its transform, or renders the page through the decoder. The next, skip and
 * reset overrides share the curPage cursor, which is checked against the stored total.
 */
using System;
using System.IO;
using Atalasoft.Imaging.Codec.Pdf;
using Atalasoft.Imaging.Codec;

namespace Atalasoft.Imaging.ImageSources {
	public class PdfImageSource : RandomAccessImageSource {
		/// <summary>
		/// Zero-based index of the page the next sequential acquire returns;
		/// LowLevelAcquireNextImage post-increments it.
		/// </summary>
		int curPage;
		int total;
		PdfDecoder pdfDecoder;
		Stream pdfStream;

		/// <summary>
		/// Bit flags set by GetImageTransform and tested by FlipImage; a value of 3 flips both
		/// axes.
		/// </summary>
		const int FLIP_X_AXIS = 0x1;
		const int FLIP_Y_AXIS = 0x2;
		string password;
		public PdfImageSource(Stream stm) {
			curPage = 0;
			if(stm == null)
				throw new ArgumentNullException("stm");
			pdfDecoder = new PdfDecoder();
			pdfStream = stm;
			total = pdfDecoder.GetFrameCount(pdfStream);
		}

		/// <summary>
		/// curPage keeps its default of 0, and a null password leaves the decoder's own Password
		/// setting unchanged.
		/// </summary>
		public PdfImageSource(Stream stm, string password) {
			if(stm == null)
				throw new ArgumentNullException("stm");
			this.password = password;
			pdfDecoder = new PdfDecoder();
			if(this.password != null)
				pdfDecoder.Password = password;
			pdfStream = stm;
			total = pdfDecoder.GetFrameCount(pdfStream);
		}

		public int Resolution {
			get { return pdfDecoder.Resolution; }
			set { pdfDecoder.Resolution = value; }
		}

		protected override ImageSourceNode LowLevelAcquire(int index) {
			ExtractedImageInfo[] extractedImages = null;
			AtalaImage bmp = null;

			AtalaImage flipped = null;

			Page page = null;

			ImageSourceNode frame;

			AtalaImage srcImg = null;

			Document pDoc = null;
			try {
				if(this.password != null)
					pDoc = new Document(pdfStream, this.password);
				else
					pDoc = new Document(pdfStream);
				page = pDoc.Pages[index];
				if(page.SingleImageOnly) {
					extractedImages = page.ExtractImages();
					bmp = extractedImages[0].Image;
					// if this is single page but image has transform info, then we need to address that.
					flipped = SetTransform(extractedImages[0], bmp);
					// FlipImage changes bmp in place and returns that same instance, so flipped
					// equals bmp here and the dispose is skipped.
					if(flipped != bmp) {
						bmp.Dispose();
					}
					frame = new ImageSourceNode(flipped, new FileReloader(flipped));
				} else {
					srcImg = pdfDecoder.Read(pdfStream, index, null);
					frame = new ImageSourceNode(srcImg, new FileReloader(srcImg));
				}
			} finally {
				// pDoc is disposed even when extraction or decoding throws.
				if(pDoc != null)
					pDoc.Dispose();
			}


			return frame;
		}

		protected override ImageSourceNode LowLevelAcquireNextImage() {
			return LowLevelAcquire(curPage++);
		}

		protected override void LowLevelDispose() { }

		protected override bool LowLevelFlushOnReset() {
			return true;
		}

		protected override bool LowLevelHasMoreImages() {
			return (curPage < total);
		}

		protected override void LowLevelReset() {
			curPage = 0;
		}

		protected override void LowLevelSkipNextImage() {
			curPage++;
		}

		protected override int LowLevelTotalImages() {
			return total;
		}

		/// <summary>
		/// Compares two floats within an absolute tolerance; for example, 0.5 and 0.5005 match at
		/// 0.001.
		/// </summary>
		static bool Equals(float x, float y, float tolerance) {
			return (Math.Abs(x - y) <= tolerance);
		}
		static int GetImageTransform(ExtractedImageInfo imgInfo) {
			float[] transform = imgInfo.Transformation.Elements;
			int result = 0;
			// Example: elements {-1, 0, 0, 1} pass the rotation test because b is 0, and a < 0
			// then adds FLIP_Y_AXIS for a result of 2. Elements {0, 1, -1, 0} have b = -c, so the
			// result is 0.
			float b = transform[1], c = transform[2];
			// a non-zero b equal to -c is a rotation, not an axis flip
			if (b != 0 && Equals(b, -c, 0.001f))
				return result;
			result += (transform[0] < 0) ? FLIP_Y_AXIS : 0;
			result += (transform[3] < 0) ? FLIP_X_AXIS : 0;
			return result;
		}

		/// <summary>
		/// Flips srcImage in place and returns the same instance; FLIP_X_AXIS maps to a vertical
		/// flip and FLIP_Y_AXIS to a horizontal one.
		/// </summary>
		static AtalaImage FlipImage(AtalaImage srcImage, int flipMode) {
			if((flipMode & FLIP_X_AXIS) != 0)
				srcImage.Flip(FlipDirection.Vertical);
			if((flipMode & FLIP_Y_AXIS) != 0)
				srcImage.Flip(FlipDirection.Horizontal);
			return srcImage;
		}

		internal static AtalaImage SetTransform(ExtractedImageInfo infoObj, AtalaImage srcImage) {
			int transformMode = GetImageTransform(infoObj);
			if(transformMode != 0)
				return FlipImage(srcImage, transformMode);
			return srcImage;
		}
	}
}
