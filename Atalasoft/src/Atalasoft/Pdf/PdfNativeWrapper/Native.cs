using System;
using System.IO;
using System.Runtime.InteropServices;

namespace Atalasoft.Pdf.PdfNativeWrapper {
	/// <summary>
	/// The one binding of the part to PDFium (libpdfium.so beside the assembly). Every call is made
	/// under the one lock, since PDFium is not thread safe.
	/// </summary>
	internal static unsafe partial class Native {
		const string Lib = "pdfium";
		internal static readonly object Lock = new object();
		static bool initialized;

		[DllImport(Lib)] static extern void FPDF_InitLibrary();
		[DllImport(Lib)] static extern void* FPDF_LoadMemDocument(byte* data, int size, [MarshalAs(UnmanagedType.LPStr)] string password);
		[DllImport(Lib)] internal static extern void FPDF_CloseDocument(void* document);
		[DllImport(Lib)] static extern uint FPDF_GetLastError();
		[DllImport(Lib)] internal static extern int FPDF_GetPageCount(void* document);
		[DllImport(Lib)] static extern void* FPDF_LoadPage(void* document, int index);
		[DllImport(Lib)] static extern void FPDF_ClosePage(void* page);
		[DllImport(Lib)] static extern double FPDF_GetPageWidth(void* page);
		[DllImport(Lib)] static extern double FPDF_GetPageHeight(void* page);

		/// <summary>
		/// The library's context: PDFium keeps none, so this starts the library once and gives null.
		/// </summary>
		internal static void* GetContext() {
			lock(Lock) {
				if(!initialized) {
					FPDF_InitLibrary();
					initialized = true;
				}
			}
			return null;
		}

		/// <summary>
		/// Opens a document on the whole content of the stream, read from its start. The bytes are
		/// pinned in native memory for the document's life and handed back through data, to be given
		/// to CloseDocument.
		/// </summary>
		internal static void* LoadDocument(Stream stream, string password, out IntPtr data) {
			GetContext();
			byte[] bytes;
			stream.Seek(0, SeekOrigin.Begin);
			using(MemoryStream copy = new MemoryStream()) {
				stream.CopyTo(copy);
				bytes = copy.ToArray();
			}
			data = Marshal.AllocHGlobal(Math.Max(bytes.Length, 1));
			Marshal.Copy(bytes, 0, data, bytes.Length);
			void* document;
			uint error;
			lock(Lock) {
				document = FPDF_LoadMemDocument((byte*)data, bytes.Length, password);
				error = FPDF_GetLastError();
			}
			if(document == null) {
				Marshal.FreeHGlobal(data);
				data = IntPtr.Zero;
				if(error == 4)
					throw new UnauthorizedAccessException("The PDF needs a password, or the password given is wrong.");
				throw new InvalidDataException("The stream does not hold a PDF document that can be read (error " + error + ").");
			}
			return document;
		}

		internal static void CloseDocument(void* document, IntPtr data) {
			lock(Lock)
				FPDF_CloseDocument(document);
			Marshal.FreeHGlobal(data);
		}

		internal static double PageGetWidth(void* context, void* page) {
			lock(Lock)
				return FPDF_GetPageWidth(page);
		}

		internal static double PageGetHeight(void* context, void* page) {
			lock(Lock)
				return FPDF_GetPageHeight(page);
		}
	}
}
