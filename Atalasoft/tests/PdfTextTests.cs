/*
 * Checks text extraction through PdfTextDocument on one sample file. It covers reading text across
 * pages with PdfTextReader, per-page queries on PdfTextPage for characters, fonts and hit testing,
 * search options, conversion between PDF units and pixels, and the errors thrown for bad indexes
 * and after disposal.
 */
using System;
using System.Drawing;
using System.IO;
using Atalasoft.Imaging;
using Atalasoft.Pdf.TextExtract;
using Atalasoft.Utils.Geometry;
using Xunit;

namespace Atalasoft.Tests {
	public class PdfTextTests {
		// Two 300x200 pages in Helvetica 20: "Hello World" at (20, 150) over "say hello again", then
		// "Page two".
		static PdfTextDocument Open() {
			return new PdfTextDocument(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "text-two-pages.pdf"));
		}

		[Fact]
		public void ReaderGivesTextOfBothPagesWithAndWithoutLineAndPageEnds() {
			using(PdfTextDocument doc = Open()) {
				Assert.Equal(2, doc.PageCount);
				// The range 0 to 1 includes its last page, since page two's text appears in the
				// output.
				PdfTextReader reader = doc.GetTextReader(0, 1);
				reader.OutputLineEnd = true;
				reader.OutputPageEnd = true;
				Assert.Equal('H', reader.Peek());
				// With both flags set, lines are joined by "\r\n" and pages by "\f". Peek did not
				// consume the 'H'.
				Assert.Equal("Hello World\r\nsay hello again\fPage two", reader.ReadToEnd());
				Assert.Equal(-1, reader.Read());
				// With the flags left off, lines and pages are joined with nothing between them.
				Assert.Equal("Hello Worldsay hello againPage two", doc.GetTextReader(0, 1).ReadToEnd());
			}
			// Its second page holds only an image: reading moves onto it and ends there.
			using(PdfTextDocument doc = new PdfTextDocument(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "text-then-blank.pdf")))
				Assert.Equal("Landscape page", doc.GetTextReader(0, 1).ReadToEnd());
		}

		[Fact]
		public void PageGivesCharactersFontAndIndexAtPoint() {
			using(PdfTextDocument doc = Open()) {
				PdfTextPage page = doc.GetPage(0);
				Assert.Equal(300, page.Width);
				// The two lines are 11 + 15 = 26 drawn characters, so 2 more are generated. These
				// are indexes 11 and 12, which puts "say" at 13.
				Assert.Equal(28, page.CharCount);
				Assert.Equal('W', page.CharAt(6));
				Assert.False(page.CharIsGenerated(6));
				Assert.True(page.CharIsGenerated(11));
				Assert.Equal(20, page.GetFontSize(0));
				PdfTextFont font = page.GetFont(0);
				Assert.Equal("Helvetica", font.Name);
				Assert.True(font.Ascent > 0 && font.Descent < 0);
				// A point just inside "Hello" at (20, 150) maps to index 0; an empty area gives
				// -1.
				Assert.Equal(0, page.GetIndexFromPoint(new PointF(25, 155), 1));
				Assert.Equal(-1, page.GetIndexFromPoint(new PointF(250, 20), 1));
			}
		}

		[Fact]
		public void SearchFindsHitsWithMatchCaseAndWholeWord() {
			using(PdfTextDocument doc = Open()) {
				PdfTextPage page = doc.GetPage(0);
				// Without match case, both "Hello" at 0 and "hello" at 17 are found, each 5
				// characters long.
				PdfSearchResults hits = page.Search(0, "hello", false, false);
				Assert.Equal(2, hits.Count);
				Assert.Equal(0, hits[0].Index);
				Assert.Equal(5, hits[0].Count);
				Assert.Equal(17, hits[1].Index);
				hits = page.Search(0, "hello", true, false);
				Assert.Equal(1, hits.Count);
				Assert.Equal(17, hits[0].Index);
				Assert.Equal(2, page.Search(0, "Hell", false, false).Count);
				// "Hell" is only part of a word, so whole-word search finds nothing, and no match
				// returns null rather than an empty result.
				Assert.Null(page.Search(0, "Hell", false, true));
				Assert.Null(page.Search(0, "nowhere", false, false));
			}
		}

		[Fact]
		public void PixelsAndPdfUnitsRoundTripAt300Dpi() {
			using(PdfTextDocument doc = Open()) {
				PdfTextPage page = doc.GetPage(0);
				Dpi dpi = new Dpi(300, 300, ResolutionUnit.DotsPerInch);
				// 72 points is one inch, so at 300 dpi the far corner (72, 36) becomes (300, 150).
				QuadrilateralF box = new QuadrilateralF(new PointF(0, 0), new PointF(72, 0), new PointF(72, 36), new PointF(0, 36));
				QuadrilateralF pixels = page.ConvertPdfUnitsToPixels(box, dpi);
				Assert.Equal(new PointF(300, 150), pixels.Point3);
				QuadrilateralF back = page.ConvertPixelsToPdfUnits(pixels, dpi);
				Assert.Equal(box.Point3, back.Point3);
				Assert.Equal(box.Point2, back.Point2);
			}
		}

		[Fact]
		public void BadIndexAndUseAfterDisposeThrow() {
			PdfTextPage page;
			using(PdfTextDocument doc = Open()) {
				page = doc.GetPage(1);
				// "Page two" has 8 characters, so valid indexes are 0 to 7.
				Assert.Throws<ArgumentOutOfRangeException>(() => page.CharAt(8));
				Assert.Throws<ArgumentOutOfRangeException>(() => page.GetFont(-1));
			}
			// A page taken from the document stops working once the document is disposed.
			Assert.Throws<ObjectDisposedException>(() => page.CharCount);
		}
	}
}
