using System;
using System.IO;
using Atalasoft.Imaging.Codec;

namespace Atalasoft.Imaging.WinControls {
	/// <summary>
	/// Holds the images of an opened file. Nothing is shown, so it needs no display.
	/// </summary>
	public class WorkspaceViewer : IDisposable {
		ImageCollection images = new ImageCollection();

		public ImageCollection Images {
			get { return images; }
		}

		/// <summary>
		/// Loads every frame of the file through the first registered decoder that takes it.
		/// </summary>
		public void Open(string path) {
			using(FileStream stream = File.OpenRead(path)) {
				ImageDecoder decoder = RegisteredDecoders.GetDecoder(stream);
				if(decoder == null)
					throw new InvalidDataException("No registered decoder reads " + path + ".");
				int count = decoder.GetFrameCount(stream);
				for(int i = 0; i < count; i++)
					images.Add(decoder.Read(stream, i, null));
			}
		}

		public void Dispose() {
			foreach(AtalaImage image in images)
				image.Dispose();
			images.Clear();
		}
	}
}
