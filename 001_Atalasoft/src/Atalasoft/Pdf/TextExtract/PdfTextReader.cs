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
            bool res = true;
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
                }
                char chr = page.CharAt(curCharIndex++);
                // When line ends are not wanted, CR and LF are skipped instead of returned, so
                // words across lines join with no separator.
                if(outputLineEnd == false) {                    
                    if(chr == (char)'\r')
                        continue;
                    if(chr == (char)'\n')
                        continue;
                }
                *c = chr;
                loop = false;
            }

            return res;
        }

        private PdfTextReader() {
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
