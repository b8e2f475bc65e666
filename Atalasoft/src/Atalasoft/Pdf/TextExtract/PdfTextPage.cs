/*
 * Wraps a native PDF page together with its extracted text layer, and sends character, font,
 * hit-test and search queries to PdfNativeWrapper.Native through two raw pointers. The text
 * queries call ThrowWhenDisposed first, and those that take a character index also call
 * ThrowWhenBadIndex. Width and Height query the native page with a newly fetched context on each
 * call. The quadrilateral conversions map each corner through the point overloads of the same
 * name.
 */
using System.Drawing;
using Atalasoft.Imaging;
using Atalasoft.Utils.Geometry;
using System.Runtime.InteropServices;

namespace Atalasoft.Pdf.TextExtract {
	public partial class PdfTextPage {
        /// <summary>
        /// Native page handle that Width and Height use; textPage is the text layer that the
        /// character, font and search calls use.
        /// </summary>
        unsafe void* pdfPage;
        unsafe void* textPage;
        bool disposed;

        public unsafe double Width {
            get {
                void* context = PdfNativeWrapper.Native.GetContext();
                return PdfNativeWrapper.Native.PageGetWidth(context, pdfPage);
            }
        }

        public unsafe double Height {
            get {
                void* context = PdfNativeWrapper.Native.GetContext();
                return PdfNativeWrapper.Native.PageGetHeight(context, pdfPage);
            }
        }

        public unsafe int CharCount{
            get{
                ThrowWhenDisposed();

                return PdfNativeWrapper.Native.TextPageGetCharCount(textPage);
            }
        }

        [return : MarshalAs(UnmanagedType.U2)]
        public unsafe char CharAt(int index){
            ThrowWhenDisposed();
            ThrowWhenBadIndex(index);
            // The native value is cast straight to char, which is one UTF-16 code unit.
            return (char)PdfNativeWrapper.Native.TextPageGetCharValue(textPage, index);
        }

        [return : MarshalAs(UnmanagedType.U1)]
        public unsafe bool CharIsGenerated(int index) {
            ThrowWhenDisposed();
            ThrowWhenBadIndex(index);
            // Any nonzero native result counts as true.
            return PdfNativeWrapper.Native.TextPageCharIsGenerated(textPage, index) != 0;
        }

		public unsafe int GetIndexFromPoint(PointF point, double xTolerance, double yTolerance) {
            ThrowWhenDisposed();
			return PdfNativeWrapper.Native.TextPageGetCharIndexFromPoint(textPage, point.X, point.Y, xTolerance, yTolerance);
        }

        public int GetIndexFromPoint(PointF point, double tolerance) {
            return GetIndexFromPoint(point, tolerance, tolerance);
        }

        public unsafe double GetFontSize(int index) {
            ThrowWhenDisposed();
            ThrowWhenBadIndex(index);
            return PdfNativeWrapper.Native.TextPageGetFontSize(textPage, index);
        }

        public unsafe PdfTextFont GetFont(int index) {
            ThrowWhenDisposed();
            ThrowWhenBadIndex(index);
			// Every call builds a new PdfTextFont. new string(sbyte*) copies the native name up to
			// its first zero byte.
			void* fontPtr = PdfNativeWrapper.Native.TextPageGetFont(textPage, index);
            sbyte* name = PdfNativeWrapper.Native.FontGetName(fontPtr);
            int ascent = PdfNativeWrapper.Native.FontGetAscent(fontPtr);
            int descent = PdfNativeWrapper.Native.FontGetDescent(fontPtr);
            return new PdfTextFont(new string(name), ascent, descent);
        }


        public unsafe PdfSearchResults Search(int index, string text, [MarshalAs(UnmanagedType.U1)] bool matchCase, [MarshalAs(UnmanagedType.U1)] bool wholeWord) {
            ThrowWhenDisposed();
            ThrowWhenBadIndex(index);
            //unified flags
            int flags = 0;
            // Bit 1 requests case matching and bit 2 whole words, so setting both gives flags = 3.
            flags |= (matchCase) ? 1 : 0;
            flags |= (wholeWord) ? 2 : 0;
            // Room for the text plus a terminating zero, counted in 16-bit units; for example,
            // "abc" needs 4 units, which is 8 bytes.
            uint textLen = (uint)(text.Length + 1);
            // The length is doubled only when textLen is at most int.MaxValue, so the byte count
            // cannot wrap around uint; longer text requests uint.MaxValue bytes.
            uint utf16Size = (textLen <= (int.MaxValue)) ? (textLen * 2) : uint.MaxValue;
            ushort* txtUTF16 = (ushort*)PdfNativeWrapper.Native.Alloc(utf16Size);
            // Copies each UTF-16 code unit as it is, surrogate pairs included, with no encoding
            // conversion.
            for (int i = 0; i < text.Length; i++) {
                txtUTF16[i] = text[i];
            }
            //null terminator
            txtUTF16[text.Length] = 0;
            void* result = PdfNativeWrapper.Native.TextSearch(textPage, txtUTF16, unchecked((uint)flags), index);
			// A null native result becomes null rather than an empty result set, so callers must
			// test for it.
			return (result == null) ? null : new PdfSearchResults(result);
        }

        /// <summary>
        /// Converts the corners in reverse order, Point4 first, and rebuilds the quadrilateral in
        /// its original corner order.
        /// </summary>
        public QuadrilateralF ConvertPdfUnitsToPixels(QuadrilateralF boxInPdfUnits, Dpi resolution) {
            var point4 = ConvertPdfUnitsToPixels(boxInPdfUnits.Point4, resolution);
            var point3 = ConvertPdfUnitsToPixels(boxInPdfUnits.Point3, resolution);
            var point2 = ConvertPdfUnitsToPixels(boxInPdfUnits.Point2, resolution);
            var point1 = ConvertPdfUnitsToPixels(boxInPdfUnits.Point1, resolution);
            return new QuadrilateralF(point1, point2, point3, point4);
        }

        /// <summary>
        /// Despite the parameter name, the input here is in pixels; each corner is converted to PDF
        /// units.
        /// </summary>
        public QuadrilateralF ConvertPixelsToPdfUnits(QuadrilateralF boxInPdfUnits, Dpi resolution) {
            var point4 = ConvertPixelsToPdfUnits(boxInPdfUnits.Point4, resolution);
            var point3 = ConvertPixelsToPdfUnits(boxInPdfUnits.Point3, resolution);
            var point2 = ConvertPixelsToPdfUnits(boxInPdfUnits.Point2, resolution);
            var point1 = ConvertPixelsToPdfUnits(boxInPdfUnits.Point1, resolution);
            return new QuadrilateralF(point1, point2, point3, point4);
        }

        /// <summary>
        /// Only sets disposed; the native pointers are neither released nor cleared here.
        /// </summary>
        protected internal void Dispose(){
            disposed = true;
        }

        /// <summary>
        /// Returns the raw handles to subclasses and other code in the assembly, and they are still
        /// returned after Dispose.
        /// </summary>
        protected internal unsafe void* PdfPage {
            get { 
                return pdfPage;
            }
        }
        protected internal unsafe void* TextPage {
            get {
                return textPage; 
            } 
        }
	}
}
