using System;
using System.IO;

namespace Atalasoft.Imaging.Codec {
	public delegate void ProgressEventHandler(object sender, EventArgs e);

	/// <summary>
	/// What every registered image decoder does: tell its format, count and read the frames.
	/// </summary>
	public abstract class ImageDecoder {
		public abstract bool IsValidFormat(Stream stream);

		public abstract int GetFrameCount(Stream stream);

		public abstract AtalaImage Read(Stream stream, int frameIndex, ProgressEventHandler progress);
	}
}
