using System;
using System.IO;
using Atalasoft.Pdf.PdfNativeWrapper;

namespace Atalasoft.Pdf.TextExtract {
	/// <summary>
	/// A PDF opened for its text. Pages are numbered from 0; each is loaded once, on first use,
	/// and lives until the document is disposed.
	/// </summary>
	public unsafe class PdfTextDocument : IDisposable {
		void* document;
		IntPtr data;
		PdfTextPage[] pages;

		/// <summary>
		/// Reads the whole stream from its start; the stream is not kept.
		/// </summary>
		public PdfTextDocument(Stream stream) {
			Open(stream);
		}

		public PdfTextDocument(string fileName) {
			using(FileStream stream = File.OpenRead(fileName))
				Open(stream);
		}

		void Open(Stream stream) {
			document = Native.LoadDocument(stream, null, out data);
			lock(Native.Lock)
				pages = new PdfTextPage[Native.FPDF_GetPageCount(document)];
		}

		public int PageCount {
			get { return pages.Length; }
		}

		public PdfTextPage GetPage(int index) {
			if(document == null)
				throw new ObjectDisposedException(GetType().Name);
			if(pages[index] == null) {
				void* page = Native.LoadPage(document, index);
				pages[index] = new PdfTextPage(page, Native.TextPageLoad(page));
			}
			return pages[index];
		}

		/// <summary>
		/// A reader over the text of the pages from startPage to endPage, both included.
		/// </summary>
		public PdfTextReader GetTextReader(int startPage, int endPage) {
			return PdfTextReader.Create(this, startPage, endPage);
		}

		/// <summary>
		/// Closes every page loaded (they then throw on use) and the document.
		/// </summary>
		public void Dispose() {
			if(document == null)
				return;
			foreach(PdfTextPage page in pages) {
				if(page == null)
					continue;
				page.Dispose();
				Native.TextPageClose(page.TextPage);
				Native.ClosePage(page.PdfPage);
			}
			Native.CloseDocument(document, data);
			document = null;
		}
	}
}
