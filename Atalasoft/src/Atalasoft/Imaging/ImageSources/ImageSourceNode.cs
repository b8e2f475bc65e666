namespace Atalasoft.Imaging.ImageSources {
	/// <summary>
	/// An image a source gave, with what can give it again.
	/// </summary>
	public class ImageSourceNode {
		AtalaImage image;
		FileReloader reloader;

		public ImageSourceNode(AtalaImage image, FileReloader reloader) {
			this.image = image;
			this.reloader = reloader;
		}

		public AtalaImage Image {
			get { return image; }
		}
	}
}
