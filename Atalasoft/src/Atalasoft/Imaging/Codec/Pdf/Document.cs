using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.IO;
using Atalasoft.Pdf.PdfNativeWrapper;

namespace Atalasoft.Imaging.Codec.Pdf {
	/// <summary>
	/// A PDF opened on the whole content of a stream, read from its start, for the image objects
	/// of its pages. A non-PDF stream throws InvalidDataException, a wrong or missing password
	/// UnauthorizedAccessException.
	/// </summary>
	public unsafe class Document : IDisposable {
		void* document;
		IntPtr data;
		PageCollection pages;

		public Document(Stream stream) : this(stream, null) {
		}

		public Document(Stream stream, string password) {
			document = Native.LoadDocument(stream, password, out data);
			pages = new PageCollection(this);
		}

		public PageCollection Pages {
			get { return pages; }
		}

		internal void* Handle {
			get { return document; }
		}

		public void Dispose() {
			if(document != null)
				Native.CloseDocument(document, data);
			document = null;
		}
	}

	public class PageCollection {
		Document document;

		internal PageCollection(Document document) {
			this.document = document;
		}

		public Page this[int index] {
			get { return new Page(document, index); }
		}
	}

	/// <summary>
	/// One page of an open document; each call loads the page and closes it again.
	/// </summary>
	public unsafe class Page {
		Document document;
		int index;

		internal Page(Document document, int index) {
			this.document = document;
			this.index = index;
		}

		/// <summary>
		/// True when the page's content is one image object and nothing else.
		/// </summary>
		public bool SingleImageOnly {
			get {
				void* page = Native.LoadPage(document.Handle, index);
				try {
					return Native.PageCountObjects(page) == 1 && Native.PageGetImageObject(page, 0) != null;
				} finally {
					Native.ClosePage(page);
				}
			}
		}

		/// <summary>
		/// Each image object of the page, in content order, with its own pixels and its placement.
		/// </summary>
		public ExtractedImageInfo[] ExtractImages() {
			List<ExtractedImageInfo> images = new List<ExtractedImageInfo>();
			void* page = Native.LoadPage(document.Handle, index);
			try {
				int count = Native.PageCountObjects(page);
				for(int i = 0; i < count; i++) {
					void* imageObject = Native.PageGetImageObject(page, i);
					if(imageObject == null)
						continue;
					float[] m = Native.PageObjectGetMatrix(imageObject);
					images.Add(new ExtractedImageInfo(Native.ImageObjectGetImage(imageObject), new Matrix(m[0], m[1], m[2], m[3], m[4], m[5])));
				}
			} finally {
				Native.ClosePage(page);
			}
			return images.ToArray();
		}
	}

	public class ExtractedImageInfo {
		AtalaImage image;
		Matrix transformation;

		internal ExtractedImageInfo(AtalaImage image, Matrix transformation) {
			this.image = image;
			this.transformation = transformation;
		}

		public AtalaImage Image {
			get { return image; }
		}

		/// <summary>
		/// Where the image's unit square lands on the page, in points.
		/// </summary>
		public Matrix Transformation {
			get { return transformation; }
		}
	}
}
