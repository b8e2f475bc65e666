using System;
using System.Runtime.InteropServices;
using Atalasoft.Imaging;
using Atalasoft.Imaging.Memory;

namespace Atalasoft.Pdf.PdfNativeWrapper {
	/// <summary>
	/// PDFium's page rendering and page objects: what the PDF decoder and the document classes use.
	/// </summary>
	internal static unsafe partial class Native {
		const int BitmapGray = 1, BitmapBgr = 2, BitmapBgra = 4;
		const int RenderAnnotations = 0x01;
		const int PageObjectImage = 3;

		[DllImport(Lib)] static extern void* FPDFBitmap_CreateEx(int width, int height, int format, void* firstScan, int stride);
		[DllImport(Lib)] static extern int FPDFBitmap_FillRect(void* bitmap, int left, int top, int width, int height, uint color);
		[DllImport(Lib)] static extern void FPDF_RenderPageBitmap(void* bitmap, void* page, int startX, int startY, int sizeX, int sizeY, int rotate, int flags);
		[DllImport(Lib)] static extern void FPDFBitmap_Destroy(void* bitmap);
		[DllImport(Lib)] static extern int FPDFBitmap_GetFormat(void* bitmap);
		[DllImport(Lib)] static extern byte* FPDFBitmap_GetBuffer(void* bitmap);
		[DllImport(Lib)] static extern int FPDFBitmap_GetWidth(void* bitmap);
		[DllImport(Lib)] static extern int FPDFBitmap_GetHeight(void* bitmap);
		[DllImport(Lib)] static extern int FPDFBitmap_GetStride(void* bitmap);
		[DllImport(Lib)] static extern int FPDFPage_CountObjects(void* page);
		[DllImport(Lib)] static extern void* FPDFPage_GetObject(void* page, int index);
		[DllImport(Lib)] static extern int FPDFPageObj_GetType(void* pageObject);
		[DllImport(Lib)] static extern void* FPDFImageObj_GetBitmap(void* imageObject);
		[DllImport(Lib)] static extern int FPDFPageObj_GetMatrix(void* pageObject, float* matrix);

		/// <summary>
		/// Loads a page of an open document; an index past the pages throws.
		/// </summary>
		internal static void* LoadPage(void* document, int index) {
			void* page;
			lock(Lock)
				page = FPDF_LoadPage(document, index);
			if(page == null)
				throw new ArgumentOutOfRangeException("index", index, "The document has no page at this index.");
			return page;
		}

		internal static void ClosePage(void* page) {
			lock(Lock)
				FPDF_ClosePage(page);
		}

		/// <summary>
		/// Renders the whole page, annotations included, on white into a 32-bit BGRA image of the
		/// given size.
		/// </summary>
		internal static AtalaImage RenderPage(void* page, int width, int height) {
			int stride = width * 4;
			PixelMemory memory = PixelMemoryFactory.Factory.Allocate(new PixelMemoryFactoryParameters((long)stride * height, height, stride, 0, true));
			lock(Lock) {
				void* bitmap = FPDFBitmap_CreateEx(width, height, BitmapBgra, (void*)PixelMemory.PixelDataFromPixelMemory(memory), stride);
				FPDFBitmap_FillRect(bitmap, 0, 0, width, height, 0xFFFFFFFF);
				FPDF_RenderPageBitmap(bitmap, page, 0, 0, width, height, 0, RenderAnnotations);
				FPDFBitmap_Destroy(bitmap);
			}
			return new AtalaImage(memory, width, height, PixelFormat.Pixel32bppBgra);
		}

		internal static int PageCountObjects(void* page) {
			lock(Lock)
				return FPDFPage_CountObjects(page);
		}

		/// <summary>
		/// The page's object at index when it is an image, else null.
		/// </summary>
		internal static void* PageGetImageObject(void* page, int index) {
			lock(Lock) {
				void* pageObject = FPDFPage_GetObject(page, index);
				return FPDFPageObj_GetType(pageObject) == PageObjectImage ? pageObject : null;
			}
		}

		/// <summary>
		/// The object's placement on the page as a, b, c, d, e, f.
		/// </summary>
		internal static float[] PageObjectGetMatrix(void* pageObject) {
			float[] matrix = new float[6];
			fixed(float* m = matrix) {
				lock(Lock)
					FPDFPageObj_GetMatrix(pageObject, m);
			}
			return matrix;
		}

		/// <summary>
		/// The image object's own pixels at their own size, without its mask or placement, as 32-bit
		/// BGRA (opaque unless PDFium gives alpha): libgdiplus reads a 24-bit bitmap over memory it
		/// did not allocate as if it had four bytes a pixel.
		/// </summary>
		internal static AtalaImage ImageObjectGetImage(void* imageObject) {
			lock(Lock) {
				void* bitmap = FPDFImageObj_GetBitmap(imageObject);
				int format = FPDFBitmap_GetFormat(bitmap);
				int width = FPDFBitmap_GetWidth(bitmap), height = FPDFBitmap_GetHeight(bitmap);
				int srcStride = FPDFBitmap_GetStride(bitmap);
				byte* src = FPDFBitmap_GetBuffer(bitmap);
				int bytes = format == BitmapGray ? 1 : format == BitmapBgr ? 3 : 4;
				int stride = width * 4;
				PixelMemory memory = PixelMemoryFactory.Factory.Allocate(new PixelMemoryFactoryParameters((long)stride * height, height, stride, 0, true));
				byte* dst = (byte*)PixelMemory.PixelDataFromPixelMemory(memory);
				for(int y = 0; y < height; y++) {
					for(int x = 0; x < width; x++) {
						byte* s = src + (long)y * srcStride + x * bytes;
						byte* d = dst + (long)y * stride + x * 4;
						d[0] = s[0];
						d[1] = s[bytes > 1 ? 1 : 0];
						d[2] = s[bytes > 1 ? 2 : 0];
						d[3] = format == BitmapBgra ? s[3] : (byte)0xFF;
					}
				}
				FPDFBitmap_Destroy(bitmap);
				return new AtalaImage(memory, width, height, PixelFormat.Pixel32bppBgra);
			}
		}
	}
}
