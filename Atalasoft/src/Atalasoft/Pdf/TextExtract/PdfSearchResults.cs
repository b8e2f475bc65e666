using System.Collections.Generic;

namespace Atalasoft.Pdf.TextExtract {
	/// <summary>
	/// The hits of one search on a page, in page order, each a run of characters.
	/// </summary>
	public class PdfSearchResults {
		List<PdfTextSegment> hits = new List<PdfTextSegment>();

		/// <summary>
		/// Reads every hit from the native find handle (standing on its first hit) and closes it.
		/// </summary>
		internal unsafe PdfSearchResults(void* handle) {
			foreach(KeyValuePair<int, int> hit in PdfNativeWrapper.Native.SearchCollect(handle))
				hits.Add(new PdfTextSegment(hit.Key, hit.Value));
		}

		public int Count {
			get { return hits.Count; }
		}

		public PdfTextSegment this[int index] {
			get { return hits[index]; }
		}
	}
}
