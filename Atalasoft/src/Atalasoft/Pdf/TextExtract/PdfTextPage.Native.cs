using System;
using System.Drawing;
using Atalasoft.Imaging;

namespace Atalasoft.Pdf.TextExtract {
	public partial class PdfTextPage {
		/// <summary>
		/// Made by PdfTextDocument, which owns both native handles and closes them.
		/// </summary>
		internal unsafe PdfTextPage(void* pdfPage, void* textPage) {
			this.pdfPage = pdfPage;
			this.textPage = textPage;
		}

		void ThrowWhenDisposed() {
			if(disposed)
				throw new ObjectDisposedException(GetType().Name);
		}

		void ThrowWhenBadIndex(int index) {
			if(index < 0 || index >= CharCount)
				throw new ArgumentOutOfRangeException("index", index, "The index is not that of a character on the page.");
		}

		/// <summary>
		/// Page units are points (1/72 inch); each axis is scaled by its own resolution, with no
		/// change of origin.
		/// </summary>
		public PointF ConvertPdfUnitsToPixels(PointF pointInPdfUnits, Dpi resolution) {
			return new PointF((float)(pointInPdfUnits.X / 72.0 * resolution.X), (float)(pointInPdfUnits.Y / 72.0 * resolution.Y));
		}

		public PointF ConvertPixelsToPdfUnits(PointF pointInPixels, Dpi resolution) {
			return new PointF((float)(pointInPixels.X * 72.0 / resolution.X), (float)(pointInPixels.Y * 72.0 / resolution.Y));
		}
	}
}
