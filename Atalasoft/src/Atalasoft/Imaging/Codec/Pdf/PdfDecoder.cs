using System;
using System.IO;
using Atalasoft.Pdf.PdfNativeWrapper;

namespace Atalasoft.Imaging.Codec.Pdf {
	/// <summary>
	/// Gives each page of a PDF as an image rendered at Resolution (96 dpi unless set) on white.
	/// Every call reads the document from the stream's start and closes it again, so the same
	/// stream can be handed to each call without seeking.
	/// </summary>
	public unsafe class PdfDecoder : ImageDecoder, IDisposable {
		int resolution = 96;
		string password;

		public string Password {
			get { return password; }
			set { password = value; }
		}

		public int Resolution {
			get { return resolution; }
			set { resolution = value; }
		}

		/// <summary>
		/// True when the stream starts with %PDF; its position is kept.
		/// </summary>
		public override bool IsValidFormat(Stream stream) {
			long position = stream.Position;
			byte[] header = new byte[4];
			stream.Seek(0, SeekOrigin.Begin);
			int read = stream.Read(header, 0, 4);
			stream.Position = position;
			return read == 4 && header[0] == '%' && header[1] == 'P' && header[2] == 'D' && header[3] == 'F';
		}

		public override int GetFrameCount(Stream stream) {
			IntPtr data;
			void* document = Native.LoadDocument(stream, password, out data);
			try {
				lock(Native.Lock)
					return Native.FPDF_GetPageCount(document);
			} finally {
				Native.CloseDocument(document, data);
			}
		}

		/// <summary>
		/// The page at frameIndex, points / 72 * Resolution pixels each way (truncated), with the
		/// image's Resolution set to Resolution.
		/// </summary>
		public override AtalaImage Read(Stream stream, int frameIndex, ProgressEventHandler progress) {
			IntPtr data;
			void* document = Native.LoadDocument(stream, password, out data);
			try {
				void* page = Native.LoadPage(document, frameIndex);
				try {
					void* context = Native.GetContext();
					int width = (int)(float)(Native.PageGetWidth(context, page) / 72d * resolution);
					int height = (int)(float)(Native.PageGetHeight(context, page) / 72d * resolution);
					AtalaImage image = Native.RenderPage(page, width, height);
					image.Resolution = new Dpi(resolution, resolution, ResolutionUnit.DotsPerInch);
					return image;
				} finally {
					Native.ClosePage(page);
				}
			} finally {
				Native.CloseDocument(document, data);
			}
		}

		/// <summary>
		/// Nothing is held between calls, so there is nothing to release.
		/// </summary>
		public void Dispose() {
		}
	}
}
