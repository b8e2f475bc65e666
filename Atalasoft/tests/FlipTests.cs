/*
 * Checks that a vertical flip through FlipCommand and a horizontal flip through AtalaImage.Flip
 * each move the pixels of a 2x2 image of four colours to their mirrored places.
 */
using System.Drawing;
using Atalasoft.Imaging;
using Atalasoft.Imaging.ImageProcessing.Transforms;
using Atalasoft.Imaging.Memory;
using Xunit;

namespace Atalasoft.Tests {
	public class FlipTests {
		// A 2x2 image of four known colours, built the way Module1 builds one: pixel memory, then
		// the image over it.
		static AtalaImage Make() {
			// 16 bytes in 2 rows of stride 8, which is 2 pixels of 4 bytes each.
			PixelMemory memory = PixelMemoryFactory.Factory.Allocate(new PixelMemoryFactoryParameters(16, 2, 8, 0, true));
			AtalaImage image = new AtalaImage(memory, 2, 2, PixelFormat.Pixel32bppBgra);
			// The colours set here reach image only if this Bitmap shares its pixel memory, and
			// the assertions below depend on that.
			Bitmap bmp = image.ToBitmap();
			bmp.SetPixel(0, 0, Color.Red);
			bmp.SetPixel(1, 0, Color.Green);
			bmp.SetPixel(0, 1, Color.Blue);
			bmp.SetPixel(1, 1, Color.White);
			return image;
		}

		[Fact]
		public void FlipTurnsTopToBottomAndLeftToRight() {
			using(AtalaImage image = Make()) {
				// A vertical flip swaps the rows, so Blue moves from (0, 1) to (0, 0) and Red goes
				// down to (0, 1).
				new FlipCommand(FlipDirection.Vertical).Apply(image);
				Assert.Equal(Color.Blue.ToArgb(), image.ToBitmap().GetPixel(0, 0).ToArgb());
				Assert.Equal(Color.Red.ToArgb(), image.ToBitmap().GetPixel(0, 1).ToArgb());
			}
			using(AtalaImage image = Make()) {
				// A horizontal flip swaps the columns, so Green and White from column 1 end up in
				// column 0.
				image.Flip(FlipDirection.Horizontal);
				Assert.Equal(Color.Green.ToArgb(), image.ToBitmap().GetPixel(0, 0).ToArgb());
				Assert.Equal(Color.White.ToArgb(), image.ToBitmap().GetPixel(0, 1).ToArgb());
			}
		}
	}
}
