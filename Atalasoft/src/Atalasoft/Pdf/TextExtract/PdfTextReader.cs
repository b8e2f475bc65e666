using System.IO;
using Atalasoft.Imaging;
using Atalasoft.Utils.Geometry;
using System.Runtime.InteropServices;

namespace Atalasoft.Pdf.TextExtract {
	public class PdfTextReader : TextReader {
        private PdfTextDocument doc;
        private PdfTextPage page;
		private int curPageIndex;
		private int endPage, curCharIndex, lastCharIndex;
		private bool atEnd;
		private bool outputLineEnd,outputPageEnd;


        [return:MarshalAs(UnmanagedType.U1)]
		private unsafe bool GrabNextChar(char* c) {
            bool loop = true;
            while(loop) {
                if(curCharIndex >= lastCharIndex) {
                    // we're at the end of this page
                    if(curPageIndex == endPage) {
						return false;
                    }
                    curPageIndex++;
                    page = doc.GetPage(curPageIndex);
                    lastCharIndex = page.CharCount;
                    curCharIndex = 0;
                    // A form feed marks the page break and is returned before the first character
                    // of the new page.
                    if(outputPageEnd) {
                        // output end of page mark
                        *c = (char)12;
						return true;
                    }
                    // The new page may hold no characters: check it again before reading.
                    continue;
                }
                char chr = page.CharAt(curCharIndex++);
                // When line ends are not wanted, CR and LF are skipped instead of returned, so
                // words across lines join with no separator.
                if(outputLineEnd == false) {                    
                    if(chr == '\r')
                        continue;
                    if(chr == '\n')
                        continue;
                }
                *c = chr;
                loop = false;
            }

            return true;
        }

        private PdfTextReader() {
        }

		/// <summary>
		/// A reader over the pages from startPage to endPage (both included), standing on the first
		/// character of startPage.
		/// </summary>
		internal static PdfTextReader Create(PdfTextDocument doc, int startPage, int endPage) {
			PdfTextReader reader = new PdfTextReader();
			reader.doc = doc;
			reader.curPageIndex = startPage;
			reader.endPage = endPage;
			reader.page = doc.GetPage(startPage);
			reader.lastCharIndex = reader.page.CharCount;
			return reader;
		}

		public override unsafe int Read() {
			char c;
			return GrabNextChar(&c) ? c : -1;
		}

		/// <summary>
		/// Reads one character and puts the position back; the pages stay loaded in the document.
		/// </summary>
		public override int Peek() {
			PdfTextPage p = page;
			int pageIndex = curPageIndex, charIndex = curCharIndex, lastIndex = lastCharIndex;
			int c = Read();
			page = p;
			curPageIndex = pageIndex;
			curCharIndex = charIndex;
			lastCharIndex = lastIndex;
			return c;
		}

        public bool OutputLineEnd {
			[return: MarshalAs(UnmanagedType.U1)]
			get { return outputLineEnd; }
			[param: MarshalAs(UnmanagedType.U1)]
			set { outputLineEnd = value; }
        }
        public bool OutputPageEnd {
			[return: MarshalAs(UnmanagedType.U1)]
			get { return outputPageEnd; }
			[param: MarshalAs(UnmanagedType.U1)]
			set { outputPageEnd = value; }
        }
    }
}
