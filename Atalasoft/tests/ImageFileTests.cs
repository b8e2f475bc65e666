/*
 * Round-trips image files through WorkspaceViewer, checks that appended TIFF pages keep their
 * size, colour and resolution in order, and prints two images to a PostScript file. A table test
 * also checks where ImagePrintDocument.Place puts an image in each PrintScaleMode. Every file goes
 * in one shared temporary folder, and each run overwrites the files of the last one.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using Atalasoft.Imaging;
using Atalasoft.Imaging.Codec;
using Atalasoft.Imaging.WinControls;
using Xunit;

namespace Atalasoft.Tests {
	public class ImageFileTests {
		static string Temp(string name) {
			// CreateDirectory does nothing when the folder already exists, so repeated calls are
			// harmless.
			string dir = Path.Combine(Path.GetTempPath(), "image-tests");
			Directory.CreateDirectory(dir);
			return Path.Combine(dir, name);
		}

		static AtalaImage Make(int width, int height, Color color) {
			Bitmap bitmap = new Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
			using(Graphics g = Graphics.FromImage(bitmap))
				g.Clear(color);
			AtalaImage image = new AtalaImage(bitmap);
			// A resolution of 100 dpi is set so that the TIFF test can check it survives a save
			// and a reopen.
			image.Resolution = new Dpi(100, 100, ResolutionUnit.DotsPerInch);
			return image;
		}

		[Fact]
		public void ViewerOpensEachFormatAndRefusesOthers() {
			// The extension comes from ImageFormat's name, for example image-one.Png, and only the
			// first frame's 7 x 5 size is checked.
			foreach(ImageFormat format in new[] { ImageFormat.Jpeg, ImageFormat.Png, ImageFormat.Bmp, ImageFormat.Gif }) {
				string path = Temp("image-one." + format);
				Make(7, 5, Color.Red).ToBitmap().Save(path, format);
				using(WorkspaceViewer viewer = new WorkspaceViewer()) {
					viewer.Open(path);
					Assert.Equal(new Size(7, 5), viewer.Images[0].Size);
				}
			}
			File.WriteAllText(Temp("image-not.txt"), "plain text");
			// Plain text matches no registered decoder, so Open throws before it reads any frame.
			Assert.Throws<InvalidDataException>(() => new WorkspaceViewer().Open(Temp("image-not.txt")));
		}

		[Fact]
		public void SaveThenAppendTwoGivesThreePagesTheViewerOpens() {
			string path = Temp("image-appended.tif");
			Color[] colors = { Color.Red, Color.Green, Color.Blue };
			// As ConvertToTiff writes: a write-only stream, rewound before every save.
			using(AtalaFileStream stream = new AtalaFileStream(path, FileMode.Create, FileAccess.Write)) {
				TiffEncoder encoder = new TiffEncoder(TiffCompression.Default);
				for(int i = 0; i < 3; i++) {
					// The first save creates the file and each later one appends a page.
					encoder.Append = i > 0;
					stream.Seek(0, SeekOrigin.Begin);
					encoder.Save(stream, Make(10 + i, 20 + i, colors[i]), null);
				}
			}
			using(WorkspaceViewer viewer = new WorkspaceViewer()) {
				viewer.Open(path);
				Assert.Equal(3, viewer.Images.Count);
				for(int i = 0; i < 3; i++) {
					// Sizes of 10 x 20, 11 x 21 and 12 x 22, together with the colours, show that
					// the pages come back in the order they were written.
					Assert.Equal(new Size(10 + i, 20 + i), viewer.Images[i].Size);
					Assert.Equal(colors[i].ToArgb(), viewer.Images[i].ToBitmap().GetPixel(1, 1).ToArgb());
					// The resolution is compared to one decimal place.
					Assert.Equal(100, viewer.Images[i].Resolution.X, 1);
				}
			}
		}

		[Fact]
		public void TwoImagesPrintOnTwoPages() {
			string path = Temp("image-printed.ps");
			// The old output is removed, so the count below sees only this run's pages.
			File.Delete(path);
			ImageCollection images = new ImageCollection { Make(300, 100, Color.Red), Make(100, 300, Color.Blue) };
			using(ImagePrintDocument document = new ImagePrintDocument(images)) {
				document.PrintController = new StandardPrintController();
				document.OriginAtMargins = true;
				document.Center = true;
				document.ScaleMode = PrintScaleMode.Fit;
				document.PrinterSettings.PrintToFile = true;
				document.PrinterSettings.PrintFileName = path;
				document.Print();
			}
			// Each page of the PostScript output starts with a %%Page: line, so two images should
			// give two such lines.
			Assert.Equal(2, File.ReadAllLines(path).Count(line => line.StartsWith("%%Page:")));
		}

		// The area is 400 x 200 at (100, 100); the large image is 800 x 200, the small one 100 x 100.
		[Theory]
		[InlineData(PrintScaleMode.None, 800, 200, false, 100, 100, 800, 200)]
		[InlineData(PrintScaleMode.None, 800, 200, true, -100, 100, 800, 200)]
		[InlineData(PrintScaleMode.ShrinkOnly, 800, 200, true, 100, 150, 400, 100)]
		[InlineData(PrintScaleMode.ShrinkOnly, 100, 100, false, 100, 100, 100, 100)]
		[InlineData(PrintScaleMode.ShrinkOnly, 100, 100, true, 250, 150, 100, 100)]
		[InlineData(PrintScaleMode.Fit, 800, 200, false, 100, 100, 400, 100)]
		[InlineData(PrintScaleMode.Fit, 100, 100, true, 200, 100, 200, 200)]
		[InlineData(PrintScaleMode.Stretch, 800, 200, false, 100, 100, 400, 200)]
		[InlineData(PrintScaleMode.Stretch, 100, 100, true, 100, 100, 400, 200)]
		[InlineData(PrintScaleMode.Fill, 800, 200, true, -100, 100, 800, 200)]
		[InlineData(PrintScaleMode.Fill, 100, 100, false, 100, 100, 400, 400)]
		[InlineData(PrintScaleMode.Fill, 100, 100, true, 100, 0, 400, 400)]
		public void ScaleModesPlaceTheImage(PrintScaleMode mode, float width, float height, bool center, float x, float y, float w, float h) {
			// For example, Fit with a 100 x 100 image and centring scales by min(400/100, 200/100)
			// = 2 to 200 x 200, then x = 100 + (400 - 200) / 2 = 200; Fill uses max(4, 2) = 4,
			// giving 400 x 400 with y = 100 + (200 - 400) / 2 = 0.
			RectangleF area = new RectangleF(100, 100, 400, 200);
			Assert.Equal(new RectangleF(x, y, w, h), ImagePrintDocument.Place(new SizeF(width, height), area, mode, center));
		}
	}
}
