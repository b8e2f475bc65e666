using System.IO;

namespace Atalasoft.Imaging {
	/// <summary>
	/// A file stream for saving and loading images. The file can be read through another handle
	/// while it is open, even for writing only (Mono would lock it), so that TiffEncoder can read
	/// back the TIFF it appends a page to.
	/// </summary>
	public class AtalaFileStream : FileStream {
		public AtalaFileStream(string path, FileMode mode, FileAccess access) : base(path, mode, access, FileShare.Read) {
		}
	}
}
