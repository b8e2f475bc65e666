/*
 * Prints what the PDF text layer reports for each page of the file named by the first argument,
 * then writes the rendered pages to a multi-page TIFF. The optional second argument is the word to
 * search for, "the" by default. Per page, it shows the size, the character count, the search hits
 * and the font of the first character. It also shows the character found near a point 72 units in
 * from the left and from the page height, and the page corners converted to pixels and back. Then
 * it prints the whole text with page-end markers.
 */
using System;
using System.Drawing;
using System.IO;
using Atalasoft.Imaging;
using Atalasoft.Imaging.Codec;
using Atalasoft.Imaging.ImageSources;
using Atalasoft.Pdf.TextExtract;
using Atalasoft.Utils.Geometry;

/// <summary>
/// The library's own jobs on one PDF: Example.exe file.pdf [word]
/// </summary>
static class Program {
	static void Main(string[] args) {
		// With no arguments, args[0] throws IndexOutOfRangeException.
		string path = args[0];
		string word = args.Length > 1 ? args[1] : "the";
		Dpi dpi = new Dpi(96, 96, ResolutionUnit.DotsPerInch);

		using(PdfTextDocument doc = new PdfTextDocument(path)) {
			Console.WriteLine("Pages: " + doc.PageCount);
			for(int i = 0; i < doc.PageCount; i++) {
				PdfTextPage page = doc.GetPage(i);
				Console.WriteLine("Page " + i + ": " + page.Width + " x " + page.Height + " points, " + page.CharCount + " characters");
				// Pages without characters are not searched; hits stays null, which the loop
				// condition guards against.
				PdfSearchResults hits = page.CharCount > 0 ? page.Search(0, word, false, false) : null;
				for(int h = 0; hits != null && h < hits.Count; h++)
					Console.WriteLine("  '" + word + "' at " + hits[h].Index + ", " + hits[h].Count + " characters");
				if(page.CharCount > 0) {
					// Index 0 exists only when the page has characters, hence the guard.
					PdfTextFont font = page.GetFont(0);
					Console.WriteLine("  first character: " + font.Name + " " + page.GetFontSize(0) + " pt");
				}
				// For a 612 x 792 page this is (72, 720).
				PointF point = new PointF(72, (float)page.Height - 72);
				Console.WriteLine("  character nearest (72, " + point.Y + "): " + page.GetIndexFromPoint(point, 10));
				QuadrilateralF corners = new QuadrilateralF(new PointF(0, 0), new PointF((float)page.Width, 0), new PointF((float)page.Width, (float)page.Height), new PointF(0, (float)page.Height));
				QuadrilateralF pixels = page.ConvertPdfUnitsToPixels(corners, dpi);
				QuadrilateralF back = page.ConvertPixelsToPdfUnits(pixels, dpi);
				Console.WriteLine("  corners at 96 dpi: " + pixels.Point3 + ", back: " + back.Point3);
			}
			using(PdfTextReader reader = doc.GetTextReader(0, doc.PageCount - 1)) {
				reader.OutputLineEnd = true;
				reader.OutputPageEnd = true;
				// Page ends come out as form feeds; each one is shown as a marker line.
				Console.WriteLine(reader.ReadToEnd().Replace("\f", "\n<page end>\n"));
			}
		}

		// The TIFF sits beside the PDF under the same name; FileMode.Create overwrites an older
		// file.
		string tiffPath = Path.ChangeExtension(path, ".tif");
		using(Stream pdf = File.OpenRead(path))
		using(PdfImageSource source = new PdfImageSource(pdf))
		using(Stream tiff = new FileStream(tiffPath, FileMode.Create, FileAccess.ReadWrite)) {
			TiffEncoder encoder = new TiffEncoder(TiffCompression.Default);
			while(source.HasMoreImages()) {
				AtalaImage image = source.AcquireNext();
				// The first Save writes a new TIFF. After that Append is true, so each later page
				// is added to the end of the TIFF already read from the stream's start.
				tiff.Seek(0, SeekOrigin.Begin);
				encoder.Save(tiff, image, null);
				encoder.Append = true;
				// The source keeps no reference to the image, so it is disposed here.
				image.Dispose();
			}
		}
		Console.WriteLine("Pages written to " + tiffPath);
	}
}
