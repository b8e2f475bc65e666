/*
 * Checks how PDF files are read into images through PdfDecoder and PdfImageSource, using sample
 * files described below. The decoder tests cover format detection, page count, the password and
 * output size at a set resolution; the image-source test covers a page that holds only one image.
 * Each test opens its file through Open and disposes both the stream and the reader.
 */
using System;
using System.Drawing;
using System.IO;
using System.Text;
using Atalasoft.Imaging;
using Atalasoft.Imaging.Codec.Pdf;
using Atalasoft.Imaging.ImageSources;
using Xunit;

namespace Atalasoft.Tests {
	public class PdfPageTests {
		// pages-two.pdf: page 1 (612x792 points) holds only a 2x2 image (red, green / blue, white)
		// placed with d = -792, page 2 (792x612) holds text. pages-encrypted.pdf is it under qpdf's
		// AES-256 with user password "user".
		static FileStream Open(string name) {
			// The path is built from the application base directory, so the samples must be copied
			// into a data folder beside the test assembly.
			return File.OpenRead(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name));
		}

		[Fact]
		public void DecoderCountsPagesAndRendersThemAtResolutionOnWhite() {
			using(FileStream stream = Open("pages-two.pdf"))
			using(PdfDecoder decoder = new PdfDecoder()) {
				Assert.True(decoder.IsValidFormat(stream));
				Assert.Equal(2, decoder.GetFrameCount(stream));
				foreach(int dpi in new[] { 96, 200 }) {
					// Resolution is set before each Read, and one stream is read again for both
					// pages.
					decoder.Resolution = dpi;
					using(AtalaImage portrait = decoder.Read(stream, 0, null))
					using(AtalaImage landscape = decoder.Read(stream, 1, null)) {
						// Size is points times dpi over 72, in integer division: at 200 dpi,
						// 612x792 becomes 1700x2200.
						Assert.Equal(new Size(612 * dpi / 72, 792 * dpi / 72), portrait.Size);
						Assert.Equal(new Size(792 * dpi / 72, 612 * dpi / 72), landscape.Size);
						Assert.Equal(dpi, landscape.Resolution.X);
						// A corner of the text page that has no text must come out white, so
						// rendering fills the background.
						Assert.Equal(Color.White.ToArgb(), landscape.ToBitmap().GetPixel(0, 0).ToArgb());
					}
				}
			}
		}

		[Fact]
		public void DecoderNeedsThePasswordAndAPdf() {
			using(FileStream stream = Open("pages-encrypted.pdf"))
			using(PdfDecoder decoder = new PdfDecoder()) {
				Assert.Throws<UnauthorizedAccessException>(() => decoder.GetFrameCount(stream));
				decoder.Password = "user";
				Assert.Equal(2, decoder.GetFrameCount(stream));
				// No Resolution is set here, and 1056x816 is 792x612 at 96 dpi.
				using(AtalaImage page = decoder.Read(stream, 1, null))
					Assert.Equal(new Size(1056, 816), page.Size);
			}
			using(MemoryStream text = new MemoryStream(Encoding.ASCII.GetBytes("not a PDF"))) {
				Assert.False(new PdfDecoder().IsValidFormat(text));
				// Text that is not a PDF fails the format check, and counting its pages throws
				// instead of returning zero.
				Assert.Throws<InvalidDataException>(() => new PdfDecoder().GetFrameCount(text));
			}
		}

		[Fact]
		public void ImageSourceGivesTheSingleImageFlippedThenTheRenderedPage() {
			using(FileStream stream = Open("pages-two.pdf"))
			using(PdfImageSource source = new PdfImageSource(stream)) {
				Assert.Equal(2, source.TotalImages);
				using(AtalaImage image = source.AcquireNext()) {
					Bitmap bmp = image.ToBitmap();
					Assert.Equal(new Size(2, 2), image.Size);
					// The image's d = -792 places it upside down, so its rows come back swapped:
					// blue and white on top, red and green below. Lime is the pure green that
					// Color.Green is not.
					Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(0, 0).ToArgb());
					Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(1, 0).ToArgb());
					Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(0, 1).ToArgb());
					Assert.Equal(Color.Lime.ToArgb(), bmp.GetPixel(1, 1).ToArgb());
				}
				// The second page is not a single image, so it is rendered at 96 dpi.
				using(AtalaImage page = source.AcquireNext())
					Assert.Equal(new Size(1056, 816), page.Size);
				Assert.False(source.HasMoreImages());
			}
		}
	}
}
